' Stand-in for Infragistics.Win.Misc.UltraLabel: a WinForms label that draws its appearance's
' image left of its text, each placed vertically as the appearance says.
Namespace Misc

    Public Class UltraLabel
        Inherits Label

        Private Const IMAGE_GAP As Integer = 3

        Private WithEvents mzAppearance As New Appearance
        Private mzPadding As Size
        Private mblnAutoSize As Boolean

        Public Property Appearance As Appearance
            Get
                Return mzAppearance
            End Get
            Set(value As Appearance)
                mzAppearance = value
                ApplyAppearance()
            End Set
        End Property

        ''' <summary>
        ''' Sizes the height only: the width is the label's own (or its dock's), and the text wraps
        ''' within it. The WinForms label's own AutoSize, which would widen it to one line, stays
        ''' off.
        ''' </summary>
        Public Shadows Property AutoSize As Boolean
            Get
                Return mblnAutoSize
            End Get
            Set(value As Boolean)
                mblnAutoSize = value
                PerformLayoutChange()
            End Set
        End Property

        ''' <summary>
        ''' The space left and right (Width) and above and below (Height) the image and text.
        ''' </summary>
        Public Shadows Property Padding As Size
            Get
                Return mzPadding
            End Get
            Set(value As Size)
                mzPadding = value
                PerformLayoutChange()
            End Set
        End Property

        Private Sub ApplyAppearance() Handles mzAppearance.Changed
            mzAppearance.ApplyColors(Me)
            PerformLayoutChange()
        End Sub

        Private Sub PerformLayoutChange()
            If mblnAutoSize Then Height = GetPreferredSize(New Size(Width, 0)).Height
            Invalidate()
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            PerformLayoutChange()
        End Sub

        Public Overrides Function GetPreferredSize(rzProposedSize As Size) As Size
            Dim lzImage As Size = ImageSpace()
            ' Without a proposed width the text wraps within the label's own.
            Dim lintWidth As Integer = If(rzProposedSize.Width > 0, rzProposedSize.Width, Width)
            Dim lintWrapWidth As Integer = Math.Max(lintWidth - lzImage.Width - 2 * mzPadding.Width, 1)
            Dim lzText As Size = TextRenderer.MeasureText(Text, Font, New Size(lintWrapWidth, 0), TextFormatFlags.WordBreak)
            Return New Size(lzImage.Width + lzText.Width + 2 * mzPadding.Width,
                            Math.Max(lzImage.Height, lzText.Height) + 2 * mzPadding.Height)
        End Function

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            PerformLayoutChange()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim lzArea As Rectangle = Rectangle.Inflate(ClientRectangle, -mzPadding.Width, -mzPadding.Height)
            Dim lzImage As Image = mzAppearance.Image

            If lzImage IsNot Nothing Then
                Dim lintTop As Integer
                Select Case mzAppearance.ImageVAlign
                    Case VAlign.Top : lintTop = lzArea.Top
                    Case VAlign.Bottom : lintTop = lzArea.Bottom - lzImage.Height
                    Case Else : lintTop = lzArea.Top + (lzArea.Height - lzImage.Height) \ 2
                End Select
                e.Graphics.DrawImage(lzImage, lzArea.Left, lintTop, lzImage.Width, lzImage.Height)
                Dim lintImageSpace As Integer = ImageSpace().Width
                lzArea = New Rectangle(lzArea.Left + lintImageSpace, lzArea.Top, lzArea.Width - lintImageSpace, lzArea.Height)
            End If

            Dim lzFlags As TextFormatFlags = TextFormatFlags.WordBreak
            Select Case mzAppearance.TextVAlign
                Case VAlign.Top : lzFlags = lzFlags Or TextFormatFlags.Top
                Case VAlign.Bottom : lzFlags = lzFlags Or TextFormatFlags.Bottom
                Case Else : lzFlags = lzFlags Or TextFormatFlags.VerticalCenter
            End Select
            TextRenderer.DrawText(e.Graphics, Text, Font, lzArea, ForeColor, lzFlags)
        End Sub

        Private Function ImageSpace() As Size
            If mzAppearance.Image Is Nothing Then Return Size.Empty
            Return New Size(mzAppearance.Image.Width + IMAGE_GAP, mzAppearance.Image.Height)
        End Function

    End Class

End Namespace
