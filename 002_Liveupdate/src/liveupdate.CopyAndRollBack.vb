' Handles the file side of the live update: it moves downloaded files out of the Temp folder under
' Application.StartupPath, restores backed-up binaries, stops the update when the user cancels,
' and reads proxy settings. Where Temp files go depends on whether ReadServerName names this
' machine, checked against the host name, "localhost" or GetIPAddress. If it does, the two
' Web-e-TDS XML files go to the Liveupdate folder and every other file goes to Liveupdate\Webetds;
' if not, all files go to the TrasnferFile folder. RollBack restores from UpdateVer\Ver plus
' glb_ver, and every step reports through WriteLog.
Imports BrasaTiaDownload
Imports System.Net
Imports System.IO
Imports System.ComponentModel.ByteConverter
Imports vb = Microsoft.VisualBasic
Imports System.Xml
Imports BrasaTiaDownload.BrasaTiaDownload
Imports System.Web
Imports System.Threading.Timer
Imports System.Data.SqlClient
Imports Ionic.Zip

Partial Public Class liveupdate
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Moves every file in Temp to its destination and deletes it from Temp after a successful
    ''' copy, so the TrasnferFile folder ends up holding only this run's files for a remote server.
    ''' </summary>
    Private Sub CopyFileToTransfer()
        WriteLog("CopyFileToTransfer Start")
        Dim srcDir As New DirectoryInfo(Application.StartupPath + "\Temp")


        Try

            Try

                ' The folder is deleted with its contents so nothing from an earlier run is left;
                ' if the delete fails, the error is only logged, and the folder and its old files
                ' stay in place.
                If Directory.Exists(Application.StartupPath + "\TrasnferFile") Then
                    Directory.Delete(Application.StartupPath + "\TrasnferFile", True)
                End If

            Catch ex As Exception
                WriteLog("CopyFileToTransfer TrasnferFile delete Exception = " + ex.Message)
            End Try

            If Not Directory.Exists(Application.StartupPath + "\TrasnferFile") Then
                Directory.CreateDirectory(Application.StartupPath + "\TrasnferFile")
            End If

            Dim _infofile As FileInfo
            ' GetFiles returns only the top level of Temp, so files in subfolders are neither
            ' moved nor deleted.
            For Each _infofile In srcDir.GetFiles()
                ' Each file has its own Try, so one failed copy is logged and the loop goes on
                ' with the next file.
                Try

                    ' VB's Or does not short-circuit, so GetIPAddress runs for every file even
                    ' when the host name already matches; for example, a ReadServerName of
                    ' "LOCALHOST" makes the second test true, and the file is copied locally.
                    If ReadServerName.ToLower() = Dns.GetHostName.ToLower() Or ReadServerName.ToLower() = "localhost" Or GetIPAddress().Trim() = ReadServerName.Trim() Then
                        WriteLog("CopyFileToTransfer srcFile.Name  = " + _infofile.Name)
                        ' Both sides are lowercased, so "WEB-E-TDS.XML" matches too; only these
                        ' two names go to the Liveupdate root.
                        If _infofile.Name.ToLower = "Web-e-TDS.xml".ToLower OrElse _infofile.Name.ToLower = "Web-e-TDS45.xml".ToLower Then
                            If File.Exists(Application.StartupPath + "\Liveupdate\" & _infofile.Name) Then
                                Try
                                    File.Delete(Application.StartupPath + "\Liveupdate\" & _infofile.Name)
                                Catch ex As Exception
                                    WriteLog("CopyFileToTransfer  Delete " & _infofile.Name & " Exception =" + ex.Message)
                                End Try
                            End If
                            WriteLog("CopyFileToTransfer  srcFile.FullName = " + _infofile.FullName + " CopyTo  =" + Application.StartupPath + "\Liveupdate\" & _infofile.Name)
                            ' File.Copy without overwrite throws if the target exists, which is
                            ' why the old copy is deleted first; if that delete failed, this
                            ' throws, the per-file Catch logs it, and the file stays in Temp.
                            File.Copy(_infofile.FullName, Application.StartupPath + "\Liveupdate\" & _infofile.Name)
                        Else
                            If File.Exists(Application.StartupPath + "\Liveupdate\Webetds\" & _infofile.Name) Then
                                Try
                                    File.Delete(Application.StartupPath + "\Liveupdate\Webetds\" & _infofile.Name)
                                Catch ex As Exception
                                    WriteLog("CopyFileToTransfer  Delete \Liveupdate\Webetds\" & _infofile.Name & " Exception =" + ex.Message)
                                End Try
                            End If
                            File.Copy(_infofile.FullName, Application.StartupPath + "\Liveupdate\Webetds\" & _infofile.Name)
                            WriteLog("CopyFileToTransfer  copy from = " + _infofile.FullName + " to =" + Application.StartupPath + "\Liveupdate\Webetds\" & _infofile.Name)
                        End If

                    Else
                        ' In the remote case, both branches copy to the same TrasnferFile path, so
                        ' the XML names get no special destination.
                        If _infofile.Name.ToLower = "Web-e-TDS.xml".ToLower OrElse _infofile.Name.ToLower = "Web-e-TDS45.xml".ToLower Then
                            If File.Exists(Application.StartupPath + "\TrasnferFile\" & _infofile.Name) Then
                                Try
                                    File.Delete(Application.StartupPath + "\TrasnferFile\" & _infofile.Name)
                                Catch ex As Exception
                                    WriteLog("CopyFileToTransfer  Delete " & Application.StartupPath + "\TrasnferFile\" & _infofile.Name & " Exception =" + ex.Message)
                                End Try
                            End If
                            File.Copy(_infofile.FullName, Application.StartupPath + "\TrasnferFile\" & _infofile.Name)

                            WriteLog("CopyFileToTransfer  copy from = " + _infofile.FullName + " to =" + Application.StartupPath + "\TrasnferFile\" & _infofile.Name)
                        Else


                            If File.Exists(Application.StartupPath + "\TrasnferFile\" & _infofile.Name) Then
                                Try
                                    File.Delete(Application.StartupPath + "\TrasnferFile\" & _infofile.Name)
                                Catch ex As Exception
                                    WriteLog("CopyFileToTransfer  Delete " & Application.StartupPath + "\TrasnferFile\" & _infofile.Name & " Exception =" + ex.Message)
                                End Try
                            End If
                            File.Copy(_infofile.FullName, Application.StartupPath + "\TrasnferFile\" & _infofile.Name)

                            WriteLog("CopyFileToTransfer  copy from = " + _infofile.FullName + " to =" + Application.StartupPath + "\TrasnferFile\" & _infofile.Name)
                        End If
                    End If
                    ' This line runs only after the copy succeeded, so a file is removed from Temp
                    ' only once it exists at its destination.
                    File.Delete(_infofile.FullName)
                Catch ex As Exception
                    WriteLog("CopyFileToTransfer Delete from =" + _infofile.FullName + " Exception = " + ex.Message)
                End Try


            Next
        Catch ex As Exception
            WriteLog("CopyFileToTransfer Error = " + ex.Message)

        End Try
        WriteLog("CopyFileToTransfer End")
    End Sub


    ''' <summary>
    ''' Copies Temp files to the local Liveupdate folders without removing them from Temp, retrying
    ''' the whole pass after an exception. Servername appears only in the final error log.
    ''' </summary>
    Private Sub CopyFilesToserver(ByVal Servername As String)
        WriteLog("CopyFilesToserver Start")
        Dim i As Integer = 0
' A retry jumps back here, so the directory is read again and the copy restarts from the first
' file.
reTry:
        Dim srcDir As New DirectoryInfo(Application.StartupPath + "\Temp")
        Try

            Dim _infofile As FileInfo
            For Each _infofile In srcDir.GetFiles()
                ' When the server is not this machine, the loop ends at the first file and nothing
                ' is copied; the condition is checked again for each file.
                If ReadServerName.ToLower <> System.Net.Dns.GetHostName.ToLower AndAlso ReadServerName.ToLower <> "localhost" AndAlso GetIPAddress().Trim() <> ReadServerName.Trim() Then
                    Exit For
                End If
                ' XML files take the same local routes as in CopyFileToTransfer, with the existing
                ' target deleted before each non-overwriting copy.
                If _infofile.Name.ToLower = "Web-e-TDS.xml".ToLower OrElse _infofile.Name.ToLower = "Web-e-TDS45.xml".ToLower Then
                    If File.Exists(Application.StartupPath + "\Liveupdate\" & _infofile.Name) Then
                        Try
                            File.Delete(Application.StartupPath + "\Liveupdate\" & _infofile.Name)
                        Catch ex As Exception
                            WriteLog("CopyFilesToTransfer  Delete " & _infofile.Name & " Exception =" + ex.Message)
                        End Try
                    End If
                    File.Copy(_infofile.FullName, Application.StartupPath + "\Liveupdate\" & _infofile.Name)
                    WriteLog("CopyFilesToTransfer  copy from = " + _infofile.FullName + " to =" + Application.StartupPath + "\Liveupdate\" & _infofile.Name)
                Else
                    If File.Exists(Application.StartupPath + "\Liveupdate\Webetds\" & _infofile.Name) Then
                        Try
                            File.Delete(Application.StartupPath + "\Liveupdate\Webetds\" & _infofile.Name)
                        Catch ex As Exception
                            WriteLog("CopyFilesToTransfer  Delete " & Application.StartupPath + "\Liveupdate\Webetds\" & _infofile.Name & " Exception =" + ex.Message)
                        End Try
                    End If
                    File.Copy(_infofile.FullName, Application.StartupPath + "\Liveupdate\Webetds\" & _infofile.Name)
                    WriteLog("CopyFilesToTransfer  copy from = " + _infofile.FullName + " to =" + Application.StartupPath + "\Liveupdate\Webetds\" & _infofile.Name)
                End If
                ' The counter is not reset after a copied file, so the limit of three counts every
                ' failure in this call.
            Next
        Catch ex As Exception
            ' On a retry, files copied before the failure are copied again, and their earlier
            ' copies are deleted first, so repeated passes don't fail because of them.
            i = i + 1
            If i < 3 Then GoTo reTry
            ' Only the third failure is logged; the first two are followed by a silent retry.
            WriteLog("CopyFilesToserver(" & Servername & ") Iteration Of i = " & i & " Exception occured : " + ex.Message)
        End Try
        WriteLog("CopyFilesToserver End")
    End Sub

    ''' <summary>
    ''' Restores seven binaries from UpdateVer\Ver plus glb_ver. Each file has its own Try, so one
    ''' failure doesn't stop the others.
    ''' </summary>
    Private Sub RollBack()
        Dim restoreFailed As Boolean = False
        Try


            ' If the current file exists, it is overwritten only when a backup exists; if it is
            ' absent, the backup is copied without checking first.
            If File.Exists(Application.StartupPath + "\Entity.dll") Then

                If File.Exists(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\Entity.dll") Then
                    File.Copy(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\Entity.dll", Application.StartupPath + "\Entity.dll", True)
                End If

            Else
                ' A missing backup file raises FileNotFoundException, which is not counted as a
                ' failure. A missing Ver folder raises DirectoryNotFoundException, a different
                ' type, so it does set restoreFailed.
                File.Copy(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\Entity.dll", Application.StartupPath + "\Entity.dll")
            End If
        Catch ex As Exception
            ' Only this step logs its exception; the six later steps record the failure only
            ' through restoreFailed.
            If Not TypeOf ex Is FileNotFoundException Then restoreFailed = True
            WriteLog("RollBack Entity.dll Exception = " + ex.Message)
        End Try

        Try
            If File.Exists(Application.StartupPath + "\DALC.dll") Then

                If File.Exists(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\DALC.dll") Then
                    File.Copy(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\DALC.dll", Application.StartupPath + "\DALC.dll", True)
                End If

            Else
                File.Copy(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\DALC.dll", Application.StartupPath + "\DALC.dll")
            End If
        Catch ex As Exception
            ' Same rule as for Entity.dll: an in-use or access-denied target sets restoreFailed,
            ' but a missing backup does not.
            If Not TypeOf ex Is FileNotFoundException Then restoreFailed = True
        End Try

        Try
            If File.Exists(Application.StartupPath + "\BLL.dll") Then

                If File.Exists(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\BLL.dll") Then
                    File.Copy(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\BLL.dll", Application.StartupPath + "\BLL.dll", True)
                End If

            Else
                File.Copy(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\BLL.dll", Application.StartupPath + "\BLL.dll")
            End If
        Catch ex As Exception
            If Not TypeOf ex Is FileNotFoundException Then restoreFailed = True
        End Try


        Try
            If File.Exists(Application.StartupPath + "\Controllar.dll") Then

                If File.Exists(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\Controllar.dll") Then
                    File.Copy(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\Controllar.dll", Application.StartupPath + "\Controllar.dll", True)
                End If

            Else
                File.Copy(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\Controllar.dll", Application.StartupPath + "\Controllar.dll")
            End If
        Catch ex As Exception
            If Not TypeOf ex Is FileNotFoundException Then restoreFailed = True
        End Try


        Try
            ' The executables follow the same pattern as the DLLs, one Try each, so a locked exe
            ' fails only its own step.
            If File.Exists(Application.StartupPath + "\Web-e-TDS.exe") Then

                If File.Exists(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\Web-e-TDS.exe") Then
                    File.Copy(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\Web-e-TDS.exe", Application.StartupPath + "\Web-e-TDS.exe", True)
                End If

            Else
                File.Copy(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\Web-e-TDS.exe", Application.StartupPath + "\Web-e-TDS.exe")
            End If
        Catch ex As Exception
            If Not TypeOf ex Is FileNotFoundException Then restoreFailed = True
        End Try

        Try
            If File.Exists(Application.StartupPath + "\TDSeServer.exe") Then

                If File.Exists(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\TDSeServer.exe") Then
                    File.Copy(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\TDSeServer.exe", Application.StartupPath + "\TDSeServer.exe", True)
                End If

            Else
                File.Copy(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\TDSeServer.exe", Application.StartupPath + "\TDSeServer.exe")
            End If
        Catch ex As Exception
            If Not TypeOf ex Is FileNotFoundException Then restoreFailed = True
        End Try


        Try
            If File.Exists(Application.StartupPath + "\TDSLiveUpdate.exe") Then

                If File.Exists(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\TDSLiveUpdate.exe") Then
                    File.Copy(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\TDSLiveUpdate.exe", Application.StartupPath + "\TDSLiveUpdate.exe", True)
                End If

            Else
                File.Copy(Application.StartupPath + "\UpdateVer\Ver" & glb_ver & "\TDSLiveUpdate.exe", Application.StartupPath + "\TDSLiveUpdate.exe")
            End If
        Catch ex As Exception
            If Not TypeOf ex Is FileNotFoundException Then restoreFailed = True
        End Try


        Try
            ' The backup folder is deleted unless a backed-up file could not be restored; then
            ' it is kept for a later rollback.
            Dim srcdir1 As New DirectoryInfo(Application.StartupPath + "\UpdateVer\Ver" & glb_ver)
            ' Any exception from the delete is swallowed, so a locked file in the folder leaves it
            ' partly or wholly in place without a log entry.
            If Not restoreFailed Then srcdir1.Delete(True)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' After the user confirms, this starts Web-e-TDS.exe, closes or kills every process whose
    ''' lowercased name matches one of the listed names, and then ends the application with End.
    ''' </summary>
    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        ' Answering No leaves the update running untouched.
        If MsgBox("Do you want to stop updation process ?", MsgBoxStyle.Information + MsgBoxStyle.YesNo, "Live Update") = MsgBoxResult.No Then Exit Sub
        Dim i As Integer = 0
        Dim launched As Boolean = False
Retry:
        Try
            ' The launched flag keeps a retry through the Catch block from starting Web-e-TDS.exe
            ' a second time.
            If Not launched AndAlso File.Exists(Application.StartupPath + "\Web-e-TDS.exe") Then
                Shell(Application.StartupPath + "\Web-e-TDS.exe", vbNormalFocus)
                launched = True
            End If

            My.Resources.ResourceManager.ReleaseAllResources()
            Dim closeprocess As Process
            For Each closeprocess In Process.GetProcesses()
                ' ProcessName has no ".exe", so "TDSLiveUpdate.exe" appears as "tdsliveupdate";
                ' the "~" forms cover shortened names.
                If closeprocess.ProcessName.ToLower = "tdsliveupdate" OrElse closeprocess.ProcessName.ToLower = "tdsliv~1" OrElse closeprocess.ProcessName.ToLower = "tdsliv~2" OrElse closeprocess.ProcessName.ToLower = "tdsliv~3" OrElse closeprocess.ProcessName.ToLower = "tdsliveupdate~1" OrElse closeprocess.ProcessName.ToLower = "tdsliveupdate~2" Then
                    closeprocess.CloseMainWindow()   'Close 
                    ' HasExited is checked right after the close request without waiting, so a
                    ' process that hasn't exited at that instant is killed at once.
                    If closeprocess.HasExited = False Then
                        closeprocess.Kill() 'Force Kill
                    End If
                End If
            Next
            ' Forcing a collection and waiting for finalizers runs pending cleanup before End
            ' stops the process at once.
            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()
            End
        Catch ex As Exception
            Dim closeprocess As Process
            ' If no matching process is found, or the retry count passes three, control reaches
            ' End and the application stops anyway.
            For Each closeprocess In Process.GetProcesses()
                If closeprocess.ProcessName.ToLower = "tdsliveupdate" OrElse closeprocess.ProcessName.ToLower = "tdsliv~1" OrElse closeprocess.ProcessName.ToLower = "tdsliv~2" OrElse closeprocess.ProcessName.ToLower = "tdsliv~3" OrElse closeprocess.ProcessName.ToLower = "tdsliveupdate~1" OrElse closeprocess.ProcessName.ToLower = "tdsliveupdate~2" Then
                    ' The count goes up for each matching process found, so up to three retries
                    ' are made, and a retry does not run Shell again.
                    i = i + 1
                    If i <= 3 Then GoTo Retry
                End If
            Next
            End
        End Try
    End Sub

    ''' <summary>
    ''' Reads the proxy host and port from Settings\proxySetting.xml under the given folder and
    ''' returns them through the ByRef parameters.
    ''' </summary>
    Public Sub getproxySetting(ByVal path As String, ByRef name As String, ByRef port As Integer)
        Dim filexmlproxy As String = path + "\Settings\proxySetting.xml"
        ' Exceptions are swallowed, so if XML is malformed, name and port keep whatever the caller
        ' passed. If the port node is missing, name is already set and port keeps its old value.
        Try
            If File.Exists(filexmlproxy) = True Then
                Dim proxyXmlDoc As XmlDocument = New XmlDocument()
                ' With no resolver, external DTDs and entities referenced by the file are not
                ' fetched during Load.
                proxyXmlDoc.XmlResolver = Nothing
                proxyXmlDoc.Load(filexmlproxy)
                ' A missing root/name node makes SelectSingleNode return Nothing, and reading
                ' InnerXml then throws into the silent Catch.
                name = proxyXmlDoc.SelectSingleNode("root/name").InnerXml
                ' Val reads leading digits and ignores the rest: "8080" gives 8080, "80abc" gives
                ' 80, and "abc" gives 0.
                port = Val(proxyXmlDoc.SelectSingleNode("root/port").InnerXml)
            Else
                ' A missing file yields an empty name and port 0, the same port a non-numeric
                ' value would give.
                name = ""
                port = 0
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
