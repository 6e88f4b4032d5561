<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_SelectServer
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_SelectServer))
        Me.cboServer = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        Me.cmdGo = New Infragistics.Win.Misc.UltraButton()
        Me.mnuComboButton = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuClearList = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.cboServer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.mnuComboButton.SuspendLayout()
        Me.SuspendLayout()
        '
        'cboServer
        '
        Me.cboServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboServer.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.SuggestAppend
        Me.cboServer.AutoSuggestFilterMode = Infragistics.Win.AutoSuggestFilterMode.Contains
        Me.cboServer.Location = New System.Drawing.Point(9, 11)
        Me.cboServer.Name = "cboServer"
        Me.cboServer.Size = New System.Drawing.Size(284, 24)
        Me.cboServer.TabIndex = 0
        Me.cboServer.Text = "cboServer"
        '
        'cmdGo
        '
        Me.cmdGo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdGo.Location = New System.Drawing.Point(302, 11)
        Me.cmdGo.Name = "cmdGo"
        Me.cmdGo.Size = New System.Drawing.Size(50, 24)
        Me.cmdGo.TabIndex = 1
        Me.cmdGo.Text = "Go"
        '
        'mnuComboButton
        '
        Me.mnuComboButton.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuClearList})
        Me.mnuComboButton.Name = "mnuComboButton"
        Me.mnuComboButton.Size = New System.Drawing.Size(143, 26)
        '
        'mnuClearList
        '
        Me.mnuClearList.Name = "mnuClearList"
        Me.mnuClearList.Size = New System.Drawing.Size(142, 22)
        Me.mnuClearList.Text = "Clear History"
        '
        'Form_SelectServer
        '
        Me.AcceptButton = Me.cmdGo
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(360, 44)
        Me.Controls.Add(Me.cmdGo)
        Me.Controls.Add(Me.cboServer)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_SelectServer"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Select Cimera Server"
        Me.TopMost = True
        CType(Me.cboServer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.mnuComboButton.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cboServer As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents cmdGo As Infragistics.Win.Misc.UltraButton
    Friend WithEvents mnuComboButton As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuClearList As System.Windows.Forms.ToolStripMenuItem
End Class
