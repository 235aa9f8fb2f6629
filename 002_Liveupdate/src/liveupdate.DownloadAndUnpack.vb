Imports System.IO
Imports Ionic.Zip
Imports System.ServiceProcess
Imports System.Xml

Imports System.Security
Imports System.Security.Cryptography
Imports System.Net
Imports BrasatiaDownload
Partial Public Class liveupdate
    Inherits System.Windows.Forms.Form

#Region "Download Variables"

#End Region

#Region "Variables"
#End Region

#Region "DownLoader1"
    Private Sub Download(ByVal sUrl As String, ByVal sFilePath As String)
        ' Retry counter, declared above the FolderSelect label so the GoTo does not reset it.
        ' Tracing a package that is damaged every time: attempts 1, 2 and 3 raise i to 2, 3 and 4,
        ' and attempt 4 sees i > 3 and gives up. That makes four downloads in all.
        Dim i As Integer = 1
        If Not sUrl.ToLower().Contains("http://") AndAlso Not sUrl.ToLower().Contains("https://") Then
            Try
                File.Copy(sUrl, sFilePath, True)
            Catch ex As Exception

            End Try
        Else
            ' Cleared on the first attempt so GetSegement reads the configured segment count. Only
            ' a damaged result sets it again.
            IsDownloadFail = False

