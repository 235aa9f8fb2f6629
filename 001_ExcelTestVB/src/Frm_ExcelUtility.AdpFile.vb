' Starts the external utility tdscpcutility.exe for the text file whose path is in
' MdlMain.savewhere, once the installation and the workbook pass a series of checks. TDSADPFile
' reads a year from the deductor or collector sheet of SpreadsheetControl1 and settles on
' multi-user, combo single-user or plain single-user mode. It then takes a MySQL root password
' from the first line of the first settings .ini file found in a fixed search order. Control
' passes to the utility through a command line built from fixed tokens, that password, the text
' file path and the folder holding Web-TDSADP.exe. Along the way it assigns sheetDeductor, AccYear
' and Glb_TDSType, which are declared outside this Sub, so their values remain after it returns.
Imports DevExpress.Spreadsheet
Imports Microsoft.VisualBasic.Interaction
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports DevExpress.XtraSpreadsheet.Model
Imports System.IO
Imports System.Windows.Forms
Imports System.Data.DataSetExtensions
Imports System.Data.OleDb
Imports System.Xml
Imports System.Threading
Imports Microsoft.Win32
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports System.Net.Http
Imports Scripting


Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every early return shows a message box, except when a matching .err file already exists; in
    ''' that case the Sub ends without a message. All work runs on the caller's thread, so the two
    ''' Sleep calls freeze the form for about nine seconds before the utility starts.
    ''' </summary>
    Public Sub TDSADPFile()
        ' All five are locals. MySqlRootPass keeps its opening value whenever no branch below
        ' replaces it, for example on a multi-user client whose computer name differs from the
        ' server name.
        Dim ADPSubPath, ApplicationPath, MySqlPath, MySqlRootPass, savewhere As String
        ' The Scripting runtime's FileSystemObject answers every existence check below except one,
        ' which uses System.IO.File.Exists. Both return False when the path names a folder.
        Dim fso3 = New FileSystemObject
        ' This default is what reaches the utility when no settings file supplies a line. Each
        ' final Else below assigns the same literal again.
        MySqlRootPass = "<mysql-root-password>"
        ApplicationPath = SearchOSDrivePath()
        ' VB's Replace changes every occurrence of "Settings" in the path. For C:\TDS\Settings the
        ' executable is expected at C:\TDS\Web-TDSADP.exe. A path with no "Settings" in it comes
        ' back unchanged, so that folder path itself is tested as a file, and the check fails.
        ADPSubPath = Replace(ApplicationPath, "Settings", "Web-TDSADP.exe")
        ' The executable is only tested for presence and is never started here. Its folder is what
        ' later locates tdscpcutility.exe.
        If fso3.FileExists(ADPSubPath) = False Then

            MsgBox("Web-TDSADP file not found")
            Exit Sub

        End If
        ' The checks below read the workbook currently loaded in the spreadsheet control, so it
        ' must be open before this Sub runs.
        Dim ADPsheet As IWorkbook = SpreadsheetControl1.Document

        ' Form 27EQ keeps its header data on a sheet named Collector Details. Every other FormName
        ' value, including an empty one, reads Deductor Details.
        If FormName = "27EQ" Then
            sheetDeductor = ADPsheet.Worksheets("Collector Details")
        Else
            sheetDeductor = ADPsheet.Worksheets("Deductor Details")
        End If

        ' Everything after this point depends on this generated text file existing on disk.
        savewhere = MdlMain.savewhere

        If fso3.FileExists(savewhere) = False Then
            MsgBox("File not found")
            Exit Sub
        End If
        ' Cells takes zero-based row and column indexes, so 24Q reads B31, 26Q reads B30 and any
        ' other form reads B29. Only the first four characters of the displayed text are kept, so
        ' a cell showing 2014-15 gives AccYear "2014". Displayed text shorter than four characters
        ' makes Substring throw ArgumentOutOfRangeException, and that exception leaves this Sub.
        If FormName = "24Q" Then
            AccYear = sheetDeductor.Cells(30, 1).DisplayText.ToString.Substring(0, 4)
        ElseIf FormName = "26Q" Then
            AccYear = sheetDeductor.Cells(29, 1).DisplayText.ToString.Substring(0, 4)
        Else
            AccYear = sheetDeductor.Cells(28, 1).DisplayText.ToString.Substring(0, 4)
        End If

        ' A sibling .err file skips the launch without a message: C:\Out\return.txt is blocked by
        ' C:\Out\return.err. If savewhere contains no ".txt", Replace returns it unchanged. That
        ' path was just found to exist, so the whole launch is skipped in that case too.
        If fso3.FileExists(Replace(savewhere, ".txt", ".err")) = False Then
            ' This pauses for three seconds without pumping messages, so the form neither repaints
            ' nor takes input during the wait.
            System.Threading.Thread.Sleep(3000)
            ' Val reads leading digits. "2014" gives 2014 and passes, "2012" stops here, and text
            ' without leading digits gives 0 and also stops.
            If Val(AccYear) < 2013 Then
                MsgBox("Web-TDSADP is applicable from FY 2013-14 onwards ")
                Exit Sub
            End If
            ' The answer from MultiuserRegCheck takes priority. readfromfile with key TYPE is
            ' consulted only when that answer is empty or all spaces; Trim turns Nothing into an
            ' empty string, so Nothing falls back too.
            Glb_TDSType = MultiuserRegCheck(ApplicationPath)
            If Len(Trim(Glb_TDSType)) <= 0 Then
                Glb_TDSType = readfromfile("TYPE", ApplicationPath)
            End If
            ' Only the value MULTIUSER takes this branch. Any other value goes to the combo
            ' single-user test and, failing that, to the plain single-user search.
            If Glb_TDSType = "MULTIUSER" Then

                ' The name from GetServer is used twice: once to open the tdsmain connection, and
                ' again below to decide whether this computer is the server.
                Dim ServerName As String = GetServer(ApplicationPath)
                openConnection(ServerName, "tdsmain", ApplicationPath)
                ' Registration is checked only in multi-user mode. An unregistered installation
                ' stops here with a message. A registered one may still keep the default password
                ' when it is not the server.
                If CheckADPRegistration() = True Then
                    ' UCase on both sides makes the comparison ignore case, so PC01 matches pc01.
                    ' Only the server machine searches for a settings file.
                    If UCase(My.Computer.Name) = UCase(ServerName) Then

                        ' The config file is looked for in a Config folder beside the Settings
                        ' folder. When it is present, the MySQL Settings folder on the drive from
                        ' Getcombodrivename is searched before the application folder.
                        If System.IO.File.Exists(Replace(ApplicationPath, "Settings", "") & "\Config\MySqlPathDrive.xml") Then
                            ' Only the drive letter comes from Getcombodrivename; the colon and
                            ' the fixed folder are appended here. A returned D gives D:\Program
                            ' Files\MySQL\MySQL Server 5.0\Settings.
                            MySqlPath = Getcombodrivename(ApplicationPath) & ":" & "\Program Files\MySQL\MySQL Server 5.0\Settings"
                            ' The first match wins. Nine multi-user names are tried in the MySQL
                            ' folder, then the same nine plus regGQSettingsNTBM.ini and
                            ' regGQSettingsBM.ini in the application folder.
                            If fso3.FileExists(MySqlPath & "\regGQSettingsENBM.ini") Then
                                ' Only the first line becomes the password; later lines are
                                ' ignored. An empty file makes ReadLine return Nothing, which the
                                ' & concatenation at launch treats as an empty string, so the
                                ' utility then receives "" as the password.
                                Dim sReader As New System.IO.StreamReader(MySqlPath & "\regGQSettingsENBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()

                            ElseIf fso3.FileExists(MySqlPath & "\regGQSettingsSEBM.ini") Then
                                Dim sReader As New System.IO.StreamReader(MySqlPath & "\regGQSettingsSEBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()

                            ElseIf fso3.FileExists(MySqlPath & "\regGQSettingsSSBM.ini") Then

                                Dim sReader As New System.IO.StreamReader(MySqlPath & "\regGQSettingsSSBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()

                            ElseIf fso3.FileExists(MySqlPath & "\regGQSettingsFSBM.ini") Then

                                Dim sReader As New System.IO.StreamReader(MySqlPath & "\regGQSettingsFSBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()

                            ElseIf fso3.FileExists(MySqlPath & "\regGQSettingsFFBM.ini") Then
                                Dim sReader As New System.IO.StreamReader(MySqlPath & "\regGQSettingsFFBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()

                            ElseIf fso3.FileExists(MySqlPath & "\regGQSettingsTFBM.ini") Then

                                Dim sReader As New System.IO.StreamReader(MySqlPath & "\regGQSettingsTFBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()

                            ElseIf fso3.FileExists(MySqlPath & "\regGQSettingsTTBM.ini") Then

                                Dim sReader As New System.IO.StreamReader(MySqlPath & "\regGQSettingsTTBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()

                            ElseIf fso3.FileExists(MySqlPath & "\regGQSettingsETBM.ini") Then

                                Dim sReader As New System.IO.StreamReader(MySqlPath & "\regGQSettingsETBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()

                            ElseIf fso3.FileExists(MySqlPath & "\regGQSettingsTEBM.ini") Then

                                Dim sReader As New System.IO.StreamReader(MySqlPath & "\regGQSettingsTEBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()

                            ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsENBM.ini") Then

                                ' The application-folder candidates are reached only when none of
                                ' the nine MySQL-folder files exists.
                                Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsENBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()

                            ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsSEBM.ini") Then
                                Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsSEBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()

                            ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsSSBM.ini") Then
                                Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsSSBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()

                            ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsFSBM.ini") Then

                                Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsFSBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()

                            ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsFFBM.ini") Then

                                Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsFFBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()

                            ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsTFBM.ini") Then

                                Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsTFBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()

                            ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsTTBM.ini") Then

                                Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsTTBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()

                            ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsETBM.ini") Then

                                Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsETBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()

                            ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsTEBM.ini") Then

                                Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsTEBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()
                            ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsNTBM.ini") Then

                                Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsNTBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()
                            ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsBM.ini") Then

                                Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()

                            Else
                                ' No candidate was found, so the password stays at the default.
                                MySqlRootPass = "<mysql-root-password>"
                            End If
                        Else
                            ' Without the config file the MySQL folder is never consulted. The
                            ' same eleven names as the fallback list above are tried in the
                            ' application folder, in the same order.
                            If fso3.FileExists(ApplicationPath & "\regGQSettingsENBM.ini") Then

                                Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsENBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()
                            ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsSEBM.ini") Then

                                Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsSEBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()
                            ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsSSBM.ini") Then

                                Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsSSBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()
                            ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsFSBM.ini") Then

                                Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsFSBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()
                            ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsFFBM.ini") Then

                                Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsFFBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()

                            ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsTFBM.ini") Then

                                Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsTFBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()

                            ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsTTBM.ini") Then

                                Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsTTBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()

                            ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsETBM.ini") Then

                                Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsETBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()


                            ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsTEBM.ini") Then

                                Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsTEBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()

                            ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsNTBM.ini") Then

                                Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsNTBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()

                            ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsBM.ini") Then

                                Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsBM.ini")
                                MySqlRootPass = sReader.ReadLine
                                sReader.Close()
                                sReader.Dispose()

                            Else
                                MySqlRootPass = "<mysql-root-password>"
                            End If
                        End If
                    End If
                Else
                    ' Ends before any settings file is read or the utility is started.
                    MsgBox("Web-TDSADP is not registered.")
                    Exit Sub

                End If

            ElseIf IsComboSingleUser = True Then

                ' The config-file test matches the multi-user server case. When the file is
                ' absent, the MySQL folder is derived from the system directory's drive instead.
                If fso3.FileExists(Replace(ApplicationPath, "Settings", "") & "\Config\MySqlPathDrive.xml") Then
                    MySqlPath = Getcombodrivename(ApplicationPath) & ":" & "\Program Files\MySQL\MySQL Server 5.0\Settings"
                Else
                    ' GetPathRoot turns a system directory such as C:\Windows\System32 into C:\.
                    ' Left keeps the first two characters, C:, giving C:\Program Files\MySQL\MySQL
                    ' Server 5.0\Settings.
                    MySqlPath = Microsoft.VisualBasic.Left(System.IO.Path.GetPathRoot(SystemDirectory()), 2) + "\Program Files\MySQL\MySQL Server 5.0\Settings"
                End If


                ' Eleven single-user names ending in BS are tried in the MySQL folder only. Unlike
                ' the multi-user search, nothing in the application folder is checked here, so a
                ' miss keeps the default.
                If fso3.FileExists(MySqlPath & "\regGQSettingsENBS.ini") Then
                    Dim sReader As New System.IO.StreamReader(MySqlPath & "\regGQSettingsENBS.ini")
                    MySqlRootPass = sReader.ReadLine
                    sReader.Close()
                    sReader.Dispose()

                ElseIf fso3.FileExists(MySqlPath & "\regGQSettingsSEBS.ini") Then

                    Dim sReader As New System.IO.StreamReader(MySqlPath & "\regGQSettingsSEBS.ini")
                    MySqlRootPass = sReader.ReadLine
                    sReader.Close()
                    sReader.Dispose()

                ElseIf fso3.FileExists(MySqlPath & "\regGQSettingsSSBS.ini") Then

                    Dim sReader As New System.IO.StreamReader(MySqlPath & "\regGQSettingsSSBS.ini")
                    MySqlRootPass = sReader.ReadLine
                    sReader.Close()
                    sReader.Dispose()

                ElseIf fso3.FileExists(MySqlPath & "\regGQSettingsFSBS.ini") Then

                    Dim sReader As New System.IO.StreamReader(MySqlPath & "\regGQSettingsFSBS.ini")
                    MySqlRootPass = sReader.ReadLine
                    sReader.Close()
                    sReader.Dispose()

                ElseIf fso3.FileExists(MySqlPath & "\regGQSettingsFFBS.ini") Then
                    Dim sReader As New System.IO.StreamReader(MySqlPath & "\regGQSettingsFFBS.ini")
                    MySqlRootPass = sReader.ReadLine
                    sReader.Close()
                    sReader.Dispose()

                ElseIf fso3.FileExists(MySqlPath & "\regGQSettingsTFBS.ini") Then

                    Dim sReader As New System.IO.StreamReader(MySqlPath & "\regGQSettingsTFBS.ini")
                    MySqlRootPass = sReader.ReadLine
                    sReader.Close()
                    sReader.Dispose()

                ElseIf fso3.FileExists(MySqlPath & "\regGQSettingsTTBS.ini") Then

                    Dim sReader As New System.IO.StreamReader(MySqlPath & "\regGQSettingsTTBS.ini")
                    MySqlRootPass = sReader.ReadLine
                    sReader.Close()
                    sReader.Dispose()

                ElseIf fso3.FileExists(MySqlPath & "\regGQSettingsETBS.ini") Then

                    Dim sReader As New System.IO.StreamReader(MySqlPath & "\regGQSettingsETBS.ini")
                    MySqlRootPass = sReader.ReadLine
                    sReader.Close()
                    sReader.Dispose()

                ElseIf fso3.FileExists(MySqlPath & "\regGQSettingsTEBS.ini") Then

                    Dim sReader As New System.IO.StreamReader(MySqlPath & "\regGQSettingsTEBS.ini")
                    MySqlRootPass = sReader.ReadLine
                    sReader.Close()
                    sReader.Dispose()

                ElseIf fso3.FileExists(MySqlPath & "\regGQSettingsNTBS.ini") Then


                    Dim sReader As New System.IO.StreamReader(MySqlPath & "\regGQSettingsNTBS.ini")
                    MySqlRootPass = sReader.ReadLine
                    sReader.Close()
                    sReader.Dispose()

                ElseIf fso3.FileExists(MySqlPath & "\regGQSettingsBS.ini") Then


                    Dim sReader As New System.IO.StreamReader(MySqlPath & "\regGQSettingsBS.ini")
                    MySqlRootPass = sReader.ReadLine
                    sReader.Close()
                    sReader.Dispose()

                Else
                    MySqlRootPass = "<mysql-root-password>"
                End If
            Else
                ' Plain single-user mode is reached for any type other than MULTIUSER when
                ' IsComboSingleUser is False. The same eleven BS names are tried in the
                ' application folder only.
                If fso3.FileExists(ApplicationPath & "\regGQSettingsENBS.ini") Then

                    Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsENBS.ini")
                    MySqlRootPass = sReader.ReadLine
                    sReader.Close()
                    sReader.Dispose()
                ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsSEBS.ini") Then
                    Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsSEBS.ini")
                    MySqlRootPass = sReader.ReadLine
                    sReader.Close()
                    sReader.Dispose()
                ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsSSBS.ini") Then

                    Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsSSBS.ini")
                    MySqlRootPass = sReader.ReadLine
                    sReader.Close()
                    sReader.Dispose()
                ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsFSBS.ini") Then
                    Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsFSBS.ini")
                    MySqlRootPass = sReader.ReadLine
                    sReader.Close()
                    sReader.Dispose()
                ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsFFBS.ini") Then
                    Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsFFBS.ini")
                    MySqlRootPass = sReader.ReadLine
                    sReader.Close()
                    sReader.Dispose()

                ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsTFBS.ini") Then

                    Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsTFBS.ini")
                    MySqlRootPass = sReader.ReadLine
                    sReader.Close()
                    sReader.Dispose()

                ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsTTBS.ini") Then

                    Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsTTBS.ini")
                    MySqlRootPass = sReader.ReadLine
                    sReader.Close()
                    sReader.Dispose()

                ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsETBS.ini") Then

                    Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsETBS.ini")
                    MySqlRootPass = sReader.ReadLine
                    sReader.Close()
                    sReader.Dispose()

                ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsTEBS.ini") Then

                    Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsTEBS.ini")
                    MySqlRootPass = sReader.ReadLine
                    sReader.Close()
                    sReader.Dispose()


                ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsNTBS.ini") Then

                    Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsNTBS.ini")
                    MySqlRootPass = sReader.ReadLine
                    sReader.Close()
                    sReader.Dispose()

                ElseIf fso3.FileExists(ApplicationPath & "\regGQSettingsBS.ini") Then

                    Dim sReader As New System.IO.StreamReader(ApplicationPath & "\regGQSettingsBS.ini")
                    MySqlRootPass = sReader.ReadLine
                    sReader.Close()
                    sReader.Dispose()
                Else
                    ' No single-user settings file was found, so the default password is passed
                    ' on.
                    MySqlRootPass = "<mysql-root-password>"
                End If

            End If

            ' From here ApplicationPath means the folder holding Web-TDSADP.exe, so
            ' C:\TDS\Web-TDSADP.exe becomes C:\TDS. Both the executable to start and the last
            ' argument come from this folder.
            ApplicationPath = Replace(ADPSubPath, "\Web-TDSADP.exe", "")
            Dim p As New ProcessStartInfo
            ' A second pause, this one six seconds, again on the UI thread. DoEvents then handles
            ' the paint and input messages queued during both waits before the utility is started.
            System.Threading.Thread.Sleep(6000)
            System.Windows.Forms.Application.DoEvents()
            p.FileName = ApplicationPath + "\tdscpcutility.exe"
            ' The arguments are space-separated. Six fixed tokens come first (0, 2017, 0, 14, 0
            ' and A), followed by three values wrapped in Chr(34) quotes so that paths with spaces
            ' stay whole; C:\My Files\return.txt arrives as one argument. The & operator binds
            ' more loosely than +, so each quoted value is joined after the surrounding + pieces
            ' have been combined.
            p.Arguments = CStr(0) + " " + CStr(2017) + " " + CStr(0) + " " + "14" + " " + CStr(0) + " " + "A" + " " + Chr(34) & MySqlRootPass & Chr(34) + " " + Chr(34) & savewhere & Chr(34) + " " + Chr(34) & ApplicationPath + Chr(34)
            ' The utility opens in a normal, visible window.
            p.WindowStyle = ProcessWindowStyle.Normal
            ' Process.Start returns as soon as the process is launched. This Sub neither waits for
            ' the utility to exit nor reads its exit code.
            System.Diagnostics.Process.Start(p)

        End If

    End Sub

End Class
