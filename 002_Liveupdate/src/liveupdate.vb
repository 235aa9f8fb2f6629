' Runs the live-update window. On load it chooses where updates come from, fetches and compares
' the version XML, and then starts Timer1. The source depends on three things: the install mode
' read from Settings\TDSTYPE.ini, marker files beside the executable (PortTransfer.dll,
' local.dll), and settings in Config\Config.xml. Remote updates have a primary and a backup
' server. Fields such as CommonPath, LocalUpdate and MultiUserInstalled carry these choices from
' the load handler to later steps. Failures while loading or comparing, and a confirmed close, all
' end the same way: launch the main application executable, close or kill processes named like the
' updater, and stop the process with End.
Imports System.IO
Imports System.Environment
Imports Ionic.Zip
Imports ICSharpCode.SharpZipLib
Imports System.Net
Imports System.ServiceProcess
Imports WebtelDownload
Imports WebtelDownload.Core
Imports WebtelDownload.Core.Extensions
Imports Scripting
Imports File = System.IO.File

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class liveupdate
    Inherits System.Windows.Forms.Form

    Dim i As Integer = 0
    Dim glb_ver As Double

    Dim varserver As Double
    Dim varclient As Double
    Dim taketime As Integer
    Dim _oStream As Stream
    Dim _oFile As FileStream
    Private recived As Boolean = True
    Private boolbll As Boolean = False
    Private _iTotalBytes As Int32
    Private booldalc As Boolean = False
    Private _oWebClient As WebClient
    ''' <summary>
    ''' 8192-byte buffer, because VB array bounds are inclusive, so indices run 0 to 8191.
    ''' </summary>
    Private _DataBuffer(8191) As Byte
    Dim boolentity As Boolean = False
    Dim boolctlpayroll As Boolean = False
    Dim boolWebControl As Boolean = False
    Dim boolwebetds As Boolean = False
    Dim boolWebControlCS As Boolean = False
    Dim boolPayrollServer As Boolean = False
    Dim boolwebetdsLiveUpdate As Boolean = False
    Dim Other As Boolean = False
    Dim Reports As Boolean = False
    ''' <summary>
    ''' The update source chosen in the load handler. It is the configured server URL, this
    ''' machine's name, or a server share path, depending on install mode and marker files.
    ''' </summary>
    Dim CommonPath As String
    ''' <summary>
    ''' The load handler sets this to True unconditionally, so the source label always takes the
    ''' ".NET Framework 4.5" wording there.
    ''' </summary>
    Dim IsNew4_5FW As Boolean = False
    ''' <summary>
    ''' Set only by CheckMultiUser, and only when the first line of TDSTYPE.ini is exactly
    ''' "MULTIUSER".
    ''' </summary>
    Dim MultiUserInstalled As Boolean = False
    Dim ClientName As String
    ''' <summary>
    ''' True when updating from this machine or a server share. The load handler then skips the
    ''' remote primary/backup XML download.
    ''' </summary>
    Dim LocalUpdate As Boolean = False

    Private extensions As List(Of IExtension)
    Dim IsDownloadFail As Boolean = False
    Dim IsClosedByUs As Boolean = False
    Dim IsInnodb As Boolean = False

    Private components As System.ComponentModel.IContainer
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Lbl_Source As System.Windows.Forms.Label
    Friend WithEvents List_status As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btn_cancel As System.Windows.Forms.Button
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents Timer2 As System.Windows.Forms.Timer

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Answering No cancels the close and leaves the update running. Any other answer runs the
    ''' shutdown below, which ends the process.
    ''' </summary>
    Private Sub liveupdate_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If MsgBox("Do you want to stop updation process ?", MsgBoxStyle.YesNo + MsgBoxStyle.Information, "Live Update") = MsgBoxResult.No Then
            e.Cancel = True
            Exit Sub
        End If
        Dim ict2 = 0
        ' Keeps the main application from being launched a second time when the catch block jumps
        ' back to again.
        Dim launched As Boolean = False
again:
        Try


            If Not launched AndAlso File.Exists(Application.StartupPath & "\Web-e-TDS.exe") Then
                Shell(Application.StartupPath & "\Web-e-TDS.exe", AppWinStyle.NormalFocus)
                launched = True
            End If
            My.Resources.ResourceManager.ReleaseAllResources()
            For Each p As Process In Process.GetProcesses
                ' Matches the updater's process name in its long form and in tilde-shortened
                ' forms, compared in lower case.
                If p.ProcessName.ToLower = "tdsliveupdate" OrElse p.ProcessName.ToLower = "tdsliv~1" OrElse p.ProcessName.ToLower = "tdsliv~2" OrElse p.ProcessName.ToLower = "tdsliv~3" OrElse p.ProcessName.ToLower = "tdsliveupdate~1" OrElse p.ProcessName.ToLower = "tdsliveupdate~2" Then
                    p.CloseMainWindow()
                    If Not p.HasExited Then p.Kill()
                End If
            Next


            ' Forces a collection and runs pending finalizers before End stops the process at
            ' once.
            GC.Collect()
            GC.WaitForPendingFinalizers()

            End
        Catch ex As Exception
            ' ict2 is never reset, so it counts matching processes across all attempts. With one
            ' such process still listed, the shutdown is retried three times; the fourth failure
            ' stops retrying and the handler returns. If none is listed, the handler simply
            ' returns and the form closes normally.
            For Each p As Process In Process.GetProcesses
                If p.ProcessName.ToLower = "tdsliveupdate" OrElse p.ProcessName.ToLower = "tdsliv~1" OrElse p.ProcessName.ToLower = "tdsliv~2" OrElse p.ProcessName.ToLower = "tdsliv~3" OrElse p.ProcessName.ToLower = "tdsliveupdate~1" OrElse p.ProcessName.ToLower = "tdsliveupdate~2" Then
                    ict2 = ict2 + 1

                    If ict2 <= 3 Then
                        GoTo again
                    End If
                End If
            Next
        End Try

    End Sub

    ''' <summary>
    ''' Removes the local.dll marker, ignoring errors. It then launches the main application if
    ''' present and runs the same updater-process shutdown as the closing handler, ending with End,
    ''' so callers never get control back.
    ''' </summary>
    Private Sub StartTDS()
        Try
            If IO.File.Exists(Application.StartupPath & "\local.dll") Then
                IO.File.Delete(Application.StartupPath & "\local.dll")
            End If
        Catch
        End Try

        If File.Exists(Application.StartupPath & "\Web-e-TDS.exe") Then
            Shell(Application.StartupPath & "\Web-e-TDS.exe", AppWinStyle.NormalFocus)
        End If
        My.Resources.ResourceManager.ReleaseAllResources()
        For Each p As Process In Process.GetProcesses
            If p.ProcessName.ToLower = "tdsliveupdate" OrElse p.ProcessName.ToLower = "tdsliv~1" OrElse p.ProcessName.ToLower = "tdsliv~2" OrElse p.ProcessName.ToLower = "tdsliv~3" OrElse p.ProcessName.ToLower = "tdsliveupdate~1" OrElse p.ProcessName.ToLower = "tdsliveupdate~2" Then
                p.CloseMainWindow()
                If Not p.HasExited Then p.Kill()
            End If
        Next
        GC.Collect()
        GC.WaitForPendingFinalizers()
        End
    End Sub
    ''' <summary>
    ''' Runs a program with no window and returns a short version-like string taken from its
    ''' standard output. Any exception is swallowed and whatever has been collected so far is
    ''' returned.
    ''' </summary>
    Function GetCommandOutputNew(ByVal FileName As String, ByVal Parameters As String) As String
        Dim str As String = String.Empty
        Try
            Dim result As String = String.Empty
            Dim RunProcess As New Process()
            RunProcess.StartInfo.FileName = FileName
            RunProcess.StartInfo.Arguments = Parameters
            RunProcess.StartInfo.RedirectStandardOutput = True
            RunProcess.StartInfo.UseShellExecute = False
            RunProcess.StartInfo.CreateNoWindow = True
            RunProcess.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden
            RunProcess.StartInfo.ErrorDialog = False

            RunProcess.Start()
            ' The wait is capped at two seconds; a process still running then is ended, and the
            ' output it wrote is read.
            RunProcess.WaitForExit(2000)
            If Not RunProcess.HasExited Then
                Try
                    RunProcess.Kill()
                Catch ex As Exception
                End Try
            End If

            ' Each line is trimmed and only the last non-empty one is kept, because earlier lines
            ' are overwritten.
            While Not RunProcess.StandardOutput.EndOfStream
                result = RunProcess.StandardOutput.ReadLine().Trim()
                If result.Length > 0 Then
                    str = result
                End If
            End While


            ' A last line of "4.5.2" gives "4.5". A result of two characters or fewer, such as "4"
            ' or "", is returned unchanged, and any running WerFault (Windows Error Reporting)
            ' processes are killed.
            If str.Trim.Length > 2 Then
                str = str.Trim.Substring(0, 3)


            Else
                Dim w As Process() = Process.GetProcessesByName("WerFault")
                For Each wap As Process In w
                Try
                    wap.Kill()

                Catch ex As Exception
                End Try
                Next
            End If

        Catch ex As Exception
        End Try
        Return str
    End Function

    ''' <summary>
    ''' Returns "0" unless some directory under the Framework folder of the system drive matches. In
    ''' that case it returns the output of the fw\IdentifyFramework.exe helper, as trimmed by
    ''' GetCommandOutputNew.
    ''' </summary>
    Function GetFrameworkInstalled() As String
        Dim str As String = "0"
        Try
            Dim rootdir As String = Path.GetPathRoot(Environment.SystemDirectory) & "\Windows\Microsoft.NET\Framework"
            If Directory.Exists(rootdir) Then
                For Each fdirs As String In Directory.GetDirectories(rootdir)
                    ' Contains tests the whole directory path, not just the folder name. The first
                    ' listed entry with "v4" anywhere in it triggers a single run of the helper,
                    ' and the loop stops there.
                    If fdirs.Contains("v4") AndAlso IO.File.Exists(Application.StartupPath & "\fw\IdentifyFramework.exe") Then
                        str = GetCommandOutputNew(Application.StartupPath & "\fw\IdentifyFramework.exe", "")
                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception

        End Try
        Return str
    End Function

    ''' <summary>
    ''' Sequence: clear the old log, register the download protocol extension, detect the install
    ''' mode, and pick CommonPath. Next, fetch the version XML (falling back to the backup server
    ''' for remote updates), run compareXML, and enable Timer1. A failure in the selection/download
    ''' block or in compareXML relaunches the main application and ends the process.
    ''' </summary>
    Private Sub liveupdate_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        WriteLog("Start liveupdate")
        IsNew4_5FW = True

        Try

            ' Deleting the previous log makes each run's LiveUpdate.log hold only that run's
            ' entries.
            If File.Exists(Application.StartupPath & "\LiveUpdate.log") Then
                File.Delete(Application.StartupPath & "\LiveUpdate.log")
            End If
        Catch ex As Exception

        End Try
        WriteLog("Start liveupdate delete log")

        Try


            ' Each step in this handler has its own Try, so a failure here or in CheckMultiUser is
            ' logged past and loading continues.
            extensions = New List(Of IExtension)()

            'Add the protocol extension.
            extensions.Add(New WebtelDownload.Extension.Protocols.HttpFtpProtocolExtension())

        Catch ex As Exception

        End Try
        WriteLog("Start liveupdate IExtension added")

        Try
            'Check IF is Multimode or single mode

            CheckMultiUser()

        Catch ex As Exception

        End Try
        WriteLog("Start liveupdate MultiUserInstalled = " & MultiUserInstalled)

        Try
            ' A single-user install always updates from the configured (or default) remote server.
            If MultiUserInstalled = False Then
                CommonPath = ReadSetting("UpdateServer", "https://liveupdate.primary.example")
                If IsNew4_5FW Then
                    Lbl_Source.Text = "Updating(.NET Framework 4.5) From : " & CommonPath
                Else
                    Lbl_Source.Text = "Updating From : " & CommonPath
                End If
            Else
                WriteLog("Start liveupdate Going to kill All Process")
                ' Server processes are killed only when the configured server name is this host's
                ' name, "localhost", or this machine's IP address. ReadServerName re-reads
                ' Config.xml on each of these calls.
                If ReadServerName().ToLower = Dns.GetHostName().ToLower Or ReadServerName().ToLower = "localhost" Or GetIPAddress().Trim = ReadServerName().Trim Then
                    WriteLog("Start liveupdate find server")
                    Process.GetProcesses()
                    For Each p As Process In Process.GetProcesses
                        If p.ProcessName.ToLower = "web-e-tdsserver" OrElse p.ProcessName.ToLower = "web-e-~1" OrElse p.ProcessName.ToLower = "web-e-~2" OrElse p.ProcessName.ToLower = "web-e-~3" OrElse p.ProcessName.ToLower = "web-e-~4" OrElse p.ProcessName.ToLower = "web-e-~5" OrElse p.ProcessName.ToLower = "tdseserver" OrElse p.ProcessName.ToLower = "tdsese~1" OrElse p.ProcessName.ToLower = "tdsese~2" OrElse p.ProcessName.ToLower = "tdsese~3" Then
                            WriteLog("Start liveupdate find server p.ProcessName.ToLower = " & p.ProcessName.ToLower)
                            p.Kill()
                        End If
                    Next
                End If
                WriteLog("Start liveupdate Killed All Process")

                Dim servname As String
                ' The PortTransfer.dll marker means the update source is this machine itself.
                If File.Exists(Application.StartupPath & "\PortTransfer.dll") Then
                    servname = System.Environment.MachineName
                    CommonPath = System.Environment.MachineName
                    LocalUpdate = True

                    Try
                        ' Without a newupdate folder there is nothing staged locally. The marker
                        ' is deleted and StartTDS hands control back to the main application and
                        ' ends this process.
                        If Not Directory.Exists(Application.StartupPath & "\newupdate") Then
                            File.Delete(Application.StartupPath & "\PortTransfer.dll")
                            StartTDS()
                        End If
                    Catch ex As Exception

                    End Try

                    Lbl_Source.Text = "Updating From : " & ReadServerName()
                Else
                    ' The local.dll marker means updating from the server's share. ServerShare in
                    ' Config.xml overrides the default "\\" plus the server name.
                    If File.Exists(Application.StartupPath & "\local.dll") Then
                        servname = ReadServerName()
                        CommonPath = ReadSetting("ServerShare", "\\" & servname)
                        LocalUpdate = True
                        Try
                            Dim f1 As New StreamReader(Application.StartupPath & "\local.dll")
                            ' The label shows the raw text stored in local.dll. If reading fails,
                            ' it shows this machine's name.
                            Lbl_Source.Text = "Updating From : " & f1.ReadToEnd()
                            f1.Close()
                            f1.Dispose()
                        Catch ex As Exception
                            Lbl_Source.Text = "Updating From : " & System.Environment.MachineName
                        End Try
                        ' The version XML is copied from the share into Temp, once: the share has no backup.
                        DownloadUpdatexml()
                    Else
                        CommonPath = ReadSetting("UpdateServer", "https://liveupdate.primary.example")
                        If IsNew4_5FW Then
                            Lbl_Source.Text = "Updating(.NET Framework 4.5) From : " & CommonPath
                        Else
                            Lbl_Source.Text = "Updating From : " & CommonPath
                        End If
                    End If
                End If
            End If


            WriteLog("Start liveupdate going to downlod xml from = " & CommonPath)
            ' Tries the primary server first, then BackupUpdateServer. Only when both downloads
            ' return False does the user get the maintenance message.
            If LocalUpdate = False Then
                If DownloadUpdatexml() = False Then
                    CommonPath = ReadSetting("BackupUpdateServer", "https://liveupdate.backup.example")
                    If IsNew4_5FW Then
                        Lbl_Source.Text = "Updating(.NET Framework 4.5) From : " & CommonPath
                    Else
                        Lbl_Source.Text = "Updating From : " & CommonPath
                    End If
                    If DownloadUpdatexml() = False Then
                        ' Leaving here skips compareXML, and this handler does not enable Timer1.
                        MessageBox.Show("Update server under maintenance. Please try after some time.")
                        Exit Sub
                    End If
                End If
            End If

        Catch exs As Exception
            ' Both the exception message and any inner exception message are shown before the
            ' shared failure shutdown.
            MsgBox(exs.Message)
            If exs.InnerException IsNot Nothing Then
                MsgBox(exs.InnerException.Message)
            End If

            lblInfo.Refresh()
            lblInfo.Text = "LiveUpdate Failed"
            Try
                ' The local.dll marker is removed on failure, so the next run does not treat this
                ' install as a share update.
                If IO.File.Exists(Application.StartupPath & "\local.dll") Then
                    IO.File.Delete(Application.StartupPath & "\local.dll")
                End If
            Catch
            End Try


            If File.Exists(Application.StartupPath & "\Web-e-TDS.exe") Then
                Shell(Application.StartupPath & "\Web-e-TDS.exe", AppWinStyle.NormalFocus)
            End If
            My.Resources.ResourceManager.ReleaseAllResources()
            For Each p As Process In Process.GetProcesses
                If p.ProcessName.ToLower = "tdsliveupdate" OrElse p.ProcessName.ToLower = "tdsliv~1" OrElse p.ProcessName.ToLower = "tdsliv~2" OrElse p.ProcessName.ToLower = "tdsliv~3" OrElse p.ProcessName.ToLower = "tdsliveupdate~1" OrElse p.ProcessName.ToLower = "tdsliveupdate~2" Then
                    p.CloseMainWindow()
                    If Not p.HasExited Then p.Kill()
                End If
            Next
            GC.Collect()
            GC.WaitForPendingFinalizers()
            End
        End Try
        Try
            ' Runs only after a version XML source was chosen. Its exceptions get the same failure
            ' shutdown as the block above.
            compareXML()
        Catch exx As Exception
            MsgBox(exx.Message)
            lblInfo.Refresh()
            lblInfo.Text = "LiveUpdate Failed"
            Try
                If IO.File.Exists(Application.StartupPath & "\local.dll") Then
                    IO.File.Delete(Application.StartupPath & "\local.dll")
                End If
            Catch
            End Try


            If File.Exists(Application.StartupPath & "\Web-e-TDS.exe") Then
                Shell(Application.StartupPath & "\Web-e-TDS.exe", AppWinStyle.NormalFocus)
            End If
            My.Resources.ResourceManager.ReleaseAllResources()
            For Each p As Process In Process.GetProcesses
                If p.ProcessName.ToLower = "tdsliveupdate" OrElse p.ProcessName.ToLower = "tdsliv~1" OrElse p.ProcessName.ToLower = "tdsliv~2" OrElse p.ProcessName.ToLower = "tdsliv~3" OrElse p.ProcessName.ToLower = "tdsliveupdate~1" OrElse p.ProcessName.ToLower = "tdsliveupdate~2" Then
                    p.CloseMainWindow()
                    If Not p.HasExited Then p.Kill()
                End If
            Next
            GC.Collect()
            GC.WaitForPendingFinalizers()
            End
        End Try



        ' Reached only when selection, download and comparison all completed without ending the
        ' process.
        Timer1.Enabled = True


    End Sub

    ''' <summary>
    ''' Returns the first ServerName element's text from Config\Config.xml. It returns "" when the
    ''' file cannot be loaded or the element is missing, because the missing item is dereferenced
    ''' and the resulting exception is caught.
    ''' </summary>
    Function ReadServerName() As String
        Dim doc As New Xml.XmlDocument
        Try

            doc.Load(Application.StartupPath & "\Config\Config.xml")

            Return doc.GetElementsByTagName("ServerName").Item(0).InnerText
        Catch
            Return ""

        End Try
    End Function

    ''' <summary>
    ''' The first element Name in Config.xml, or DefaultValue when there is none: points the update
    ''' server and the server's share at another place.
    ''' </summary>
    Function ReadSetting(ByVal Name As String, ByVal DefaultValue As String) As String
        Dim doc As New Xml.XmlDocument
        Try
            doc.Load(Application.StartupPath & "\Config\Config.xml")
            ' An element that is present but empty returns "", not DefaultValue.
            Return doc.GetElementsByTagName(Name).Item(0).InnerText
        Catch
            Return DefaultValue
        End Try
    End Function


    ''' <summary>
    ''' Reads the install type through the COM Scripting FileSystemObject. A missing TDSTYPE.ini, or
    ''' any error while reading it, shows a configuration error, launches the main application and
    ''' ends the process.
    ''' </summary>
    Public Function CheckMultiUser() As String
        MultiUserInstalled = False
        Dim str As String
        Dim fso As Scripting.FileSystemObject
        Try
            fso = New Scripting.FileSystemObject
            str = My.Application.Info.DirectoryPath & "\Settings"
            str = str & "\TDSTYPE.ini"

            Dim setting As String
            If fso.FileExists(str) Then


                Dim bireader As TextStream
                bireader = fso.OpenTextFile(str, IOMode.ForReading)
                ' Only the first line of the file is read; the rest is ignored.
                setting = bireader.ReadLine()

                bireader.Close()

            Else
                MsgBox("Unable to Load Configuration Setting." & vbNewLine & "Please Contact to Vendor or Reinstall Product." & vbNewLine & vbNewLine & "Application Terminated.", MsgBoxStyle.Critical, "Configuration Error")
                If File.Exists(Application.StartupPath & "\Web-e-TDS.exe") Then
                    Shell(Application.StartupPath & "\Web-e-TDS.exe", AppWinStyle.NormalFocus)
                End If
                End
            End If


            ' The comparison is case-sensitive and exact, so "multiuser" or a line with trailing
            ' spaces leaves single-user mode.
            If setting = "MULTIUSER" Then
                MultiUserInstalled = True
            End If


        Catch ex As Exception
            MsgBox("Unable to Load Configuration Setting." & vbNewLine & "Please Contact to Vendor or Reinstall Product." & vbNewLine & vbNewLine & "Application Terminated." & vbNewLine & "Exception :" & ex.Message, MsgBoxStyle.Critical, "Configuration Error")
            If File.Exists(Application.StartupPath & "\Web-e-TDS.exe") Then
                Shell(Application.StartupPath & "\Web-e-TDS.exe", AppWinStyle.NormalFocus)
            End If
            End
        End Try
    End Function

    ''' <summary>
    ''' Appends one timestamped line to LiveUpdate.log beside the executable. The file is opened and
    ''' closed on each call, so every entry is flushed as it is written. Write errors are swallowed
    ''' so logging never interrupts the update.
    ''' </summary>
    Public Sub WriteLog(ByVal MSG As String)
        Try
            Dim w As New StreamWriter(Application.StartupPath & "\LiveUpdate.log", True)
            w.WriteLine(Date.Now.ToString() & " : " & MSG)
            w.Close()
            w.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Performs the same log deletion as the start of the load handler, ignoring errors such as a
    ''' locked file.
    ''' </summary>
    Private Sub ClearLog()
        Try
            If File.Exists(Application.StartupPath & "\LiveUpdate.log") Then
                File.Delete(Application.StartupPath & "\LiveUpdate.log")
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
