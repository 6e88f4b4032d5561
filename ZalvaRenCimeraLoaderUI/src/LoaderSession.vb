' Keeps the client side of a session with the Cimera Loader Server in this partial class. Connect
' stores the server address and proves it with a test call. Each later server call builds its own
' net.tcp proxy from that address, uses it once, then closes it, or aborts it on failure. Connect,
' GetServerFileInfo and DownloadFile return 0 on success, the code from a failed proxy creation,
' or what ErrorInfo.AddError gives after one shared routine maps WCF exceptions to CLU codes;
' anything left over becomes CLU001. DownloadFile streams a remote file to disk and raises
' FileTransferProgress from start, through percentages, to a completion value.
Imports System.IO
Imports System.Net
Imports System.Security.Authentication
Imports System.ServiceModel
Imports System.ServiceModel.Security
Imports ZalvaRen.CimeraLoader.Common
Imports ZalvaRen.CimeraLoader.Server


Partial Public Class LoaderSession
    ''' <summary>
    ''' GetServerFileInfo raises Busy at its start, and NotBusy follows from its Finally.
    ''' </summary>
    Public Event Busy()
    Public Event NotBusy()

    ''' <summary>
    ''' The start event carries a message with 0, and each block written carries an empty message
    ''' with a percentage.
    ''' </summary>
    Public Event FileTransferProgress(rstrMessage As String, rintProgressPercent As Integer)

    ''' <summary>
    ''' Set only by a Connect that gets past its test call and cleared by Disconnect;
    ''' GetServerFileInfo and DownloadFile do not check it.
    ''' </summary>
    Dim mblnConnected As Boolean = False

    Private LoaderServerUrl As String

    Public Function Connect(rstrLoaderServerUrl As String,
                            rzErr As ErrorInfo) As Integer

        ' Clears the previous address and the connected flag first, so a Connect that fails leaves
        ' mblnConnected False.
        Disconnect()

        LoaderServerUrl = rstrLoaderServerUrl

        Try
            Dim lintRC As Integer

            Dim lsrv As ILoaderServer = Nothing

            ' A failed proxy creation with a code above Warning is returned unchanged, with no
            ' test call and no CLU001.
            lintRC = GetLoaderServer(lsrv, rzErr)
            If lintRC > CimeraError.SeverityLevel.Warning Then Return lintRC

            Try
                ' A round trip that shows the server answers; this proxy is used for nothing else
                ' and is closed straight after.
                lsrv.Test()

                CloseProxy(lsrv)
            Catch ex As SecurityNegotiationException
                ' A failed security negotiation fails the Connect: CLU006 when the credentials were
                ' rejected, else CLU001 from the outer Catch.
                AbortProxy(lsrv)
                If ProcessCommonServerCallExceptions(lsrv, ex, rzErr) > 0 Then Return rzErr.RC
                Throw ex
            Catch ex As Exception
                ' After the abort, an exception whose stack trace passes through
                ' NegotiateStream.AuthenticateAsClient is dropped, so Connect falls through and
                ' marks the session connected.
                AbortProxy(lsrv)
                'If server process is not running on inet machine;
                '   "Connecting to the Cimera Loader Server address"
                '   net.9000:  System.Net.Security.NegotiateStream.AuthenticateAsClient has aborted
                If ex.StackTrace.Contains("System.Net.Security.NegotiateStream.AuthenticateAsClient") Then
                    'Disregard
                Else
                    ' A result of 0 means no CLU code applies, so the rethrown exception reaches the
                    ' outer Catch and becomes CLU001.
                    lintRC = ProcessCommonServerCallExceptions(lsrv, ex, rzErr)
                    If lintRC > 0 Then
                        Return rzErr.RC
                    Else
                        Throw ex
                    End If
                End If
            End Try

            ' Reached after a successful test call or a disregarded negotiation error.
            mblnConnected = True

            Return 0
        Catch ex As Exception
            ' Any exception left over, including the rethrown ones, becomes CLU001 with its full
            ' text.
            Return rzErr.AddError(CimeraLoaderUiError.CLU001(ex))
        End Try

    End Function

    Public Sub Disconnect()
        LoaderServerUrl = ""
        mblnConnected = False
    End Sub

    ''' <summary>
    ''' Asks the server for the root path and last update time of a named file; the server call
    ''' fills both ByRef outputs, and its reply codes 8, 9 and 10 become CLU009, CLU010 and CLU011.
    ''' </summary>
    Public Function GetServerFileInfo(ByVal rstrRequiredFileName As String,
                                      ByRef rstrServerRootPath As String,
                                      ByRef rdteLastUpdated As Date,
                                      ByRef rzErr As ErrorInfo) As Integer

        Try

            ' NotBusy is raised in the Finally, so every Busy is matched, including the early
            ' return when no proxy can be made.
            RaiseEvent Busy()

            Dim lintRC As Integer

            Dim lsrv As ILoaderServer = Nothing

            lintRC = GetLoaderServer(lsrv, rzErr)
            If lintRC > CimeraError.SeverityLevel.Warning Then Return lintRC

            Try
                Dim lstrSvrError As String = ""

                lintRC = lsrv.GetFileInfo(rstrRequiredFileName,
                                           rstrServerRootPath,
                                           rdteLastUpdated,
                                           lstrSvrError)
                ' Closed before the reply code is examined, so the proxy is released whatever the
                ' code is.
                CloseProxy(lsrv)

                ' Codes other than 8, 9 and 10, including 0, fall through to a return of 0. For
                ' example, 9 for a missing file gives CLU010, naming the file and the root path
                ' the server returned.
                Select Case lintRC
                    Case 8
                        Return rzErr.AddError(CimeraLoaderUiError.CLU009(rstrServerRootPath))
                    Case 9
                        Return rzErr.AddError(CimeraLoaderUiError.CLU010(rstrRequiredFileName, rstrServerRootPath))
                    Case 10
                        Return rzErr.AddError(CimeraLoaderUiError.CLU011(lstrSvrError))
                End Select


            Catch ex As Exception
                AbortProxy(lsrv)
                ' A result above 0 means a CLU code was added; 0 sends the exception on to the
                ' outer Catch as CLU001.
                lintRC = ProcessCommonServerCallExceptions(lsrv, ex, rzErr)
                If lintRC > 0 Then
                    Return rzErr.RC
                Else
                    Throw ex
                End If
            End Try

            Return 0
        Catch ex As Exception
            Return rzErr.AddError(CimeraLoaderUiError.CLU001(ex))
        Finally
            RaiseEvent NotBusy()
        End Try

    End Function

    ''' <summary>
    ''' Streams one file from the download service to rstrLocalFilePath, then copies the server's
    ''' last-write time and attributes onto the local copy.
    ''' </summary>
    Public Function DownloadFile(ByVal rstrFileDisplayName As String,
                                 ByVal rstrServerFilePath As String,
                                 ByVal rstrLocalFilePath As String,
                                 ByRef rzErr As ErrorInfo) As Integer

        Try
            Dim lintRC As Integer

            Dim lsrv As IDownloadFiles = Nothing

            ' Uses a separate streaming proxy built from the CimeraLoaderServerStream URI, not the
            ' service proxy that Connect and GetServerFileInfo use.
            lintRC = GetFileDownloadServer(lsrv, rzErr)
            If lintRC > CimeraError.SeverityLevel.Warning Then Return lintRC

            Dim lrzFileToDownload As RemoteFile = Nothing

            Try
                lrzFileToDownload = lsrv.DownloadFile(New DownloadRequest(rstrServerFilePath))
                CloseProxy(lsrv)
            Catch ex As ServiceModel.FaultException(Of FileNotFoundException)
                AbortProxy(lsrv)
                ' A FileNotFoundException fault from the service becomes CLU008 without going
                ' through the shared exception mapping.
                Return rzErr.AddError(CimeraLoaderUiError.CLU008(rstrFileDisplayName, rstrServerFilePath))
            Catch ex As Exception
                AbortProxy(lsrv)
                lintRC = ProcessCommonServerCallExceptions(lsrv, ex, rzErr)
                If lintRC > 0 Then
                    Return rzErr.RC
                Else
                    Throw ex
                End If
            End Try

            Try
                Try
                    NotifyFileTransferStart("Fetching: " & rstrFileDisplayName)

                    ' Create replaces a file that already exists at rstrLocalFilePath.
                    Using lrzFile As FileStream = New FileStream(rstrLocalFilePath, FileMode.Create, FileAccess.Write)

                        ' Copies in 4096-byte blocks, and a Read that returns 0 marks the end of
                        ' the stream.
                        Dim lintBufferSize As Integer = 4096
                        Dim lrzBuf(lintBufferSize - 1) As Byte
                        Dim lintResult As Integer

                        Do
                            lintResult = lrzFileToDownload.FileByteStream.Read(lrzBuf, 0, lintBufferSize)
                            If lintResult = 0 Then Exit Do

                            lrzFile.Write(lrzBuf, 0, lintResult)
                            ' The percentage compares bytes written with the length the server
                            ' reported. For example, 8192 written of 16384 gives CInt(819200 /
                            ' 16384) = 50.
                            NotifyFileTransferProgress(CInt((lrzFile.Position * 100) / lrzFileToDownload.Length))

                        Loop
                    End Using

                    ' Set after the Using block has closed the stream, so no later write or flush
                    ' alters the timestamp.
                    File.SetLastWriteTimeUtc(rstrLocalFilePath,
                                             lrzFileToDownload.LastUpdatedTimeUTC)

                    File.SetAttributes(rstrLocalFilePath,
                                       lrzFileToDownload.Attributes)

                    lrzFileToDownload.Dispose()
                    ' Set to Nothing so the Finally does not dispose it a second time.
                    lrzFileToDownload = Nothing
                Catch ex As Exception
                    ' Any failure while writing removes the partial local file before the
                    ' exception goes on to the outer Catch and CLU001.
                    If File.Exists(rstrLocalFilePath) Then
                        File.Delete(rstrLocalFilePath)
                    End If
                    Throw ex
                End Try
            Finally
                If lrzFileToDownload IsNot Nothing Then lrzFileToDownload.Dispose()
                ' Runs whether or not the copy succeeded, so the completion value always follows
                ' the start event.
                NotifyFileTransferComplete()

            End Try

            Return 0
        Catch ex As Exception
            Return rzErr.AddError(CimeraLoaderUiError.CLU001(ex))
        End Try

    End Function

    Private Function GetFileDownloadServer(ByRef rzFileDownloadServer As IDownloadFiles,
                                           ByRef rzErr As ErrorInfo) As Integer

        Return FileDownloadServerClient.GetClient(rzFileDownloadServer,
                                                  GetLoaderFileDownloadServerUri,
                                                  False, Nothing, rzErr)

    End Function

    Private Function GetLoaderServer(ByRef rzILoaderServer As ILoaderServer,
                                     ByRef rzErr As ErrorInfo) As Integer
        Return LoaderServerClient.GetClient(rzILoaderServer,
                                             GetLoaderServerUri,
                                             rzErr)

    End Function

    ''' <summary>
    ''' Maps a WCF exception to a CLU code, adds it to rzErr and returns AddError's result, or
    ''' returns 0 when no code applies. Select Case True takes the first case that matches, and
    ''' EndpointNotFoundException and SecurityNegotiationException derive from
    ''' CommunicationException, so they are tested before it. A matched type whose inner checks
    ''' fail, such as a negotiation error without an InvalidCredentialException inside, returns 0
    ''' rather than dropping to CLU005.
    ''' </summary>
    Private Function ProcessCommonServerCallExceptions(rzServer As Object,
                                                       ByVal rzEx As Exception,
                                                       ByRef rzErr As ErrorInfo) As Integer

        Select Case True

            Case TypeOf rzEx Is EndpointNotFoundException
                Select Case True
                    ' Uppercasing makes the prefix test case-insensitive, so a message such as "No
                    ' DNS entries exist for host srv01." gives CLU003.
                    Case rzEx.Message.ToUpper.StartsWith("NO DNS ENTRIES EXIST")
                        Select Case True
                            ' The type tests look at the object passed in; an object of neither
                            ' client type gets no code, and the method returns 0.
                            Case TypeOf rzServer Is LoaderServerClient,
                                        TypeOf rzServer Is FileDownloadServerClient
                                Return rzErr.AddError(CimeraLoaderUiError.CLU003(
                                                            LoaderServerUrl,
                                                            rzEx))
                        End Select

                    Case Else
                        Select Case True
                            Case TypeOf rzServer Is LoaderServerClient
                                Return rzErr.AddError(CimeraLoaderUiError.CLU004("Cimera Loader Server",
                                                            LoaderServerUrl,
                                                            rzEx))
                            Case TypeOf rzServer Is FileDownloadServerClient
                                Return rzErr.AddError(CimeraLoaderUiError.CLU004("Cimera Loader Server (file download)",
                                                            LoaderServerUrl,
                                                            rzEx))
                        End Select
                End Select

            Case TypeOf rzEx Is SecurityNegotiationException
                If rzEx.InnerException IsNot Nothing AndAlso
                    TypeOf rzEx.InnerException Is System.Security.Authentication.InvalidCredentialException Then
                    Return rzErr.AddError(CimeraLoaderUiError.CLU006(rzEx))
                End If

            Case TypeOf rzEx Is TimeoutException
                Select Case True
                    Case TypeOf rzServer Is LoaderServerClient
                        Return rzErr.AddError(CimeraLoaderUiError.CLU007("Cimera Loader Server", rzEx))
                    Case TypeOf rzServer Is FileDownloadServerClient
                        Return rzErr.AddError(CimeraLoaderUiError.CLU007("Cimera Loader Server (file download)", rzEx))
                End Select

            Case TypeOf rzEx Is CommunicationException
                Select Case True
                    Case TypeOf rzServer Is LoaderServerClient
                        Return rzErr.AddError(CimeraLoaderUiError.CLU005("Cimera Loader Server", rzEx))
                    Case TypeOf rzServer Is FileDownloadServerClient
                        Return rzErr.AddError(CimeraLoaderUiError.CLU005("Cimera Loader Server (file download)", rzEx))
                End Select

        End Select

        'This exception does not need to be specifically handled for this server call
        Return 0

    End Function

    Public Function IsConnected() As Boolean
        Return mblnConnected
    End Function

    Public Function GetLoaderServerUrl() As String
        Return LoaderServerUrl
    End Function

    Private Function GetLoaderServerUri() As String
        Return GetBindingString() & LoaderServerUrl & "/CimeraLoaderServer"
    End Function

    Private Function GetLoaderFileDownloadServerUri() As String
        Return GetBindingString() & LoaderServerUrl & "/CimeraLoaderServerStream"
    End Function

    Private Function GetBindingString() As String
        Return "net.tcp://"
    End Function

    'File transfer event
    Public Sub NotifyFileTransferStart(ByVal rstrMessage As String)
        RaiseEvent FileTransferProgress(rstrMessage, 0)
    End Sub

    Public Sub NotifyFileTransferProgress(ByVal rintProgressPercent As Integer)
        RaiseEvent FileTransferProgress("", rintProgressPercent)
    End Sub

    Public Sub NotifyFileTransferComplete()
        ' Integer.MaxValue lies outside 0 to 100, so a handler can tell completion apart from any
        ' real percentage, 100 included.
        RaiseEvent FileTransferProgress("", Integer.MaxValue)
    End Sub

End Class
