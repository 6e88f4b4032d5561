' Stand-in for Infragistics.Win.Appearance and its enums: only the members the client's forms
' use. A change raises Changed, so the control holding the appearance shows it at once.
Public Enum VAlign
    [Default]
    Top
    Middle
    Bottom
End Enum

Public Enum AutoCompleteMode
    [Default]
    None
    Append
    Suggest
    SuggestAppend
End Enum

Public Enum AutoSuggestFilterMode
    [Default]
    StartsWith
    Contains
End Enum

Public Class Appearance

    Public Event Changed As EventHandler

    Private mzBackColor As Color = Color.Empty
    Private mzForeColor As Color = Color.Empty
    Private mzImage As Image
    Private mzImageVAlign As VAlign
    Private mzTextVAlign As VAlign
    Private mstrTextHAlign As String = "Default"

    Public Property BackColor As Color
        Get
            Return mzBackColor
        End Get
        Set(value As Color)
            mzBackColor = value
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Set
    End Property

    Public Property ForeColor As Color
        Get
            Return mzForeColor
        End Get
        Set(value As Color)
            mzForeColor = value
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Set
    End Property

    Public Property Image As Image
        Get
            Return mzImage
        End Get
        Set(value As Image)
            mzImage = value
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Set
    End Property

    Public Property ImageVAlign As VAlign
        Get
            Return mzImageVAlign
        End Get
        Set(value As VAlign)
            mzImageVAlign = value
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Set
    End Property

    Public Property TextVAlign As VAlign
        Get
            Return mzTextVAlign
        End Get
        Set(value As VAlign)
            mzTextVAlign = value
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Set
    End Property

    ''' <summary>
    ''' "Default", "Left", "Center" or "Right".
    ''' </summary>
    Public Property TextHAlignAsString As String
        Get
            Return mstrTextHAlign
        End Get
        Set(value As String)
            mstrTextHAlign = value
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Set
    End Property

    ''' <summary>
    ''' Sets the control's colours from the ones this appearance holds; an empty colour leaves the
    ''' control's own.
    ''' </summary>
    Friend Sub ApplyColors(rzControl As Control)
        If Not mzBackColor.IsEmpty Then rzControl.BackColor = mzBackColor
        If Not mzForeColor.IsEmpty Then rzControl.ForeColor = mzForeColor
    End Sub

End Class
