Imports ZalvaRen.CimeraLoader.UI

Friend Module Globals

    Public WithEvents gzSession As LoaderSession

#Region "Main"
    ''' <summary>
    ''' Asks for a Loader Server until one connects, then fetches each file named on the command
    ''' line into the current folder when it is missing there or its time differs from the
    ''' server's.
    ''' </summary>
    Public Sub Main(ByVal rstrFileNames() As String)
        gzSession = New LoaderSession
        Dim lzErr As Common.ErrorInfo
        Dim lstrUrl As String = ""
        If My.Settings.LoaderServerUris.Count > 0 Then lstrUrl = My.Settings.LoaderServerUris(0)

        Do
            If Form_SelectServer.DisplayModal(lstrUrl) <> DialogResult.OK Then Return
            lstrUrl = lstrUrl.Trim()
            lzErr = New Common.ErrorInfo
            gzSession.Connect(lstrUrl, lzErr)
            If gzSession.IsConnected() Then Exit Do
            Form_ErrorDisplay.Display(lzErr)
        Loop

        ' The new value is assigned before Save: a collection changed in place is not saved
        ' while it is still the default.
        Dim lzUris As New Specialized.StringCollection
        lzUris.Add(lstrUrl)
        For Each lstrUri As String In My.Settings.LoaderServerUris
            If lstrUri <> lstrUrl Then lzUris.Add(lstrUri)
        Next
        My.Settings.LoaderServerUris = lzUris
        My.Settings.Save()

        For Each lstrFileName As String In rstrFileNames
            Dim lstrServerRootPath As String = ""
            Dim ldteLastUpdatedUtc As Date
            If gzSession.GetServerFileInfo(lstrFileName, lstrServerRootPath, ldteLastUpdatedUtc, lzErr) = 0 Then
                Dim lstrLocalPath As String = IO.Path.GetFullPath(lstrFileName)
                ' File systems keep times to different precisions (Mono sets them to the
                ' microsecond), so times less than a millisecond apart count as the same.
                If Not IO.File.Exists(lstrLocalPath) OrElse
                    Math.Abs((IO.File.GetLastWriteTimeUtc(lstrLocalPath) - ldteLastUpdatedUtc).Ticks) >= TimeSpan.TicksPerMillisecond Then
                    gzSession.DownloadFile(lstrFileName, IO.Path.Combine(lstrServerRootPath, lstrFileName), lstrLocalPath, lzErr)
                End If
            End If
        Next

        Form_ErrorDisplay.Display(lzErr)
    End Sub
#End Region

#Region "Set Cursor Busy And Not Busy"
    Private mzForm_Progress As Form_Progress
    Private mzPreviousCursor As System.Windows.Forms.Cursor

    ''' <summary>
    ''' Only one previous cursor is held, so Busy and NotBusy are expected to alternate.
    ''' </summary>
    Public Sub SetCursorBusy() Handles gzSession.Busy
        mzPreviousCursor = System.Windows.Forms.Cursor.Current
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
    End Sub

    Public Sub SetCursorNotBusy() Handles gzSession.NotBusy
        System.Windows.Forms.Cursor.Current = mzPreviousCursor
    End Sub
#End Region

#Region "Catch File Transfer Progress"
    Private Sub gzSession_FileTransferProgress(ByVal rstrMessage As String, ByVal rintProgressPercent As Integer) Handles gzSession.FileTransferProgress
        ' Integer.MaxValue ends the display: the window is closed, disposed and cleared so the
        ' next transfer builds a new one.
        If rintProgressPercent = Integer.MaxValue Then
            If Not mzForm_Progress Is Nothing Then
                mzForm_Progress.Close()
                mzForm_Progress.Dispose()
                mzForm_Progress = Nothing
            End If
        Else
            If mzForm_Progress Is Nothing Then
                mzForm_Progress = New Form_Progress
                ' The message is set only when the window is created; later messages are ignored.
                mzForm_Progress.InitialiseForFileCopying(rstrMessage)
            End If
            mzForm_Progress.DisplayProgress(rintProgressPercent)
        End If

        System.Windows.Forms.Application.DoEvents()
    End Sub
#End Region

End Module
