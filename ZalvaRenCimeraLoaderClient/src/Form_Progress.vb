''' <summary>
''' Shows a progress bar under a message, with an optional interrupt button whose click the caller
''' must poll for. A caller picks the title, message, start position and whether interrupting is
''' allowed through one of the Initialise overloads, then calls DisplayProgress again and again.
''' Each DisplayProgress call makes the form visible and repaints it at once. A click only raises
''' the ProcessInterrupted flag; the form itself never stops the work.
''' </summary>
Public Class Form_Progress

#Region "Private Properties"
    ''' <summary>
    ''' Set only by the button click and never reset, so once raised it stays raised for the life of
    ''' this form instance.
    ''' </summary>
    Private mblnProcessInterrupted As Boolean = False
#End Region

#Region "Construct And Initialise"
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Me.Text = ""
        Me.lblMessage.Text = ""

    End Sub

    Public Sub InitialiseForFileCopying(ByVal rstrMsg As String)
        Initialise(rstrMsg, "Copying : File Transfer In Progress", False, Windows.Forms.FormStartPosition.CenterScreen)
    End Sub

    Public Sub Initialise(ByVal rstrMsg As String, ByVal rstrTitle As String, ByVal rblnAllowInterruptingOfProcess As Boolean)
        Me.Initialise(rstrMsg, rstrTitle, rblnAllowInterruptingOfProcess, Windows.Forms.FormStartPosition.CenterScreen)
    End Sub

    Public Sub Initialise(ByVal rstrMsg As String, ByVal rstrTitle As String, ByVal rblnAllowInterruptingOfProcess As Boolean, ByVal rzStartPosition As Windows.Forms.FormStartPosition)
        Me.lblMessage.Text = rstrMsg
        Me.Text = rstrTitle
        Me.AllowInterrupting = rblnAllowInterruptingOfProcess
        Me.StartPosition = rzStartPosition
    End Sub
#End Region

#Region "Display Progress"
    Public Sub DisplayProgress(ByVal rdblPercentage As Double)
        ' CInt rounds halves to the even number, so 49.5 shows as 50 and 50.5 also shows as 50.
        DisplayProgress(CInt(rdblPercentage))
    End Sub

    Public Sub DisplayProgress(ByVal rintPercentage As Integer)
        ' Only the top is capped, so 130 shows as 100; a value below the bar's Minimum is passed
        ' through as it is.
        Me.ProgressBar1.Value = Math.Min(rintPercentage, 100)
        Visible = True
        ' Repaints at once, so the bar moves even while the caller keeps the UI thread busy.
        Me.Refresh()
    End Sub
#End Region

#Region "Interrupt Process"

    Private WriteOnly Property AllowInterrupting() As Boolean
        Set(ByVal Value As Boolean)
            If Not Value Then
                ' Collapsing the panel hides the button; passing True does not restore a height.
                pnlInterrupt.Height = 0
            End If
        End Set
    End Property

    Public ReadOnly Property ProcessInterrupted() As Boolean
        Get
            Return mblnProcessInterrupted
        End Get
    End Property

    Private Sub btnInterruptProcess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInterruptProcess.Click
        mblnProcessInterrupted = True
        btnInterruptProcess.Text = "Interrupting..."
        btnInterruptProcess.Enabled = False
    End Sub
#End Region
End Class
