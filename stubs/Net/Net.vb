' Stand-in for Windows Net.exe: "Start X" / "Stop X" set the state file Services/X that the ServiceController stand-in reads; every call is logged in Net.log.
Module Net
    Function Main(ByVal args As String()) As Integer
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        File.AppendAllText(Path.Combine(dir, "Net.log"), Date.Now.ToString() & " : Net " & String.Join(" ", args) & Environment.NewLine)
        If args.Length < 2 Then Return 1
        Dim state As String = Nothing
        If args(0).ToLower() = "start" Then state = "Running"
        If args(0).ToLower() = "stop" Then state = "Stopped"
        Dim f As String = Path.Combine(dir, "Services", args(1))
        If state Is Nothing OrElse Not File.Exists(f) Then Return 2
        File.WriteAllText(f, state)
        Return 0
    End Function
End Module
