''' <summary>
''' Collects CimeraError records and keeps the highest RC seen, starting from 0, so a caller can
''' judge the worst outcome of a series of steps. Errors are added one at a time or merged in from
''' another collection, and ToString lists them one per line.
''' </summary>
Public Class ErrorInfo
    Private mzErrors As List(Of CimeraError)
    Private mintHighestRC As Integer

    Public Sub New()
        mzErrors = New List(Of CimeraError)
        mintHighestRC = 0
    End Sub

    ''' <summary>
    ''' Returns the RC of this one error, not the running highest.
    ''' </summary>
    Public Function AddError(rzError As CimeraError) As Integer
        mzErrors.Add(rzError)
        If rzError.RC > mintHighestRC Then mintHighestRC = rzError.RC
        Return rzError.RC
    End Function

    ''' <summary>
    ''' Returns the merged collection's highest RC, while this object's RC becomes the larger of the
    ''' two.
    ''' </summary>
    Public Function AddError(rzErrors As ErrorInfo) As Integer
        For Each lzError As CimeraError In rzErrors.Errors
            AddError(lzError)
        Next

        Return rzErrors.RC
    End Function

    Public ReadOnly Property Errors As List(Of CimeraError)
        Get
            Return mzErrors
        End Get
    End Property

    Public ReadOnly Property RC As Integer
        Get
            Return mintHighestRC
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' By default diagnostics are included but creation times are not.
        Return Me.ToString(True, False)
    End Function

    Public Overloads Function ToString(rblnIncludeDiagnostics As Boolean, rblnIncludeCreateTime As Boolean) As String
        Dim lstrOutput As String = ""

        ' Each entry ends with a line break, and an empty collection gives an empty string.
        For Each lzError As CimeraError In Errors
            lstrOutput += lzError.ToString(rblnIncludeDiagnostics, rblnIncludeCreateTime) + vbCrLf
        Next

        Return lstrOutput
    End Function

End Class
