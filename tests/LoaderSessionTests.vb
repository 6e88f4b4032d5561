Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Authentication
Imports System.ServiceModel.Security
Imports ZalvaRen.CimeraLoader.LoaderServer

''' <summary>
''' Runs the Loader Server stand-in on a free loopback port, serving a temporary folder.
''' </summary>
Public Class LoaderServerFixture
    Implements IDisposable

    ''' <summary>
    ''' Tests LoaderSession against a live host started on a loopback port, which serves a temporary
    ''' folder. xUnit creates one LoaderServerFixture for the whole LoaderSessionTests class and
    ''' disposes it once at the end. Because every test writes into the same RootPath, each test
    ''' uses its own file names. Connected() hands out sessions that are already connected, and the
    ''' last theory calls the private exception mapper through reflection with exceptions built by
    ''' hand.
    ''' </summary>
    Public ReadOnly RootPath As String = Path.Combine(Path.GetTempPath(), "CimeraLoaderTests", Guid.NewGuid().ToString("N"))
    Public ReadOnly Url As String
    Private ReadOnly mzHost As ServiceHost

    Public Sub New()
        Directory.CreateDirectory(RootPath)
        ' Port 0 lets the operating system choose an unused port, which FreePort reads back and
        ' then releases so StartHost can bind it.
        Dim lintPort As Integer = FreePort()
        mzHost = StartHost(RootPath, lintPort)
        Url = "localhost:" & lintPort
    End Sub

    Public Shared Function FreePort() As Integer
        Dim lzListener As New TcpListener(IPAddress.Loopback, 0)
        lzListener.Start()
        ' Assigning to the function name sets its return value, and LocalEndpoint only reports the
        ' assigned port after Start.
        FreePort = CType(lzListener.LocalEndpoint, IPEndPoint).Port
        lzListener.Stop()
    End Function

    Public Function Connected() As LoaderSession
        Dim lzSession As New LoaderSession
        ' Asserting inside the helper makes a failed connect fail the calling test straight away,
        ' so tests can assume a connected session.
        Assert.Equal(0, lzSession.Connect(Url, New ErrorInfo))
        Return lzSession
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Abort ends the host without waiting for open client sessions.
        mzHost.Abort()
    End Sub

End Class

Public Class LoaderSessionTests
    Implements IClassFixture(Of LoaderServerFixture)

    Private ReadOnly mzServer As LoaderServerFixture

    Public Sub New(rzServer As LoaderServerFixture)
        mzServer = rzServer
    End Sub

    <Fact>
    Public Sub ConnectMarksTheSessionConnected()
        Dim lzSession As New LoaderSession
        Dim lzErr As New ErrorInfo

        Assert.Equal(0, lzSession.Connect(mzServer.Url, lzErr))
        Assert.True(lzSession.IsConnected())
        Assert.Empty(lzErr.Errors)
        Assert.Equal(mzServer.Url, lzSession.GetLoaderServerUrl())

        ' Nothing listens here: the failure is returned, not thrown (CLU004 on .NET, CLU001 on Mono).
        Dim lzErrNoServer As New ErrorInfo
        ' A freshly freed port has no listener, so the already connected session must drop to not
        ' connected and record exactly one error whose RC equals the ErrorInfo RC.
        Assert.NotEqual(0, lzSession.Connect("localhost:" & LoaderServerFixture.FreePort(), lzErrNoServer))
        Assert.False(lzSession.IsConnected())
        Assert.Equal(lzErrNoServer.RC, lzErrNoServer.Errors.Single().RC)
    End Sub

    <Fact>
    Public Sub ServerFileInfoGivesRootAndTimeAndMapsServerCodes()
        Dim lstrFile As String = Path.Combine(mzServer.RootPath, "info.txt")
        File.WriteAllText(lstrFile, "info")
        ' The 89 milliseconds check that sub-second precision of the write time survives the round
        ' trip.
        File.SetLastWriteTimeUtc(lstrFile, New Date(2021, 3, 4, 5, 6, 7, 89, DateTimeKind.Utc))
        Dim lzSession As LoaderSession = mzServer.Connected()
        Dim lzErr As New ErrorInfo
        Dim lstrRoot As String = ""
        Dim ldteUpdated As Date

        Assert.Equal(0, lzSession.GetServerFileInfo("info.txt", lstrRoot, ldteUpdated, lzErr))
        Assert.Equal(mzServer.RootPath, lstrRoot)
        Assert.Equal(New Date(2021, 3, 4, 5, 6, 7, 89, DateTimeKind.Utc), ldteUpdated)

        ' All three failing calls share lzErr, so the errors accumulate: index 0 comes from the
        ' missing file (RC 8) and index 1 from the Nothing name (RC 12), while the successful call
        ' added none.
        Assert.Equal(8, lzSession.GetServerFileInfo("missing.txt", lstrRoot, ldteUpdated, lzErr))
        Assert.Equal(12, lzSession.GetServerFileInfo(Nothing, lstrRoot, ldteUpdated, lzErr))
        Assert.Equal({"CLU010E", "CLU011S"}, lzErr.Errors.Select(Function(e) e.MessageID))
        Assert.Equal("Directory: " & mzServer.RootPath, lzErr.Errors(0).Diagnostics)
        Assert.Contains("ArgumentNullException", lzErr.Errors(1).Diagnostics)

        Dim lintPort As Integer = LoaderServerFixture.FreePort()
        ' A second host is rooted at a folder that does not exist, and Using disposes it after the
        ' one call.
        Using lzHost As ServiceHost = StartHost(Path.Combine(mzServer.RootPath, "no-such-root"), lintPort)
            Dim lzOther As New LoaderSession
            ' The connect result is not checked here; only the later call's RC and its appended
            ' error at index 2 are.
            lzOther.Connect("localhost:" & lintPort, New ErrorInfo)
            Assert.Equal(12, lzOther.GetServerFileInfo("info.txt", lstrRoot, ldteUpdated, lzErr))
        End Using
        Assert.Equal("CLU009S", lzErr.Errors(2).MessageID)
        Assert.Equal(12, lzErr.RC)
    End Sub

    <Fact>
    Public Sub DownloadCopiesBytesTimeAndAttributesAndReportsProgress()
        ' VB array bounds give the upper index, so this allocates 300001 bytes, and the seeded
        ' Random fills them the same way on every run.
        Dim lzBytes(300000) As Byte
        Call New Random(7).NextBytes(lzBytes)
        Dim lstrServerFile As String = Path.Combine(mzServer.RootPath, "big.bin")
        File.WriteAllBytes(lstrServerFile, lzBytes)
        File.SetLastWriteTimeUtc(lstrServerFile, New Date(2020, 5, 6, 7, 8, 9, 123, DateTimeKind.Utc))
        File.SetAttributes(lstrServerFile, FileAttributes.ReadOnly)
        Dim lstrLocalFile As String = Path.Combine(mzServer.RootPath, "local-big.bin")
        ' A pre-existing, different local file checks that the download replaces it.
        File.WriteAllText(lstrLocalFile, "an older local copy")
        Dim lzSession As LoaderSession = mzServer.Connected()
        Dim lzProgress As New List(Of Tuple(Of String, Integer))
        AddHandler lzSession.FileTransferProgress, Sub(m, p) lzProgress.Add(Tuple.Create(m, p))
        Dim lzErr As New ErrorInfo

        Assert.Equal(0, lzSession.DownloadFile("big.bin", lstrServerFile, lstrLocalFile, lzErr))

        Assert.Empty(lzErr.Errors)
        Assert.Equal(lzBytes, File.ReadAllBytes(lstrLocalFile))
        Assert.Equal(File.GetLastWriteTimeUtc(lstrServerFile), File.GetLastWriteTimeUtc(lstrLocalFile))
        Assert.True(File.GetAttributes(lstrLocalFile).HasFlag(FileAttributes.ReadOnly))
        ' The progress sequence is expected to open with ("Fetching: big.bin", 0) and close with
        ' ("", Integer.MaxValue).
        Assert.Equal(Tuple.Create("Fetching: big.bin", 0), lzProgress.First())
        Assert.Equal(Tuple.Create("", Integer.MaxValue), lzProgress.Last())
        ' The events between the first and last are treated as percentages, which must end at 100
        ' and never decrease, since sorting them must leave them unchanged.
        Dim lzPercents As List(Of Integer) = lzProgress.Skip(1).Take(lzProgress.Count - 2).Select(Function(t) t.Item2).ToList()
        Assert.Equal(100, lzPercents.Last())
        Assert.Equal(lzPercents.OrderBy(Function(p) p), lzPercents)

        ' The send timeout comes from the test assembly's App.config.
        Dim lzClient As IDownloadFiles = Nothing
        FileDownloadServerClient.GetClient(lzClient, "net.tcp://" & mzServer.Url & "/CimeraLoaderServerStream", False, Nothing, lzErr)
        ' The expected 42 seconds holds only while the test App.config sets it.
        Assert.Equal(TimeSpan.FromSeconds(42), CType(lzClient, FileDownloadServerClient).Endpoint.Binding.SendTimeout)
    End Sub

    <Fact>
    Public Sub DownloadOfAMissingServerFileGivesClu008AndNoLocalFile()
        Dim lstrLocalFile As String = Path.Combine(mzServer.RootPath, "local-missing.bin")
        Dim lzErr As New ErrorInfo

        ' A missing server file gives RC 8 with a single CLU008E, and no local file may be left
        ' behind.
        Assert.Equal(8, mzServer.Connected().DownloadFile("gone.bin", Path.Combine(mzServer.RootPath, "gone.bin"), lstrLocalFile, lzErr))
        Assert.Equal("CLU008E", lzErr.Errors.Single().MessageID)
        Assert.False(File.Exists(lstrLocalFile))
    End Sub

    <Fact>
    Public Sub EachBusyIsMatchedByNotBusyAndTheWaitCursorShowsBetween()
        Dim lzSession As LoaderSession = mzServer.Connected()
        Dim lzEvents As New List(Of String)
        ZalvaRen.CimeraLoader.Client.Globals.gzSession = lzSession
        ' Each handler records the event name and whether Cursor.Current was the wait cursor at
        ' that moment, and concatenating the Boolean produces "True" or "False".
        AddHandler lzSession.Busy, Sub() lzEvents.Add("Busy " & (Cursor.Current Is Cursors.WaitCursor))
        AddHandler lzSession.NotBusy, Sub() lzEvents.Add("NotBusy " & (Cursor.Current Is Cursors.WaitCursor))

        lzSession.GetServerFileInfo("missing.txt", "", Nothing, New ErrorInfo)
        lzSession.Disconnect()
        ' The same call after Disconnect must still raise a matched Busy and NotBusy pair; the ""
        ' and Nothing arguments only fill outputs that are never read.
        lzSession.GetServerFileInfo("missing.txt", "", Nothing, New ErrorInfo)

        Assert.Equal({"Busy True", "NotBusy False", "Busy True", "NotBusy False"}, lzEvents)
    End Sub

    ''' <summary>
    ''' Each row holds the exception, the proxy kind to build and the expected message ID, with
    ''' Nothing meaning the mapper must return 0 and add no error.
    ''' </summary>
    Public Shared Iterator Function CommonExceptionCases() As IEnumerable(Of Object())
        For Each lstrProxy As String In {"LoaderServerClient", "FileDownloadServerClient"}
            Yield {New EndpointNotFoundException("No DNS entries exist for host nohost"), lstrProxy, "CLU003S"}
            Yield {New EndpointNotFoundException("Could not connect"), lstrProxy, "CLU004S"}
            Yield {New TimeoutException(), lstrProxy, "CLU007S"}
            Yield {New CommunicationException(), lstrProxy, "CLU005C"}
        Next
        ' A security negotiation failure maps to CLU006E only when its inner exception is an
        ' InvalidCredentialException.
        Yield {New SecurityNegotiationException("rejected", New InvalidCredentialException()), "LoaderServerClient", "CLU006E"}
        Yield {New SecurityNegotiationException("no inner"), "LoaderServerClient", Nothing}
        Yield {New EndpointNotFoundException("Could not connect"), "Object", Nothing}
        Yield {New IOException(), "LoaderServerClient", Nothing}
    End Function

    <Theory>
    <MemberData(NameOf(CommonExceptionCases))>
    Public Sub CommonServerCallExceptionsMapToTheirCodes(rzEx As Exception, rstrProxy As String, rstrExpectedID As String)
        Dim lzBinding As New NetTcpBinding
        Dim lzAddress As New EndpointAddress("net.tcp://localhost:1/CimeraLoaderServer")
        ' Any proxy name other than the two client types leaves a plain Object, which the "Object"
        ' row uses.
        Dim lzProxy As Object = New Object()
        If rstrProxy = "LoaderServerClient" Then lzProxy = New LoaderServerClient(lzBinding, lzAddress)
        If rstrProxy = "FileDownloadServerClient" Then lzProxy = New FileDownloadServerClient(lzBinding, lzAddress)
        Dim lzSession As New LoaderSession
        Dim lstrUrl As String = "localhost:" & LoaderServerFixture.FreePort()
        Try
            ' Any exception from Connect is swallowed, since the call is only needed for the URL
            ' it records.
            lzSession.Connect(lstrUrl, New ErrorInfo) ' sets the URL the messages name; nothing listens there
        Catch ex As Exception
        End Try
        Dim lzErr As New ErrorInfo

        ' The private instance method is looked up by name and invoked with proxy, exception and
        ' error info, and its Object result is converted to the RC.
        Dim lintRC As Integer = CInt(GetType(LoaderSession).GetMethod("ProcessCommonServerCallExceptions", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .Invoke(lzSession, {lzProxy, rzEx, lzErr}))

        If rstrExpectedID Is Nothing Then
            Assert.Equal(0, lintRC)
            Assert.Empty(lzErr.Errors)
        Else
            Dim lzError As CimeraError = lzErr.Errors.Single()
            Assert.Equal(rstrExpectedID, lzError.MessageID)
            Assert.Equal(lzError.RC, lintRC)
            ' "(file download)" must appear exactly for FileDownloadServerClient rows other than
            ' CLU003S.
            Assert.Equal(rstrProxy = "FileDownloadServerClient" AndAlso rstrExpectedID <> "CLU003S", lzError.MessageText.Contains("(file download)"))
            If rstrExpectedID = "CLU003S" OrElse rstrExpectedID = "CLU004S" Then Assert.Contains(lstrUrl, lzError.MessageText)
        End If
    End Sub

End Class
