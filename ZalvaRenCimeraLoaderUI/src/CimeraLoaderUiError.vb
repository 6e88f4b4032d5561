' Builds the CimeraError records that the loader UI reports, with one shared factory function per
' error code. Each function returns a new CimeraError holding a code, a user-facing message, a
' detail text, a severity and a trailing 0. Callers such as LoaderSession pass the result to
' ErrorInfo.AddError and return what that gives back. The functions hold no state and can be
' called in any order. Most detail texts carry the full exception ToString, stack trace included.
Imports System.ServiceModel
Imports ZalvaRen.CimeraLoader.Common


Public Class CimeraLoaderUiError

    'Severity Levels
    '===============
    '20   Critical (prevents the system from functioning)
    '16   Serious (prevents a major function from working)
    '12   Major (only prevents one transactions from working)
    ' 8   Error (Generic)
    ' 4   Warning (Generic)
    ' 1   Note (Generic)

    Public Shared Function CLU001(rzEx As System.Exception) As ZalvaRen.CimeraLoader.Common.CimeraError
        ' LoaderSession's Connect, GetServerFileInfo and DownloadFile use this as their catch-all
        ' when an exception was not turned into a more specific code, and ToString keeps the
        ' exception type, message and stack trace in the detail.
        Return New CimeraError(
            "CLU001C",
            "Unhandled exception occurred",
            "Exception: " + rzEx.ToString(),
            CimeraError.SeverityLevel.Critical,
            0)
    End Function

    Public Shared Function CLU002(rstrServerDesc As String, rstrServerUri As String, ex As System.Exception) As ZalvaRen.CimeraLoader.Common.CimeraError
        ' The message joins the description and the URI, for example "Could not connect to Cimera
        ' Loader Server at srv01:9000".
        Return New CimeraError(
            "CLU002S",
            "Could not connect to " & rstrServerDesc & " at " & rstrServerUri,
            "Exception: " + ex.ToString(),
            CimeraError.SeverityLevel.Major,
            0)
    End Function

    Public Shared Function CLU003(rstrServer As String, ex As System.Exception) As ZalvaRen.CimeraLoader.Common.CimeraError
        ' LoaderSession passes its stored server address here when the endpoint message begins
        ' with "No DNS entries exist", so the quoted name is the address text, not a full net.tcp
        ' URI.
        Return New CimeraError(
            "CLU003S",
            "Server '" & rstrServer & "' was not found",
            "Exception: " + ex.ToString(),
            CimeraError.SeverityLevel.Major,
            0)
    End Function

    Public Shared Function CLU004(rstrServerDesc As String, rstrServerUri As String, ex As System.Exception) As ZalvaRen.CimeraLoader.Common.CimeraError
        ' LoaderSession builds this for any other EndpointNotFoundException, and the description
        ' tells the service proxy apart from the streaming file-download proxy.
        Return New CimeraError(
            "CLU004S",
            "Could not connect to " & rstrServerDesc & " at " & rstrServerUri,
            "Exception: " + ex.ToString(),
            CimeraError.SeverityLevel.Major,
            0)
    End Function

    Public Shared Function CLU005(rstrServerDesc As String, ex As System.Exception) As ZalvaRen.CimeraLoader.Common.CimeraError
        ' Rated Critical, and LoaderSession reaches it only for a CommunicationException that is
        ' not an EndpointNotFoundException or a SecurityNegotiationException.
        Return New CimeraError(
            "CLU005C",
            "An exception occurred whilst communicating with the " & rstrServerDesc & ". The server may have become unavailable",
            "Exception: " + ex.ToString(),
            CimeraError.SeverityLevel.Critical,
            0)
    End Function

    Public Shared Function CLU006(ex As System.Exception) As ZalvaRen.CimeraLoader.Common.CimeraError
        ' LoaderSession raises this only when a SecurityNegotiationException wraps an
        ' InvalidCredentialException, and the message tells the user to sign in again.
        Return New CimeraError(
            "CLU006E",
            "Your Windows credentials have been rejected. Perhaps your Windows userid has been locked or your password has expired/changed? You should log out and back into Cimera again",
            "Exception: " + ex.ToString(),
            CimeraError.SeverityLevel.Error,
            0)
    End Function

    Public Shared Function CLU007(rstrServerDesc As String, ex As System.Exception) As ZalvaRen.CimeraLoader.Common.CimeraError
        ' Built for a TimeoutException from either proxy, and the description says which one.
        Return New CimeraError(
            "CLU007S",
            "A timeout occurred whilst waiting for a response from the " & rstrServerDesc,
            "Exception: " + ex.ToString(),
            CimeraError.SeverityLevel.Major,
            0)
    End Function

    Public Shared Function CLU008(rstrFileName As String, rstrServerFilePath As String) As ZalvaRen.CimeraLoader.Common.CimeraError
        ' Takes no exception: DownloadFile raises it on a FileNotFoundException fault, putting the
        ' display name in the message and the server path only in the detail.
        Return New CimeraError(
            "CLU008E",
            "File not found on server. Contact your administrator. File: '" + rstrFileName + "'",
            "Directory: " + rstrServerFilePath,
            CimeraError.SeverityLevel.Error,
            0)
    End Function

    Public Shared Function CLU009(rstrServerDirPath As String) As ZalvaRen.CimeraLoader.Common.CimeraError
        ' GetServerFileInfo maps server reply code 8 here, passing the root path that the server
        ' filled in, and the detail is left empty.
        Return New CimeraError(
            "CLU009S",
            "Cimera Loader Server GUI Client directory does not exist: " + rstrServerDirPath,
            "",
            CimeraError.SeverityLevel.Major,
            0)
    End Function

    Public Shared Function CLU010(rstrFileName As String, rstrServerDirPath As String) As ZalvaRen.CimeraLoader.Common.CimeraError
        ' GetServerFileInfo maps server reply code 9 here, naming the requested file and the root
        ' path the server returned.
        Return New CimeraError(
            "CLU010E",
            "File '" + rstrFileName + "' not found on Cimera Loader Server",
            "Directory: " + rstrServerDirPath,
            CimeraError.SeverityLevel.Error,
            0)
    End Function

    Public Shared Function CLU011(rstrExceptionText As String) As ZalvaRen.CimeraLoader.Common.CimeraError
        ' Used for server reply code 10, where the server sends its exception as text, so the
        ' detail is that string rather than an exception's ToString.
        Return New CimeraError(
            "CLU011S",
            "Unhandled exception occurred on server: ",
            "Exception: " + rstrExceptionText,
            CimeraError.SeverityLevel.Major,
            0)
    End Function
End Class
