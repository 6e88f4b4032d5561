Imports ZalvaRen.CimeraLoader.UI

Friend Module Globals

    Public WithEvents gzSession As LoaderSession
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
