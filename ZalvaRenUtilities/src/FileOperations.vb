Imports System.IO

Public NotInheritable Class FileOperations

    ''' <summary>
    ''' Returns a new, unique file path in the named folder under the user's temp folder; the
    ''' folder is made if it is missing, the file is not.
    ''' </summary>
    Public Shared Function GetTempFileName(rstrFolder As String, rstrPrefix As String, rstrExtension As String) As String
        Dim lstrFolder As String = Path.Combine(Path.GetTempPath(), rstrFolder)
        Directory.CreateDirectory(lstrFolder)
        Return Path.Combine(lstrFolder, rstrPrefix & "_" & Now.ToString("yyyyMMdd_HHmmss") & "_" & Guid.NewGuid().ToString("N") & "." & rstrExtension)
    End Function

    ''' <summary>
    ''' Without overwrite, an existing file makes this throw an IOException.
    ''' </summary>
    Public Shared Sub String_To_File(rstrText As String, rstrFilePath As String, rblnOverwrite As Boolean)
        Using lzWriter As New StreamWriter(New FileStream(rstrFilePath, If(rblnOverwrite, FileMode.Create, FileMode.CreateNew), FileAccess.Write))
            lzWriter.Write(rstrText)
        End Using
    End Sub

End Class
