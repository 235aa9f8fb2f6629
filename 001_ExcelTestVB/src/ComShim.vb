''' <summary>
''' The COM calls of the form, answered without COM: GetObject opens a workbook file through the
''' Excel stand-in or answers a WMI process query, FinalReleaseComObject has nothing to release.
''' </summary>
Public Module ComShim

    Public Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
        If PathName IsNot Nothing AndAlso PathName.StartsWith("winmgmts:", StringComparison.OrdinalIgnoreCase) Then Return New ProcessQuery()
        Return New Microsoft.Office.Interop.Excel.Application().Workbooks.Open(PathName)
    End Function

    Public Function FinalReleaseComObject(ByVal o As Object) As Integer
        Return 0
    End Function

    ''' <summary>Answers "Select Name FROM Win32_Process WHERE Name='x.exe'" from the process list.</summary>
    Public Class ProcessQuery
        Public Function ExecQuery(ByVal query As String) As List(Of Process)
            Dim m = Text.RegularExpressions.Regex.Match(query, "Name='([^']*)'", Text.RegularExpressions.RegexOptions.IgnoreCase)
            Dim name As String = IO.Path.GetFileNameWithoutExtension(m.Groups(1).Value.Replace("\\", "\"))
            Return Process.GetProcessesByName(name).ToList()
        End Function
    End Class

End Module
