Imports System.ServiceModel
Imports System.IO

<ServiceContract([Namespace]:="http://zalvaren.com")>
Public Interface IDownloadFiles
    ''' <summary>
    ''' Sends back a RemoteFile, and declares FileNotFoundException as a possible fault.
    ''' </summary>
    <OperationContract()>
    <FaultContract(GetType(FileNotFoundException))>
    Function DownloadFile(ByVal rzRequest As DownloadRequest) As RemoteFile
End Interface
