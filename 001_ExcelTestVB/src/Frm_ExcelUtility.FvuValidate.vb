Imports WatiN.Core
Imports System.Threading
Imports WebControlCS.MdlCommon
Imports System.Web.UI.WebControls
Imports DevExpress.Utils
Imports System.IO
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.AxHost
Imports System.Math
Imports System.Threading.Thread
Imports System.Management
Imports DevExpress.Spreadsheet
Imports DevExpress.Office.Utils
Imports Ionic.Zip
Imports DevExpress.Office
Imports System.Linq
Imports DevExpress.XtraPrinting
Imports System.IO.File
Imports System.IO.Compression
Imports Newtonsoft.Json
Imports System.Net.Http
Imports DevExpress.XtraBars.ToolbarForm
Imports System.Security.Permissions
Imports DevExpress.XtraSpreadsheet.Services
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSpreadsheet.Commands

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Timer1's Tick handler does the one-time workbook load and switches the timer off on its
    ''' first tick, so the load is not repeated.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Public WithEvents SpreadsheetControl1 As DevExpress.XtraSpreadsheet.SpreadsheetControl
    Private WithEvents groupBox2 As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Hidden whenever Timer1 loads the workbook, and again by LblClose_Click.
    ''' </summary>
    Friend WithEvents pnlErrorList As System.Windows.Forms.Panel
    ''' <summary>
    ''' Both validation routines enable this button and btn_GenerateText after they launch the
    ''' validator.
    ''' </summary>
    Friend WithEvents BtnVerifyData As System.Windows.Forms.Button
    Friend WithEvents btn_GenerateText As System.Windows.Forms.Button
    Friend WithEvents cboDeductee As System.Windows.Forms.ComboBox
    Friend WithEvents rdoNameofParty As System.Windows.Forms.RadioButton
    Friend WithEvents rdoPAN As System.Windows.Forms.RadioButton
    Friend WithEvents cboChallanNo As System.Windows.Forms.ComboBox
    Friend WithEvents rbochallanno As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' FVUtilityValidate starts this timer with a 2.5-second interval once the validator has been
    ''' launched.
    ''' </summary>
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents txtPAN As System.Windows.Forms.TextBox

    ' Duplicate field, left out of the build: the built declaration is ExcelVersion in Frm_ExcelUtility.NewAndVariables.vb.
#If False Then
    ''' <summary>
    ''' Set from GetExcelVersion each time Timer1 loads the workbook.
    ''' </summary>
    Dim ExcelVersion As Integer
#End If
    Dim ImportSuccess As Boolean

    ' Duplicate field, left out of the build: the built declaration is blExcel_Load in Frm_ExcelUtility.NewAndVariables.vb.
#If False Then
    ''' <summary>
    ''' Timer1_Tick runs Excel_Load only while this is still False after the optional text import.
    ''' </summary>
    Dim blExcel_Load As Boolean
