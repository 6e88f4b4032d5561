Imports ZalvaRen.CimeraLoader.Client.ClientResources

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The assembly attribute above makes tests in all classes run one at a time, because they share
''' settings, environment variables and OpenForms.
''' </summary>
Public Class ErrorModelTests

    <Fact>
    Public Sub ErrorRecordsTheFactorysCallerAsIssuerWithTimeAndMachine()
        ' Now is taken before creation so that InRange bounds the recorded time.
        Dim lzBefore As Date = Now
        Dim lzError As CimeraError = CimeraError.CLM001(New InvalidOperationException("boom"))

        ' The issuer is the method that called the factory, not CLM001 itself.
        Assert.Equal("ErrorModelTests", lzError.ClassName)
        Assert.Equal("ErrorRecordsTheFactorysCallerAsIssuerWithTimeAndMachine", lzError.MethodName)
        Assert.Equal(Environment.MachineName, lzError.CreatedOnMachine)
        Assert.InRange(lzError.CreatedDateTime, lzBefore, Now)
        Assert.Equal(lzError.CreatedDateTime.Millisecond, lzError.CreatedMilliseconds)
        ' The milliseconds are padded to three digits, for example 5 becomes ".005" and 678
        ' becomes ".678".
        Assert.Equal(lzError.CreatedDateTime.ToString() & "." & lzError.CreatedMilliseconds.ToString("000"), lzError.CreatedDateTimeToString)
    End Sub

    <Fact>
    Public Sub ToStringAddsCreationTimeAndOnlyNonEmptyDiagnostics()
        Dim lzError As CimeraError = CimeraError.CLM001(New InvalidOperationException("boom"))
        ' The format is ID, then RC=rc-reason, then the text, then the issuer. CLM001 gives RC 20
        ' and reason 0.
        Dim lstrPlain As String = "CLM001C RC=20-0 Unhandled exception occurred (Issuer: ErrorModelTests::ToStringAddsCreationTimeAndOnlyNonEmptyDiagnostics)"

        Assert.Equal(lstrPlain, lzError.ToString())
        Assert.Equal(lstrPlain, lzError.ToString(False, False))
        ' With both flags set, the Created line and then the diagnostics are appended, each after
        ' vbCrLf.
        Assert.Equal(lstrPlain & vbCrLf & "Created: " & lzError.CreatedDateTimeToString & vbCrLf & lzError.Diagnostics, lzError.ToString(True, True))
        Assert.StartsWith("Exception: System.InvalidOperationException: boom", lzError.Diagnostics)
        ' CLU009 has empty diagnostics, so asking for them adds nothing, and with the creation
        ' time off the result stays one line. Only the ID, RC 12 and text differ.
        Assert.Equal(lstrPlain.Replace("CLM001C", "CLU009S").Replace("RC=20", "RC=12").Replace("Unhandled exception occurred", "Cimera Loader Server GUI Client directory does not exist: /x"),
                     CimeraLoaderUiError.CLU009("/x").ToString(True, False))
    End Sub

    ''' <summary>
    ''' Only the boundaries are checked: 20 gives C, 12 to 19 give S, 8 to 11 give E, 4 to 7 give W,
    ''' and 3 gives I.
    ''' </summary>
    <Theory>
    <InlineData(20, "C"c), InlineData(19, "S"c), InlineData(12, "S"c), InlineData(11, "E"c), InlineData(8, "E"c),
     InlineData(7, "W"c), InlineData(4, "W"c), InlineData(3, "I"c)>
    Public Sub LetterCodeFollowsTheRcThresholds(rintRC As Integer, rchrExpected As Char)
        Assert.Equal(rchrExpected, CimeraError.GetErrorLetterCode(rintRC))
    End Sub

    <Fact>
    Public Sub EveryMessageIdEndsInTheLetterOfItsRc()
        Dim lzEx As New Exception("x")
        Dim lzErrors As CimeraError() = {
            CimeraError.CLM001(lzEx),
            CimeraLoaderServerInterfaceError.CLI001(lzEx), CimeraLoaderServerInterfaceError.CLI002(lzEx), CimeraLoaderServerInterfaceError.CLI003(lzEx),
            CimeraLoaderUiError.CLU001(lzEx), CimeraLoaderUiError.CLU002("d", "u", lzEx), CimeraLoaderUiError.CLU003("u", lzEx),
            CimeraLoaderUiError.CLU004("d", "u", lzEx), CimeraLoaderUiError.CLU005("d", lzEx), CimeraLoaderUiError.CLU006(lzEx),
            CimeraLoaderUiError.CLU007("d", lzEx), CimeraLoaderUiError.CLU008("f", "p"), CimeraLoaderUiError.CLU009("p"),
            CimeraLoaderUiError.CLU010("f", "p"), CimeraLoaderUiError.CLU011("t"),
            CimeraLoaderClientError.CLC001(lzEx)}

        For Each lzError As CimeraError In lzErrors
            Assert.Equal(CimeraError.GetErrorLetterCode(lzError.RC), lzError.MessageID.Last())
        Next
        ' lzErrors(1) is CLI001, whose reason is csError.
        Assert.Equal(CInt(CimeraError.ErrorSeverityEnum.csError), lzErrors(1).Reason)
    End Sub

    <Fact>
    Public Sub ErrorInfoKeepsTheHighestRcAcrossBothAddForms()
        ' AddError returns the RC of the error just added (12, then 8), while RC keeps the highest
        ' seen.
        Dim lzOther As New ErrorInfo
        Assert.Equal(12, lzOther.AddError(CimeraLoaderUiError.CLU009("p")))
        Assert.Equal(8, lzOther.AddError(CimeraLoaderUiError.CLU010("f", "p")))
        Assert.Equal(12, lzOther.RC)

        Dim lzErr As New ErrorInfo
        Assert.Equal(20, lzErr.AddError(CimeraLoaderUiError.CLU001(New Exception("x"))))
        ' Adding an ErrorInfo returns its RC (12) and appends its errors in order. The overall RC
        ' stays at 20.
        Assert.Equal(12, lzErr.AddError(lzOther))
        Assert.Equal(20, lzErr.RC)
        Assert.Equal({"CLU001C", "CLU009S", "CLU010E"}, lzErr.Errors.Select(Function(e) e.MessageID))
        ' ErrorInfo.ToString is each error's ToString(True, False) followed by vbCrLf.
        Assert.Equal(String.Join("", lzErr.Errors.Select(Function(e) e.ToString(True, False) & vbCrLf)), lzErr.ToString())
    End Sub

End Class
