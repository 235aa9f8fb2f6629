Imports System.IO
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Management
Imports System.ServiceProcess
Imports System.Reflection

Imports System.IO.Compression
Imports System.Security.Cryptography
Imports BrasatiaDownload
Imports BrasatiaDownload.Ext.Protocols
Imports LZF.CLS
Imports Ionic.Zip
Imports Microsoft.VisualBasic.ApplicationServices

Partial Public Class liveupdate
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Gets the update manifest into the Temp folder under the startup path, either by copying it
    ''' from CommonPath when LocalUpdate is set or by a background download through DownloadManager.
    ''' The result is set to True only in the download branch, and only after the downloader reports
    ''' Done_Success. Every other outcome returns False: a failed download, a timeout, an unresolved
    ''' host, and also the local-copy branch.
    ''' </summary>
    Private Function DownloadUpdatexml() As Boolean

        Dim DownloadCompleted As Boolean = False
        WriteLog("Start DownloadUpdatexml = " & IsNew4_5FW)
        Dim url As String
        ' Only a remote update on the 4.5 framework uses the fw45 subfolder. A local 4.5 update
        ' reads Web-e-TDS45.xml from the LiveUpdate root, and the non-4.5 manifest has one path
        ' for both modes.
        If IsNew4_5FW Then
            If LocalUpdate Then
                url = CommonPath & "/LiveUpdate/Web-e-TDS45.xml"
            Else
                url = CommonPath & "/LiveUpdate/webetds/fw45/Web-e-TDS45.xml"
            End If

        Else
            url = CommonPath & "/LiveUpdate/Web-e-TDS.xml"
        End If

        WriteLog("Start DownloadUpdatexml url set url = " & url)

        Dim temppath As String
        Try

            ' Temp is deleted recursively and then recreated, so files left by an earlier run
            ' cannot be read as this run's manifest or packages. Every error here is swallowed, so
            ' the method carries on even when the folder could not be cleared or created.
            If Directory.Exists(Application.StartupPath & "\Temp") Then
                Try
                    Dim di As New DirectoryInfo(Application.StartupPath & "\Temp")
                    di.Delete(True)
                    Directory.CreateDirectory(Application.StartupPath & "\Temp")
                Catch ex As Exception

                End Try
            Else
                Try
                    Directory.CreateDirectory(Application.StartupPath & "\Temp")
                Catch ex As Exception

                End Try
            End If
        Catch ex As Exception

        End Try
        WriteLog("Start DownloadUpdatexml LocalUpdate = " & LocalUpdate)
        ' The Temp file name mirrors the manifest name for the framework (Web-e-TDS45.xml or
        ' Web-e-TDS.xml). compareXML later looks for exactly these names in Temp, so the two
        ' places must be changed together.
        If LocalUpdate Then
            If IsNew4_5FW Then
                temppath = Application.StartupPath & "\Temp\Web-e-TDS45.xml"
            Else
                temppath = Application.StartupPath & "\Temp\Web-e-TDS.xml"
            End If
            WriteLog("Start DownloadUpdatexml temppath = " & temppath)
            ' The copy overwrites any file of the same name. A failure here is not caught, so it
            ' propagates out of this method to the caller.
            File.Copy(url, temppath, True)
        Else

            If IsNew4_5FW Then
                temppath = Application.StartupPath & "\Temp\Web-e-TDS45.xml"
            Else
                temppath = Application.StartupPath & "\Temp\Web-e-TDS.xml"
            End If
            WriteLog("Start DownloadUpdatexml temppath = " & temppath)
            Dim proxy As String = ""
            Dim port As Integer = 0
            Dim uid As String = ""
            Dim pwd As String = ""
            Try
                WriteLog("Fetching Proxy Settings...")
                ' getproxySetting is given the startup path and the four locals. A proxy is
                ' applied only when proxy is non-empty and port is positive after that call;
                ' otherwise ResetProxy is called. Any exception in this block skips the proxy
                ' step, and the download still goes ahead.
                getproxySetting(Application.StartupPath, proxy, port, uid, pwd)
                Dim setP As New ProxyLAN()

                If proxy.Length > 0 And port > 0 Then
                    If uid <> "" And pwd <> "" Then
                    End If
                    ' The password is written to the log as asterisks, while host, port and user
                    ' id are logged in clear.
                    WriteLog("proxy = " & proxy.ToString & vbNewLine & "port = " & port.ToString & vbNewLine & "Uid = " & uid & vbNewLine & "Pwd = ****")
                    setP.setProxy(proxy, port, uid, pwd)
                Else
                    setP.ResetProxy()
                End If
            Catch ex As Exception

            End Try
            ' downloaded counts the one-second polls made while waiting for the server to answer.
            ' It bounds the wait in the loop below.
            Dim downloaded As Integer = 0
            WriteLog("Download url = " & url)
            Dim resaddress As BrasatiaDownload.ResourceLocation = New BrasatiaDownload.ResourceLocation()
            resaddress.URL = url

            ' Add_BackGround starts the transfer into temppath with the segment count from
            ' GetSegement and returns a Downloader. The loops below read its State, LastError and
            ' RemoteFileInfo to learn when the transfer has finished.
            Dim xmlDownload As Downloader = DownloadManager.Instance.Add_BackGround(resaddress, Nothing, temppath, GetSegement(), True)
            System.Threading.Thread.Sleep(1000)
            ' The loop polls once a second. It leaves when the state is Error or Done_Success, or
            ' when RemoteFileInfo is known. It returns False after the tenth poll without any of
            ' these, or as soon as LastError reports an unresolved remote name. Example: with an
            ' unreachable host, the wait is at most about 11 seconds (the 1 s sleep before the
            ' loop plus 10 polls).
            Do
                System.Threading.Thread.Sleep(1000)
                WriteLog("DownloadState: " & xmlDownload.State.ToString)
                If xmlDownload.State = Core.DownloaderState.Error Or xmlDownload.State = Core.DownloaderState.Done_Success Then
                    Exit Do
                End If
                downloaded = downloaded + 1
                If (downloaded >= 10 OrElse (Not xmlDownload.LastError Is Nothing AndAlso xmlDownload.LastError.Message.Contains("The remote name could not be resolved"))) Then
                    DownloadCompleted = False
                    Return DownloadCompleted
                End If

                If Not xmlDownload.RemoteFileInfo Is Nothing Then
                    Exit Do
                End If
            Loop

            ' This loop spins without sleeping or any timeout until the downloader reaches Error
            ' or Done_Success. A transfer that never reaches either state keeps the thread here.
            Do
            Loop Until xmlDownload.State = Core.DownloaderState.Error Or xmlDownload.State = Core.DownloaderState.Done_Success
            If xmlDownload.State = Core.DownloaderState.Error Then
                DownloadCompleted = False
                Return DownloadCompleted
            End If


            DownloadCompleted = True
            WriteLog("xml Download Complete")

        End If

        Return DownloadCompleted
    End Function

    ''' <summary>
    ''' Fills the nine update flags and the List_status entries that say which packages to fetch.
    ''' When the Direct.txt marker is absent, every package is selected. When it is present, the new
    ''' manifest is compared with the installed one tag by tag. Any manifest that fails to load, and
    ''' any local package missing from NewUpdate, falls back to selecting everything. If the overall
    ''' TDSversion is not newer, the method starts the main executable and ends the process instead
    ''' of returning.
    ''' </summary>
    Private Sub compareXML()
        Dim varMainVersion As Double
        Dim varClientVersion As Double
        ' Only the presence of this marker file selects the version comparison. Its contents are
        ' never read.
        If File.Exists(Application.StartupPath & "\Direct.txt") Then
            GoTo DirectUpdate
        End If
' Back is the full-update fallback. It is reached when there is no marker and by every GoTo Back
' below, and each time it first removes local.dll.
Back:
        Try
            If System.IO.File.Exists(Application.StartupPath & "\local.dll") Then
                System.IO.File.Delete(Application.StartupPath & "\local.dll")
            End If
        Catch ex As Exception
        End Try
        ' All nine flags are set to True and all nine labels are listed, so every package is
        ' fetched. Setting varserver to 1 and varclient to 0 records the server as newer than the
        ' client.
        boolentity = True
        booldalc = True
        boolbll = True
        boolctlpayroll = True
        boolwebetds = True
        boolwebetdsLiveUpdate = True
        boolPayrollServer = True
        Other = True
        Reports = True
        varserver = 1
        varclient = 0
        List_status.Items.Clear()
        List_status.Items.Add("Entity Updates")
        List_status.Items.Add("Data Access Logics Updates")
        List_status.Items.Add("Business Logics Updates")
        List_status.Items.Add("Controllar Updates")
        List_status.Items.Add("WEB-e-TDS Updates")
        List_status.Items.Add("LiveUpdates")
        List_status.Items.Add("Server Updates")
        List_status.Items.Add("DCOM Files Updates")
        List_status.Items.Add("Reports Updates")

        ' Exit Sub keeps the fallback path from running on into the comparison code below it.
        Exit Sub
DirectUpdate:
        Try
            ' The marker is removed before comparing, so the next run takes the full-update path
            ' unless the file is created again. A failed delete is ignored.
            File.Delete(Application.StartupPath & "\Direct.txt")
        Catch ex As Exception

        End Try

        Dim localpath As String = String.Empty
        ' The installed manifest comes from Config. On the 4.5 framework, the plain Web-e-TDS.xml
        ' is used when no 4.5 copy exists there.
        If IsNew4_5FW Then
            localpath = Application.StartupPath & "\Config\Web-e-TDS45.xml"
            If Not File.Exists(localpath) Then
                localpath = Application.StartupPath & "\Config\Web-e-TDS.xml"
            End If
        Else
            localpath = Application.StartupPath & "\Config\Web-e-TDS.xml"
        End If
        Dim newxmlpath As String = String.Empty
        ' When PortTransfer.dll is present, the new manifest is read from NewUpdate; otherwise it
        ' is read from Temp, where DownloadUpdatexml puts it. The same 4.5 fallback to the plain
        ' name applies in both cases.
        If File.Exists(Application.StartupPath & "\PortTransfer.dll") Then
            If IsNew4_5FW Then
                newxmlpath = Application.StartupPath & "\NewUpdate\Web-e-TDS45.xml"
                If Not File.Exists(newxmlpath) Then
                    newxmlpath = Application.StartupPath & "\NewUpdate\Web-e-TDS.xml"
                End If
            Else
                newxmlpath = Application.StartupPath & "\NewUpdate\Web-e-TDS.xml"
            End If
        Else
            If IsNew4_5FW Then
                newxmlpath = Application.StartupPath & "\Temp\Web-e-TDS45.xml"
                If Not File.Exists(newxmlpath) Then
                    newxmlpath = Application.StartupPath & "\Temp\Web-e-TDS.xml"
                End If
            Else
                newxmlpath = Application.StartupPath & "\Temp\Web-e-TDS.xml"
            End If

        End If


        ' oldXml is loaded from the new manifest and newxml from the installed one. So below,
        ' every varMainVersion is the offered version and every varClientVersion is the installed
        ' version.
        Dim oldXml As XmlDocument = New XmlDocument()
        Dim newxml As XmlDocument = New XmlDocument()
        Try
            ' If either manifest cannot be loaded or parsed, the method jumps to Back, which
            ' selects a full update.
            oldXml.Load(newxmlpath)
        Catch ex As Exception
            GoTo Back
        End Try
        Try
            newxml.Load(localpath)
        Catch ex As Exception
            GoTo Back
        End Try

        ' Each component uses only the first element with its tag name, and that element's text is
        ' parsed as a Double. A missing tag leaves the value at 0. In these first seven blocks a
        ' non-numeric value throws out of compareXML, because the parsing is not inside a Try.
        ' Example: new Entity 1.5 against installed 1.4 gives 1.5 > 1.4, so the flag is set and
        ' "Entity Updates" is added.
        Dim oldversion As XmlNodeList = oldXml.GetElementsByTagName("Entity")
        Dim newversion As XmlNodeList = newxml.GetElementsByTagName("Entity")
        If Not oldversion Is Nothing Then
            If oldversion.Count > 0 Then
                varMainVersion = Double.Parse(oldversion(0).InnerText)
            End If
        End If

        If Not newversion Is Nothing Then
            If newversion.Count > 0 Then
                varClientVersion = Double.Parse(newversion(0).InnerText)
            End If
        End If
        If varMainVersion > varClientVersion Then
            boolentity = True
            List_status.Items.Add("Entity Updates")
            ' In a local update that has PortTransfer.dll, the package must already be in
            ' NewUpdate, with an _45 suffix on the 4.5 framework. If it is missing, the method
            ' jumps to Back and falls back to the full update.
            If LocalUpdate Then
                If File.Exists(Application.StartupPath & "\PortTransfer.dll") Then
                    If Not File.Exists(Application.StartupPath & "\NewUpdate\" & IIf(IsNew4_5FW, "Entity_45.zip", "Entity.zip")) Then
                        GoTo Back
                    End If
                End If
            End If
        End If
        WriteLog("Compare boolentity =" & boolentity)
        ' Both values are reset before each tag, so a tag missing from one file reads as 0 instead
        ' of keeping the previous component's number.
        varMainVersion = 0
        varClientVersion = 0
        ' Same comparison for the data access package. Equal versions leave booldalc unchanged,
        ' since the flags are only ever set to True here.
        oldversion = oldXml.GetElementsByTagName("DALC")
        newversion = newxml.GetElementsByTagName("DALC")
        If Not oldversion Is Nothing Then
            If oldversion.Count > 0 Then
                varMainVersion = Double.Parse(oldversion(0).InnerText)
            End If
        End If
        If Not newversion Is Nothing Then
            If newversion.Count > 0 Then
                varClientVersion = Double.Parse(newversion(0).InnerText)
            End If
        End If

        If varMainVersion > varClientVersion Then
            booldalc = True
            List_status.Items.Add("Data Access Logics Updates")
            If LocalUpdate Then
                If File.Exists(Application.StartupPath & "\PortTransfer.dll") Then
                    If Not File.Exists(Application.StartupPath & "\NewUpdate\" & IIf(IsNew4_5FW, "DALC_45.zip", "DALC.zip")) Then
                        GoTo Back
                    End If
                End If
            End If
        End If

        WriteLog("Compare booldalc =" & booldalc)
        varMainVersion = 0
        varClientVersion = 0
        ' BLL comparison. As in every block, the offered version must be strictly greater than the
        ' installed one to select the package.
        oldversion = oldXml.GetElementsByTagName("BLL")
        newversion = newxml.GetElementsByTagName("BLL")
        If Not oldversion Is Nothing Then
            If oldversion.Count > 0 Then
                varMainVersion = Double.Parse(oldversion(0).InnerText)
            End If
        End If
        If Not newversion Is Nothing Then
            If newversion.Count > 0 Then
                varClientVersion = Double.Parse(newversion(0).InnerText)
            End If
        End If

        If varMainVersion > varClientVersion Then
            boolbll = True
            List_status.Items.Add("Business Logics Updates")
            If LocalUpdate Then
                If File.Exists(Application.StartupPath & "\PortTransfer.dll") Then
                    If Not File.Exists(Application.StartupPath & "\NewUpdate\" & IIf(IsNew4_5FW, "BLL_45.zip", "BLL.zip")) Then
                        GoTo Back
                    End If
                End If
            End If
        End If
        WriteLog("Compare boolbll =" & boolbll)
        varMainVersion = 0
        varClientVersion = 0
        ' The Controllar tag drives boolctlpayroll, and its local package is Controllar.zip or
        ' Controllar_45.zip.
        oldversion = oldXml.GetElementsByTagName("Controllar")
        newversion = newxml.GetElementsByTagName("Controllar")
        If Not oldversion Is Nothing Then
            If oldversion.Count > 0 Then
                varMainVersion = Double.Parse(oldversion(0).InnerText)
            End If
        End If
        If Not newversion Is Nothing Then
            If newversion.Count > 0 Then
                varClientVersion = Double.Parse(newversion(0).InnerText)
            End If
        End If
        If varMainVersion > varClientVersion Then
            boolctlpayroll = True
            List_status.Items.Add("Controllar Updates")
            If LocalUpdate Then
                If File.Exists(Application.StartupPath & "\PortTransfer.dll") Then
                    If Not File.Exists(Application.StartupPath & "\NewUpdate\" & IIf(IsNew4_5FW, "Controllar_45.zip", "Controllar.zip")) Then
                        GoTo Back
                    End If
                End If
            End If
        End If
        WriteLog("Compare boolctlpayroll =" & boolctlpayroll)
        varMainVersion = 0
        varClientVersion = 0
        ' The manifest tag TDS drives boolwebetds, and its package is named Web-e-TDS.zip or
        ' Web-e-TDS_45.zip.
        oldversion = oldXml.GetElementsByTagName("TDS")
        newversion = newxml.GetElementsByTagName("TDS")
        If Not oldversion Is Nothing Then
            If oldversion.Count > 0 Then
                varMainVersion = Double.Parse(oldversion(0).InnerText)
            End If
        End If
        If Not newversion Is Nothing Then
            If newversion.Count > 0 Then
                varClientVersion = Double.Parse(newversion(0).InnerText)
            End If
        End If
        If varMainVersion > varClientVersion Then
            boolwebetds = True
            List_status.Items.Add("WEB-e-TDS Updates")
            If LocalUpdate Then
                If File.Exists(Application.StartupPath & "\PortTransfer.dll") Then
                    If Not File.Exists(Application.StartupPath & "\NewUpdate\" & IIf(IsNew4_5FW, "Web-e-TDS_45.zip", "Web-e-TDS.zip")) Then
                        GoTo Back
                    End If
                End If
            End If
        End If
        WriteLog("Compare boolwebetds =" & boolwebetds)
        varMainVersion = 0
        varClientVersion = 0
        ' The TDSLiveupdate tag maps to the package named TDSLiveupdate1, with _45 appended on the
        ' 4.5 framework.
        oldversion = oldXml.GetElementsByTagName("TDSLiveupdate")
        newversion = newxml.GetElementsByTagName("TDSLiveupdate")
        If Not oldversion Is Nothing Then
            If oldversion.Count > 0 Then
                varMainVersion = Double.Parse(oldversion(0).InnerText)
            End If
        End If
        If Not newversion Is Nothing Then
            If newversion.Count > 0 Then
                varClientVersion = Double.Parse(newversion(0).InnerText)
            End If
        End If
        If varMainVersion > varClientVersion Then
            boolwebetdsLiveUpdate = True
            List_status.Items.Add("LiveUpdates")
            If LocalUpdate Then
                If File.Exists(Application.StartupPath & "\PortTransfer.dll") Then
                    If Not File.Exists(Application.StartupPath & "\NewUpdate\" & IIf(IsNew4_5FW, "TDSLiveupdate1_45.zip", "TDSLiveupdate1.zip")) Then
                        GoTo Back
                    End If
                End If
            End If

        End If
        WriteLog("Compare boolwebetdsLiveUpdate =" & boolwebetdsLiveUpdate)
        varMainVersion = 0
        varClientVersion = 0
        ' The webetdsServer tag sets boolPayrollServer, and its package is WEB-e-TDSServer.zip or
        ' WEB-e-TDSServer_45.zip.
        oldversion = oldXml.GetElementsByTagName("webetdsServer")
        newversion = newxml.GetElementsByTagName("webetdsServer")
        If Not oldversion Is Nothing Then
            If oldversion.Count > 0 Then
                varMainVersion = Double.Parse(oldversion(0).InnerText)
            End If
        End If
        If Not newversion Is Nothing Then
            If newversion.Count > 0 Then
                varClientVersion = Double.Parse(newversion(0).InnerText)
            End If
        End If

        If varMainVersion > varClientVersion Then
            boolPayrollServer = True
            List_status.Items.Add("Server Updates")
            If LocalUpdate Then
                If File.Exists(Application.StartupPath & "\PortTransfer.dll") Then
                    If Not File.Exists(Application.StartupPath & "\NewUpdate\" & IIf(IsNew4_5FW, "WEB-e-TDSServer_45.zip", "WEB-e-TDSServer.zip")) Then
                        GoTo Back
                    End If
                End If
            End If
        End If
        WriteLog("Compare boolPayrollServer =" & boolPayrollServer)
        ' Here parsing is inside a Try, and a failure sets the installed value to 0. Example:
        ' offered 2 with an unparsable installed value gives 2 > 0, so the package is selected. If
        ' the offered value is the one that fails, it stays at 0 and nothing is selected.
        Try
            varMainVersion = 0
            varClientVersion = 0
            oldversion = oldXml.GetElementsByTagName("Other")
            newversion = newxml.GetElementsByTagName("Other")
            If Not oldversion Is Nothing Then
                If oldversion.Count > 0 Then
                    varMainVersion = Double.Parse(oldversion(0).InnerText)
                End If
            End If
            If Not newversion Is Nothing Then
                If newversion.Count > 0 Then
                    varClientVersion = Double.Parse(newversion(0).InnerText)
                End If

            End If
        Catch ex As Exception
            varClientVersion = 0
        End Try

        If varMainVersion > varClientVersion Then
            Other = True
            List_status.Items.Add("DCOM Files Updates")
            If LocalUpdate Then
                If File.Exists(Application.StartupPath & "\PortTransfer.dll") Then
                    If Not File.Exists(Application.StartupPath & "\NewUpdate\" & IIf(IsNew4_5FW, "Other_45.zip", "Other.zip")) Then
                        GoTo Back
                    End If
                End If
            End If
        End If
        WriteLog("Compare Other =" & Other)
        ' Reports uses the same guarded parse as Other, so a bad number here never escapes the
        ' method.
        Try
            varMainVersion = 0
            varClientVersion = 0
            oldversion = oldXml.GetElementsByTagName("Reports")
            newversion = newxml.GetElementsByTagName("Reports")
            If Not oldversion Is Nothing Then
                If oldversion.Count > 0 Then
                    varMainVersion = Double.Parse(oldversion(0).InnerText)
                End If
            End If
            If Not newversion Is Nothing Then
                If newversion.Count > 0 Then
                    varClientVersion = Double.Parse(newversion(0).InnerText)
                End If

            End If
        Catch ex As Exception
            varClientVersion = 0
        End Try

        If varMainVersion > varClientVersion Then
            Reports = True
            List_status.Items.Add("Reports Updates")
            If LocalUpdate Then
                ' Joining the two tests with AndAlso gives the same result as the nested checks
                ' used for the other components.
                If File.Exists(Application.StartupPath & "\PortTransfer.dll") AndAlso Not (File.Exists(Application.StartupPath & "\NewUpdate\" & IIf(IsNew4_5FW, "Reports_45.zip", "Reports.zip"))) Then
                    GoTo Back
                End If
            End If
        End If
        WriteLog("Compare Reports =" & Reports)
        ' TDSversion is the overall version. Its values are not reset first, so a missing tag
        ' leaves varserver or varclient holding whatever value it had before.
        oldversion = oldXml.GetElementsByTagName("TDSversion")
        newversion = newxml.GetElementsByTagName("TDSversion")
        If Not oldversion Is Nothing Then
            If oldversion.Count > 0 Then
                varserver = Double.Parse(oldversion(0).InnerText)
            End If

        End If
        If Not newversion Is Nothing Then
            If newversion.Count > 0 Then
                varclient = Double.Parse(newversion(0).InnerText)
            End If
        End If
        ' glb_ver receives the installed overall version, whichever branch follows.
        glb_ver = varclient
        WriteLog("Compare varserver =" & varserver & ",varclient=" & varclient)
        ' When the offered overall version is not above the installed one, no update runs.
        ' local.dll is removed, the main executable is started, matching updater processes are
        ' closed, and End stops the application. When the offered version is higher, the method
        ' simply returns with the flags and list as set above.
        If varserver <= varclient Then
            Try
                If System.IO.File.Exists(Application.StartupPath & "\local.dll") Then
                    System.IO.File.Delete(Application.StartupPath & "\local.dll")
                End If

            Catch ex As Exception

            End Try
            Try

                If System.IO.File.Exists(Application.StartupPath & "\Web-e-TDS.exe") Then
                    ' Shell starts the executable with focus and does not wait for it. If the
                    ' executable is missing, nothing is started, but the shutdown still goes on.
                    Shell(Application.StartupPath & "\Web-e-TDS.exe", AppWinStyle.NormalFocus)
                End If
                My.Resources.ResourceManager.ReleaseAllResources()

                For Each proc As Process In Process.GetProcesses()
                    ' The names cover the updater in full and in 8.3 short form. The current
                    ' process can match too, so this instance may be killed here before End is
                    ' reached.
                    If proc.ProcessName.ToLower() = "tdsliveupdate" OrElse proc.ProcessName.ToLower() = "tdsliv~1" OrElse proc.ProcessName.ToLower() = "tdsliv~2" OrElse proc.ProcessName.ToLower() = "tdsliv~3" OrElse proc.ProcessName.ToLower() = "tdsliveupdate~1" OrElse proc.ProcessName.ToLower() = "tdsliveupdate~2" Then
                        proc.CloseMainWindow()
                        If Not proc.HasExited Then
                            proc.Kill()
                        End If
                    End If
                Next
                ' Collection and finalizers run before End terminates the process.
                GC.Collect()
                GC.WaitForPendingFinalizers()
                End
            Catch ex As Exception

            End Try

        End If
    End Sub
    ''' <summary>
    ''' Every download routine follows this pattern: on the 4.5 framework the URL uses the fw45
    ''' subfolder only for a remote update, and the package is saved under the same name in Temp.
    ''' Temp has to exist already, and DownloadUpdatexml creates it. The progress bar is shown
    ''' before Download is called.
    ''' </summary>
    Sub downloadWEBETDS()
        Dim url As String
        Dim localtempAddress As String
        If IsNew4_5FW Then
            If LocalUpdate Then
                url = CommonPath & "/LiveUpdate/webetds/Web-e-tds_45.zip"
            Else
                url = CommonPath & "/LiveUpdate/webetds/fw45/Web-e-tds_45.zip"
            End If
            localtempAddress = Application.StartupPath & "\Temp\Web-e-tds_45.zip"
        Else
            url = CommonPath & "/LiveUpdate/webetds/Web-e-Tds.zip"
            localtempAddress = Application.StartupPath & "\Temp\Web-e-Tds.zip"
        End If


        ProgressBar1.Visible = True
        Download(url, localtempAddress)
    End Sub
    ''' <summary>
    ''' Fetches the package matching the Controllar manifest tag, Controllar.zip or
    ''' Controllar_45.zip, into Temp.
    ''' </summary>
    Sub downloadCtlPayroll()
        Dim url As String
        Dim localtempAddress As String
        If IsNew4_5FW Then
            If LocalUpdate Then
                url = CommonPath & "/LiveUpdate/webetds/Controllar_45.zip"
            Else
                url = CommonPath & "/LiveUpdate/webetds/fw45/Controllar_45.zip"
            End If
            localtempAddress = Application.StartupPath & "\Temp\Controllar_45.zip"

        Else
            url = CommonPath & "/LiveUpdate/webetds/Controllar.zip"
            localtempAddress = Application.StartupPath & "\Temp\Controllar.zip"
        End If

        ProgressBar1.Visible = True
        Download(url, localtempAddress)
    End Sub
    ''' <summary>
    ''' Fetches the BLL package, named BLL.zip or BLL_45.zip, into Temp.
    ''' </summary>
    Sub downloadBLL()
        Dim url As String
        Dim localtempAddress As String
        If IsNew4_5FW Then
            If LocalUpdate Then
                url = CommonPath & "/LiveUpdate/webetds/BLL_45.zip"
            Else
                url = CommonPath & "/LiveUpdate/webetds/fw45/BLL_45.zip"
            End If
            localtempAddress = Application.StartupPath & "\Temp\BLL_45.zip"
        Else
            url = CommonPath & "/LiveUpdate/webetds/BLL.zip"
            localtempAddress = Application.StartupPath & "\Temp\BLL.zip"
        End If

        ProgressBar1.Visible = True
        Download(url, localtempAddress)
    End Sub
    ''' <summary>
    ''' Fetches the DALC package into Temp, with the same names that compareXML checks for in
    ''' NewUpdate.
    ''' </summary>
    Sub downloadDALC()
        Dim url As String
        Dim localtempAddress As String
        If IsNew4_5FW Then
            If LocalUpdate Then
                url = CommonPath & "/LiveUpdate/webetds/DALC_45.zip"
            Else
                url = CommonPath & "/LiveUpdate/webetds/fw45/DALC_45.zip"
            End If
            localtempAddress = Application.StartupPath & "\Temp\DALC_45.zip"
        Else
            url = CommonPath & "/LiveUpdate/webetds/DALC.zip"
            localtempAddress = Application.StartupPath & "\Temp\DALC.zip"
        End If


        ProgressBar1.Visible = True
        Download(url, localtempAddress)
    End Sub
    ''' <summary>
    ''' Fetches the DBService package. None of the tags compared in compareXML maps to this package
    ''' name.
    ''' </summary>
    Sub downloadDBService()
        Dim url As String
        Dim localtempAddress As String
        If IsNew4_5FW Then
            If LocalUpdate Then
                url = CommonPath & "/LiveUpdate/webetds/DBService_45.zip"
            Else
                url = CommonPath & "/LiveUpdate/webetds/fw45/DBService_45.zip"
            End If
            localtempAddress = Application.StartupPath & "\Temp\DBService_45.zip"
        Else
            url = CommonPath & "/LiveUpdate/webetds/DBService.zip"
            localtempAddress = Application.StartupPath & "\Temp\DBService.zip"
        End If


        ProgressBar1.Visible = True
        Download(url, localtempAddress)
    End Sub
    ''' <summary>
    ''' Fetches the Entity package, Entity.zip or Entity_45.zip, into Temp.
    ''' </summary>
    Sub downloadEntity()
        Dim url As String
        Dim localtempAddress As String
        If IsNew4_5FW Then
            If LocalUpdate Then
                url = CommonPath & "/LiveUpdate/webetds/Entity_45.zip"
            Else
                url = CommonPath & "/LiveUpdate/webetds/fw45/Entity_45.zip"
            End If
            localtempAddress = Application.StartupPath & "\Temp\Entity_45.zip"
        Else
            url = CommonPath & "/LiveUpdate/webetds/Entity.zip"
            localtempAddress = Application.StartupPath & "\Temp\Entity.zip"
        End If


        ProgressBar1.Visible = True
        Download(url, localtempAddress)
    End Sub
    ''' <summary>
    ''' Fetches the updater's own package, TDSLiveupdate1, into Temp.
    ''' </summary>
    Sub downloadLiveUpdate()
        Dim url As String
        Dim localtempAddress As String
        If IsNew4_5FW Then
            If LocalUpdate Then
                url = CommonPath & "/LiveUpdate/webetds/TDSLiveupdate1_45.zip"
            Else
                url = CommonPath & "/LiveUpdate/webetds/fw45/TDSLiveupdate1_45.zip"
            End If
            localtempAddress = Application.StartupPath & "\Temp\TDSLiveupdate1_45.zip"
        Else
            url = CommonPath & "/LiveUpdate/webetds/TDSLiveupdate1.zip"
            localtempAddress = Application.StartupPath & "\Temp\TDSLiveupdate1.zip"
        End If


        ProgressBar1.Visible = True
        Download(url, localtempAddress)
    End Sub
    ''' <summary>
    ''' Fetches the Other package, which compareXML lists as "DCOM Files Updates".
    ''' </summary>
    Sub downloadOthers()
        Dim url As String
        Dim localtempAddress As String
        If IsNew4_5FW Then
            If LocalUpdate Then
                url = CommonPath & "/LiveUpdate/webetds/Other_45.zip"
            Else
                url = CommonPath & "/LiveUpdate/webetds/fw45/Other_45.zip"
            End If
            localtempAddress = Application.StartupPath & "\Temp\Other_45.zip"
        Else
            url = CommonPath & "/LiveUpdate/webetds/Other.zip"
            localtempAddress = Application.StartupPath & "\Temp\Other.zip"
        End If

        ProgressBar1.Visible = True
        Download(url, localtempAddress)
    End Sub
    ''' <summary>
    ''' Fetches the Reports package, named with _45 on the 4.5 framework.
    ''' </summary>
    Sub downloadReports()
        Dim url As String
        Dim localtempAddress As String
        If IsNew4_5FW Then
            If LocalUpdate Then
                url = CommonPath & "/LiveUpdate/webetds/Reports_45.zip"
            Else
                url = CommonPath & "/LiveUpdate/webetds/fw45/Reports_45.zip"
            End If
            localtempAddress = Application.StartupPath & "\Temp\Reports_45.zip"
        Else
            url = CommonPath & "/LiveUpdate/webetds/Reports.zip"
            localtempAddress = Application.StartupPath & "\Temp\Reports.zip"
        End If
        ProgressBar1.Visible = True
        Download(url, localtempAddress)
    End Sub
    ''' <summary>
    ''' The URL changes with the framework and LocalUpdate, but the local file is always
    ''' Temp\Procedures.enc. So the 4.5 and plain packages land at the same path, unlike the .zip
    ''' names used by the other routines.
    ''' </summary>
    Sub downloadProcudres()
        Dim url As String

        If IsNew4_5FW Then
            If LocalUpdate Then
                url = CommonPath & "/LiveUpdate/webetds/Procedures_45.zip"
            Else
                url = CommonPath & "/LiveUpdate/webetds/fw45/Procedures_45.zip"
            End If

        Else
            url = CommonPath & "/LiveUpdate/webetds/Procedures.zip"
        End If
        Dim localtempAddress As String = Application.StartupPath & "\Temp\Procedures.enc"


        ProgressBar1.Visible = True
        Download(url, localtempAddress)
    End Sub
    ''' <summary>
    ''' Fetches the package tied to the webetdsServer manifest tag, WEB-e-TDSServer.zip or
    ''' WEB-e-TDSServer_45.zip.
    ''' </summary>
    Sub downloadWebetaxServer()
        Dim url As String
        Dim localtempAddress As String
        If IsNew4_5FW Then
            If LocalUpdate Then
                url = CommonPath & "/LiveUpdate/webetds/WEB-e-TDSServer_45.zip"
            Else
                url = CommonPath & "/LiveUpdate/webetds/fw45/WEB-e-TDSServer_45.zip"
            End If
            localtempAddress = Application.StartupPath & "\Temp\WEB-e-TDSServer_45.zip"
        Else
            url = CommonPath & "/LiveUpdate/webetds/WEB-e-TDSServer.zip"
            localtempAddress = Application.StartupPath & "\Temp\WEB-e-TDSServer.zip"
        End If


        ProgressBar1.Visible = True
        Download(url, localtempAddress)
    End Sub

End Class
