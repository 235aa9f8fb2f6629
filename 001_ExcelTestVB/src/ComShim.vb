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
            Dim exe As String = IO.Path.GetFileName(m.Groups(1).Value.Replace("\\", "\"))
            ' Under Mono a .NET program runs as a "mono" process that holds its exe as a module.
            Return Process.GetProcessesByName(IO.Path.GetFileNameWithoutExtension(exe)).Concat(
                Process.GetProcesses().Where(Function(p) RunsExe(p, exe))).ToList()
        End Function

        Private Shared Function RunsExe(ByVal p As Process, ByVal exe As String) As Boolean
            Try
                Return p.ProcessName.StartsWith("mono") AndAlso p.Modules.Cast(Of ProcessModule)().Any(Function(x) String.Equals(x.ModuleName, exe, StringComparison.OrdinalIgnoreCase))
            Catch
                Return False
            End Try
        End Function
    End Class

End Module
