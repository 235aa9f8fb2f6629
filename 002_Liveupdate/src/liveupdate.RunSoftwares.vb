' Shuts down running copies of the main application, its helper processes and two Windows
' services, then relaunches the main executable and ends the current process. CloseAllSwInstance
' walks a fixed list of process names, kills every match for each name on its own, and then stops
' each listed service through net.exe if it is running. Several of these steps set the shared
' field IsClosedByUs. RunSoftwares removes local.dll, starts Web-e-TDS.exe, kills any process
' whose name matches the updater's own names, and exits with End. GetIPAddress resolves the first
' address of the local host, and every step reports progress through WriteLog.
Imports System.IO
Imports ionic.zip
Imports ICSharpCode.SharpZipLib
Imports System.Net
Imports System.ServiceProcess
Partial Public Class liveupdate
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each block follows the same pattern: look up processes by exact name (no ".exe"), log the
    ''' count, kill each match, and log the count again. When a name has no match, only "Found = 0"
    ''' is logged. A failed Kill is logged and the loop moves on to the next process, so one
    ''' protected or already-exited process does not stop the rest.
    ''' </summary>
    Public Sub CloseAllSwInstance()
        Try
            WriteLog("CloseAllSwInstance Start")

            ' GetProcessesByName returns a snapshot of the processes running at this moment. A
            ' process started after this call is not seen by this block.
            Dim l() As Process = Process.GetProcessesByName("TaxSrv")

            WriteLog("TaxSrv Instance Found = " + l.Length.ToString)

            If (l.Length > 0) Then
                For Each p As Process In l
                    ' The flag is set before Kill is tried, so it becomes True even when Kill
                    ' throws. Only the first six name groups set it. The groups from
                    ' Web-E-TDSServer on kill processes without touching it.
                    IsClosedByUs = True
                    Try
                        ' Process.Kill only asks the OS to end the process and returns without
                        ' waiting. The process may still be exiting, and its files may still be
                        ' locked, when the next block runs.
                        p.Kill()
                    Catch ex As Exception
                        WriteLog("Close TaxSrv Instance Error : " + ex.Message)
                    End Try
                Next

                ' The logged number is the count found, not the count actually killed. If 3 are
                ' found and one Kill throws, the log still reads "3 TaxSrv Instance Closed".
                WriteLog(l.Length.ToString + " TaxSrv Instance Closed")

            End If


            ' The tilde variants match the process names these executables carry when started
            ' through their 8.3 short paths, as RunSoftwares' fallback does. Each variant has to
            ' be listed, because GetProcessesByName does no pattern matching.
            l = Process.GetProcessesByName("TaxSrv~1")

            WriteLog("TaxSrv~1 Instance Found = " + l.Length.ToString)

            If (l.Length > 0) Then
                For Each p As Process In l
                    IsClosedByUs = True
                    Try
                        p.Kill()
                    Catch ex As Exception
                        WriteLog("Close TaxSrv~1 Instance Error : " + ex.Message)
                    End Try
                Next

                WriteLog(l.Length.ToString + " TaxSrv~1 Instance Closed")

            End If


            l = Process.GetProcessesByName("TaxSrv~2")

            WriteLog("TaxSrv~2 Instance Found = " + l.Length.ToString)

            If (l.Length > 0) Then
                For Each p As Process In l
                    IsClosedByUs = True
                    Try
                        p.Kill()
                    Catch ex As Exception
                        WriteLog("Close TaxSrv~2 Instance Error : " + ex.Message)
                    End Try
                Next

                WriteLog(l.Length.ToString + " TaxSrv~2 Instance Closed")

            End If


            l = Process.GetProcessesByName("TDS_WindowsService")

            WriteLog("TDS_WindowsService Instance Found = " + l.Length.ToString)

            If (l.Length > 0) Then
                For Each p As Process In l
                    IsClosedByUs = True
                    Try
                        p.Kill()
                    Catch ex As Exception
                        WriteLog("Close TDS_WindowsService Instance Error : " + ex.Message)
                    End Try
                Next

                WriteLog(l.Length.ToString + " TDS_WindowsService Instance Closed")

            End If


            l = Process.GetProcessesByName("TDS_Wi~1")

            WriteLog("TDS_Wi~1 Instance Found = " + l.Length.ToString)

            If (l.Length > 0) Then
                For Each p As Process In l
                    IsClosedByUs = True
                    Try
                        p.Kill()
                    Catch ex As Exception
                        WriteLog("Close TDS_Wi~1 Instance Error : " + ex.Message)
                    End Try
                Next

                WriteLog(l.Length.ToString + " TDS_Wi~1 Instance Closed")

            End If


            l = Process.GetProcessesByName("TDS_Wi~2")

            WriteLog("TDS_Wi~2 Instance Found = " + l.Length.ToString)

            If (l.Length > 0) Then
                For Each p As Process In l
                    IsClosedByUs = True
                    Try
                        p.Kill()
                    Catch ex As Exception
                        WriteLog("Close TDS_Wi~2 Instance Error : " + ex.Message)
                    End Try
                Next

                WriteLog(l.Length.ToString + " TDS_Wi~2 Instance Closed")

            End If

            ' From this group on, IsClosedByUs is left unchanged, so killing only these processes
            ' does not mark anything as closed by this code.
            l = Process.GetProcessesByName("Web-E-TDSServer")

            WriteLog("Web-E-TDSServer Instance Found = " + l.Length.ToString)

            If (l.Length > 0) Then
                For Each p As Process In l
                    Try
                        p.Kill()
                    Catch ex As Exception
                        WriteLog("Close Web-E-TDSServer Instance Error : " + ex.Message)
                    End Try
                Next

                WriteLog(l.Length.ToString + " Web-E-TDSServer Instance Closed")

            End If


            l = Process.GetProcessesByName("Web-E-~1")

            WriteLog("Web-E-~1 Instance Found = " + l.Length.ToString)

            If (l.Length > 0) Then
                For Each p As Process In l
                    Try
                        p.Kill()
                    Catch ex As Exception
                        WriteLog("Close Web-E-~1 Instance Error : " + ex.Message)
                    End Try
                Next

                WriteLog(l.Length.ToString + " Web-E-~1 Instance Closed")

            End If

            l = Process.GetProcessesByName("Web-E-~2")

            WriteLog("Web-E-~2 Instance Found = " + l.Length.ToString)

            If (l.Length > 0) Then
                For Each p As Process In l
                    Try
                        p.Kill()
                    Catch ex As Exception
                        WriteLog("Close Web-E-~2 Instance Error : " + ex.Message)
                    End Try
                Next

                WriteLog(l.Length.ToString + " Web-E-~2 Instance Closed")

            End If

            l = Process.GetProcessesByName("Web-E-~3")

            WriteLog("Web-E-~3 Instance Found = " + l.Length.ToString)

            If (l.Length > 0) Then
                For Each p As Process In l
                    Try
                        p.Kill()
                    Catch ex As Exception
                        WriteLog("Close Web-E-~3 Instance Error : " + ex.Message)
                    End Try
                Next

                WriteLog(l.Length.ToString + " Web-E-~3 Instance Closed")

            End If


            l = Process.GetProcessesByName("Web-E-~4")

            WriteLog("Web-E-~4 Instance Found = " + l.Length.ToString)

            If (l.Length > 0) Then
                For Each p As Process In l
                    Try
                        p.Kill()
                    Catch ex As Exception
                        WriteLog("Close Web-E-~4 Instance Error : " + ex.Message)
                    End Try
                Next

                WriteLog(l.Length.ToString + " Web-E-~4 Instance Closed")

            End If


            l = Process.GetProcessesByName("Web-E-~5")

            WriteLog("Web-E-~5 Instance Found = " + l.Length.ToString)

            If (l.Length > 0) Then
                For Each p As Process In l
                    Try
                        p.Kill()
                    Catch ex As Exception
                        WriteLog("Close Web-E-~5 Instance Error : " + ex.Message)
                    End Try
                Next

                WriteLog(l.Length.ToString + " Web-E-~5 Instance Closed")

            End If


            l = Process.GetProcessesByName("Web-E-~6")

            WriteLog("Web-E-~6 Instance Found = " + l.Length.ToString)

            If (l.Length > 0) Then
                For Each p As Process In l
                    Try
                        p.Kill()
                    Catch ex As Exception
                        WriteLog("Close Web-E-~6 Instance Error : " + ex.Message)
                    End Try
                Next

                WriteLog(l.Length.ToString + " Web-E-~6 Instance Closed")

            End If

            ' This name is the same executable that RunSoftwares launches later, so any running
            ' copy is ended here.
            l = Process.GetProcessesByName("Web-e-TDS")

            WriteLog("Web-e-TDS Instance Found = " + l.Length.ToString)

            If (l.Length > 0) Then
                For Each p As Process In l
                    Try
                        p.Kill()
                    Catch ex As Exception
                        WriteLog("Close Web-e-TDS Instance Error : " + ex.Message)
                    End Try
                Next

                WriteLog(l.Length.ToString + " Web-e-TDS Instance Closed")

            End If

            l = Process.GetProcessesByName("TDSeServer")

            WriteLog("TDSeServer Instance Found = " + l.Length.ToString)

            If (l.Length > 0) Then
                For Each p As Process In l
                    Try
                        p.Kill()
                    Catch ex As Exception
                        WriteLog("Close TDSeServer Instance Error : " + ex.Message)
                    End Try
                Next

                WriteLog(l.Length.ToString + " TDSeServer Instance Closed")

            End If

            ' The TDSeSe~1 to ~4 blocks repeat the short-name pattern for TDSeServer. Adding
            ' another variant means copying a whole block, since there is no shared list.
            l = Process.GetProcessesByName("TDSeSe~1")


            WriteLog("TDSeSe~1 Instance Found = " + l.Length.ToString)

            If (l.Length > 0) Then
                For Each p As Process In l
                    Try
                        p.Kill()
                    Catch ex As Exception
                        WriteLog("Close TDSeSe~1 Instance Error : " + ex.Message)
                    End Try
                Next


                WriteLog(l.Length.ToString + " TDSeSe~1 Instance Closed")

            End If


            l = Process.GetProcessesByName("TDSeSe~2")


            WriteLog("TDSeSe~2 Instance Found = " + l.Length.ToString)

            If (l.Length > 0) Then
                For Each p As Process In l
                    Try
                        p.Kill()
                    Catch ex As Exception
                        WriteLog("Close TDSeSe~2 Instance Error : " + ex.Message)
                    End Try
                Next


                WriteLog(l.Length.ToString + " TDSeSe~2 Instance Closed")

            End If


            l = Process.GetProcessesByName("TDSeSe~3")


            WriteLog("TDSeSe~3 Instance Found = " + l.Length.ToString)

            If (l.Length > 0) Then
                For Each p As Process In l
                    Try
                        p.Kill()
                    Catch ex As Exception
                        WriteLog("Close TDSeSe~3 Instance Error : " + ex.Message)
                    End Try
                Next


                WriteLog(l.Length.ToString + " TDSeSe~3 Instance Closed")

            End If


            l = Process.GetProcessesByName("TDSeSe~4")


            WriteLog("TDSeSe~4 Instance Found = " + l.Length.ToString)

            If (l.Length > 0) Then
                For Each p As Process In l
                    Try
                        p.Kill()
                    Catch ex As Exception
                        WriteLog("Close TDSeSe~4 Instance Error : " + ex.Message)
                    End Try
                Next


                WriteLog(l.Length.ToString + " TDSeSe~4 Instance Closed")

            End If

        Catch ex As Exception
            ' This catch covers only failures outside the per-process Try blocks, such as process
            ' enumeration itself. Any such failure skips all the remaining name groups, but the
            ' service steps below still run because each has its own Try.
            WriteLog("Close CloseAllSwInstance Instance Error : " + ex.Message)
        End Try


        ' ServiceController.Status throws InvalidOperationException when the service is not
        ' installed. That case is logged here, and the second service is still handled.
        Try
            Dim sc As New ServiceController("BrasatiaServer")

            ' Only the Running state triggers a stop. StartPending, Paused, Stopped and the other
            ' states are just logged and left as they are.
            If (sc.Status = ServiceProcess.ServiceControllerStatus.Running) Then

                Dim p As New System.Diagnostics.Process()
                ' net.exe is found through the normal executable search path. WaitForExit blocks
                ' this thread until "net stop" returns. IsClosedByUs is set afterwards whatever
                ' net.exe's exit code was.
                p.StartInfo.FileName = "Net.exe"
                p.StartInfo.Arguments = "Stop BrasatiaServer"
                p.Start()
                p.WaitForExit()
                IsClosedByUs = True
                WriteLog("Stop BrasatiaServer Service ")
            Else
                WriteLog("BrasatiaServer Service Status : " + sc.Status.ToString)
            End If
        Catch ex As Exception
            WriteLog("Exception Stop BrasatiaServer Service Msg : " + ex.Message)
        End Try


        Try
            ' This block repeats the stop sequence for the second service. It runs whether or not
            ' the first service was stopped.
            Dim sc As New ServiceController("WebteltdsServiceUtil")

            If (sc.Status = ServiceProcess.ServiceControllerStatus.Running) Then

                Dim p As New System.Diagnostics.Process()
                p.StartInfo.FileName = "Net.exe"
                p.StartInfo.Arguments = "Stop WebteltdsServiceUtil"
                p.Start()
                p.WaitForExit()
                IsClosedByUs = True
                WriteLog("Stop WebteltdsServiceUtil Service ")
            Else
                WriteLog("WebteltdsServiceUtil Service Status : " + sc.Status.ToString)
            End If
        Catch ex As Exception
            WriteLog("Exception Stop WebteltdsServiceUtil Service Msg : " + ex.Message)
        End Try

        WriteLog("CloseAllSwInstance End")
    End Sub
    ''' <summary>
    ''' Both branches of the runtype.enc check do the same work and differ only in their log
    ''' markers. Every path ends the whole process with End, so a caller never gets control back.
    ''' mainStarted records whether the first Shell call succeeded, so the Catch block does not
    ''' launch the program a second time.
    ''' </summary>
    Private Sub RunSoftwares()
        Dim mainStarted As Boolean = False
        Try
            WriteLog("1")
            If File.Exists(Application.StartupPath + "\Config\runtype.enc") Then
                WriteLog("1.1")
                Try
                    ' A failure to delete local.dll is ignored with no log entry, and the launch
                    ' still goes ahead.
                    If File.Exists(Application.StartupPath + "\local.dll") Then
                        File.Delete(Application.StartupPath + "\local.dll")
                    End If
                Catch ex As Exception

                End Try
                WriteLog("1.1111")
                If File.Exists(Application.StartupPath + "\Web-e-TDS.exe") Then
                    ' Shell starts the executable and returns at once without waiting for it. If
                    ' Shell throws, mainStarted stays False and control jumps to the Catch
                    ' fallback.
                    Shell(Application.StartupPath + "\Web-e-TDS.exe", vbNormalFocus)
                    mainStarted = True
                End If
                WriteLog("1.1111222")
                ' This frees cached resource sets before the process is torn down by End.
                My.Resources.ResourceManager.ReleaseAllResources()
                Dim soft As System.Diagnostics.Process
                ' This takes a snapshot of every process on the machine. Processes started after
                ' this point are not checked.
                Dim k() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcesses
                WriteLog("1.2")
                For Each soft In k
                    ' The name is lower-cased and compared exactly against each entry, so
                    ' "TDSLiveUpdate" matches but "tdsliveupdate2" does not. If the running
                    ' process has one of these names, it matches itself and can be killed here
                    ' before End is reached.
                    If soft.ProcessName.ToLower = "tdsliveupdate" _
                        OrElse soft.ProcessName.ToLower = "tdsliv~1" _
                        OrElse soft.ProcessName.ToLower = "tdsliv~2" _
                        OrElse soft.ProcessName.ToLower = "tdsliv~3" _
                        OrElse soft.ProcessName.ToLower = "tdsliveupdate~1" _
                        OrElse soft.ProcessName.ToLower = "tdsliveupdate~2" Then
                        ' CloseMainWindow only posts a close request. HasExited is checked at once
                        ' with no wait, so a process that is still closing down gets Kill as well.
                        soft.CloseMainWindow()
                        If (soft.HasExited = False) Then
                            soft.Kill()
                        End If

                    End If
                Next
                WriteLog("1.3")
                ' Collect followed by WaitForPendingFinalizers makes pending finalizers run now,
                ' before End ends execution.
                GC.Collect()
                GC.WaitForPendingFinalizers()

                ' The End statement that follows stops the process immediately. Form closing
                ' events, Finally blocks and Dispose calls further up the stack do not run.
                WriteLog("1.4")
                End
            Else
                ' This mirrors the branch above, with the "1.1.x" log markers instead.
                WriteLog("1.1.1")
                Try
                    If File.Exists(Application.StartupPath + "\local.dll") Then
                        File.Delete(Application.StartupPath + "\local.dll")
                    End If
                Catch ex As Exception

                End Try
                WriteLog("1.1.2")
                If File.Exists(Application.StartupPath + "\Web-e-TDS.exe") Then
                    Shell(Application.StartupPath + "\Web-e-TDS.exe", vbNormalFocus)
                    mainStarted = True
                End If
                WriteLog("1.1.3")
                My.Resources.ResourceManager.ReleaseAllResources()
                Dim soft As System.Diagnostics.Process
                Dim k() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcesses
                WriteLog("1.1.4")
                For Each soft In k
                    If soft.ProcessName.ToLower = "tdsliveupdate" _
                        OrElse soft.ProcessName.ToLower = "tdsliv~1" _
                        OrElse soft.ProcessName.ToLower = "tdsliv~2" _
                        OrElse soft.ProcessName.ToLower = "tdsliv~3" _
                        OrElse soft.ProcessName.ToLower = "tdsliveupdate~1" _
                        OrElse soft.ProcessName.ToLower = "tdsliveupdate~2" Then
                        soft.CloseMainWindow()
                        If (soft.HasExited = False) Then
                            soft.Kill()
                        End If

                    End If
                Next

                WriteLog("1.1.5")
                GC.Collect()

                GC.WaitForPendingFinalizers()

                End


            End If
        Catch ex As Exception
            ' Fallback path. If the program was not started yet, it launches it through the 8.3
            ' short path, and any failure there is ignored before the process ends.
            WriteLog("2. " + ex.Message)
            If Not mainStarted AndAlso File.Exists(Application.StartupPath + "\Web-e-TDS.exe") Then
                Try
                    ' Shell is called here without a window style, so the default
                    ' minimized-with-focus style applies, unlike the vbNormalFocus used above.
                    Shell((New Scripting.FileSystemObject).GetFile(Application.StartupPath + "\Web-e-TDS.exe").ShortPath)
                Catch ex1 As Exception
                End Try
            End If
            End
        End Try
    End Sub
    ''' <summary>
    ''' This returns the first entry of the host's resolved address list, which may be IPv4 or IPv6
    ''' depending on how the resolver orders them. On any exception the function falls through and
    ''' returns Nothing.
    ''' </summary>
    Private Function GetIPAddress() As String
        Try
            Return Dns.GetHostByName(Dns.GetHostName()).AddressList(0).ToString().Trim
        Catch ex As Exception

        End Try
    End Function
End Class
