Imports System.Configuration
Imports System.ServiceModel
Imports ZalvaRen.CimeraLoader.Common

''' <summary>
''' A typed WCF client for the IDownloadFiles contract whose calls go straight to its channel.
''' GetClient builds it with a binding made in code, so no endpoint configuration is read.
''' </summary>
Public Class FileDownloadServerClient
    Inherits System.ServiceModel.ClientBase(Of ZalvaRen.CimeraLoader.Server.IDownloadFiles)
    Implements ZalvaRen.CimeraLoader.Server.IDownloadFiles

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal configurationName As String)
        MyBase.New(configurationName)
    End Sub

    Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal address As System.ServiceModel.EndpointAddress)
        MyBase.New(binding, address)
    End Sub

    ''' <summary>
    ''' GetClient sets StreamedResponse on the binding, so the returned file's content comes back as
    ''' a stream rather than buffered in one message.
    ''' </summary>
    Function DownloadFile(rzDownloadRequest As DownloadRequest) As RemoteFile Implements IDownloadFiles.DownloadFile
        Return Channel.DownloadFile(rzDownloadRequest)
    End Function

    ''' <summary>
    ''' Gives the new client back through rzFileDownloadServer and returns 0. On any exception it
    ''' adds CLI003 to rzErr and returns what AddError gives, which is that error's RC. Building the
    ''' client opens no connection, so a bad or unreachable address only fails on the first call.
    ''' </summary>
    Public Shared Function GetClient(ByRef rzFileDownloadServer As ZalvaRen.CimeraLoader.Server.IDownloadFiles, ByVal rstrServerUri As String, rblnUseWindowsAuthentication As Boolean, rzWindowsCredentials As System.Net.NetworkCredential, ByRef rzErr As ErrorInfo) As Integer

        Try

            Dim binding As NetTcpBinding
            binding = New NetTcpBinding

            ''configure the binding without web.config file
            binding.SendTimeout = TimeSpan.FromMinutes(5)

            Dim strFileDownloadServer_TimeoutSeconds As String
            strFileDownloadServer_TimeoutSeconds = ConfigurationManager.AppSettings("FileDownloadServer_TimeoutSeconds")

            ''if the timeout seconds is configured in the app.config file then set it
            If strFileDownloadServer_TimeoutSeconds <> "" And IsNumeric(strFileDownloadServer_TimeoutSeconds) Then
                binding.SendTimeout = TimeSpan.FromSeconds(CType(strFileDownloadServer_TimeoutSeconds, Integer))
            End If

            ' Only the response is streamed. The size and string quotas are raised to
            ' Int32.MaxValue so large files are not cut off by the default limits.
            binding.TransferMode = TransferMode.StreamedResponse
            binding.MaxReceivedMessageSize = Int32.MaxValue
            binding.ReaderQuotas.MaxStringContentLength = Int32.MaxValue

            Dim endpoint As New System.ServiceModel.EndpointAddress(rstrServerUri)

            rzFileDownloadServer = New FileDownloadServerClient(binding, endpoint)

            'http://stackoverflow.com/questions/554540/connecting-to-wcf-webservice-from-asp-net-mvc-with-var
            'Pass credentials
            If rblnUseWindowsAuthentication Then
                ' The cast is needed because the ByRef parameter is typed as the interface. The
                ' binding keeps NetTcpBinding's default security in this branch.
                CType(rzFileDownloadServer, FileDownloadServerClient).ClientCredentials.Windows.ClientCredential = rzWindowsCredentials
            Else
                ' Security is switched off here, which matches the LoaderServer host's binding;
                ' both ends must agree on the mode.
                binding.Security.Mode = SecurityMode.None
            End If

            GetClient = 0

        Catch ex As Exception
            GetClient = rzErr.AddError(CimeraLoaderServerInterfaceError.CLI003(ex))
        End Try

    End Function

End Class
