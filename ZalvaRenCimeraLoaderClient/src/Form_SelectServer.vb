' Lets the user pick or type a Loader Server address in a combo filled from the saved list.
' DisplayModal creates, shows and disposes the form, and writes the text back to the caller only
' on OK. The Go button stays disabled while the text is blank.
Imports System.Collections.Specialized

Public Class Form_SelectServer

#Region "Display Modal"
    Public Shared Function DisplayModal(ByRef rstrSelectedUrl As String) As System.Windows.Forms.DialogResult
        Dim lzForm As New Form_SelectServer()
        lzForm.Initialise(rstrSelectedUrl)
        DisplayModal = lzForm.ShowDialog()
        If DisplayModal = System.Windows.Forms.DialogResult.OK Then
            ' The combo text is returned untrimmed; only the incoming value is trimmed.
            rstrSelectedUrl = lzForm.cboServer.Text
        End If
        lzForm.Dispose()
    End Function

    Private Sub Initialise(ByVal rstrSelectedUrl As String)
        Me.cmdGo.Enabled = False
        Me.cboServer.Items.Clear()
        For Each strUrl As String In My.Settings.LoaderServerUris
            Me.cboServer.Items.Add(strUrl)
        Next
        ' Setting Text raises TextChanged, which re-enables Go for a non-blank value, overriding
        ' the disable above.
        Me.cboServer.Text = rstrSelectedUrl.Trim()
    End Sub
#End Region

#Region "Cbo Server"
    Private Sub cboServer_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cboServer.MouseUp
        If e.Button() = System.Windows.Forms.MouseButtons.Right Then
            ' A right-click opens the clear-list menu at the click point, relative to the combo.
            mnuComboButton.Show(CType(sender, System.Windows.Forms.Control), e.Location)
        End If
    End Sub

    Private Sub cboServer_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboServer.TextChanged
        Me.cmdGo.Enabled = (Me.cboServer.Text.Trim() <> "")
    End Sub


#End Region

#Region "Cmd Go"
    Private Sub cmdGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGo.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
#End Region

#Region "Mnu Clear List"
    Private Sub mnuClearList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClearList.Click
        ' The saved list is emptied, but the address currently typed in the combo is kept.
        My.Settings.LoaderServerUris = New StringCollection()
        My.Settings.Save()
        Me.cboServer.Items.Clear()
    End Sub
#End Region
End Class