#End If
    ''' <summary>
    ''' Holds the first line of TdsPath.txt or TdsPath.ini at the system drive root. The validator
    ''' paths are built from it by replacing its Settings segment.
    ''' </summary>
    Dim fPath As String
    ''' <summary>
    ''' The jar used when AccYear is above 2009. FVUtilityValidate1 switches it to the _2026 jar for
    ''' years from 2026 on.
    ''' </summary>
    Dim FVUPath As String
    ''' <summary>
    ''' The older jar, used when AccYear is 2009 or less.
    ''' </summary>
    Dim FVUPath1 As String
    ''' <summary>
    ''' The lowercased folder of SaveFileName, where TDSCSI.csi is looked for.
    ''' </summary>
    Dim SaveWhereFile As String
    ''' <summary>
    ''' fPath with "\Settings" removed. tdscpcutility.exe is started from this folder.
    ''' </summary>
    Dim TDSUtilityPath As String
    ''' <summary>
    ''' The TDSCSI.csi path next to the return text file. FVUtilityValidate1 empties it when that
    ''' file does not exist.
    ''' </summary>
    Dim ChallanFileName As String
    ''' <summary>
    ''' The return text file passed to the validator. FVUtilityValidate keeps a prompted
    ''' consolidated file in SaveConsilidat.
    ''' </summary>
    Dim SaveFileName As String
    ''' <summary>
    ''' Only read for 24Q. Other forms keep whatever value it already holds, and that value goes
    ''' into the default file name.
    ''' </summary>
    Dim nQuarter as String
    ''' <summary>
    ''' Must be filled before FVUtilityValidate1 reaches its challan check, because the query
    ''' enumerates it directly.
    ''' </summary>
    Dim DT_ChallanDetails as DataTable


    ''' <summary>
    ''' Finds the validator jars and reads the year from the deductor sheet. It makes sure a return
    ''' text file and a consolidated file are chosen, then starts the jar through the shell and
    ''' enables the follow-up buttons and Timer2.
    ''' </summary>
    Private Sub FVUtilityValidate()
        Dim hWnd As IntPtr
        Dim fso As New Scripting.FileSystemObject
        Dim dg As New OpenFileDialog
        Try
            Dim objstream As StreamReader
            Dim Joint As String
            ' Left(...,3) of the system directory's root gives the drive, for example "C:\", so
            ' the file sought is C:\TdsPath.txt with C:\TdsPath.ini as the fallback. If neither
            ' exists, fPath keeps its earlier value.
            If fso.FileExists(Strings.Left(System.IO.Path.GetPathRoot(SystemDirectory()), 3) & "TdsPath.txt") Then
                Joint = Strings.Left(System.IO.Path.GetPathRoot(SystemDirectory()), 3) & "TdsPath.txt"
            Else
                Joint = Strings.Left(System.IO.Path.GetPathRoot(SystemDirectory()), 3) & "TdsPath.ini"
            End If
            If fso.FileExists(Joint) Then
                'get wbPath
                objstream = New StreamReader(Joint)
                fPath = objstream.ReadLine
                objstream.Close()
                objstream.Dispose()
            End If
            ' Example: an fPath of "D:\TDS\Settings" gives FVUPath
            ' "D:\TDS\TDS_FVU_STANDALONENEW.jar" and TDSUtilityPath "D:\TDS".
            FVUPath = Strings.Replace(fPath, "Settings", "TDS_FVU_STANDALONENEW.jar")
            FVUPath1 = Strings.Replace(fPath, "Settings", "TDS_FVU_STANDALONE.jar")
            TDSUtilityPath = Strings.Replace(fPath, "\Settings", "")
            ' Strings.Replace is case-sensitive by default. When the mixed-case replacement names
            ' no existing jar, the paths are rebuilt against an uppercase SETTINGS segment.
            If fso.FileExists(FVUPath) Then
            Else
                FVUPath = Strings.Replace(fPath, UCase("Settings"), "TDS_FVU_STANDALONENEW.jar")
                FVUPath1 = Strings.Replace(fPath, UCase("Settings"), "TDS_FVU_STANDALONE.jar")
                TDSUtilityPath = Strings.Replace(fPath, "\Settings", "")
            End If

            With SpreadsheetControl1.Document

                'open Deductor Details
                If FormName = "27EQ" Then
                    ' 27EQ workbooks keep these fields on Collector Details, and every other form
                    ' uses Deductor Details.
                    sheetDeductor = .Worksheets.Item("Collector Details")
                Else

                    sheetDeductor = .Worksheets.Item("Deductor Details")
                End If
 
                'form 26Q 27q
                If FormName = "24Q" Then
                    ' For 24Q the year comes from row index 30 and the quarter from row index 31,
                    ' both in column index 1. Substring(0, 4) throws on text shorter than four
                    ' characters, so the outer Catch logs it and the method ends; Strings.Left on
                    ' the other forms just returns the shorter text.
                    AccYear = sheetDeductor.Cells(30, 1).DisplayText.ToString.Substring(0, 4)
                    nQuarter = sheetDeductor.Cells(31, 1).DisplayText.ToString
                Else
                    AccYear = Strings.Left(sheetDeductor.Cells(29, 1).DisplayText.ToString, 4)
                End If

                ' The stored savewhere path is tried first. The user is asked for a text file only
                ' when that path does not exist, and the default name depends on the form.
                SaveFileName = savewhere
                ChallanFileName = SaveFileName
                If fso.FileExists(SaveFileName) = False Then
                    If FormName = "24Q" Then
                        dg.FileName = "eTDS24Q.txt"
                    ElseIf FormName = "26Q" Then
                        dg.FileName = "eTDS26Q.txt"
                    ElseIf FormName = "27Q" Then
                        dg.FileName = "eTDS27Q.txt"
                    Else
                        dg.FileName = "eTDS27EQ.txt"
                    End If
                    dg.Filter = "Text Files (*.txt) | *.txt"
                    If dg.ShowDialog() = DialogResult.OK Then
                        SaveFileName = dg.FileName
                    End If

                Else
                    If govsec Then
                    End If
                End If

                ' An empty SaveConsilidat forces the user to pick a consolidated file. Cancelling
                ' shows a message and ends the method before anything is launched.
                If SaveConsilidat = "" Then

                    dg.Title = "Select Consolidated TDS/FVU File"
                    dg.FileName = ""
                    dg.Filter = "TDS File|*.TDS| FVU File|*.FVU"
                    SaveConsilidat = ""
                    If dg.ShowDialog() = DialogResult.OK Then
                        ' The chosen consolidated path is kept in SaveConsilidat and is written to the
                        ' sheet: for 24Q at row index 23, column index 4, and for other forms at
                        ' row index 15, column index 5.
                        SaveConsilidat = dg.FileName
                    End If
                    If Len(SaveConsilidat) <= 0 Then
                        MsgBox("Please Select Consolidated File Name")
                        Exit Sub
                    End If

                    ' BeginUpdate and EndUpdate group the cell write into a single document
                    ' update.
                    .BeginUpdate()
                    If FormName = "24Q" Then
                        sheetDeductor.Cells(23, 4).SetValue(SaveConsilidat)
                    Else
                        sheetDeductor.Cells(15, 5).SetValue(SaveConsilidat)
                    End If
                    .EndUpdate()
                End If

            End With


            Dim procvalidate As New ProcessStartInfo

            Sleep(2000)
            If Len(SaveFileName) > 0 Then
                ' The path is cut at its last backslash. "C:\Returns\eTDS26Q.txt" reversed has its
                ' first backslash at position 12, so Left keeps 22 - 12 = 10 characters,
                ' "C:\Returns", which is lowercased. ChallanFileName then becomes
                ' "c:\returns\TDSCSI.csi".
                SaveWhereFile = LCase(Strings.Left(SaveFileName, Len(SaveFileName) - InStr(1, StrReverse(SaveFileName), "\")))
                ChallanFileName = SaveWhereFile & "\TDSCSI.csi"
            End If
            ' The started process gets no WorkingDirectory of its own, so it starts from this
            ' current directory, the application folder.
            System.IO.Directory.SetCurrentDirectory(Application.StartupPath)
            ' A year above 2009 picks the newer jar. The .jar path is started through the shell,
            ' so it opens with the program Windows associates with .jar files.
            If AccYear > 2009 Then
                CreateLog("FVUPath = " & FVUPath, "", "")
                procvalidate.FileName = FVUPath
                procvalidate.WindowStyle = ProcessWindowStyle.Normal
                Process.Start(procvalidate)
            Else
                procvalidate.FileName = FVUPath1
                procvalidate.WindowStyle = ProcessWindowStyle.Normal
                Process.Start(procvalidate)

            End If

            Sleep(GetDelayTimeFromFile)
            Try
                ' Each pass looks for the validator window by its exact title, chosen by the same
                ' year split as the jar. A handle that is found is shown, brought to the
                ' foreground and ends the loop; otherwise the loop waits two seconds.
                Do Until Val(hWnd) > 0
                    If AccYear > 2009 Then
                        hWnd = FindWindow(vbNullString, "TDS/TCS File Validation Utility - Version 6.8")
                        If Val(hWnd) > 0 Then
                            ShowWindow(CInt(hWnd), 1)
                            SetForegroundWindow(hWnd)
                            Exit Do
                        End If
                    Else
                        hWnd = FindWindow(vbNullString, "TDS/TCS File Validation Utility - Version 2.164")
                        If Val(hWnd) > 0 Then
                            ShowWindow(CInt(hWnd), 1)
                            SetForegroundWindow(hWnd)
                            Exit Do
                        End If
                    End If
                    Sleep(2000)
                Loop
            Catch ex As Exception
                CreateLog(ex, "frm_Details26Q", "cmdExport_click")
            End Try
            ' After a further ten-second wait, Timer2 starts and the verify and generate buttons
            ' are enabled.
            Sleep(10000)
            Timer2.Interval = 2500
            Timer2.Enabled = True
            BtnVerifyData.Enabled = True
            btn_GenerateText.Enabled = True

        Catch ex As Exception
            CreateLog(ex, Me.Name, "FVUtilityValidate")
        End Try

    End Sub
    ''' <summary>
    ''' Prepares the same inputs as FVUtilityValidate, with these differences: a separate jar for
    ''' years from 2026, year-based default file names, and a challan check that sets
    ''' RemoveEmployeeDeductee. It also reuses a consolidated file found in the workbook's folder,
    ''' then runs either the external tdscpcutility.exe or the in-process ValidateFVU.
    ''' </summary>
    Private Sub FVUtilityValidate1()
        Dim fso As New Scripting.FileSystemObject
        Dim dg As New OpenFileDialog
        Try

            Dim Joint As String
            If fso.FileExists(Strings.Left(System.IO.Path.GetPathRoot(SystemDirectory()), 3) & "TdsPath.txt") Then
                Joint = Strings.Left(System.IO.Path.GetPathRoot(SystemDirectory()), 3) & "TdsPath.txt"
            Else
                Joint = Strings.Left(System.IO.Path.GetPathRoot(SystemDirectory()), 3) & "TdsPath.ini"
            End If
            If fso.FileExists(Joint) Then
                'get wbPath
                Dim objstream = New StreamReader(Joint)
                fPath = objstream.ReadLine
                objstream.Close()
                objstream.Dispose()
            End If

            'form 26Q 27q
            If FormName = "24Q" Then
                ' Reads sheetDeductor as it stands before the reassignment further down, so it
                ' depends on that sheet already being set by earlier code.
                AccYear = sheetDeductor.Cells(30, 1).DisplayText.ToString.Substring(0, 4)
                nQuarter = sheetDeductor.Cells(31, 1).DisplayText.ToString
            Else
                AccYear = Strings.Left(sheetDeductor.Cells(29, 1).DisplayText.ToString, 4)
            End If


            ' Val turns the year text into a number. 2026 or later selects the _2026 jar; a lower
            ' year, or non-numeric text (which Val makes 0), selects the standard new jar.
            If Val(AccYear) >= 2026 Then
                FVUPath = Strings.Replace(fPath, "Settings", "TDS_FVU_STANDALONENEW_2026.jar")
            Else
                FVUPath = Strings.Replace(fPath, "Settings", "TDS_FVU_STANDALONENEW.jar")
            End If
            FVUPath1 = Strings.Replace(fPath, "Settings", "TDS_FVU_STANDALONE.jar")

            TDSUtilityPath = Strings.Replace(fPath, "\Settings", "")
            If fso.FileExists(FVUPath) Then
            Else
                If Val(AccYear) >= 2026 Then
                    FVUPath = Strings.Replace(fPath, UCase("Settings"), "TDS_FVU_STANDALONENEW_2026.jar")
                Else
                    FVUPath = Strings.Replace(fPath, UCase("Settings"), "TDS_FVU_STANDALONENEW.jar")
                End If

                FVUPath1 = Strings.Replace(fPath, UCase("Settings"), "TDS_FVU_STANDALONE.jar")
                TDSUtilityPath = Strings.Replace(fPath, UCase("\Settings"), "")
            End If

            ' Stays "N" unless the challan check below finds no row flagged N or C.
            Dim RemoveEmployeeDeductee As String = "N"

            With SpreadsheetControl1.Document

                'open Deductor Details
                If FormName = "27EQ" Then
                    sheetDeductor = .Worksheets.Item("Collector Details")
                Else

                    sheetDeductor = .Worksheets.Item("Deductor Details")
                End If
                SaveFileName = savewhere
                ChallanFileName = SaveFileName
                If fso.FileExists(SaveFileName) = False Then
                    ' From 2026 on, the default name joins a fixed prefix for each form with
                    ' nQuarter. For example, 24Q with nQuarter "Q2" gives "138-24Q2.txt".
                    If Val(AccYear) >= 2026 Then
                        If FormName = "24Q" Then
                            dg.FileName = "138-24" & nQuarter & ".txt"
                        ElseIf FormName = "26Q" Then
                            dg.FileName = "140-26" & nQuarter & ".txt"
                        ElseIf FormName = "27Q" Then
                            dg.FileName = "144-27" & nQuarter & ".txt"
                        Else
                            dg.FileName = "143TCS" & nQuarter & ".txt"
                        End If
                    Else
                        If FormName = "24Q" Then
                            dg.FileName = "eTDS24Q.txt"
                        ElseIf FormName = "26Q" Then
                            dg.FileName = "eTDS26Q.txt"
                        ElseIf FormName = "27Q" Then
                            dg.FileName = "eTDS27Q.txt"
                        Else
                            dg.FileName = "eTDS27EQ.txt"
                        End If
                    End If
                    dg.Filter = "Text Files (*.txt) | *.txt"
                    If dg.ShowDialog() = DialogResult.OK Then
                        SaveFileName = dg.FileName
                    End If

                Else
                    ' The query is deferred and only runs when the loop below enumerates it. It
                    ' keeps rows whose WhetherTdsDepositedbyBookEntry is "N" or "C", ordered by
                    ' SerialNo.
                    Dim results = From myRow In DT_ChallanDetails
                     Where myRow.Field(Of String)("WhetherTdsDepositedbyBookEntry") = "N" Or myRow.Field(Of String)("WhetherTdsDepositedbyBookEntry") = "C"
                     Order By myRow.Field(Of Int32)("SerialNo")
                     Select myRow

                    ' govsec starts True, and any row the query returns sets it False. It
                    ' therefore stays True, and RemoveEmployeeDeductee becomes "Y", only when no
                    ' challan row is flagged N or C. This check runs only when the savewhere text
                    ' file exists.
                    govsec = True
                    For Each row As DataRow In results
                        If row.Item("WhetherTdsDepositedbyBookEntry") = "N" Or row.Item("WhetherTdsDepositedbyBookEntry") = "C" Then
                            govsec = False
                            Exit For
                        End If
                    Next
                    If govsec = False Then
                        RemoveEmployeeDeductee = "N"
                    Else
                        RemoveEmployeeDeductee = "Y"

                    End If
                End If

                ' fullpath is the folder of the loaded workbook, FileName.
                Dim fullpath As String = System.IO.Path.GetDirectoryName(FileName)
                Dim consolFileName As String = ""
                ' A consolidated file with the same name in the workbook's folder takes
                ' precedence. For example, "E:\Old\ABC.tds" becomes "D:\Work\ABC.tds" when the
                ' workbook is D:\Work\R.xlsm and that file exists.
                If fso.FileExists(SaveConsilidat) Then
                    System.IO.Path.GetDirectoryName(SaveConsilidat)
                    consolFileName = System.IO.Path.GetFileName(SaveConsilidat)
                    If fso.FileExists(fullpath & "\" & consolFileName) Then
                        SaveConsilidat = fullpath & "\" & consolFileName
                    End If
                End If
                CreateLog("Step 1", "ConsolFilename: " & fullpath & "\" & consolFileName, "FVUtilityValidate1")
                ' The user is asked again unless a copy sits in the workbook folder. When
                ' SaveConsilidat does not exist, consolFileName stays empty, the tested path is
                ' just the folder plus a backslash, and FileExists returns False for it.
                If SaveConsilidat = "" Or fso.FileExists(fullpath & "\" & consolFileName) = False Then

                    dg.Title = "Select Consolidated TDS/FVU File"
                    dg.FileName = ""
                    dg.Filter = "TDS File|*.TDS| FVU File|*.FVU"
                    ' Cleared first, so a cancelled dialog leaves it empty and the method stops
                    ' with a message.
                    SaveConsilidat = ""
                    If dg.ShowDialog() = DialogResult.OK Then
                        SaveConsilidat = dg.FileName
                    End If
                    If Len(SaveConsilidat) <= 0 Then
                        MsgBox("Please Select Consolidated File Name")
                        Exit Sub
                    End If

                    .BeginUpdate()
                    If FormName = "24Q" Then
                        sheetDeductor.Cells(23, 4).SetValue(SaveConsilidat)
                    Else
                        sheetDeductor.Cells(15, 5).SetValue(SaveConsilidat)
                    End If
                    .EndUpdate()
                End If

            End With


            Dim procvalidate As New ProcessStartInfo

            Sleep(2000)
            If Len(SaveFileName) > 0 Then
                SaveWhereFile = LCase(Path.GetDirectoryName(SaveFileName))
                ChallanFileName = SaveWhereFile & "\TDSCSI.csi"
            End If
            ' A missing TDSCSI.csi is passed to the validator as an empty challan argument.
            If fso.FileExists(ChallanFileName) = False Then
                ChallanFileName = ""
            End If

            System.IO.Directory.SetCurrentDirectory(Application.StartupPath)
            Dim JAR As String
            ' If autovalidation.enc is in the application folder, the external tdscpcutility.exe
            ' is used; otherwise the bundled ValidateFVU runs in-process.
            If File.Exists(Application.StartupPath & "\autovalidation.enc") Then
                If AccYear > 2009 Then
                    CreateLog("FVUPath = " & FVUPath, "", "")
                    procvalidate.FileName = TDSUtilityPath & "\tdscpcutility.exe"
                    ' The arguments are positional. The return, challan, consolidated and jar
                    ' paths are each wrapped in double quotes so that paths with spaces stay
                    ' single arguments, and RemoveEmployeeDeductee comes last. The two branches
                    ' differ only in the year literal and the jar.
                    procvalidate.Arguments = 0 & " " & 2017 & " 0 " & 13 & " " & 0 & " " & "Server" & " " & "A" & " """ & SaveFileName & """ """ & ChallanFileName & """ """ & SaveConsilidat & """ """ & FVUPath & """ " & "C" & " " & RemoveEmployeeDeductee
                    procvalidate.WindowStyle = ProcessWindowStyle.Normal
                    Process.Start(procvalidate)
                Else
                    CreateLog("FVUPath = " & FVUPath1, "", "")
                    procvalidate.FileName = TDSUtilityPath & "\tdscpcutility.exe"
                    procvalidate.Arguments = 0 & " " & 2009 & " 0 " & 13 & " " & 0 & " " & "Server" & " " & "A" & " """ & SaveFileName & """ """ & ChallanFileName & """ """ & SaveConsilidat & """ """ & FVUPath1 & """ " & "C" & " " & RemoveEmployeeDeductee
                    procvalidate.WindowStyle = ProcessWindowStyle.Normal
                    Process.Start(procvalidate)

                End If
                ' After ten seconds the buttons are enabled. The form then keeps pumping messages
                ' while tdscpcutility.exe or its short name tdscpc~1.exe is running, so the method
                ' returns only after the utility exits.
                Sleep(10000)

                BtnVerifyData.Enabled = True
                btn_GenerateText.Enabled = True
                Do While isRunningExe("tdscpcutility.exe")
                    System.Windows.Forms.Application.DoEvents()
                Loop
                Do While isRunningExe("tdscpc~1.exe")
                    System.Windows.Forms.Application.DoEvents()
                Loop
            Else

                ' Uses the same year split as the external branch. If no path file was read, fPath
                ' is empty, so the Replace results are empty and the jar in the application folder
                ' is used instead.
                If Val(AccYear) > 2009 Then
                    JAR = FVUPath
                Else
                    JAR = FVUPath1
                End If
                If JAR = "" Then
                    If Val(AccYear) > 2009 Then
                        JAR = System.Windows.Forms.Application.StartupPath & "\TDS_FVU_STANDALONENEW.jar"
                    Else
                        JAR = System.Windows.Forms.Application.StartupPath & "\TDS_FVU_STANDALONE.jar"
                    End If

                End If
                ' The year is stored in shared state before ValidateFVU is called.
                Global_FVUYear = AccYear

                If System.IO.File.Exists(ChallanFileName) = False Then
                    ChallanFileName = ""
                End If
                ValidateFVU(SaveFileName, JAR, ChallanFileName, SaveConsilidat)
                FinishWaiting()
            End If


        Catch ex As Exception
            ' FinishWaiting is called here as well, so the wait indicator closes when an exception
            ' ends the method.
            FinishWaiting()
            CreateLog(ex, Me.Name, "FVUtilityValidate1")
        End Try
    End Sub
    Public Sub btnReValidate_Click(sender As Object, e As EventArgs) Handles ValidateTextFileToolStripMenuItem.Click, btnReValidate.Click




        FVUtilityValidate1()

    End Sub
    ''' <summary>
    ''' One-time startup: loads FileName as a macro-enabled workbook and imports text data when a
    ''' consolidated file is known. It runs Excel_Load when the import did not set blExcel_Load,
    ''' then calls DownloadUpdatedXML.
    ''' </summary>
    Public Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        StartWaiting("")

        ' Disabled straight away so that a later tick cannot reload the document.
        Timer1.Enabled = False
        Me.WindowState = FormWindowState.Maximized

        pnlErrorList.Visible = False 'Now False
        Dim firstSheet As DevExpress.Spreadsheet.Worksheet = SpreadsheetControl1.Document.Worksheets(0)
        CreateLog("Step 6", "Frm_ExcelUtility", "Timer1_Tick")
        SpreadsheetControl1.Document.LoadDocument(FileName, DevExpress.Spreadsheet.DocumentFormat.Xlsm)

        GC.Collect()
        CreateLog("Step 7", "Frm_ExcelUtility", "Timer1_Tick")
        UtilityFunction.WriteErrorLog("Process End", "\Log.txt")
        ' The flags are reset before the optional import, so the Excel_Load check depends only on
        ' this load.
        blExcel_Load = False
        ImportSuccess = False
        ExcelVersion = GetExcelVersion()
        CreateLog("Step 8", "Frm_ExcelUtility", "Timer1_Tick")
        ' A known consolidated path triggers ImportTextData, and the second StartWaiting covers
        ' that import.
        If SaveConsilidat <> "" Then   'consolidated file exists then validate
            StartWaiting("")
            ImportTextData()
        End If
        If blExcel_Load = False Then
            CreateLog("Step -1 -Start", "Excel_Load", "Revise26QNew")
            Excel_Load()
            CreateLog("Step -1 -End", "Excel_Load", "Revise26QNew")
            ' A webapp.ini with fewer than three lines opens Frm_WebCore modally. A missing file
            ' skips this step.
            If File.Exists(Application.StartupPath & "\webapp.ini") Then
                If File.ReadAllLines(Application.StartupPath & "\webapp.ini").Length < 3 Then
                    Dim ofrm As New Frm_WebCore
                    ofrm.ShowDialog()
                End If
            End If
        End If

        FinishWaiting()

        ' DownloadUpdatedXML runs after every load, even when Excel_Load was skipped.
        CreateLog("Step -1 -Start", "DownloadUpdatedXML", "Revise26QNew")
        DownloadUpdatedXML()
        FinishWaiting()
        CreateLog("Step -1 -End", "DownloadUpdatedXML", "Revise26QNew")
    End Sub
    Public Sub btnADP_Click(sender As Object, e As EventArgs) Handles ADPToolStripMenuItem.Click, btnADP.Click
        Try

            TDSADPFile()

        Catch ex As Exception
            CreateLog(ex, Me.Name, "btnADP_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Hides the error panel and returns groupBox2 to a top of 629 and a height of 80.
    ''' </summary>
    Private Sub LblClose_Click(sender As Object, e As EventArgs) Handles LblClose.Click
        pnlErrorList.Visible = False
        groupBox2.Top = 629
        groupBox2.Height = 80
    End Sub

    ''' <summary>
    ''' Choosing a challan number switches the search mode to challan and resets the deductee box to
    ''' its placeholder text. cboDeductee_Click does the reverse.
    ''' </summary>
    Private Sub cboChallanNo_Click(sender As Object, e As EventArgs) Handles cboChallanNo.Click
        rbochallanno.Checked = True
        cboDeductee.Text = "Select Deductee"
    End Sub

    Private Sub cboDeductee_Click(sender As Object, e As EventArgs) Handles cboDeductee.Click
        rdoNameofParty.Checked = True
        cboChallanNo.Text = "Select Challan no"
    End Sub

    ''' <summary>
    ''' Focusing the PAN box selects PAN search, and leaving it uppercases the entry.
    ''' </summary>
    Private Sub txtPAN_GotFocus(sender As Object, e As EventArgs) Handles txtPAN.GotFocus
        rdoPAN.Checked = True
    End Sub

    Private Sub txtPAN_LostFocus(sender As Object, e As EventArgs) Handles txtPAN.LostFocus
        txtPAN.Text = txtPAN.Text.ToUpper
    End Sub

    ''' <summary>
    ''' A click on the form's own surface opens the About box modally and keeps it in obj_frmAbout.
    ''' </summary>
    Private Sub Frm_ExcelUtility_Click(sender As Object, e As EventArgs) Handles Me.Click
        obj_frmAbout = New FormAbout
        obj_frmAbout.ShowDialog()
    End Sub


    ''' <summary>
    ''' Refreshes the control once a document has finished loading, with a log entry before and
    ''' after.
    ''' </summary>
    Private Sub SpreadsheetControl1_DocumentLoaded(sender As Object, e As EventArgs) Handles SpreadsheetControl1.DocumentLoaded
        CreateLog("Step -1 -Start", "SpreadsheetControl1.Refresh", "Revise26QNew")
        SpreadsheetControl1.Refresh()
        CreateLog("Step -1 -End", "SpreadsheetControl1.Refresh", "Revise26QNew")
    End Sub

    Private Sub groupBox2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles groupBox2.Click

    End Sub


    ''' <summary>
    ''' Both size-limit handlers only bring the form forward and give it focus.
    ''' </summary>
    Private Sub Frm_ExcelUtility_MaximumSizeChanged(sender As Object, e As EventArgs) Handles Me.MaximumSizeChanged
        Me.BringToFront()
        Me.Focus()
    End Sub


    Private Sub Frm_ExcelUtility_MinimumSizeChanged(sender As Object, e As EventArgs) Handles Me.MinimumSizeChanged
        Me.BringToFront()
        Me.Focus()
    End Sub

    ''' <summary>
    ''' Maximizes and focuses the form while it closes. The close is not cancelled, so it still goes
    ''' ahead.
    ''' </summary>
    Private Sub Frm_ExcelUtility_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Me.WindowState = FormWindowState.Maximized
        Me.BringToFront()
        Me.Focus()
    End Sub

End Class
