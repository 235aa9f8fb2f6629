' Runs one live update from start to finish. It downloads each update group whose flag is set,
' installs the downloaded files, refreshes the configuration XML, can push files to a server,
' removes the staging folders and starts the software again. LoadData calls the class's download,
' move, rollback and start routines in a fixed order and reports progress through lblInfo,
' List_status, ProgressBar1 and WriteLog. It reads shared state set elsewhere in the class: the
' stage flags, glb_ver, IsNew4_5FW, MultiUserInstalled and LocalUpdate. When PortTransfer.dll is
' present in the startup folder, every download is skipped and the XML step reads from NewUpdate
' instead of Temp.
Imports System.IO
Partial Public Class liveupdate
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works in three phases. An exception in the download phase ends the program. An exception in
    ''' the install phase rolls back, then ends the program. In the XML and cleanup steps, errors
    ''' are logged and the run goes on to the restart calls.
    ''' </summary>
    Sub LoadData()
        Try
            ' UpdateVer\Ver plus glb_ver is the per-version folder, for example
            ' StartupPath\UpdateVer\Ver12 when glb_ver is 12. It is created before any download so
            ' that later steps can copy into it. The download-phase catch deletes it as a whole.
            If Not Directory.Exists(Application.StartupPath & "\UpdateVer") Then
                Directory.CreateDirectory(Application.StartupPath & "\UpdateVer")
            End If
            If Not Directory.Exists(Application.StartupPath & "\UpdateVer\Ver" & glb_ver) Then
                Directory.CreateDirectory(Application.StartupPath & "\UpdateVer\Ver" & glb_ver)
            End If
            ' Each of the nine stages follows the same pattern. It logs its flag and downloads
            ' only when the flag is True and PortTransfer.dll is absent. It then marks the
            ' matching List_status row as completed.
            WriteLog("Download boolentity=" & boolentity)
            If boolentity = True Then
                lblInfo.Refresh()
                lblInfo.Text = "Downloading the List Of Updates..(Entity)"
                ' _iTotalBytes and recived are reset before each download call, so no count or
                ' received state from the previous stage carries into the next one.
                _iTotalBytes = 0
                recived = False
                ' When PortTransfer.dll exists the download is skipped, but the status row below
                ' is still marked as completed.
                If File.Exists(Application.StartupPath & "\PortTransfer.dll") = False Then
                    downloadEntity()
                End If
            End If
            List_status.Refresh()
            ' Rows are matched by exact text, so each label here must equal the text the row was
            ' created with. Exit For stops at the first match, so only one row changes even if the
            ' text repeats. A row that was already renamed no longer matches.
            For i = 0 To List_status.Items.Count - 1
                If List_status.Items(i).Text = "Entity Updates" Then
                    List_status.Items(i).Text = "Downloading Completed (Entity)"
                    List_status.Items(i).Checked = True
                    Exit For
                End If
            Next
            ' After the loop, i holds the matched index, or Items.Count when nothing matched,
            ' because For leaves the counter one past the end. For example, with 9 rows a match at
            ' 2 scrolls to row 3. A match at 8 gives 9 <= 8, which is False, so the list does not
            ' scroll, and no match gives i = 9 with the same result. An empty list leaves i at 0
            ' and 1 <= -1 is False.
            If i + 1 <= List_status.Items.Count - 1 Then
                List_status.TopItem = List_status.Items(i + 1)
            End If
            List_status.Refresh()
            ' ProgressBar1 is hidden after each stage, whether or not that stage downloaded
            ' anything.
            ProgressBar1.Visible = False
            WriteLog("Download booldalc=" & booldalc)
            If booldalc = True Then
                lblInfo.Refresh()
                lblInfo.Text = "Downloading the List Of Updates..(Data Access Logics)"
                recived = False
                _iTotalBytes = 0
                If File.Exists(Application.StartupPath & "\PortTransfer.dll") = False Then
                    downloadDALC()
                End If
            End If
            List_status.Refresh()
            For i = 0 To List_status.Items.Count - 1
                If List_status.Items(i).Text = "Data Access Logics Updates" Then
                    List_status.Items(i).Text = "Downloading Completed (Data Access Logics)"
                    List_status.Items(i).Checked = True
                    Exit For
                End If
            Next
            If i + 1 <= List_status.Items.Count - 1 Then
                List_status.TopItem = List_status.Items(i + 1)
            End If
            List_status.Refresh()
            ProgressBar1.Visible = False
            WriteLog("Download boolbll=" & boolbll)
            If boolbll = True Then
                lblInfo.Refresh()
                lblInfo.Text = "Downloading the List Of Updates..(Business Logices)"
                recived = False
                _iTotalBytes = 0
                If File.Exists(Application.StartupPath & "\PortTransfer.dll") = False Then
                    downloadBLL()
                End If
            End If
            List_status.Refresh()
            For i = 0 To List_status.Items.Count - 1
                If List_status.Items(i).Text = "Business Logics Updates" Then
                    List_status.Items(i).Text = "Download Completed (Business Logices)"
                    List_status.Items(i).Checked = True
                    Exit For
                End If
            Next
            If i + 1 <= List_status.Items.Count - 1 Then
                List_status.TopItem = List_status.Items(i + 1)
            End If
            List_status.Refresh()
            ProgressBar1.Visible = False
            WriteLog("Download boolctlpayroll=" & boolctlpayroll)
            If boolctlpayroll = True Then
                lblInfo.Refresh()
                lblInfo.Text = "Downloading the List Of Updates..(Controllar)"
                recived = False
                _iTotalBytes = 0
                If File.Exists(Application.StartupPath & "\PortTransfer.dll") = False Then
                    downloadCtlPayroll()
                End If
            End If
            List_status.Refresh()
            For i = 0 To List_status.Items.Count - 1
                If List_status.Items(i).Text = "Controllar Updates" Then
                    List_status.Items(i).Text = "Downloading Completed (Controllar)"
                    List_status.Items(i).Checked = True
                    Exit For
                End If
            Next
            If i + 1 <= List_status.Items.Count - 1 Then
                List_status.TopItem = List_status.Items(i + 1)
            End If
            List_status.Refresh()
            ProgressBar1.Visible = False
            WriteLog("Download boolwebetds=" & boolwebetds)
            If boolwebetds = True Then
                lblInfo.Refresh()
                lblInfo.Text = "Downloading the List Of Updates..(WEB-e-TDS)"
                recived = False
                _iTotalBytes = 0
                If File.Exists(Application.StartupPath & "\PortTransfer.dll") = False Then
                    downloadWEBETDS()
                End If
            End If

            List_status.Refresh()
            For i = 0 To List_status.Items.Count - 1
                If List_status.Items(i).Text = "WEB-e-TDS Updates" Then
                    List_status.Items(i).Text = "Downloading Completed (WEB-e-TDS)"
                    List_status.Items(i).Checked = True
                    Exit For
                End If
            Next
            If i + 1 <= List_status.Items.Count - 1 Then
                List_status.TopItem = List_status.Items(i + 1)
            End If
            List_status.Refresh()
            ProgressBar1.Visible = False
            WriteLog("Download boolwebetdsLiveUpdate=" & boolwebetdsLiveUpdate)
            If boolwebetdsLiveUpdate = True Then
                lblInfo.Refresh()
                lblInfo.Text = "Downloading the List Of Updates..(LiveUpdate)"
                _iTotalBytes = 0
                recived = False
                If File.Exists(Application.StartupPath & "\PortTransfer.dll") = False Then
                    downloadLiveUpdate()
                End If
            End If

            List_status.Refresh()
            For i = 0 To List_status.Items.Count - 1
                ' The row matched here is LiveUpdates, written as one word, and the row must carry
                ' exactly this text to be marked.
                If List_status.Items(i).Text = "LiveUpdates" Then
                    List_status.Items(i).Text = "Downloading Completed (LiveUpdate)"
                    List_status.Items(i).Checked = True
                    Exit For
                End If
            Next
            If i + 1 <= List_status.Items.Count - 1 Then
                List_status.TopItem = List_status.Items(i + 1)
            End If
            List_status.Refresh()
            ProgressBar1.Visible = False
            WriteLog("Download boolPayrollServer=" & boolPayrollServer)
            If boolPayrollServer = True Then
                lblInfo.Refresh()
                lblInfo.Text = "Downloading the List Of Updates..(Server)"
                _iTotalBytes = 0
                recived = False
                If File.Exists(Application.StartupPath & "\PortTransfer.dll") = False Then
                    downloadWebetaxServer()
                End If
            End If
            List_status.Refresh()
            For i = 0 To List_status.Items.Count - 1
                If List_status.Items(i).Text = "Server Updates" Then
                    List_status.Items(i).Text = "Downloading Completed (Server)"
                    List_status.Items(i).Checked = True
                    Exit For
                End If
            Next
            If i + 1 <= List_status.Items.Count - 1 Then
                List_status.TopItem = List_status.Items(i + 1)
            End If
            List_status.Refresh()
            ProgressBar1.Visible = False
            WriteLog("Download Other=" & Other)
            ' The Other flag drives the DCOM stage, and its row is labelled DCOM Files Updates.
            If Other = True Then
                lblInfo.Refresh()
                lblInfo.Text = "Downloading the List Of Updates..(DCOM)"
                _iTotalBytes = 0
                recived = False
                If File.Exists(Application.StartupPath & "\PortTransfer.dll") = False Then
                    downloadOthers()
                End If
            End If
            List_status.Refresh()
            For i = 0 To List_status.Items.Count - 1
                If List_status.Items(i).Text = "DCOM Files Updates" Then
                    List_status.Items(i).Text = "Downloading Completed (DCOM)"
                    List_status.Items(i).Checked = True
                    Exit For
                End If
            Next
            If i + 1 <= List_status.Items.Count - 1 Then
                List_status.TopItem = List_status.Items(i + 1)
            End If
            List_status.Refresh()
            ProgressBar1.Visible = False
            WriteLog("Download Reports=" & Reports)
            If Reports = True Then
                lblInfo.Refresh()
                lblInfo.Text = "Downloading the List Of Report..(Reports)"
                _iTotalBytes = 0
                recived = False
                If File.Exists(Application.StartupPath & "\PortTransfer.dll") = False Then
                    downloadReports()
                End If
            End If
            List_status.Refresh()
            For i = 0 To List_status.Items.Count - 1
                If List_status.Items(i).Text = "Reports Updates" Then
                    List_status.Items(i).Text = "Downloading Completed (Reports)"
                    List_status.Items(i).Checked = True
                    Exit For
                End If
            Next
            If i + 1 <= List_status.Items.Count - 1 Then
                List_status.TopItem = List_status.Items(i + 1)
            End If
            List_status.Refresh()
            ProgressBar1.Visible = False
        Catch ex As Exception
            ' Any exception from the download stages lands here. The partly filled version folder
            ' is removed recursively, so the next run recreates it empty.
            If Directory.Exists(Application.StartupPath & "\UpdateVer\Ver" & glb_ver) Then
                Dim fi As New DirectoryInfo(Application.StartupPath & "\UpdateVer\Ver" & glb_ver)
                fi.Delete(True)
            End If
            lblInfo.Refresh()
            lblInfo.Text = "LiveUpdate Failed"
            Try

                ' local.dll is removed on failure. Its own empty catch swallows any error, so the
                ' launch and shutdown below still happen.
                If File.Exists(Application.StartupPath & "\local.dll") Then
                    File.Delete(Application.StartupPath & "\local.dll")
                End If
            Catch
            End Try

            ' The main program is started, if present, before this process shuts down.
            If File.Exists(Application.StartupPath & "\Web-e-TDS.exe") Then
                Shell(Application.StartupPath & "\Web-e-TDS.exe", AppWinStyle.NormalFocus)
            End If
            My.Resources.ResourceManager.ReleaseAllResources()
            Dim p As Process
            ' Each process whose lower-cased name is tdsliveupdate, or one of the five ~ variants,
            ' is asked to close its main window. HasExited is read right after that request with
            ' no wait, so a process still closing is killed.
            For Each p In Process.GetProcesses()
                If p.ProcessName.ToLower = "tdsliveupdate" Then
                    p.CloseMainWindow()
                    If Not p.HasExited Then
                        p.Kill()
                    End If
                ElseIf p.ProcessName.ToLower = "tdsliv~1" Then
                    p.CloseMainWindow()
                    If Not p.HasExited Then
                        p.Kill()
                    End If
                ElseIf p.ProcessName.ToLower = "tdsliv~2" Then
                    p.CloseMainWindow()
                    If Not p.HasExited Then
                        p.Kill()
                    End If
                ElseIf p.ProcessName.ToLower = "tdsliv~3" Then
                    p.CloseMainWindow()
                    If Not p.HasExited Then
                        p.Kill()
                    End If
                ElseIf p.ProcessName.ToLower = "tdsliveupdate~1" Then
                    p.CloseMainWindow()
                    If Not p.HasExited Then
                        p.Kill()
                    End If
                ElseIf p.ProcessName.ToLower = "tdsliveupdate~2" Then
                    p.CloseMainWindow()
                    If Not p.HasExited Then
                        p.Kill()
                    End If
                End If
            Next
            ' End follows and terminates the application at once, so nothing after this catch runs
            ' on a download failure.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            End
        End Try
        ' Reached only when all nine download stages finished without an exception.
        WriteLog("Download Process Complete")
        Me.Refresh()
        Me.Text = "Live Update"

        lblInfo.Refresh()
        ' DoEvents lets the form repaint the new status text while this long method keeps the UI
        ' thread busy.
        Application.DoEvents()
        Application.DoEvents()
        lblInfo.Refresh()

        lblInfo.Text = "Updating Latest Files .. "
        Application.DoEvents()
        lblInfo.Refresh()

        Try
            ' The three install steps share one try. CloseAllSwInstance runs first, then
            ' MoveOriginalFile, then movefile. An exception in any of them leads to RollBack and
            ' the same launch-and-terminate sequence as the download phase. Unlike that phase, the
            ' version folder is kept here.
            CloseAllSwInstance()

            MoveOriginalFile()
            movefile()

        Catch ex As Exception
            lblInfo.Text = "Error Updating Files : Rolling Back Previous Files."
            RollBack()
            ' The message is shown in a modal box, so shutdown waits until the user dismisses it.
            MsgBox(ex.Message)

            lblInfo.Refresh()
            lblInfo.Text = "LiveUpdate Failed"
            Try

                If File.Exists(Application.StartupPath & "\local.dll") Then
                    File.Delete(Application.StartupPath & "\local.dll")
                End If
            Catch
            End Try

            If File.Exists(Application.StartupPath & "\Web-e-TDS.exe") Then
                Shell(Application.StartupPath & "\Web-e-TDS.exe", AppWinStyle.NormalFocus)
            End If
            My.Resources.ResourceManager.ReleaseAllResources()
            Dim p As Process
            For Each p In Process.GetProcesses()
                If p.ProcessName.ToLower = "tdsliveupdate" Then
                    p.CloseMainWindow()
                    If Not p.HasExited Then
                        p.Kill()
                    End If
                ElseIf p.ProcessName.ToLower = "tdsliv~1" Then
                    p.CloseMainWindow()
                    If Not p.HasExited Then
                        p.Kill()
                    End If
                ElseIf p.ProcessName.ToLower = "tdsliv~2" Then
                    p.CloseMainWindow()
                    If Not p.HasExited Then
                        p.Kill()
                    End If
                ElseIf p.ProcessName.ToLower = "tdsliv~3" Then
                    p.CloseMainWindow()
                    If Not p.HasExited Then
                        p.Kill()
                    End If
                ElseIf p.ProcessName.ToLower = "tdsliveupdate~1" Then
                    p.CloseMainWindow()
                    If Not p.HasExited Then
                        p.Kill()
                    End If
                ElseIf p.ProcessName.ToLower = "tdsliveupdate~2" Then
                    p.CloseMainWindow()
                    If Not p.HasExited Then
                        p.Kill()
                    End If
                End If
            Next
            GC.Collect()
            GC.WaitForPendingFinalizers()
            End
        End Try
        ' The XML step is reached only after a successful install. Its exceptions are caught and
        ' logged, so it never stops the run.
        lblInfo.Text = "Updating Live Update Xml File .. "
        Application.DoEvents()
        lblInfo.Refresh()
        WriteLog("Copy XML File start")
        ' There are two paths. If either config XML already exists, the Config copies are first
        ' saved into the version folder and then replaced. Otherwise Config is created and the
        ' delivered XML is installed, with no prior copy saved.
        If File.Exists(Application.StartupPath + "\Config\Web-e-TDS45.xml") OrElse File.Exists(Application.StartupPath + "\Config\Web-e-TDS.xml") Then
            WriteLog("Copy XML File- Web-e-TDS45.xml exist in config")
            Try
                ' Old copies in the version folder are removed first. The saved set then reflects
                ' only what Config holds now, and a file missing from Config leaves no stale copy
                ' behind.
                If File.Exists(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\Web-e-TDS45.xml") Then
                    File.Delete(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\Web-e-TDS45.xml")
                End If
                If File.Exists(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\Web-e-TDS.xml") Then
                    File.Delete(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\Web-e-TDS.xml")
                End If
                If File.Exists(Application.StartupPath + "\Config\Web-e-TDS45.xml") Then
                    File.Copy(Application.StartupPath + "\Config\Web-e-TDS45.xml", Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\Web-e-TDS45.xml", True)
                End If
                If File.Exists(Application.StartupPath + "\Config\Web-e-TDS.xml") Then
                    File.Copy(Application.StartupPath + "\Config\Web-e-TDS.xml", Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\Web-e-TDS.xml", True)
                End If
                ' The new XML comes from NewUpdate when PortTransfer.dll exists, and from Temp
                ' otherwise. This mirrors the download phase, which skips its downloads in the
                ' first case.
                If File.Exists(Application.StartupPath + "\PortTransfer.dll") Then
                    ' Only one XML is replaced per run. When IsNew4_5FW is True and
                    ' Web-e-TDS45.xml was delivered, that file is installed. In every other case
                    ' the plain Web-e-TDS.xml is installed if it was delivered. For example,
                    ' IsNew4_5FW True with only Web-e-TDS.xml in NewUpdate falls through to the
                    ' ElseIf and installs the plain file.
                    If IsNew4_5FW = True AndAlso File.Exists(Application.StartupPath + "\NewUpdate\Web-e-TDS45.xml") Then
                        ' File.Delete does not throw for a missing file in an existing folder.
                        ' This therefore works even when only the other config XML was present.
                        File.Delete(Application.StartupPath + "\Config\Web-e-TDS45.xml")
                        File.Copy(Application.StartupPath + "\NewUpdate\Web-e-TDS45.xml", Application.StartupPath + "\Config\Web-e-TDS45.xml", True)
                    ElseIf File.Exists(Application.StartupPath + "\NewUpdate\Web-e-TDS.xml") Then
                        File.Delete(Application.StartupPath + "\Config\Web-e-TDS.xml")
                        File.Copy(Application.StartupPath + "\NewUpdate\Web-e-TDS.xml", Application.StartupPath + "\Config\Web-e-TDS.xml", True)
                    End If
                Else
                    If IsNew4_5FW = True AndAlso File.Exists(Application.StartupPath + "\Temp\Web-e-TDS45.xml") Then
                        WriteLog("Copy XML File- Web-e-TDS45.xml exist in temp")
                        File.Delete(Application.StartupPath + "\Config\Web-e-TDS45.xml")
                        WriteLog("Copy XML File- Web-e-TDS45.xml deleted from config")
                        File.Copy(Application.StartupPath + "\Temp\Web-e-TDS45.xml", Application.StartupPath + "\Config\Web-e-TDS45.xml", True)
                        WriteLog("Copy XML File- Web-e-TDS45.xml copied to config")
                    ElseIf File.Exists(Application.StartupPath + "\Temp\Web-e-TDS.xml") Then
                        File.Delete(Application.StartupPath + "\Config\Web-e-TDS.xml")
                        File.Copy(Application.StartupPath + "\Temp\Web-e-TDS.xml", Application.StartupPath + "\Config\Web-e-TDS.xml", True)
                    End If
                End If
            Catch ex As Exception
                ' An exception skips the remaining copies in this branch and is only logged.
                ' Config may then hold the old file, the new file, or neither if the failure came
                ' between the delete and the copy.
                WriteLog("Copy XML File Exception = " & ex.Message.ToString)
            End Try
        Else
            Try
                ' No config XML exists yet. The delivered files are copied into the version folder
                ' and then installed into Config without deleting anything there first. Errors
                ' while installing into Config are logged.
                Directory.CreateDirectory(Application.StartupPath + "\Config")
                If File.Exists(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\Web-e-TDS45.xml") Then
                    File.Delete(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\Web-e-TDS45.xml")
                End If
                If File.Exists(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\Web-e-TDS.xml") Then
                    File.Delete(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\Web-e-TDS.xml")
                End If
                ' Here the version folder receives the delivered Temp files, since Config has
                ' nothing to save. This happens even when PortTransfer.dll exists. Each copy has
                ' its own empty catch, so a failed copy is ignored and the install below still
                ' runs.
                If File.Exists(Application.StartupPath + "\Temp\Web-e-TDS45.xml") Then
                    Try
                        File.Copy(Application.StartupPath + "\Temp\Web-e-TDS45.xml", Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\Web-e-TDS45.xml")
                    Catch ex As Exception

                    End Try
                End If
                If File.Exists(Application.StartupPath + "\Temp\Web-e-TDS.xml") Then
                    Try
                        File.Copy(Application.StartupPath + "\Temp\Web-e-TDS.xml", Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\Web-e-TDS.xml")
                    Catch ex As Exception

                    End Try
                End If
                ' The source and file choice are the same as in the other branch. Nothing in
                ' Config is deleted first, because it may be empty and the overwrite flag on Copy
                ' covers an existing file.
                If File.Exists(Application.StartupPath + "\PortTransfer.dll") Then
                    If IsNew4_5FW = True AndAlso File.Exists(Application.StartupPath + "\NewUpdate\Web-e-TDS45.xml") Then
                        File.Copy(Application.StartupPath + "\NewUpdate\Web-e-TDS45.xml", Application.StartupPath + "\Config\Web-e-TDS45.xml", True)
                    ElseIf File.Exists(Application.StartupPath + "\NewUpdate\Web-e-TDS.xml") Then
                        File.Copy(Application.StartupPath + "\NewUpdate\Web-e-TDS.xml", Application.StartupPath + "\Config\Web-e-TDS.xml", True)
                    End If
                Else
                    If IsNew4_5FW = True AndAlso File.Exists(Application.StartupPath + "\Temp\Web-e-TDS45.xml") Then
                        File.Copy(Application.StartupPath + "\Temp\Web-e-TDS45.xml", Application.StartupPath + "\Config\Web-e-TDS45.xml", True)
                    ElseIf File.Exists(Application.StartupPath + "\Temp\Web-e-TDS.xml") Then
                        File.Copy(Application.StartupPath + "\Temp\Web-e-TDS.xml", Application.StartupPath + "\Config\Web-e-TDS.xml", True)
                    End If
                End If
            Catch ex As Exception
                WriteLog("Copy XML File Exception = " & ex.Message.ToString)
            End Try
        End If


        lblInfo.Text = "Completed Live Update Xml File .. "
        Application.DoEvents()
        lblInfo.Refresh()

        ' The server push runs only for a multi-user installation on a non-local update.
        ' CopyFilesToserver receives ReadServerName's value and runs before CopyFileToTransfer.
        ' There is no try here, so an exception from either call leaves LoadData before the
        ' cleanup and restart below.
        If MultiUserInstalled = True AndAlso LocalUpdate = False Then
            Application.DoEvents()
            lblInfo.Refresh()

            lblInfo.Text = "Updating Files to Server .. "
            Application.DoEvents()
            lblInfo.Refresh()
            CopyFilesToserver(ReadServerName)
            CopyFileToTransfer()
        End If
        ' The cleanup removes NewUpdate, PortTransfer.dll and Temp, each in its own try. A failure
        ' is logged and the other removals still run.
        Try
            If Directory.Exists(Application.StartupPath + "\NewUpdate") Then
                Dim fi1 As New DirectoryInfo(Application.StartupPath + "\NewUpdate")
                fi1.Delete(True)
            End If
        Catch ex As Exception
            WriteLog("Delete NewUpdate Exception = " & ex.Message)
        End Try
        ' Once PortTransfer.dll is removed, the next run downloads again unless the file is
        ' recreated.
        If File.Exists(Application.StartupPath + "\PortTransfer.dll") Then
            Try
                File.Delete(Application.StartupPath + "\PortTransfer.dll")
            Catch ex As Exception
                WriteLog("Delete PortTransfer.dll Exception = " & ex.Message)
            End Try
        End If
        ' Temp is deleted without an existence check. If it is missing, Delete throws
        ' DirectoryNotFoundException, which is only written to the log.
        Try
            Dim fi As New DirectoryInfo(Application.StartupPath + "\Temp")
            fi.Delete(True)
        Catch ex As Exception
            WriteLog("Delete Temp Exception = " & ex.Message)
        End Try
        Application.DoEvents()
        lblInfo.Refresh()
        lblInfo.Text = "Download Complete !!"
        Application.DoEvents()
        lblInfo.Refresh()

        ' With the files in place and the staging folders removed, StartTaxSRV,
        ' StartWebteltdsServiceUtil and RunSoftwares run in that order, each bracketed by log
        ' entries.
        WriteLog("Start StartTaxSRV()")
        StartTaxSRV()
        WriteLog("End StartTaxSRV()" & vbCrLf & "Start RunSoftwares()")

        WriteLog("Start StartWebteltdsServiceUtil()")
        StartWebteltdsServiceUtil()
        WriteLog("End StartWebteltdsServiceUtil()" & vbCrLf & "Start RunSoftwares()")
        RunSoftwares()
        WriteLog("End RunSoftwares()")
    End Sub

End Class