' Retry target. Proxy settings are read again and a new download is queued on every pass.
FolderSelect:
            Dim ProxyHost As String = ""
            Dim ProxyPort As Integer = 0
            Dim ProxyUname As String = ""
            Dim ProxyPwd As String = ""
            Try
                WriteLog("Fetching Proxy Sttings")
                ' The locals above are passed ByRef. If the proxy file cannot be loaded they keep
                ' their empty values, and the ResetProxy branch runs.
                getproxySetting(Application.StartupPath, ProxyHost, ProxyPort, ProxyUname, ProxyPwd)
                Dim MyProxyServer As New BrasatiaDownload.Ext.Protocols.ProxyLAN
                ' A proxy is applied only when both a host and a positive port were read. A host
                ' with port 0 resets instead.
                If ProxyHost.Length > 0 And ProxyPort > 0 Then
                    ' The password itself never reaches the log. Only a mask shows whether one was
                    ' set.
                    WriteLog("proxy = " + ProxyHost.ToString() + vbNewLine + "port = " + ProxyPort.ToString() + vbNewLine + "Uid = " + ProxyUname + vbNewLine + "Pwd = " + If(ProxyPwd.Length > 0, "****", ""))
                    MyProxyServer.setProxy(ProxyHost, ProxyPort, ProxyUname, ProxyPwd)
                Else
                    MyProxyServer.ResetProxy()
                End If
            Catch ex As Exception

            End Try

            ' Requests go out without waiting for a 100-Continue reply from the server or proxy.
            ServicePointManager.Expect100Continue = False

            Try
                Dim MyLocation As New BrasatiaDownload.ResourceLocation
                MyLocation.URL = sUrl
                WriteLog("downloading Location = " + sUrl)
                ' The segment count comes from GetSegement, which returns 1 on a retry after a
                ' damaged download.
                Dim download As BrasatiaDownload.Downloader = BrasatiaDownload.DownloadManager.Instance.Add_BackGround(MyLocation, Nothing, sFilePath, GetSegement(), True)

                Threading.Thread.Sleep(1000)
                ' Polls once a second, after an initial wait, until the file size is known or the
                ' download has ended. The size is needed to scale the progress bar.
                Do
                    System.Threading.Thread.Sleep(1000)
                Loop Until download.State = BrasatiaDownload.Core.DownloaderState.Finished Or download.State = BrasatiaDownload.Core.DownloaderState.Stopped Or download.RemoteFileInfo IsNot Nothing
                ' A download stopped before the server told its size has no RemoteFileInfo; it goes
                ' on to the check below, where a missing file counts as damaged.
                If download.RemoteFileInfo IsNot Nothing Then
                    ' The bar works in whole kilobytes. For example, 5,242,880 bytes gives a
                    ' Maximum of 5120.
                    ProgressBar1.Maximum = CInt(download.RemoteFileInfo.FileSize) \ 1024
                    WriteLog("ProgressBar1.MaxValue = CInt(download.RemoteFileInfo.FileSize) \ 1024 == " + CInt(download.RemoteFileInfo.FileSize).ToString + "\ 1024 = " + (CInt(download.RemoteFileInfo.FileSize) \ 1024).ToString)
                End If
                ' Polls without sleeping. DoEvents keeps the form painting and responsive while
                ' this loop holds the UI thread.
                Do
                    Try
                        ProgressBar1.Value = CInt(download.Transfered) \ 1024
                        Application.DoEvents()
                        Me.Text = "LiveUpdate ( " + ProgressBar1.Value.ToString + " Of " + ProgressBar1.Maximum.ToString + " KB Downloaded)"
                        If download.State = BrasatiaDownload.Core.DownloaderState.Finished Or download.State = BrasatiaDownload.Core.DownloaderState.Stopped Then
                            WriteLog("download.State=" + CByte(download.State).ToString)
                            Exit Do
                        End If
                    Catch ex As Exception
                        WriteLog("ProgressBar Exception = " + ex.Message)
                        ' Setting Value above Maximum throws. Raising Maximum to the transferred
                        ' size lets the next pass set Value without error. This covers a size that
                        ' was never known (Maximum still at its default) or that was smaller than
                        ' what arrived.
                        ProgressBar1.Maximum = CInt(download.Transfered) \ 1024
                        WriteLog("ProgressBar1.MaxValue = CInt(download.Transfered) \ 1024 ==" + ProgressBar1.Maximum.ToString)
                    End Try
                Loop
                WriteLog("Download=1")
                ' Runs after every download, including one that stopped early. A missing or
                ' damaged file is deleted and downloaded again.
                If utilcls.IsZipCorrepted(sFilePath) Then
                    WriteLog("Download=2")
                    If i > 3 Then
                        MessageBox.Show("Downloaded update has been corrupted." & vbNewLine & "Please contact to vender.", "Web-e-TDS Downloader", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ' After the final failed attempt the software is relaunched and End
                        ' terminates the updater. LoadData's own failure handling is skipped.
                        RunSoftwares()
                        End
                    Else
                        WriteLog("Download=3")
                        i += 1
                        ' Forces a single-segment download on the retry through GetSegement.
                        IsDownloadFail = True
                        File.Delete(sFilePath)
                        GoTo FolderSelect
                    End If
                End If
                ' Logs only the text after the last slash. For example, "x/y/pkg.zip" logs
                ' "pkg.zip".
                WriteLog(sUrl.ToString.Substring(sUrl.LastIndexOf("/") + 1).ToString + " Download Complete")
            Catch ex As Exception
                WriteLog(ex.Message.ToString + ":Download")
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Gives the segment count for a download. A retry always gets 1. Otherwise the value is read
    ''' from settings\segment.xml, and a missing file or any read error gives 5. A non-numeric value
    ''' passes through Val and becomes 0.
    ''' </summary>
    Private Function GetSegement() As Integer
        If IsDownloadFail Then
            WriteLog("GetSegement = 1")
            Return 1
        Else
            If File.Exists(Application.StartupPath & "\settings\segment.xml") Then

                Try
                    Dim setting As XmlDocument = New XmlDocument
                    setting.Load(Application.StartupPath & "\settings\segment.xml")
                    WriteLog("GetSegement = " + setting.SelectSingleNode("root/seg").InnerText)
                    Return CInt(Val(setting.SelectSingleNode("root/seg").InnerText))
                Catch ex As Exception
                    WriteLog("GetSegement = 5 And Exception = " + ex.Message)
                    Return 5
                End Try
            End If
            WriteLog("GetSegement = 5")
            Return 5
        End If
    End Function
    ''' <summary>
    ''' Callback for a chain of asynchronous stream reads. Each completed read is written to the
    ''' file, added to the running total and shown on the bar, and then the next read of up to 8192
    ''' bytes is started. _DataBuffer must hold at least 8192 bytes.
    ''' </summary>
    Private Sub AsynDownload(ByVal ar As System.IAsyncResult)
        Try

            ' A result of 0 means the end of the stream. Everything is closed and recived is set
            ' so the waiting code can move on.
            Dim BytesSize As Integer = _oStream.EndRead(ar)
            If BytesSize < 1 Then
                _oStream.Close()
                _oFile.Close()
                _oWebClient.Dispose()
                ProgressBar1.Value = 0
                recived = True
                Return
            End If
            Me._iTotalBytes += BytesSize
            Dim args() As Object = {Me._iTotalBytes}
            Me._oFile.Write(Me._DataBuffer, 0, BytesSize)
            ' The callback runs off the UI thread, so the bar update is marshalled through Invoke.
            Me.Invoke(New BarInvoker(AddressOf DisplayBar), args)
            Me._oStream.BeginRead(Me._DataBuffer, 0, 8192, New AsyncCallback(AddressOf AsynDownload), Nothing)
        Catch ex As Exception
            WriteLog(ex.Message.ToString + ":AsynDownload")
            ' On an error the streams are closed and recived is still set. A waiter is never left
            ' blocked, but the file may be incomplete.
            If _oStream IsNot Nothing Then _oStream.Close()
            If _oFile IsNot Nothing Then _oFile.Close()
            recived = True
        End Try
    End Sub
    ' Sub thats handle's the controls of progressbar
    Private Sub DisplayBar(ByVal byteCount As Integer)
        ' Updates only while the kilobyte count stays below Maximum, which keeps Value in range.
        ' For example, with Maximum 100 and byteCount 102400 the result is 100, and the update is
        ' skipped.
        If ProgressBar1.Maximum > byteCount \ 1024 Then
            ProgressBar1.Value = byteCount \ 1024
            Refresh()
            Me.Text = "Live Update ( " + ProgressBar1.Value.ToString + " Of " + ProgressBar1.Maximum.ToString + " KB Downloaded)"
        End If
    End Sub

    ''' <summary>
    ''' Returns the port text from Config\PortSetting.xml. A missing file, a missing node or blank
    ''' text gives "3306".
    ''' </summary>
    Private Function PortNo() As String
        Dim DBPort As String = String.Empty
        Try
            Dim PortXmlDoc As XmlDocument = New XmlDocument
            If File.Exists(Application.StartupPath & "\Config\PortSetting.xml") Then
                PortXmlDoc.Load(Application.StartupPath & "\Config\PortSetting.xml")
                DBPort = PortXmlDoc.SelectSingleNode("root/port").InnerText.Trim()
            End If
        Catch ex As Exception
        End Try
        If (DBPort.Length = 0) Then DBPort = "3306"
        Return DBPort
    End Function
#End Region


    ''' <summary>
    ''' Decrypts a DES-encrypted file and returns its whole content as text, using the same key
    ''' bytes for both key and IV. Any error, such as a key of the wrong length or a missing file,
    ''' is swallowed and the function returns Nothing.
    ''' </summary>
    Public Function DecryptFile(ByVal sInputFilename As String, ByVal sKey As String) As String
        Try

            Dim DES As New DESCryptoServiceProvider()

            'A 64 bit key and IV is required for this provider.
            '"8 ascii charecters"     
            DES.Key = System.Text.Encoding.ASCII.GetBytes(sKey)
            DES.IV = System.Text.Encoding.ASCII.GetBytes(sKey)

            'Create a file stream to read the encrypted file back.
            Dim fsread As New FileStream(sInputFilename, FileMode.Open, FileAccess.Read)
            'Create a DES decryptor from the DES instance.
            Dim desdencrypt As ICryptoTransform = DES.CreateDecryptor()
            'Create crypto stream set to read and do a 
            'DES decryption transform on incoming bytes.
            Dim cryptostreamDecr As New CryptoStream(fsread, desdencrypt, CryptoStreamMode.Read)
            'Read the contents of the decrypted file.
            Dim fsDecrypted As New StreamReader(cryptostreamDecr)
            ' StreamReader decodes with its default UTF-8 encoding unless a byte order mark says
            ' otherwise.
            Dim pass As String = fsDecrypted.ReadToEnd
            fsread.Close()
            cryptostreamDecr.Close()
            Return pass
        Catch ex As Exception

        End Try

    End Function

#Region "Move Files "

    ''' <summary>
    ''' Unpacks each archive from the delivery folder into the install folder. NewUpdate is used
    ''' when PortTransfer.dll is present, otherwise Temp. The XML files there are skipped and
    ''' handled separately by LoadData.
    ''' </summary>
    Private Sub movefile()
        Dim DirRG As DirectoryInfo
        If File.Exists(Application.StartupPath + "\PortTransfer.dll") = True Then
            DirRG = New DirectoryInfo(Application.StartupPath + "\NewUpdate")
        Else
            DirRG = New DirectoryInfo(Application.StartupPath + "\Temp")
        End If
        Dim finfo As FileInfo
        For Each finfo In DirRG.GetFiles
            ' The extension test is case-sensitive, so only a lowercase .xml is skipped.
            If Not Path.GetExtension(finfo.Name) = ".xml" Then
                ' Only one family of archives is installed. Names containing "_45" are used on the
                ' 4.5 framework, and all other names are used otherwise.
                If IsNew4_5FW Then
                    If finfo.Name.Contains("_45") Then
                        unpack(finfo.FullName, Application.StartupPath)
                    End If
                Else
                    If Not finfo.Name.Contains("_45") Then
                        unpack(finfo.FullName, Application.StartupPath)
                    End If
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Moves each strSQL node from Procedures.xml under the first CrePro element of OtherProce.xml,
    ''' then resets Procedures.xml to an empty root. If an error happens partway, the nodes already
    ''' saved stay in OtherProce.xml while Procedures.xml is left intact. A later run would append
    ''' them again.
    ''' </summary>
    Private Sub MoveProcToOther()
        Dim XMLCrePro, XMLOtherProce As New XmlDocument
        Dim Listele As XmlNodeList, NewNode As XmlNode
        Try
            XMLCrePro.Load(Application.StartupPath & "\config\Procedures.xml")
            Listele = XMLCrePro.SelectNodes("CrePro/strSQL")
            For Each NewNode In Listele
                ' The target is reloaded and saved for each node, so every append is on disk
                ' before the next one starts.
                XMLOtherProce.Load(Application.StartupPath & "\config\OtherProce.xml")
                Dim DocNodel As XmlNodeList = XMLOtherProce.SelectNodes("CrePro")
                DocNodel(0).InnerXml = DocNodel(0).InnerXml + vbNewLine + NewNode.OuterXml
                XMLOtherProce.Save(Application.StartupPath & "\config\OtherProce.xml")
            Next
            If File.Exists(Application.StartupPath & "\config\Procedures.xml") Then
                File.Delete(Application.StartupPath & "\config\Procedures.xml")
                Dim St As New StreamWriter(Application.StartupPath & "\config\Procedures.xml")
                St.Write("<CrePro></CrePro>")
                St.Close()
            End If
        Catch ex As Exception
        End Try
    End Sub


#End Region

#Region "zip/unzip"

    ''' <summary>
    ''' Extracts every entry of the archive into InstallDir and overwrites existing files. Each
    ''' entry has its own Try, so one bad entry does not stop the rest.
    ''' </summary>
    Private Sub unpack(ByVal tempFile As String, ByVal InstallDir As String)
        Try
            Dim zip As New ZipFile(tempFile)
            ' The base folder is fully resolved and ends with a separator. Without the separator,
            ' a sibling folder such as "App2" would pass the prefix test for "App".
            Dim baseDir As String = Path.GetFullPath(If(String.IsNullOrEmpty(InstallDir), ".", InstallDir))
            If Not baseDir.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
                baseDir &= Path.DirectorySeparatorChar
            End If
            For Each e As ZipEntry In zip.Entries
                Try
                    Dim targetPath As String = Path.GetFullPath(Path.Combine(baseDir, e.FileName))
                    ' Entries that resolve outside the base are skipped. For example, with base
                    ' C:\App\ an entry "..\x.dll" resolves to C:\x.dll and is not extracted.
                    If Not targetPath.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase) Then
                        WriteLog("UnPack Skipping entry outside install folder : " + e.FileName)
                        Continue For
                    End If
                    e.Extract(InstallDir, ExtractExistingFileAction.OverwriteSilently)
                Catch ex As Exception
                    WriteLog("UnPack Extract Exception : " + ex.Message)
                End Try
            Next
        Catch ex As Exception
            WriteLog("UnPack Creating Instance Ionic.Zip.ZipFile Exception : " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' ZipError handler. It marks the failing entry as skipped so extraction carries on with the
    ''' next one.
    ''' </summary>
    Public Sub UnZipError(ByVal sender As Object, ByVal e As Ionic.Zip.ZipErrorEventArgs)
        Try

            WriteLog("UnZip Skipping : " + e.FileName)
            e.CurrentEntry.ZipErrorAction = ZipErrorAction.Skip
            WriteLog("UnZip Skipped : " + e.FileName)
        Catch ex As Exception
            WriteLog("UnZipError Skiping Exception : " + ex.Message)
        End Try
    End Sub
#End Region

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Disabled first so the long LoadData run cannot be started again by a later tick.
        Timer1.Enabled = False
        If varserver > varclient Then
            Try
                If MultiUserInstalled Then
                    ' The machine counts as the server when the configured server name matches its
                    ' host name, "localhost" or its IP address. Only then are the
                    ' Liveupdate\Webetds folders created.
                    If ReadServerName().ToLower = Dns.GetHostName.ToLower OrElse ReadServerName().ToLower = "localhost" OrElse GetIPAddress().Trim = ReadServerName().Trim Then
                        If Not Directory.Exists(Application.StartupPath + "\Liveupdate") Then
                            Directory.CreateDirectory(Application.StartupPath + "\Liveupdate")
                        End If
                        If Not Directory.Exists(Application.StartupPath + "\Liveupdate\Webetds") Then
                            Directory.CreateDirectory(Application.StartupPath + "\Liveupdate\Webetds")
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try
            LoadData()
        End If
    End Sub

#Region "Start Service"
    Public Sub StartTaxSRV()
        Try
            WriteLog("TaxSrv Instance = " & Process.GetProcessesByName("TaxSrv").Length)
            WriteLog("TaxSrv~1 Instance = " & Process.GetProcessesByName("TaxSrv~1").Length)
            WriteLog("TaxSrv~2 Instance = " & Process.GetProcessesByName("TaxSrv~2").Length)

            WriteLog("TaxSrv ISClosedByUs = " & IsClosedByUs)
            ' The service is started only when none of the three process names is running and the
            ' flag shows it was closed by this updater.
            If Process.GetProcessesByName("TaxSrv").Length = 0 AndAlso Process.GetProcessesByName("TaxSrv~1").Length = 0 AndAlso Process.GetProcessesByName("TaxSrv~2").Length = 0 AndAlso IsClosedByUs = True Then
                Dim sc As ServiceController = New ServiceController("BrasatiaServer")
                Select Case sc.Status
                    Case ServiceControllerStatus.Stopped
                        WriteLog("Start Service When Stoped")
                    Case ServiceControllerStatus.Paused
                        WriteLog("Start Service When Paused")
                End Select
                If (sc.Status = ServiceControllerStatus.Stopped OrElse sc.Status = ServiceControllerStatus.Paused) Then
                    Try

                        ' net.exe is launched without waiting, so the service may still be
                        ' starting when the next step runs.
                        Dim ProcessObj As Process = New Process()
                        With ProcessObj.StartInfo
                            .FileName = "Net.exe"
                            .Arguments = "Start BrasatiaServer 5"
                        End With
                        ProcessObj.Start()
                        WriteLog("BrasatiaServer Service Start ")
                    Catch ex As Exception
                        WriteLog("on start BrasatiaServer Srvice function Exception = " + ex.Message)
                    End Try
                End If
            End If
        Catch ex As Exception
            WriteLog("StartTaxSRV Error : " + ex.Message)
        End Try
    End Sub

    Public Sub StartWebteltdsServiceUtil()
        Try
            WriteLog("TDS_WindowsService Instance = " & Process.GetProcessesByName("TDS_WindowsService").Length)
            WriteLog("TDS_Wi~1 Instance = " & Process.GetProcessesByName("TDS_Wi~1").Length)
            WriteLog("TDS_Wi~2 Instance = " & Process.GetProcessesByName("TDS_Wi~2").Length)

            WriteLog("TDS_Wi ISClosedByUs = " & IsClosedByUs)
            If Process.GetProcessesByName("TDS_WindowsService").Length = 0 AndAlso Process.GetProcessesByName("TDS_Wi~1").Length = 0 AndAlso Process.GetProcessesByName("TDS_Wi~2").Length = 0 AndAlso IsClosedByUs = True Then
                Dim sc As ServiceController = New ServiceController("WebteltdsServiceUtil")
                Select Case sc.Status
                    Case ServiceControllerStatus.Stopped
                        WriteLog("Start Service When Stoped")
                    Case ServiceControllerStatus.Paused
                        WriteLog("Start Service When Paused")
                End Select
                If (sc.Status = ServiceControllerStatus.Stopped OrElse sc.Status = ServiceControllerStatus.Paused) Then
                    Try

                        Dim ProcessObj As Process = New Process()
                        With ProcessObj.StartInfo
                            .FileName = "Net.exe"
                            .Arguments = "Start WebteltdsServiceUtil 5"
                        End With
                        ProcessObj.Start()
                        WriteLog("WebteltdsServiceUtil Service Start ")
                    Catch ex As Exception
                        WriteLog("on start WebteltdsServiceUtil Srvice function Exception = " + ex.Message)
                    End Try
                End If
            End If
        Catch ex As Exception
            WriteLog("StartWebteltdsServiceUtil Error : " + ex.Message)
        End Try
    End Sub
#End Region

    Private Sub liveupdate_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        ' Swaps the foreground and background colours on each tick, which makes the button blink
        ' while the mouse is over it.
        If btn_cancel.ForeColor = Color.DarkBlue Then
            btn_cancel.ForeColor = Color.LightSteelBlue
            btn_cancel.BackColor = Color.DarkBlue
        Else
            btn_cancel.ForeColor = Color.DarkBlue
            btn_cancel.BackColor = Color.LightSteelBlue
        End If
    End Sub

    Private Sub btn_cancel_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_cancel.MouseEnter
        Timer2.Enabled = True
    End Sub

    Private Sub btn_cancel_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_cancel.MouseLeave
        ' Stops the blinking and restores the normal colours, whatever state the last tick left.
        Timer2.Enabled = False
        btn_cancel.ForeColor = Color.DarkBlue
        btn_cancel.BackColor = Color.LightSteelBlue
    End Sub

    ''' <summary>
    ''' Reads proxy host, port, user and password from Settings\proxySetting.xml. Each field has its
    ''' own Try, so a missing node defaults only that field, to "" or 0. A non-numeric port becomes
    ''' 0 through Val. If the file cannot be parsed, the ByRef arguments keep their incoming values.
    ''' </summary>
    Public Sub getproxySetting(ByVal path As String, ByRef name As String, ByRef port As Integer, ByRef uname As String, ByRef pwd As String)
        Dim proxyxml As String = path + "\Settings\proxySetting.xml"
        Try
            If (File.Exists(proxyxml)) Then
                Dim readxml As XmlDocument = New XmlDocument()
                readxml.Load(proxyxml)
                Try
                    ' InnerXml keeps escaped characters as entities, so "&amp;" in the file comes
                    ' back as "&amp;" and not "&".
                    name = readxml.SelectSingleNode("root/name").InnerXml
                Catch ex As Exception
                    name = ""
                End Try
                Try
                    port = CInt(Val(readxml.SelectSingleNode("root/port").InnerXml))
                Catch ex As Exception
                    port = 0
                End Try
                Try
                    uname = readxml.SelectSingleNode("root/username").InnerXml
                Catch ex As Exception
                    uname = ""
                End Try
                Try
                    pwd = readxml.SelectSingleNode("root/password").InnerXml
                Catch ex As Exception
                    pwd = ""
                End Try
            Else
                name = ""
                port = 0
                uname = ""
                pwd = ""
            End If
        Catch ex As Exception

        End Try

    End Sub
  
    Private Sub liveupdate_GiveFeedback(ByVal sender As System.Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs) Handles Me.GiveFeedback

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
