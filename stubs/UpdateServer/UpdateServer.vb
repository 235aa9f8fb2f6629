' Stand-in for the update server: serves a folder over HTTP on 127.0.0.1 (GET and HEAD, Range requests, proxy-form URLs) for a bounded time, and makes the tree the updater reads.
Public Class Server
    ''' <summary>One line per request: method, target, Range header, status.</summary>
    Public ReadOnly Requests As New List(Of String)
    Private ReadOnly root As String
    Private ReadOnly listener As TcpListener
    Private stopper As Timer

    Public Sub New(ByVal root As String, ByVal port As Integer)
        Me.root = Path.GetFullPath(root).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        listener = New TcpListener(IPAddress.Loopback, port)
    End Sub

    ''' <summary>Starts answering on a background thread; the server stops by itself after seconds.</summary>
    Public Sub Start(ByVal seconds As Integer)
        listener.Start()
        stopper = New Timer(Sub() [Stop](), Nothing, seconds * 1000, Timeout.Infinite)
        Dim t As New Thread(Sub()
                                Try
                                    Do
                                        Dim c As TcpClient = listener.AcceptTcpClient()
                                        ThreadPool.QueueUserWorkItem(Sub() Answer(c))
                                    Loop
                                Catch ex As SocketException
                                Catch ex As ObjectDisposedException
                                End Try
                            End Sub)
        t.IsBackground = True
        t.Start()
    End Sub

    Public Sub [Stop]()
        listener.Stop()
    End Sub

    Private Sub Answer(ByVal client As TcpClient)
        Try
            Using client
                client.ReceiveTimeout = 10000
                Dim stream As NetworkStream = client.GetStream()
                Dim reader As New StreamReader(stream, Text.Encoding.ASCII)
                Dim request As String = reader.ReadLine()
                If request Is Nothing Then Return
                Dim range As String = ""
                Do
                    Dim h As String = reader.ReadLine()
                    If String.IsNullOrEmpty(h) Then Exit Do
                    If h.StartsWith("Range:", StringComparison.OrdinalIgnoreCase) Then range = h.Substring(6).Trim()
                Loop
                Dim parts As String() = request.Split(" "c)
                Dim target As String = parts(1)
                If target.StartsWith("http://", StringComparison.OrdinalIgnoreCase) Then target = New Uri(target).AbsolutePath
                Dim file As String = Path.GetFullPath(Path.Combine(root, Uri.UnescapeDataString(target.Split("?"c)(0)).TrimStart("/"c)))

                Dim status As String = "404 Not Found"
                Dim head As String = "Content-Length: 0" & vbCrLf
                Dim first, last As Long
                If file.StartsWith(root) AndAlso IO.File.Exists(file) Then
                    Dim size As Long = New FileInfo(file).Length
                    first = 0
                    last = size - 1
                    status = "200 OK"
                    head = ""
                    Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(range, "^bytes=(\d*)-(\d*)$")
                    ' Only one range in the form bytes=first-last or bytes=-suffix is honoured; a
                    ' list of ranges or another unit is ignored and the whole file goes out with
                    ' 200, where servers that support ranges usually answer a list with a
                    ' multipart body.
                    If m.Success AndAlso m.Value <> "bytes=-" Then
                        If m.Groups(1).Value = "" Then
                            first = Math.Max(0, size - CLng(m.Groups(2).Value))
                        Else
                            first = CLng(m.Groups(1).Value)
                            If m.Groups(2).Value <> "" Then last = Math.Min(last, CLng(m.Groups(2).Value))
                        End If
                        status = "206 Partial Content"
                        head = "Content-Range: bytes " & first & "-" & last & "/" & size & vbCrLf
                        If first > last Then
                            status = "416 Range Not Satisfiable"
                            head = "Content-Range: bytes */" & size & vbCrLf
                            last = first - 1
                        End If
                    End If
                    head &= "Content-Length: " & (last - first + 1) & vbCrLf & "Accept-Ranges: bytes" & vbCrLf
                End If
                SyncLock Requests
                    Requests.Add(request & " [" & range & "] " & status)
                End SyncLock
                Console.WriteLine(request & " [" & range & "] " & status)

                ' Each answer closes the connection and carries no Content-Type, whereas HTTP/1.1
                ' keeps connections open by default.
                Dim header As Byte() = Text.Encoding.ASCII.GetBytes("HTTP/1.1 " & status & vbCrLf & head & "Connection: close" & vbCrLf & vbCrLf)
                stream.Write(header, 0, header.Length)
                ' Any method other than GET, not just HEAD, gets the same headers with no body,
                ' where an HTTP server would answer an unsupported method with 405 or 501.
                If parts(0) = "GET" AndAlso status.StartsWith("20") Then
                    Using f As New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                        f.Position = first
                        Dim buf(8191) As Byte
                        Dim left As Long = last - first + 1
                        Do While left > 0
                            Dim n As Integer = f.Read(buf, 0, CInt(Math.Min(buf.Length, left)))
                            If n <= 0 Then Exit Do
                            stream.Write(buf, 0, n)
                            left -= n
                        Loop
                    End Using
                End If
            End Using
        Catch ex As IOException
        Catch ex As SocketException
        End Try
    End Sub

    ''' <summary>Each zip the updater fetches from fw45/ and the installed files it holds (entry paths are relative to the install folder).</summary>
    Public Shared ReadOnly Components As String()() = {
        New String() {"Entity_45.zip", "Entity.dll"},
        New String() {"DALC_45.zip", "DALC.dll"},
        New String() {"BLL_45.zip", "BLL.dll"},
        New String() {"Controllar_45.zip", "Controllar.dll"},
        New String() {"Web-e-tds_45.zip", "Web-e-TDS.exe"},
        New String() {"TDSLiveupdate1_45.zip", "TDSLiveUpdate.exe"},
        New String() {"WEB-e-TDSServer_45.zip", "TDSeServer.exe"},
        New String() {"Other_45.zip", "BackupRestore.exe", "ImportPreviousYear.exe", "RepairTable.exe", "PreviousYear.exe", "RegisterCOM.exe"},
        New String() {"Reports_45.zip", "Reports/Reports.txt"}}

    ''' <summary>Writes root/LiveUpdate/webetds/fw45/: the version XML (every element = version) and the nine zips. A file found in filesDir goes in as it is;
    ''' any other is made up: its name and version, then 100 KB of filler.</summary>
    Public Shared Sub MakeTree(ByVal root As String, ByVal version As String, ByVal filesDir As String)
        Dim dir As String = Path.Combine(root, "LiveUpdate", "webetds", "fw45")
        Directory.CreateDirectory(dir)
        Dim xml As String = "<?xml version=""1.0"" encoding=""utf-8""?>" & vbCrLf & "<LiveUpdate>" & vbCrLf
        For Each e As String In {"Entity", "DALC", "BLL", "Controllar", "TDS", "TDSLiveupdate", "webetdsServer", "Other", "Reports", "TDSversion"}
            xml &= "  <" & e & ">" & version & "</" & e & ">" & vbCrLf
        Next
        File.WriteAllText(Path.Combine(dir, "Web-e-TDS45.xml"), xml & "</LiveUpdate>" & vbCrLf)
        For Each c As String() In Components
            Using zip As New Ionic.Zip.ZipFile()
                For Each name As String In c.Skip(1)
                    Dim given As String = If(filesDir Is Nothing, "", Path.Combine(filesDir, name))
                    If File.Exists(given) Then
                        zip.AddEntry(name, File.ReadAllBytes(given))
                    Else
                        Dim filler(102399) As Byte
                        Call New Random(name.Length).NextBytes(filler)
                        zip.AddEntry(name, Text.Encoding.ASCII.GetBytes(name & " " & version & vbCrLf).Concat(filler).ToArray())
                    End If
                Next
                zip.Save(Path.Combine(dir, c(0)))
            End Using
        Next
    End Sub
End Class

Module Program
    Function Main(ByVal args As String()) As Integer
        If args.Length >= 3 AndAlso args(0) = "make" Then
            Server.MakeTree(args(1), args(2), If(args.Length > 3, args(3), Nothing))
            Return 0
        End If
        If args.Length < 3 Then
            Console.Error.WriteLine("usage: UpdateServer FOLDER PORT SECONDS   |   UpdateServer make FOLDER VERSION [FILESFOLDER]")
            Return 1
        End If
        Dim s As New Server(args(0), CInt(args(1)))
        s.Start(CInt(args(2)))
        Console.WriteLine("Serving " & args(0) & " on http://127.0.0.1:" & args(1) & "/ for " & args(2) & " s")
        Thread.Sleep(CInt(args(2)) * 1000)
        Return 0
    End Function
End Module
