' Stand-in for the main program Web-e-TDS.exe that the updater relaunches: it logs its start in Web-e-TDS.log beside itself and stays up 30 seconds, as a running program.
Module WebeTDS
    Sub Main()
        ' The updater starts it by a path written with backslashes: read those as separators to find its folder.
        Dim dir As String = Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly().Location.Replace("\"c, "/"c))
        File.AppendAllText(Path.Combine(dir, "Web-e-TDS.log"), Date.Now.ToString() & " : Web-e-TDS started" & Environment.NewLine)
        Threading.Thread.Sleep(30000)
    End Sub
End Module
