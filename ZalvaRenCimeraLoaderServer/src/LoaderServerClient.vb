Option Strict Off
Option Explicit On

Imports System
Imports System.Configuration
Imports System.IO
Imports System.Net
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Dispatcher
Imports ZalvaRen.CimeraLoader.Common


''' <summary>
''' Client proxy for ILoaderServer that forwards each interface call unchanged through the base
''' channel.
''' </summary>
Public Class LoaderServerClient
    Inherits System.ServiceModel.ClientBase(Of ZalvaRen.CimeraLoader.Server.ILoaderServer)
    Implements ZalvaRen.CimeraLoader.Server.ILoaderServer

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(ByVal configurationName As String)
        MyBase.New(configurationName)
    End Sub

    ''' <summary>
    ''' GetClient uses this constructor to supply a binding and address built in code instead of a
    ''' configuration entry.
    ''' </summary>
    Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal address As System.ServiceModel.EndpointAddress)
        MyBase.New(binding, address)
    End Sub

    Public Function Test() As String Implements ZalvaRen.CimeraLoader.Server.ILoaderServer.Test
        Return MyBase.Channel.Test
    End Function

    Public Function GetFileInfo(ByVal rstrFileName As String, ByRef rstrServerRootPath As String, ByRef rdteLastUpdatedUtc As Date, ByRef rstrExceptionText As String) As Integer Implements ZalvaRen.CimeraLoader.Server.ILoaderServer.GetFileInfo
        Return MyBase.Channel.GetFileInfo(rstrFileName, rstrServerRootPath, rdteLastUpdatedUtc, rstrExceptionText)
    End Function

    ''' <summary>
    ''' Builds a NetTcpBinding client for the given URI and hands it back through rzILoaderServer;
    ''' returns 0 on success, otherwise whatever rzErr.AddError returns after recording a CLI002
    ''' error.
    ''' </summary>
    Public Shared Function GetClient(ByRef rzILoaderServer As ZalvaRen.CimeraLoader.Server.ILoaderServer, ByVal rstrServerUri As String, ByRef rzErr As ErrorInfo) As Integer

        Try

            Dim binding As NetTcpBinding
            binding = New NetTcpBinding

            Dim strQueryServer_TimeoutSeconds As String
            ' A missing key compares equal to "", which leaves the binding's default send timeout;
            ' for example, "30" gives a 30-second SendTimeout.
            strQueryServer_TimeoutSeconds = ConfigurationManager.AppSettings("QueryServer_TimeoutSeconds")

            'if the timeout seconds is configured in the app.config file then set it
            If strQueryServer_TimeoutSeconds <> "" And IsNumeric(strQueryServer_TimeoutSeconds) Then
                binding.SendTimeout = TimeSpan.FromSeconds(CType(strQueryServer_TimeoutSeconds, Integer))
            End If

            'https://msdn.microsoft.com/en-us/library/ms789011(v=vs.110).aspx
            binding.MaxReceivedMessageSize = Int32.MaxValue
            ' The buffer size and pool size are tied to the received-message limit, so all three
            ' become Int32.MaxValue.
            binding.MaxBufferSize = binding.MaxReceivedMessageSize
            binding.MaxBufferPoolSize = binding.MaxBufferSize

            ' An invalid URI throws here and is reported by the catch block as CLI002.
            Dim endpoint As New System.ServiceModel.EndpointAddress(rstrServerUri)
            rzILoaderServer = New LoaderServerClient(binding, endpoint)

            binding.Security.Mode = SecurityMode.None
            Return (0)

        Catch ex As Exception
            ' Any exception, whatever its cause, is reported as CLI002, the connection-failure
            ' error.
            Return rzErr.AddError(CimeraLoaderServerInterfaceError.CLI002(ex))
        End Try

    End Function

End Class
