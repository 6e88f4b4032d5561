' Shows one or more CimeraError entries in a modal dialog, one icon-tagged row per error, with a
' detail area for the selected row and a button that writes a full text report to a temp file.
' Shared Display builds the form, then calls Initialize before ShowDialog. Initialize records the
' full client height from the designer layout before shrinking the form to its minimum size.
' Expanding restores that height, and collapsing sets the height to pnlTop's. Whether the dialog
' is expanded is read only from cmdShowFull's caption, which ToggleFullDetail, the SizeChanged
' handler and the detail methods all rely on.
Imports ZalvaRen.CimeraLoader.Client.ClientResources
Imports ZalvaRen.CimeraLoader.Common
Imports ZalvaRen.Utilities
Imports Infragistics.Win.Misc

Imports System.Text
Imports System.ComponentModel

Public Class Form_ErrorDisplay

    Private Const DELIM_FULL As String = "~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~" & vbCrLf
    Private Const DELIM_HALF As String = "~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~" & vbCrLf

    Private Const SHOW_MORE_TEXT As String = "&More >>"
    Private Const SHOW_LESS_TEXT As String = "<< &Less"

    ''' <summary>
    ''' The errors being shown, set by the constructor; Initialize and ErrorsToString read it, so it
    ''' must not be Nothing by then.
    ''' </summary>
    Private mzErr As ErrorInfo
    Private mintFullClientHeight As Integer

    Private mstrSystemInfo As String


    ''' <summary>
    ''' The row label currently highlighted and shown in the detail area; Nothing until a row is
    ''' clicked or the dialog is expanded.
    ''' </summary>
    Private mSelectedMessage As UltraLabel

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Sub New(ByVal rzErr As ErrorInfo)
        Me.New()

        mzErr = rzErr
    End Sub

    ''' <summary>
    ''' Wraps a single error in a new ErrorInfo so both overloads share one display path; Nothing is
    ''' ignored.
    ''' </summary>
    Public Shared Shadows Sub Display(ByVal rzSingleError As CimeraError)
        If rzSingleError IsNot Nothing Then
            Dim tmpErr As New ErrorInfo
            tmpErr.AddError(rzSingleError)
            Display(tmpErr)
        End If
    End Sub

    Public Shared Shadows Sub Display(ByVal rzErr As ErrorInfo)

        ' Count is converted to Boolean, so an ErrorInfo with no errors shows nothing. The Using
        ' block disposes the form once the modal dialog closes.
        If Not rzErr Is Nothing AndAlso rzErr.Errors.Count Then
            Using f As New Form_ErrorDisplay(rzErr)
                f.Initialize()
                f.ShowDialog()

            End Using
        End If
    End Sub

    Private Sub Initialize()

        ' Captured before the resize below, so this is the designer's expanded height that
        ' ShowFullDetail later restores.
        mintFullClientHeight = MyClass.ClientSize.Height
        cmdShowFull.Text = SHOW_MORE_TEXT
        MyBase.Size = MyBase.MinimumSize

        pnlMessages.DockPadding.Bottom = 10
        ' Each label is docked Top and moved to index 0 of the panel's controls. Later labels dock
        ' after earlier ones, so rows appear top to bottom in error order.
        For Each objErr As CimeraError In mzErr.Errors
            Dim objPnl As New UltraLabel
            objPnl.Appearance.BackColor = Color.White
            objPnl.Appearance.ImageVAlign = Infragistics.Win.VAlign.Top
            objPnl.Appearance.TextVAlign = Infragistics.Win.VAlign.Middle
            objPnl.Padding = New Size(0, 3)
            objPnl.Text = objErr.MessageText
            objPnl.AutoSize = True

            ' Cases are tested from the highest threshold down. An RC at or above Error gets the
            ' error icon, one from Warning up to Error gets the warning icon, and anything lower
            ' gets the information icon.
            Select Case objErr.RC
                Case Is >= CimeraError.SeverityLevel.Error
                    objPnl.Appearance.Image = My.Resources._Error
                Case Is >= CimeraError.SeverityLevel.Warning
                    objPnl.Appearance.Image = My.Resources.Warning
                Case Else
                    objPnl.Appearance.Image = My.Resources.Information
            End Select
            objPnl.Tag = objErr
            objPnl.Dock = DockStyle.Top
            pnlMessages.Controls.Add(objPnl)
            objPnl.BringToFront()

            AddHandler objPnl.Click, AddressOf Message_Click
            AddHandler objPnl.DoubleClick, AddressOf Message_DoubleClick
        Next

        mstrSystemInfo = GetSystemInfo()

        ' Fills the detail fields for the first error without highlighting any row, so
        ' mSelectedMessage stays Nothing here.
        PopulateDiagInfoWithError(mzErr.Errors(0))

    End Sub

    Private Sub cmdShowFull_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdShowFull.Click
        Try
            ToggleFullDetail()
        Catch ex As Exception
            ' Any failure in this dialog is reported by opening a further error dialog on top of
            ' it.
            Display(CimeraLoaderClientError.CLC001(ex))
        End Try
    End Sub

    Private Sub ToggleFullDetail()
        If IsShowingFullDetail() Then
            HideFullDetail()
        Else
            ShowFullDetail()
        End If
    End Sub

    Private Sub ShowFullDetail()

        If Not IsShowingFullDetail() Then
            If mSelectedMessage Is Nothing Then
                ' With nothing selected, picks the label at the end of the collection, which is
                ' the first one added because each later label was brought to index 0.
                SelectMessage(pnlMessages.Controls(pnlMessages.Controls.Count - 1))
            End If

            cmdShowFull.Text = SHOW_LESS_TEXT
            MyBase.ClientSize = New Size(MyBase.ClientSize.Width, mintFullClientHeight)

            lblMsgHelp.Visible = True
        End If
    End Sub

    Private Sub HideFullDetail()
        If IsShowingFullDetail() Then
            MyBase.ClientSize = New Size(MyBase.ClientSize.Width, pnlTop.Height)

            cmdShowFull.Text = SHOW_MORE_TEXT
            lblMsgHelp.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The caption is the only record of the expanded state. Changing either caption constant
    ''' alone, or setting the text elsewhere, breaks the toggle and the SizeChanged handler.
    ''' </summary>
    Private Function IsShowingFullDetail() As Boolean
        Return cmdShowFull.Text = SHOW_LESS_TEXT
    End Function

    Private Sub Message_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            SelectMessage(sender)
            pnlMessages.Focus()
        Catch ex As Exception
            Display(CimeraLoaderClientError.CLC001(ex))
        End Try
    End Sub

    Private Sub Message_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            SelectMessage(sender)

            If Not IsShowingFullDetail() Then
                ShowFullDetail()
            End If
        Catch ex As Exception
            Display(CimeraLoaderClientError.CLC001(ex))
        End Try
    End Sub

    Private Sub SelectMessage(ByVal rMessage As UltraLabel)
        ' Re-selecting the current row does nothing. Otherwise the old row is restored to plain
        ' colours first.
        If rMessage IsNot mSelectedMessage Then
            DeSelectMessage()

            mSelectedMessage = rMessage

            ' Highlighting only happens when there is more than one row, but the detail area is
            ' filled either way.
            If pnlMessages.Controls.Count > 1 Then
                mSelectedMessage.Appearance.ForeColor = Color.FromKnownColor(KnownColor.HighlightText)
                mSelectedMessage.Appearance.BackColor = Color.FromKnownColor(KnownColor.Highlight)
            End If

            ' Tag holds the CimeraError that Initialize attached to this label.
            PopulateDiagInfoWithError(mSelectedMessage.Tag)
        End If
    End Sub

    Private Sub DeSelectMessage()
        If mSelectedMessage IsNot Nothing Then
            mSelectedMessage.Appearance.ForeColor = Color.FromKnownColor(KnownColor.ControlText)
            mSelectedMessage.Appearance.BackColor = Color.FromKnownColor(KnownColor.ControlLightLight)
            mSelectedMessage = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Also runs on Me.Shown, so the panel has focus when the dialog opens.
    ''' </summary>
    Private Sub pnlMessages_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlMessages.Click, Me.Shown
        pnlMessages.Focus()
    End Sub

    Private Sub PopulateDiagInfoWithError(ByVal rzCimeraError As CimeraError)

        ' Nothing clears every detail field.
        If rzCimeraError Is Nothing Then
            txtMsgId.Text = ""
            txtMsgText.Text = ""
            txtRC.Text = ""
            txtReason.Text = ""
            txtErrorDiag.Text = ""
            txtIssuer.Text = ""
        Else
            txtMsgId.Text = rzCimeraError.MessageID
            txtMsgText.Text = rzCimeraError.MessageText
            txtRC.Text = rzCimeraError.RC
            txtReason.Text = rzCimeraError.Reason
            txtErrorDiag.Text = rzCimeraError.Diagnostics
            txtIssuer.Text = rzCimeraError.ClassName & "::" & rzCimeraError.MethodName

            ' The system information block is appended only for errors more severe than Note.
            If rzCimeraError.RC > CimeraError.SeverityLevel.Note Then
                txtErrorDiag.Text += vbCrLf & vbCrLf & mstrSystemInfo
            End If
        End If
    End Sub

    Private Function GetSystemInfo() As String
        Return ""
    End Function

    Private Sub Form_ErrorDisplay_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged

        Try
            ' While collapsed, the top panel is stretched to fill the client area. When expanded,
            ' it keeps its last height, which HideFullDetail then uses as the collapsed height.
            If cmdShowFull.Text = SHOW_MORE_TEXT Then
                pnlTop.Height = MyBase.ClientSize.Height
            End If
        Catch ex As Exception
            Display(CimeraLoaderClientError.CLC001(ex))
        End Try
    End Sub

    Private Sub cmdCopyToFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopyToFile.Click
        Try
            ' Writes the report text from ErrorsToString to a new temp file name.
            Dim tmpFile As String = FileOperations.GetTempFileName("TempErrors", "Error", "txt")

            FileOperations.String_To_File(ErrorsToString, tmpFile, True)

        Catch ex As Exception
            Display(CimeraLoaderClientError.CLC001(ex))
        End Try
    End Sub

    ''' <summary>
    ''' Builds the report: the current time, then one block per error closed by DELIM_FULL, then
    ''' system information, assembly information, every environment variable as key, two tabs and
    ''' value, and finally "Ends".
    ''' </summary>
    Private Function ErrorsToString() As String


        Dim tmpSBS As New StringBuilder

        tmpSBS.AppendLine(Now.ToString)
        tmpSBS.AppendLine()

        For Each objError As CimeraError In mzErr.Errors

            tmpSBS.AppendLine("Message ID    " & vbTab & objError.MessageID)
            tmpSBS.AppendLine("Message Text  " & vbTab & objError.MessageText)
            tmpSBS.AppendLine("RC            " & vbTab & objError.RC)
            tmpSBS.AppendLine("Reason        " & vbTab & objError.Reason)
            tmpSBS.AppendLine("Created       " & vbTab & objError.CreatedDateTimeToString)
            tmpSBS.AppendLine("On Machine    " & vbTab & objError.CreatedOnMachine)

            tmpSBS.AppendLine("Method        " & vbTab & objError.ClassName & "::" & objError.MethodName)
            tmpSBS.AppendLine("Diagnostics   " & vbCrLf & objError.Diagnostics)

            tmpSBS.AppendLine(DELIM_FULL)

        Next

        tmpSBS.AppendLine(mstrSystemInfo & DELIM_FULL)


        Dim tmpStr As String = ""
        ' A failure while reading assembly information is written into the report as text, so the
        ' rest of the report is still produced.
        Try
            tmpStr = AssemblyInformationExtract.AssemblyInfo
        Catch ex As Exception
            tmpStr = "Error collating Assembly information:" & vbCrLf & ex.ToString
        End Try

        tmpSBS.AppendLine(tmpStr)


        tmpSBS.AppendLine()
        tmpSBS.AppendLine(DELIM_FULL & vbCrLf & "Environment Variables" & vbCrLf)

        For Each de As DictionaryEntry In Environment.GetEnvironmentVariables
            tmpSBS.AppendLine(CStr(de.Key) & vbTab & vbTab & CStr(de.Value))

        Next

        tmpSBS.AppendLine(DELIM_FULL & "Ends")

        Return tmpSBS.ToString

    End Function

    ''' <summary>
    ''' Sets a Cancel result before closing, so the dialog ends with DialogResult.Cancel.
    ''' </summary>
    Private Sub cmdHiddenCancelButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHiddenCancelButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
