' Stand-in for the Infragistics.Win.UltraWinEditors editors: a WinForms combo box and text box
' with only the members the client's forms use.
Imports System.ComponentModel

Namespace UltraWinEditors

    Public Class UltraComboEditor
        Inherits ComboBox
        Implements ISupportInitialize

        Private mzAutoCompleteMode As AutoCompleteMode

        Public Shadows Property AutoCompleteMode As AutoCompleteMode
            Get
                Return mzAutoCompleteMode
            End Get
            Set(value As AutoCompleteMode)
                mzAutoCompleteMode = value
                ' The WinForms combo completes from its own list; Default turns that off.
                MyBase.AutoCompleteMode = CType([Enum].Parse(GetType(System.Windows.Forms.AutoCompleteMode),
                    If(value = AutoCompleteMode.Default, "None", value.ToString())), System.Windows.Forms.AutoCompleteMode)
                MyBase.AutoCompleteSource = AutoCompleteSource.ListItems
            End Set
        End Property

        ''' <summary>
        ''' Kept for the designer: the WinForms list only suggests the items that start with the
        ''' typed text.
        ''' </summary>
        Public Property AutoSuggestFilterMode As AutoSuggestFilterMode

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

    End Class

    Public Class UltraTextEditor
        Inherits TextBox
        Implements ISupportInitialize

        Private WithEvents mzAppearance As New Appearance

        ''' <summary>
        ''' The WinForms text box is always in edit mode.
        ''' </summary>
        Public Property AlwaysInEditMode As Boolean

        Public Property Appearance As Appearance
            Get
                Return mzAppearance
            End Get
            Set(value As Appearance)
                mzAppearance = value
                ApplyAppearance()
            End Set
        End Property

        Private Sub ApplyAppearance() Handles mzAppearance.Changed
            mzAppearance.ApplyColors(Me)
            Dim lzAlign As HorizontalAlignment
            If [Enum].TryParse(mzAppearance.TextHAlignAsString, lzAlign) Then TextAlign = lzAlign
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

    End Class

End Namespace
