Imports ZalvaRen.CimeraLoader.Common

Namespace ClientResources

    ''' <summary>
    ''' Builds the CimeraError for each CLC code, raised by the client's own windows.
    ''' </summary>
    Public Class CimeraLoaderClientError

        Public Shared Function CLC001(rzEx As System.Exception) As ZalvaRen.CimeraLoader.Common.CimeraError
            Return New CimeraError(
                "CLC001C",
                "Unhandled exception occurred",
                "Exception: " + rzEx.ToString(),
                CimeraError.SeverityLevel.Critical,
                0)
        End Function

    End Class

End Namespace
