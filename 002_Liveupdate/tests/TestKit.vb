''' <summary>A fresh install folder: TDSLiveUpdate.exe with its libraries and the stand-ins, as a user's machine holds them.</summary>
Friend Class Install
    Implements IDisposable
    Private Shared ReadOnly Bin As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly Dir As String
    ''' <summary>Whether the last Run ended by itself (not killed at its time limit).</summary>
    Public Ended As Boolean

    Public Sub New(ByVal tdsType As String)
        Dir = Path.Combine(Path.GetTempPath(), "liveupdate-tests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Dir)
        For Each f As String In Directory.GetFiles(Bin)
            File.Copy(f, Path.Combine(Dir, Path.GetFileName(f)))
        Next
        If tdsType IsNot Nothing Then Write("Settings/TDSTYPE.ini", tdsType & vbCrLf)
        ' The program names this folder Settings and settings (segment.xml): one folder, as on Windows.
        Process.Start(New ProcessStartInfo("ln", "-s Settings settings") With {.WorkingDirectory = Dir, .UseShellExecute = False}).WaitForExit()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each d As String In {Dir, Dir & ".run"}
            If Directory.Exists(d) Then Directory.Delete(d, True)
        Next
        File.Delete(Dir & ".messages")
    End Sub

    Public Sub Write(ByVal name As String, ByVal text As String)
        Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(Dir, name)))
        File.WriteAllText(Path.Combine(Dir, name), text)
    End Sub

    Public Function Read(ByVal name As String) As String
        Return If(File.Exists(Path.Combine(Dir, name)), File.ReadAllText(Path.Combine(Dir, name)), Nothing)
    End Function

    ''' <summary>Config/Config.xml with the given elements, e.g. Config("UpdateServer", url).</summary>
    Public Sub Config(ByVal ParamArray nameValue As String())
        Dim xml As String = "<Config>"
        For i As Integer = 0 To nameValue.Length - 1 Step 2
            xml &= "<" & nameValue(i) & ">" & nameValue(i + 1) & "</" & nameValue(i) & ">"
        Next
        Write("Config/Config.xml", xml & "</Config>")
    End Sub

    ''' <summary>The installed version file Config/Web-e-TDS45.xml: every component 2.0 but Entity and TDSversion.</summary>
    Public Sub Versions(ByVal entity As String, ByVal tdsVersion As String)
        Write("Config/Web-e-TDS45.xml", "<LiveUpdate><Entity>" & entity & "</Entity><DALC>2.0</DALC><BLL>2.0</BLL><Controllar>2.0</Controllar><TDS>2.0</TDS>" &
              "<TDSLiveupdate>2.0</TDSLiveupdate><webetdsServer>2.0</webetdsServer><Other>2.0</Other><Reports>2.0</Reports><TDSversion>" & tdsVersion & "</TDSversion></LiveUpdate>")
    End Sub

    ''' <summary>Starts TDSLiveUpdate.exe here through the driver and waits for it to end; returns the message boxes shown,
    ''' one line each. With stopAtMessage the run is ended once a message box was answered. running: a program started
    ''' first, as the software in use. The run has a process namespace of its own, so that the program's process scans see
    ''' only its own processes (under Mono, reading the name of a process that ends meanwhile throws); its children end with it.</summary>
    Public Function Run(Optional ByVal answers As String = "", Optional ByVal cancel As Boolean = False, Optional ByVal stopAtMessage As Boolean = False, Optional ByVal running As String = "") As String
        Dim record As String = Dir & ".messages"
        Dim p As New Process()
        p.StartInfo.FileName = "unshare"
        p.StartInfo.Arguments = "--pid --fork --mount-proc --kill-child sh -c '" & If(running = "", "", running & " 60 & ") &
            "mono Liveupdate.Tests.exe ""$0"" ""$1"" $2; r=$?; sleep 2; exit $r' " & record & " """ & answers & """ " & If(cancel, "cancel", "")
        p.StartInfo.WorkingDirectory = Dir
        p.StartInfo.UseShellExecute = False
        p.StartInfo.EnvironmentVariables("MONO_IOMAP") = "all"
        p.Start()
        Dim limit As Date = Date.Now.AddSeconds(150)
        Do Until p.WaitForExit(500) OrElse Date.Now > limit OrElse (stopAtMessage AndAlso File.Exists(record))
        Loop
        Ended = p.HasExited
        If Not Ended Then
            Thread.Sleep(1000)
            p.Kill()
            p.WaitForExit()
        End If
        Return If(File.Exists(record), File.ReadAllText(record), "")
    End Function

    ''' <summary>Waits up to 10 s for name to hold text times times (for what the program's children write after it ended).</summary>
    Public Function WaitFor(ByVal name As String, ByVal text As String, Optional ByVal times As Integer = 1) As Boolean
        For n As Integer = 1 To 40
            If If(Read(name), "").Split({text}, StringSplitOptions.None).Length > times Then Return True
            Thread.Sleep(250)
        Next
        Return False
    End Function
End Class

''' <summary>The stand-in update server on a free loopback port, serving a fresh tree of version 2.0.</summary>
Friend Class Site
    Implements IDisposable
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "liveupdate-tests", Guid.NewGuid().ToString("N"))
    Public ReadOnly Url As String
    Public ReadOnly Server As UpdateServer.Server

    Public Sub New(Optional ByVal start As Boolean = True)
        UpdateServer.Server.MakeTree(Root, "2.0", AppDomain.CurrentDomain.BaseDirectory)
        Dim probe As New Global.System.Net.Sockets.TcpListener(Global.System.Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, Global.System.Net.IPEndPoint).Port
        probe.Stop()
        Url = "http://127.0.0.1:" & port
        Server = New UpdateServer.Server(Root, port)
        If start Then Server.Start(300)
    End Sub

    Public ReadOnly Property Fw45 As String
        Get
            Return Path.Combine(Root, "LiveUpdate", "webetds", "fw45")
        End Get
    End Property

    ''' <summary>The requests the server answered whose line holds text.</summary>
    Public Function Requests(ByVal text As String) As String()
        SyncLock Server.Requests
            Return Server.Requests.Where(Function(r) r.Contains(text)).ToArray()
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Stop()
        Directory.Delete(Root, True)
    End Sub
End Class
