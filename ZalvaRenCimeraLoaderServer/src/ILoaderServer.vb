Imports System.ServiceModel

<ServiceContract([Namespace]:="http://zalvaren.com")>
Public Interface ILoaderServer

    <OperationContract()>
    Function Test() As String

    ''' <summary>
    ''' The file name goes in, and the server root path, UTC last-update time and exception text
    ''' come back through ByRef parameters beside the Integer result.
    ''' </summary>
    <OperationContract()>
    Function GetFileInfo(
        ByVal rstrFileName As String,
        ByRef rstrServerRootPath As String,
        ByRef rdteLastUpdatedUtc As Date,
        ByRef rstrExceptionText As String) As Integer

End Interface
