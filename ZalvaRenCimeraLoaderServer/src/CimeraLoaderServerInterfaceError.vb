Imports ZalvaRen.CimeraLoader.Common

''' <summary>
''' Factory for the loader-interface errors: each shared function wraps the exception's full
''' ToString text in a new CimeraError with a fixed code, message, priority and severity.
''' </summary>
Public Class CimeraLoaderServerInterfaceError
    Inherits CimeraError

    ''' <summary>
    ''' This is the only one of the three raised at cpNow priority; CLI002 and CLI003 use cpSoon.
    ''' </summary>
    Public Shared Function CLI001(ByVal rzEx As Exception) As CimeraError
        Return New CimeraError("CLI001C", "Unhandled exception occurred", "Exception: " & rzEx.ToString, CimeraError.PriorityEnum.cpNow, CimeraError.ErrorSeverityEnum.csError)
    End Function

    Public Shared Function CLI002(ByVal rzEx As Exception) As CimeraError
        Return New CimeraError("CLI002S", "Connection to the Loader Server failed", "Exception: " & rzEx.ToString, CimeraError.PriorityEnum.cpSoon, CimeraError.ErrorSeverityEnum.csError)
    End Function

    Public Shared Function CLI003(ByVal rzEx As Exception) As CimeraError
        Return New CimeraError("CLI003S", "Connection to the File Download Server failed", "Exception: " & rzEx.ToString, CimeraError.PriorityEnum.cpSoon, CimeraError.ErrorSeverityEnum.csError)
    End Function

End Class
