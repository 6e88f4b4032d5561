' Stand-in for the Cimera Loader Server, which is not part of this code.
' Usage: LoaderServer.exe ROOT_FOLDER [PORT]
Public Module Program

    Sub Main(ByVal rstrArgs() As String)
        If rstrArgs.Length < 1 Then
            Console.Error.WriteLine("Usage: LoaderServer.exe ROOT_FOLDER [PORT]")
            Environment.Exit(2)
        End If
        Dim lintPort As Integer = If(rstrArgs.Length > 1, CInt(rstrArgs(1)), gintLoaderServerDefaultPort)

        Using lzHost As ServiceHost = StartHost(Path.GetFullPath(rstrArgs(0)), lintPort)
            Console.WriteLine("Serving " & Path.GetFullPath(rstrArgs(0)) & " at localhost:" & lintPort & "; press Enter to stop")
            ' Without a console to read (input at its end), it runs until it is stopped.
            If Console.ReadLine() Is Nothing Then Threading.Thread.Sleep(Threading.Timeout.Infinite)
        End Using
    End Sub

    ''' <summary>
    ''' One host for both contracts, listening on localhost: both endpoints share one listen
    ''' address, and each call goes to the endpoint its address names.
    ''' </summary>
    Public Function StartHost(rstrRootPath As String, rintPort As Integer) As ServiceHost
        Dim lzBinding As New NetTcpBinding(SecurityMode.None)
        lzBinding.MaxReceivedMessageSize = Integer.MaxValue
        lzBinding.ReaderQuotas = Xml.XmlDictionaryReaderQuotas.Max

        ' Mono listens on every address for the name localhost, so the loopback address is named.
        Dim lzListenUri As New Uri("net.tcp://" & Net.IPAddress.Loopback.ToString() & ":" & rintPort & "/")
        Dim lzBaseUri As New Uri("net.tcp://localhost:" & rintPort & "/")
        Dim lzHost As New ServiceHost(New LoaderServerService(rstrRootPath))
        lzHost.AddServiceEndpoint(GetType(ILoaderServer), lzBinding, New Uri(lzBaseUri, gcstrLoaderServerServiceName)).ListenUri = lzListenUri
        lzHost.AddServiceEndpoint(GetType(IDownloadFiles), lzBinding, New Uri(lzBaseUri, gcstrLoaderFileDownloadServerServiceName)).ListenUri = lzListenUri
        ' One session at a time: Mono's listener can lose a connection accepted while the previous
        ' session is still closing, and the client waits for it forever.
        lzHost.Description.Behaviors.Add(New Description.ServiceThrottlingBehavior With {.MaxConcurrentSessions = 1})
        lzHost.Open()
        Return lzHost
    End Function

End Module
