''' <summary>
''' Records one loader error: a message ID and text, optional diagnostic text, a numeric return code
''' (RC) with a reason code, and where, when and on which machine it was raised. The main
''' constructor reads the issuing method from the call stack and stamps the creation time itself,
''' while the copy constructor carries those values over unchanged. ToString formats the record for
''' display, GetErrorLetterCode turns an RC into a severity letter, and CLM001 builds a ready-made
''' critical error for unhandled exceptions.
''' </summary>
Public Class CimeraError
    Private mstrMsgID As String
    Private mstrMsgText As String
    Private mstrDiagInfo As String
    Private mintRC As Integer
    Private mintReason As Integer
    Private mstrClassName As String
    Private mstrMethodName As String
    Private mzCreatedDateTime As Date
    ''' <summary>
    ''' Stored apart from the date so that CreatedDateTimeToString can show the fraction of a
    ''' second.
    ''' </summary>
    Private mintCreatedMilliseconds As Integer
    Private mstrCreatedOnMachine As String
    ' RC values, as in the severity table of CimeraLoaderUiError.
    Public Enum SeverityLevel
        Critical = 20
        Serious = 16
        Major = 12
        [Error] = 8
        Warning = 4
        Note = 1
    End Enum

    ''' <summary>
    ''' Priorities reuse RC severities, so cpNow is 20 and cpSoon is 12.
    ''' </summary>
    Public Enum PriorityEnum
        cpNow = SeverityLevel.Critical
        cpSoon = SeverityLevel.Major
    End Enum

    Public Enum ErrorSeverityEnum
        csError = SeverityLevel.Error
    End Enum

    ''' <summary>
    ''' Leaves every field at its default (Nothing or 0), for use by derived classes only.
    ''' </summary>
    Protected Sub New()
    End Sub

    Public Sub New(rstrMsgID As String, rstrMsgText As String, rstrDiagInfo As String, rintRC As Integer, rintReason As Integer)
        mstrMsgID = rstrMsgID
        mstrMsgText = rstrMsgText
        mstrDiagInfo = rstrDiagInfo
        mintRC = rintRC
        mintReason = rintReason
        ' Skipping two frames passes over this constructor and its direct caller, so the recorded
        ' issuer is two calls up; when CLM001 builds the error, the issuer is the method that
        ' called CLM001.
        With New System.Diagnostics.StackTrace(2).GetFrame(0).GetMethod()
            mstrClassName = .DeclaringType.Name
            mstrMethodName = .Name
        End With
        ' Now is read once so that the stored date and the millisecond count come from the same
        ' instant.
        Dim lzNow As Date = Now()
        mzCreatedDateTime = lzNow
        mintCreatedMilliseconds = lzNow.Millisecond
        mstrCreatedOnMachine = Environment.MachineName
    End Sub

    ''' <summary>
    ''' Issuer, time and machine are copied too, so a copy still points to where the original error
    ''' was raised rather than to the code making the copy.
    ''' </summary>
    Public Sub New(rzErrorToCopy As CimeraError)
        mstrMsgID = rzErrorToCopy.MessageID
        mstrMsgText = rzErrorToCopy.MessageText
        mstrDiagInfo = rzErrorToCopy.Diagnostics
        mintRC = rzErrorToCopy.RC
        mintReason = rzErrorToCopy.Reason
        mstrClassName = rzErrorToCopy.ClassName
        mstrMethodName = rzErrorToCopy.MethodName
        mzCreatedDateTime = rzErrorToCopy.CreatedDateTime
        mintCreatedMilliseconds = rzErrorToCopy.CreatedMilliseconds
        mstrCreatedOnMachine = rzErrorToCopy.CreatedOnMachine
    End Sub

    Public Overrides Function ToString() As String
        ' For example, "CLM001C RC=20-0 Unhandled exception occurred (Issuer: Class::Method)",
        ' with RC and reason joined by a dash.
        Return mstrMsgID & " RC=" & mintRC & "-" & mintReason & " " & mstrMsgText & " (Issuer: " & mstrClassName & "::" & mstrMethodName & ")"
    End Function

    Public Overloads Function ToString(rblnIncludeDiagnostics As Boolean, rblnIncludeCreateTime As Boolean) As String
        Dim lstrOutput As String

        lstrOutput = ToString()

        If rblnIncludeCreateTime Then
            lstrOutput = lstrOutput + vbCrLf + "Created: " + CreatedDateTimeToString
        End If

        ' Visual Basic treats a Nothing string as equal to "", so a missing diagnostic text also
        ' skips this line; the creation time line always comes before the diagnostics.
        If rblnIncludeDiagnostics AndAlso Diagnostics <> "" Then
            lstrOutput = lstrOutput + vbCrLf + Diagnostics
        End If

        Return lstrOutput
    End Function

    Public ReadOnly Property MessageID As String
        Get
            Return mstrMsgID
        End Get
    End Property
    Public ReadOnly Property RC As Integer
        Get
            Return mintRC
        End Get
    End Property
    Public ReadOnly Property Reason As Integer
        Get
            Return mintReason
        End Get
    End Property
    Public ReadOnly Property MessageText As String
        Get
            Return mstrMsgText
        End Get
    End Property
    Public ReadOnly Property Diagnostics As String
        Get
            Return mstrDiagInfo
        End Get
    End Property
    Public ReadOnly Property ClassName As String
        Get
            Return mstrClassName
        End Get
    End Property
    Public ReadOnly Property MethodName As String
        Get
            Return mstrMethodName
        End Get
    End Property
    Public ReadOnly Property CreatedDateTime As Date
        Get
            Return mzCreatedDateTime
        End Get
    End Property
    Public ReadOnly Property CreatedMilliseconds As Integer
        Get
            Return mintCreatedMilliseconds
        End Get
    End Property
    Public ReadOnly Property CreatedDateTimeToString As String
        Get
            ' Date.ToString leaves out fractions of a second, so the milliseconds are appended and
            ' padded to three digits: 7 ms gives ".007".
            Return mzCreatedDateTime.ToString + "." + mintCreatedMilliseconds.ToString.PadLeft(3, "0"c)
        End Get
    End Property
    Public ReadOnly Property CreatedOnMachine As String
        Get
            Return mstrCreatedOnMachine
        End Get
    End Property

    Public Shared Function GetErrorLetterCode(rintRC As Integer) As Char
        ' Cases are tried from the top, so each RC takes the first bound it reaches: 20 and up
        ' gives C, 12 to 19 gives S (Serious at 16 included), 8 to 11 gives E, 4 to 7 gives W, and
        ' anything lower, including Note at 1 and 0, gives I.
        Select Case rintRC
            Case Is >= SeverityLevel.Critical : Return "C"c
            Case Is >= SeverityLevel.Major : Return "S"c
            Case Is >= SeverityLevel.Error : Return "E"c
            Case Is >= SeverityLevel.Warning : Return "W"c
            Case Else : Return "I"c
        End Select
    End Function

    Public Shared Function CLM001(rzEx As Exception) As CimeraError
        ' Critical maps to C in GetErrorLetterCode, matching the C ending the message ID.
        Return New CimeraError("CLM001C", "Unhandled exception occurred", "Exception: " + rzEx.ToString(), SeverityLevel.Critical, 0)
    End Function
End Class
