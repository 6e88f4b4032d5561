Imports Infragistics.Win.Misc
Imports ZalvaRen.CimeraLoader.Client

''' <summary>
''' These tests drive the client's real forms against one LoaderServerFixture per class. Modal
''' dialogs are scripted with WhenShown before the call that blocks on them.
''' </summary>
Public Class ClientTests
    Implements IClassFixture(Of LoaderServerFixture)

    Private ReadOnly mzServer As LoaderServerFixture
    ''' <summary>
    ''' Holds the first exception raised by a dialog action. The timer sets it on the UI thread, and
    ''' ThrowIfFailed reads it after the modal call returns.
    ''' </summary>
    Private mzFailure As Exception

    Public Sub New(rzServer As LoaderServerFixture)
        mzServer = rzServer
    End Sub

    ''' <summary>
    ''' The Guid gives each run its own folder, so settings saved by an earlier run never leak into
    ''' this one.
    ''' </summary>
    Shared Sub New()
        ' Before the first use of the settings, so the tests never touch a user's own.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(Path.GetTempPath(), "CimeraLoaderTests", Guid.NewGuid().ToString("N")))
    End Sub

    ''' <summary>
    ''' Runs the actions in turn, each on the next dialog of type T that a modal loop shows. A
    ''' failure closes the dialog and is thrown again by ThrowIfFailed.
    ''' </summary>
    Private Sub WhenShown(Of T As Form)(ParamArray rzActions() As Action(Of T))
        ' This timer fires on the UI thread every 50 ms. Because a modal loop keeps pumping
        ' messages, Tick still runs while DisplayModal or Display is blocking, which is why it
        ' must be started before that call.
        Dim lzTimer As New Timer With {.Interval = 50}
        Dim lintNext As Integer = 0
        Dim lzLast As T = Nothing
        AddHandler lzTimer.Tick,
            Sub()
                Dim lzForm As T = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                ' A form that is not yet visible, or the instance already handled, is skipped.
                ' Each action therefore runs once per new dialog instance: with two actions, the
                ' second waits for the dialog to be shown again.
                If lzForm Is Nothing OrElse Not lzForm.Visible OrElse lzForm Is lzLast Then Return
                lzLast = lzForm
                lintNext += 1
                ' The counter moves on before the action runs, so a throwing action is never
                ' retried. The timer stops once the last action has been dispatched.
                If lintNext = rzActions.Length Then lzTimer.Stop()
                Try
                    rzActions(lintNext - 1)(lzForm)
                Catch ex As Exception
                    ' Closing the dialog ends its modal loop, so a failed assertion cannot leave
                    ' the test hanging.
                    mzFailure = ex
                    lzForm.Close()
                End Try
            End Sub
        lzTimer.Start()
    End Sub

    Private Sub ThrowIfFailed()
        If mzFailure IsNot Nothing Then Throw New Exception("Failed inside the dialog", mzFailure)
    End Sub

    <Fact>
    Public Sub SelectServerListsHistoryKeepsGoOffWhileBlankAndReturnsTheText()
        ' The history fills the combo, and its first entry becomes the initial text.
        Client.My.MySettings.Default.LoaderServerUris = New StringCollection From {"hostA:1", "hostB:2"}
        ' The padding is kept on purpose: the text comes back exactly as typed, so " hostC:3" is
        ' not trimmed.
        Dim lstrUrl As String = " hostA:1 "
        WhenShown(Of Form_SelectServer)(
            Sub(f)
                Assert.Equal({"hostA:1", "hostB:2"}, f.cboServer.Items.Cast(Of String)())
                Assert.Equal("hostA:1", f.cboServer.Text)
                f.cboServer.Text = "   "
                Assert.False(f.cmdGo.Enabled)
                f.cboServer.Text = " hostC:3"
                Assert.True(f.cmdGo.Enabled)
                f.cmdGo.PerformClick()
            End Sub)

        ' DisplayModal blocks here while the timer action scripts the dialog.
        Assert.Equal(DialogResult.OK, Form_SelectServer.DisplayModal(lstrUrl))
        ThrowIfFailed()
        Assert.Equal(" hostC:3", lstrUrl)
    End Sub

    <Fact>
    Public Sub SelectServerClearHistoryEmptiesTheSavedHistory()
        Client.My.MySettings.Default.LoaderServerUris = New StringCollection From {"hostA:1"}
        ' The history is saved first so that Reload later reads the persisted store, proving that
        ' Clear saved its empty list.
        Client.My.MySettings.Default.Save()
        Dim lstrUrl As String = ""
        WhenShown(Of Form_SelectServer)(
            Sub(f)
                Assert.False(f.cmdGo.Enabled)
                f.mnuClearList.PerformClick()
                Assert.Empty(f.cboServer.Items)
                ' Closing without Go gives Cancel and leaves lstrUrl untouched.
                f.Close()
            End Sub)

        Assert.Equal(DialogResult.Cancel, Form_SelectServer.DisplayModal(lstrUrl))
        ThrowIfFailed()
        Assert.Equal("", lstrUrl)
        Client.My.MySettings.Default.Reload()
        Assert.Empty(Client.My.MySettings.Default.LoaderServerUris)
    End Sub

    <Fact>
    Public Sub ErrorDisplayListsErrorsWithIconsShowsDetailAndCopiesToFile()
        Dim lzErr As New ErrorInfo
        lzErr.AddError(New CimeraError("TST001E", "First error", "diag one", 8, 1))
        lzErr.AddError(New CimeraError("TST002W", "Second warning", "diag two", 6, 2))
        lzErr.AddError(New CimeraError("TST003I", "Third note", "", 1, 3))
        ' The files already present are recorded so the copy made by cmdCopyToFile is found as the
        ' single new file.
        Dim lstrFolder As String = Path.Combine(Path.GetTempPath(), "TempErrors")
        Directory.CreateDirectory(lstrFolder)
        Dim lzFilesBefore As String() = Directory.GetFiles(lstrFolder)
        WhenShown(Of Form_ErrorDisplay)(
            Sub(f)
                ' Sorting by Top compares the visual order, not the order of the Controls
                ' collection.
                Dim lzLabels As List(Of UltraLabel) = f.pnlMessages.Controls.Cast(Of UltraLabel)().OrderBy(Function(l) l.Top).ToList()
                Assert.Equal({"First error", "Second warning", "Third note"}, lzLabels.Select(Function(l) l.Text))
                Assert.Equal({Client.My.Resources._Error.Size, Client.My.Resources.Warning.Size, Client.My.Resources.Information.Size},
                             lzLabels.Select(Function(l) l.Appearance.Image.Size))
                Assert.Equal("TST001E", f.txtMsgId.Text)

                Dim lintCollapsed As Integer = f.ClientSize.Height
                f.cmdShowFull.PerformClick()
                Assert.True(f.ClientSize.Height > lintCollapsed)
                Assert.True(f.lblMsgHelp.Visible)
                ' OnClick is protected, so it is called through reflection to select the second
                ' label as a user click would.
                GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(lzLabels(1), {EventArgs.Empty})
                ' RC 6 and reason 2 are the constructor arguments of the second error, and the
                ' issuer reads as ClassName::MethodName.
                Assert.Equal({"TST002W", "Second warning", "6", "2", lzErr.Errors(1).ClassName & "::" & lzErr.Errors(1).MethodName},
                             {f.txtMsgId.Text, f.txtMsgText.Text, f.txtRC.Text, f.txtReason.Text, f.txtIssuer.Text})
                Assert.StartsWith("diag two", f.txtErrorDiag.Text)
                Assert.Equal(Color.FromKnownColor(KnownColor.Highlight), lzLabels(1).BackColor)
                Dim lintExpanded As Integer = f.ClientSize.Height
                f.cmdShowFull.PerformClick()
                Assert.True(f.ClientSize.Height < lintExpanded)
                Assert.Equal("&More >>", f.cmdShowFull.Text)

                f.cmdCopyToFile.PerformClick()
                f.CancelButton.PerformClick()
            End Sub)

        Form_ErrorDisplay.Display(lzErr)
        ThrowIfFailed()
        Dim lstrCopy As String = File.ReadAllText(Directory.GetFiles(lstrFolder).Except(lzFilesBefore).Single())
        For Each lzError As CimeraError In lzErr.Errors
            Assert.Contains("Message ID    " & vbTab & lzError.MessageID, lstrCopy)
            Assert.Contains("Message Text  " & vbTab & lzError.MessageText, lstrCopy)
        Next
    End Sub

    ''' <summary>
    ''' DisplayProgress is given 150 and the bar shows 100, the top of its 0 to 100 range.
    ''' </summary>
    <Fact>
    Public Sub ProgressWindowCapsTheValueAt100()
        Using lzForm As New Form_Progress
            lzForm.DisplayProgress(150)
            Assert.Equal(100, lzForm.ProgressBar1.Value)
        End Using
    End Sub

    <Fact>
    Public Sub SessionProgressEventsOpenUpdateAndCloseTheProgressWindow()
        Dim lzSession As New LoaderSession
        Globals.gzSession = lzSession

        ' The progress window is found through OpenForms, since the session does not hand it out.
        lzSession.NotifyFileTransferStart("Fetching: a.bin")
        Dim lzForm As Form_Progress = Application.OpenForms.OfType(Of Form_Progress)().Single()
        Assert.True(lzForm.Visible)
        Assert.Equal("Fetching: a.bin", lzForm.lblMessage.Text)
        lzSession.NotifyFileTransferProgress(40)
        Assert.Equal(40, lzForm.ProgressBar1.Value)
        ' Later progress updates reuse the same window rather than opening another.
        Assert.Same(lzForm, Application.OpenForms.OfType(Of Form_Progress)().Single())
        lzSession.NotifyFileTransferComplete()

        Assert.True(lzForm.IsDisposed)
        Assert.Empty(Application.OpenForms.OfType(Of Form_Progress)())
    End Sub

    <Fact>
    Public Sub MainAsksAgainAfterAFailedConnectThenFetchesWhatIsMissingOrStale()
        ' The 678 ms show that the downloaded file gets the server's write time to the
        ' millisecond.
        Dim ldteServerTime As New Date(2022, 1, 2, 3, 4, 5, 678, DateTimeKind.Utc)
        For Each lstrName As String In {"main-a.txt", "main-b.txt"}
            File.WriteAllText(Path.Combine(mzServer.RootPath, lstrName), "server " & lstrName)
            File.SetLastWriteTimeUtc(Path.Combine(mzServer.RootPath, lstrName), ldteServerTime)
        Next
        Dim lstrLocal As String = Path.Combine(mzServer.RootPath, "main-local")
        Directory.CreateDirectory(lstrLocal)
        ' main-a keeps the write time from now, which differs from the server's, so it is stale.
        ' main-b gets the server's time, so it is current. main-missing exists on neither side.
        File.WriteAllText(Path.Combine(lstrLocal, "main-a.txt"), "stale")
        File.WriteAllText(Path.Combine(lstrLocal, "main-b.txt"), "current")
        File.SetLastWriteTimeUtc(Path.Combine(lstrLocal, "main-b.txt"), ldteServerTime)
        ' "old:1" comes first, so the dialog opens with it. After the successful connect, the URL
        ' that was used moves to the front, as the last assertion checks.
        Client.My.MySettings.Default.LoaderServerUris = New StringCollection From {"old:1", mzServer.Url}
        WhenShown(Of Form_SelectServer)(
            Sub(f)
                Assert.Equal("old:1", f.cboServer.Text)
                ' FreePort gives a port with no listener, so the connect fails, an error dialog
                ' shows, and the server dialog opens again.
                f.cboServer.Text = "localhost:" & LoaderServerFixture.FreePort()
                f.cmdGo.PerformClick()
            End Sub,
            Sub(f)
                f.cboServer.Text = " " & mzServer.Url & " "
                f.cmdGo.PerformClick()
            End Sub)
        WhenShown(Of Form_ErrorDisplay)(
            Sub(f)
                ' Either code may appear, depending on how the refused connection surfaces.
                Assert.Contains(f.txtMsgId.Text, {"CLU001C", "CLU004S"})
                f.CancelButton.PerformClick()
            End Sub,
            Sub(f)
                ' Only the file missing on the server is reported.
                Assert.Equal("CLU010E", f.txtMsgId.Text)
                Assert.Single(f.pnlMessages.Controls.Cast(Of Control)())
                f.CancelButton.PerformClick()
            End Sub)
        Dim lstrOldFolder As String = Environment.CurrentDirectory
        ' Main is passed bare file names, so the current directory is switched to the local folder
        ' and restored in Finally.
        Environment.CurrentDirectory = lstrLocal
        Try
            Globals.Main({"main-a.txt", "main-b.txt", "main-missing.txt"})
        Finally
            Environment.CurrentDirectory = lstrOldFolder
        End Try

        ThrowIfFailed()
        ' The stale file is replaced and given the server's time, while the current one keeps its
        ' local content.
        Assert.Equal("server main-a.txt", File.ReadAllText(Path.Combine(lstrLocal, "main-a.txt")))
        Assert.Equal(ldteServerTime, File.GetLastWriteTimeUtc(Path.Combine(lstrLocal, "main-a.txt")))
        Assert.Equal("current", File.ReadAllText(Path.Combine(lstrLocal, "main-b.txt")))
        Client.My.MySettings.Default.Reload()
        ' The URL was typed with spaces, yet it is saved without them, since it matches
        ' mzServer.Url.
        Assert.Equal({mzServer.Url, "old:1"}, Client.My.MySettings.Default.LoaderServerUris.Cast(Of String)())
    End Sub

End Class
