' Stand-in for Infragistics.Win.UltraWinProgressBar.UltraProgressBar: a WinForms progress bar
' with Value from 0 to 100.
Namespace UltraWinProgressBar

    Public Class UltraProgressBar
        Inherits ProgressBar
    End Class

End Namespace
