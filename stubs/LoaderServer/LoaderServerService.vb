' Stand-in for the Cimera Loader Server, which is not part of this code: it serves the files of
' one root folder through both of the client's contracts.
<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Multiple)>
Public Class LoaderServerService
    Implements ILoaderServer, IDownloadFiles

    Private ReadOnly mstrRootPath As String

    Public Sub New(rstrRootPath As String)
        mstrRootPath = rstrRootPath
    End Sub

    Public Function Test() As String Implements ILoaderServer.Test
        Return gcstrTestReply
    End Function

    ''' <summary>
    ''' 0 with the root folder and the file's last write time (UTC); 8 when the root folder does
    ''' not exist, 9 when the file does not, 10 with the exception's text when anything throws.
    ''' </summary>
    Public Function GetFileInfo(rstrFileName As String, ByRef rstrServerRootPath As String, ByRef rdteLastUpdatedUtc As Date, ByRef rstrExceptionText As String) As Integer Implements ILoaderServer.GetFileInfo
        Try
            rstrServerRootPath = mstrRootPath
            If Not Directory.Exists(mstrRootPath) Then Return 8
            Dim lstrFilePath As String = Path.Combine(mstrRootPath, rstrFileName)
            If Not File.Exists(lstrFilePath) Then Return 9
            rdteLastUpdatedUtc = File.GetLastWriteTimeUtc(lstrFilePath)
            Return 0
        Catch ex As Exception
            rstrExceptionText = ex.ToString()
            Return 10
        End Try
    End Function

    Public Function DownloadFile(rzRequest As DownloadRequest) As RemoteFile Implements IDownloadFiles.DownloadFile
        Dim lzFile As New FileInfo(rzRequest.FilePath)
        If Not lzFile.Exists Then
            Throw New FaultException(Of FileNotFoundException)(New FileNotFoundException("File not found", lzFile.FullName), "File not found: " & lzFile.FullName)
        End If
        Return New RemoteFile(lzFile, lzFile.OpenRead())
    End Function

End Class
