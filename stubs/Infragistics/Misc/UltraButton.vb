' Stand-in for Infragistics.Win.Misc.UltraButton: a WinForms button that draws its own face and
' caption. The Mono button leaves out a caption taller than the room inside its border, which
' the forms' scaling gives a 21-pixel button; this one draws it clipped, as Infragistics does.
Namespace Misc

    Public Class UltraButton
        Inherits Button

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim lzState As ButtonState = ButtonState.Normal
            If Not Enabled Then
                lzState = ButtonState.Inactive
            ElseIf Capture AndAlso ClientRectangle.Contains(PointToClient(MousePosition)) Then
                lzState = ButtonState.Pushed
            End If
            ControlPaint.DrawButton(e.Graphics, ClientRectangle, lzState)
            TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, If(Enabled, ForeColor, SystemColors.GrayText),
                                  TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
            If Focused AndAlso ShowFocusCues Then ControlPaint.DrawFocusRectangle(e.Graphics, Rectangle.Inflate(ClientRectangle, -3, -3))
        End Sub

    End Class

End Namespace
