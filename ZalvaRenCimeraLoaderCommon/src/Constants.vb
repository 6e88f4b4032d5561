''' <summary>
''' Holds the loader server's default port 8127, a fixed test reply text, and the service names and
''' descriptions of the server and its file-download counterpart.
''' </summary>
Public Module Constants
    Public Const gintLoaderServerDefaultPort As Integer = 8127
    Public Const gcstrTestReply As String = "TEST"

    Public Const gcstrLoaderServerServiceDesc As String = "Cimera Loader Server"
    Public Const gcstrLoaderServerServiceName As String = "CimeraLoaderServer"
    Public Const gcstrLoaderFileDownloadServerServiceDesc As String = "Cimera Loader Server (file download)"
    Public Const gcstrLoaderFileDownloadServerServiceName As String = "CimeraLoaderServerStream"

End Module
