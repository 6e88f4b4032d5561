Imports System.Text

Public NotInheritable Class AssemblyInformationExtract

    ''' <summary>
    ''' The name, version and location of each assembly loaded in this application domain, one a
    ''' line.
    ''' </summary>
    Public Shared Function AssemblyInfo() As String
        Dim lzText As New StringBuilder
        For Each lzAssembly As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
            Dim lzName As Reflection.AssemblyName = lzAssembly.GetName()
            lzText.AppendLine(lzName.Name & vbTab & lzName.Version.ToString() & vbTab & If(lzAssembly.IsDynamic, "(dynamic)", lzAssembly.Location))
        Next
        Return lzText.ToString()
    End Function

End Class
