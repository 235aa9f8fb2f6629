' Stand-in for the maker's download library (one class set for the names WebtelDownload and BrasatiaDownload): only the members the updater calls, doing real segmented HTTP downloads with Range requests.

Namespace WebtelDownload.Core.Extensions
    Public Interface IExtension
    End Interface
End Namespace

Namespace WebtelDownload.Extension.Protocols
    ''' <summary>The http(s) protocol that DownloadManager speaks; the updater only creates it.</summary>
    Public Class HttpFtpProtocolExtension
        Implements WebtelDownload.Core.Extensions.IExtension
    End Class
End Namespace

Namespace BrasatiaDownload.Core
    ''' <summary>The callers name the two end states differently (Done_Success/Finished and Error/Stopped), so each end state carries both names.</summary>
    Public Enum DownloaderState
        Preparing
        WaitingForReconnect
        Working
        Done_Success
        Finished = Done_Success
        [Error]
        Stopped = [Error]
    End Enum
End Namespace

Namespace BrasatiaDownload.Ext.Protocols
    ''' <summary>The proxy every later download goes through; ResetProxy means a direct connection.</summary>
    Public Class ProxyLAN
        Friend Shared Proxy As IWebProxy

        Public Sub setProxy(ByVal host As String, ByVal port As Integer, ByVal user As String, ByVal pwd As String)
            Dim p As New WebProxy(host, port)
            If user <> "" Then p.Credentials = New NetworkCredential(user, pwd)
            Proxy = p
        End Sub

        Public Sub ResetProxy()
            Proxy = Nothing
        End Sub
    End Class
End Namespace

Namespace BrasatiaDownload
    Public Class ResourceLocation
        Public URL As String
    End Class

    Public Class RemoteFileInfo
        Public FileSize As Long
    End Class

    Public Class DownloadManager
        Public Shared ReadOnly Instance As New DownloadManager

        ''' <summary>Starts the download of location into localFile on background threads, in up to segments Range requests.</summary>
        Public Function Add_BackGround(ByVal location As ResourceLocation, ByVal mirrors As ResourceLocation(), ByVal localFile As String, ByVal segments As Integer, ByVal autoStart As Boolean) As Downloader
            Dim d As New Downloader(location.URL, localFile, Math.Max(1, segments))
            If autoStart Then d.Start()
            Return d
        End Function
    End Class

    Public Class Downloader
        ' A failed request is retried this many times, this many ms apart, before the download ends in Error.
        Private Const Retries As Integer = 5
        Private Const RetryDelay As Integer = 3000

        Private ReadOnly url As String
        Private ReadOnly localFile As String
        Private ReadOnly segments As Integer
        Private done As Long

        Public State As Core.DownloaderState = Core.DownloaderState.Preparing
        Public LastError As Exception
        Public RemoteFileInfo As RemoteFileInfo

        Friend Sub New(ByVal url As String, ByVal localFile As String, ByVal segments As Integer)
            Me.url = url
            Me.localFile = localFile
            Me.segments = segments
        End Sub

        Public ReadOnly Property Transfered As Long
            Get
                Return Interlocked.Read(done)
            End Get
        End Property

        Friend Sub Start()
            Dim t As New Thread(AddressOf Run)
            t.IsBackground = True
            t.Start()
        End Sub

        Private Function NewRequest(ByVal method As String) As HttpWebRequest
            Dim r As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
            r.Method = method
            r.Proxy = Ext.Protocols.ProxyLAN.Proxy
            r.Timeout = 30000
            r.ReadWriteTimeout = 30000
            Return r
        End Function

        Private Sub Run()
            Dim size As Long = -1
            Dim ranges As Boolean = False
            ' Ask for the size and Range support first.
            If Not Attempt(Sub()
                               Using resp As HttpWebResponse = CType(NewRequest("HEAD").GetResponse(), HttpWebResponse)
                                   size = resp.ContentLength
                                   ranges = resp.Headers("Accept-Ranges") = "bytes"
                               End Using
                           End Sub) Then Return
            Dim count As Integer = If(ranges AndAlso size > 0, CInt(Math.Min(segments, size)), 1)
            Using f As New FileStream(localFile, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
                If size > 0 Then f.SetLength(size)
            End Using
            RemoteFileInfo = New RemoteFileInfo With {.FileSize = size}
            State = Core.DownloaderState.Working

            Dim workers As New List(Of Thread)
            Dim failed As Boolean = False
            For s As Integer = 0 To count - 1
                Dim first As Long = If(count = 1, 0, size * s \ count)
                Dim last As Long = If(count = 1, -1, size * (s + 1) \ count - 1)
                Dim w As New Thread(Sub()
                                        If Not Segment(first, last, ranges) Then failed = True
                                    End Sub)
                w.IsBackground = True
                w.Start()
                workers.Add(w)
            Next
            For Each w As Thread In workers
                w.Join()
            Next
            If Not failed Then State = Core.DownloaderState.Done_Success
        End Sub

        ''' <summary>Fetches bytes first..last (last -1: to the end) into their place in the file; a retry resumes where the last try stopped when the server takes ranges.</summary>
        Private Function Segment(ByVal first As Long, ByVal last As Long, ByVal ranges As Boolean) As Boolean
            Dim pos As Long = first
            Return Attempt(Sub()
                               Dim r As HttpWebRequest = NewRequest("GET")
                               If Not ranges Then
                                   Interlocked.Add(done, first - pos)
                                   pos = first
                               ElseIf last >= 0 Then
                                   r.AddRange(pos, last)
                               ElseIf pos > 0 Then
                                   r.AddRange(pos)
                               End If
                               Using resp As WebResponse = r.GetResponse(), body As Stream = resp.GetResponseStream(),
                                     f As New FileStream(localFile, FileMode.Open, FileAccess.Write, FileShare.ReadWrite)
                                   f.Position = pos
                                   Dim buf(8191) As Byte
                                   Do
                                       Dim n As Integer = body.Read(buf, 0, buf.Length)
                                       If n <= 0 Then Exit Do
                                       f.Write(buf, 0, n)
                                       pos += n
                                       Interlocked.Add(done, n)
                                   Loop
                               End Using
                               If last >= 0 AndAlso pos <= last Then Throw New IOException("Connection closed at byte " & pos & " of segment " & first & "-" & last)
                           End Sub)
        End Function

        ''' <summary>Runs work, retrying it on failure; after the last retry the download ends in Error.</summary>
        Private Function Attempt(ByVal work As Action) As Boolean
            For n As Integer = 0 To Retries
                Try
                    work()
                    Return True
                Catch ex As Exception
                    LastError = ex
                    If n = Retries Then Exit For
                    If State <> Core.DownloaderState.Working Then State = Core.DownloaderState.WaitingForReconnect
                    Thread.Sleep(RetryDelay)
                End Try
            Next
            State = Core.DownloaderState.Error
            Return False
        End Function
    End Class
End Namespace
