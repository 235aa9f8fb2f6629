' Validates a generated return text file for the open spreadsheet form and also handles several
' small UI events. FVUtilityValidate and FVUtilityValidate1 both read a base folder path from a
' TdsPath file at the system drive root. They derive the jar and utility paths by replacing the
' path's Settings segment, and they take the accounting year from the deductor or collector sheet.
' Each makes sure a text file and a consolidated TDS/FVU file are chosen, asking through file
' dialogs when needed. Both write shared form fields such as FVUPath, SaveFileName,
' ChallanFileName and SaveConsilidat, which later handlers read. Timer1 loads the workbook once
' and then imports or loads its data.
Imports DevExpress.Spreadsheet
Imports System.IO
Imports System.Runtime.InteropServices

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Win32 lookup of a top-level window by class and title; passing vbNullString as the class
    ''' matches on the title alone, and a zero handle means no match.
    ''' </summary>
    <DllImport("USER32.DLL", EntryPoint:="FindWindow", CharSet:=CharSet.Unicode)>
    Public Shared Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    End Function

    ''' <summary>
    ''' Brings the window behind the given handle to the foreground; it is used once the validator
    ''' window is found, so that window lands in front of this form.
    ''' </summary>
    <DllImport("USER32.DLL", EntryPoint:="SetForegroundWindow")>
    Public Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
    End Function


    ''' <summary>
    ''' Starts the validation jar directly, then waits until its window appears before turning
    ''' Timer2 on and re-enabling the verify and generate buttons.
    ''' </summary>
    Private Sub FVUtilityValidate()
        ' Window handle from FindWindow; it starts at zero, which is what keeps the polling loop
        ' below running.
        Dim pid As IntPtr

        Dim final_path As String
        Dim fso As New Scripting.FileSystemObject
        Dim ofSelect2 As New OpenFileDialog

        Try

            ' GetPathRoot of the system directory gives the system drive root, e.g.
            ' C:\Windows\system32 gives C:\, so C:\TdsPath.txt is preferred and the .ini name is
            ' the fallback.
            If fso.FileExists(Microsoft.VisualBasic.Left(System.IO.Path.GetPathRoot(System.Environment.SystemDirectory), 3) & "TdsPath.txt") Then
                final_path = Microsoft.VisualBasic.Left(System.IO.Path.GetPathRoot(System.Environment.SystemDirectory), 3) & "TdsPath.txt"
            Else
                final_path = Microsoft.VisualBasic.Left(System.IO.Path.GetPathRoot(System.Environment.SystemDirectory), 3) & "TdsPath.ini"
            End If

            ' Only the first line is read; if neither file exists, fPath keeps its earlier value
            ' and the paths below are derived from that.
            If fso.FileExists(final_path) Then
                Dim sr As New IO.StreamReader(final_path)
                fPath = sr.ReadLine
                sr.Close()
                sr.Dispose()
            End If

            ' Paths are made by substituting the Settings folder name, e.g. fPath D:\App\Settings
            ' gives D:\App\TDS_FVU_STANDALONENEW.jar and a TDSUtilityPath of D:\App.
            FVUPath = Replace(fPath, "Settings", "TDS_FVU_STANDALONENEW.jar")
            FVUPath1 = Replace(fPath, "Settings", "TDS_FVU_STANDALONE.jar")
            TDSUtilityPath = Replace(fPath, "\Settings", "")


            ' Replace is case sensitive here, so a path stored with SETTINGS in upper case is
            ' tried again with the upper-case name when the first jar path is not found.
            If Not fso.FileExists(FVUPath) Then
                FVUPath = Replace(fPath, UCase("Settings"), "TDS_FVU_STANDALONENEW.jar")
                FVUPath1 = Replace(fPath, UCase("Settings"), "TDS_FVU_STANDALONE.jar")
                TDSUtilityPath = Replace(fPath, "\Settings", "")
            End If

            Dim curDocument As IWorkbook

            curDocument = SpreadsheetControl1.Document
            ' The 27EQ form keeps its header data on a Collector Details sheet; every other form
            ' uses Deductor Details.
            If FormName = "27EQ" Then
                sheetDeductor = curDocument.Worksheets("Collector Details")
            Else
                sheetDeductor = curDocument.Worksheets("Deductor Details")
            End If


            ' For 24Q the year sits one row lower and the quarter is read from the next row. In
            ' both cases the first four characters are taken, e.g. 2025-26 gives 2025, and
            ' Substring throws on shorter text, which the outer Catch logs.
            If FormName = "24Q" Then
                AccYear = sheetDeductor.Cells(30, 1).DisplayText.ToString.Substring(0, 4)
                nQuarter = sheetDeductor.Cells(31, 1).DisplayText.ToString
            Else
                AccYear = Microsoft.VisualBasic.Left(sheetDeductor.Cells(29, 1).DisplayText.ToString, 4)
            End If

            SaveFileName = savewhere
            ChallanFileName = SaveFileName
            ' When the stored save path does not exist, the user gets a dialog with a default name
            ' per form type; cancelling leaves SaveFileName at its old value.
            If Not fso.FileExists(SaveFileName) Then
                If FormName = "24Q" Then
                    ofSelect2.FileName = "eTDS24Q.txt"
                ElseIf FormName = "26Q" Then
                    ofSelect2.FileName = "eTDS26Q.txt"
                ElseIf FormName = "27Q" Then
                    ofSelect2.FileName = "eTDS27Q.txt"
                Else
                    ofSelect2.FileName = "eTDS27EQ.txt"
                End If

                ofSelect2.Filter = "Text Files (*.txt) | *.txt"
                If ofSelect2.ShowDialog = Windows.Forms.DialogResult.OK Then
                    SaveFileName = ofSelect2.FileName
                End If
            Else
                If CBool(govsec) Then

                End If
            End If

            ' The consolidated file is asked for only when none is known yet; an empty choice ends
            ' the routine before anything is launched.
            If SaveConsilidat = "" Then
                ofSelect2.Title = "Select Consolidated TDS/FVU File"
                ofSelect2.FileName = ""
                ofSelect2.Filter = "TDS File|*.TDS| FVU File|*.FVU"
                SaveConsilidat = ""
                If ofSelect2.ShowDialog = Windows.Forms.DialogResult.OK Then
                    SaveConsilidat = ofSelect2.FileName
                End If

                If Len(SaveConsilidat) > 0 Then

                Else
                    MsgBox("Please Select Consolidated File Name")
                    Return
                End If

                ' The chosen path is written into the header sheet, in a different cell for 24Q,
                ' so it stays with the workbook; BeginUpdate and EndUpdate batch the change.
                curDocument.BeginUpdate()

                If FormName = "24Q" Then
                    sheetDeductor.Cells(23, 4).SetValue(SaveConsilidat)
                Else
                    sheetDeductor.Cells(15, 5).SetValue(SaveConsilidat)
                End If
                curDocument.EndUpdate()
            End If

            Dim objProcess As New ProcessStartInfo

            Threading.Thread.Sleep(2000)


            If Len(SaveFileName) > 0 Then
                ' Strips the file name by finding the last backslash through the reversed string,
                ' then lower-cases the folder. E.g. for C:\Out\eTDS26Q.txt the backslash is 12th
                ' in the reversed text, and 18 minus 12 leaves C:\Out, giving c:\out\TDSCSI.csi.
                SaveWhereFile = LCase(Microsoft.VisualBasic.Left(SaveFileName, Len(SaveFileName) - InStr(1, StrReverse(SaveFileName), "\")))
                ChallanFileName = SaveWhereFile & "\TDSCSI.csi"
            End If

            ' Resets the working directory to the program folder so the process started below
            ' inherits it.
            System.IO.Directory.SetCurrentDirectory(Application.StartupPath)
            ' Years after 2009 use the jar named NEW and earlier years the other one; the matching
            ' window title is polled for further down.
            If AccYear > 2009 Then
                CreateLog("FVUPath = " & FVUPath, "", "")
                objProcess.FileName = FVUPath
                objProcess.WindowStyle = ProcessWindowStyle.Normal
                Process.Start(objProcess)
            Else
                objProcess.FileName = FVUPath1
                objProcess.WindowStyle = ProcessWindowStyle.Normal
                Process.Start(objProcess)
            End If

            ' Waits for the jar to open, then checks every two seconds for the window whose exact
            ' title matches the chosen jar; the loop ends only when a handle is found or an error
            ' is raised.
            Threading.Thread.Sleep(GetDelayTimeFromFile())
            Try
                Do While Val(pid) = 0
                    If AccYear > 2009 Then
                        pid = FindWindow(vbNullString, "TDS/TCS File Validation Utility - Version 6.8")
                        If Val(pid) > 0 Then

                            ' Shows and raises the found window so the user sees the validator.
                            ShowWindow(pid, 1)
                            SetForegroundWindow(pid)
                            Exit Do
                        End If
                    Else
                        pid = FindWindow(vbNullString, "TDS/TCS File Validation Utility - Version 2.164")
                        If Val(pid) > 0 Then

                            ShowWindow(pid, 1)
                            SetForegroundWindow(pid)
                            Exit Do
                        End If
                    End If

                    Threading.Thread.Sleep(2000)
                Loop
            Catch ex As Exception
                CreateLog(ex, "frm_Details26Q", "cmdExport_click")
            End Try

            ' After a fixed ten-second pause, Timer2 starts ticking every 2.5 seconds and the
            ' buttons that depend on validation are re-enabled.
            Threading.Thread.Sleep(10000)
            Timer2.Interval = 2500
            Timer2.Enabled = True
            BtnVerifyData.Enabled = True
            btn_GenerateText.Enabled = True
        Catch ex As Exception
            CreateLog(ex, Me.Name, "FVUtilityValidate")
        End Try
    End Sub


    ''' <summary>
    ''' Used by the revalidate button: the same path and file selection as FVUtilityValidate, plus a
    ''' separate jar for years from 2026, a book-entry flag computed from challan rows, and a choice
    ''' between an external utility and in-process validation.
    ''' </summary>
    Private Sub FVUtilityValidate1()
        Dim final_path As String
        Dim fso As New Scripting.FileSystemObject
        Dim ofSelect2 As New OpenFileDialog
        Dim sr As IO.StreamReader
        Dim FVUPath2 As String = ""
        Try

            If fso.FileExists(Microsoft.VisualBasic.Left(System.IO.Path.GetPathRoot(System.Environment.SystemDirectory), 3) & "TdsPath.txt") Then
                final_path = Microsoft.VisualBasic.Left(System.IO.Path.GetPathRoot(System.Environment.SystemDirectory), 3) & "TdsPath.txt"
            Else
                final_path = Microsoft.VisualBasic.Left(System.IO.Path.GetPathRoot(System.Environment.SystemDirectory), 3) & "TdsPath.ini"
            End If


            If fso.FileExists(final_path) Then
                sr = New IO.StreamReader(final_path)
                fPath = sr.ReadLine
                sr.Close()
                sr.Dispose()
            End If

            ' This read uses sheetDeductor as it stands on entry; it is set from the workbook only
            ' further down.
            If FormName = "24Q" Then
                AccYear = sheetDeductor.Cells(30, 1).DisplayText.ToString.Substring(0, 4)
                nQuarter = sheetDeductor.Cells(31, 1).DisplayText.ToString
            Else
                AccYear = Microsoft.VisualBasic.Left(sheetDeductor.Cells(29, 1).DisplayText.ToString, 4)
            End If

            ' Val of the four-character year picks the jar, e.g. 2026 or later picks
            ' TDS_FVU_STANDALONENEW_2026.jar, and 2025 picks the name without the year.
            If Val(AccYear) >= 2026 Then
                FVUPath = Replace(fPath, "Settings", "TDS_FVU_STANDALONENEW_2026.jar")
            Else
                FVUPath = Replace(fPath, "Settings", "TDS_FVU_STANDALONENEW.jar")
            End If

            FVUPath1 = Replace(fPath, "Settings", "TDS_FVU_STANDALONE.jar")
            TDSUtilityPath = Replace(fPath, "\Settings", "")


            ' Retries with the upper-case folder name when the first path does not exist; in this
            ' routine the \Settings removed for TDSUtilityPath is also upper-cased.
            If Not fso.FileExists(FVUPath) Then
                If Val(AccYear) >= 2026 Then
                    FVUPath = Replace(fPath, UCase("Settings"), "TDS_FVU_STANDALONENEW_2026.jar")

                Else
                    FVUPath = Replace(fPath, UCase("Settings"), "TDS_FVU_STANDALONENEW.jar")

                End If

                FVUPath1 = Replace(fPath, UCase("Settings"), "TDS_FVU_STANDALONE.jar")
                TDSUtilityPath = Replace(fPath, UCase("\Settings"), "")
            End If


            Dim curDocument As IWorkbook

            curDocument = SpreadsheetControl1.Document
            If FormName = "27EQ" Then
                sheetDeductor = curDocument.Worksheets("Collector Details")
            Else
                sheetDeductor = curDocument.Worksheets("Deductor Details")
            End If

            SaveFileName = savewhere
            ChallanFileName = SaveFileName
            ' Defaults to N, which is also what gets passed when the save file had to be chosen
            ' through the dialog.
            Dim WhetherTdsDepositedbyBookEntry As String = "N"
            If Not fso.FileExists(SaveFileName) Then
                If FormName = "24Q" Then
                    ofSelect2.FileName = "eTDS24Q.txt"
                ElseIf FormName = "26Q" Then
                    ofSelect2.FileName = "eTDS26Q.txt"
                ElseIf FormName = "27Q" Then
                    ofSelect2.FileName = "eTDS27Q.txt"
                Else
                    ofSelect2.FileName = "eTDS27EQ.txt"
                End If

                ofSelect2.Filter = "Text Files (*.txt) | *.txt"
                If ofSelect2.ShowDialog = Windows.Forms.DialogResult.OK Then
                    SaveFileName = ofSelect2.FileName
                End If
            Else
                ' Only challan rows flagged N or C are selected, so any such row makes govsec
                ' False and the flag N; with no such rows, including an empty table, the flag is
                ' Y.
                Dim DT1 = From P In DT_ChallanDetails Where P.Field(Of String)("WhetherTdsDepositedbyBookEntry") = "N" Or P.Field(Of String)("WhetherTdsDepositedbyBookEntry") = "C" Order By P.Field(Of Integer)("SerialNo") Select P

                govsec = True
                For Each Data_Row2 As DataRow In DT1
                    If Data_Row2("WhetherTdsDepositedbyBookEntry") = "N" Or Data_Row2("WhetherTdsDepositedbyBookEntry") = "C" Then
                        govsec = False
                        Exit For
                    End If
                Next

                If CBool(govsec) = False Then
                    WhetherTdsDepositedbyBookEntry = "N"
                Else
                    WhetherTdsDepositedbyBookEntry = "Y"
                End If
            End If

            ' Prefers a copy of the consolidated file that sits next to the Excel file, e.g. with
            ' D:\Work\a.xlsm open and D:\Other\x.tds stored, D:\Work\x.tds is used if it exists.
            Dim ExcelFileFolder As String = Path.GetDirectoryName(FileName)
            Dim ConsolidatfileName_Only As String = ""
            If fso.FileExists(SaveConsilidat) Then
                Dim SaveConsilidatName As String = Path.GetDirectoryName(SaveConsilidat)
                ConsolidatfileName_Only = Path.GetFileName(SaveConsilidat)
                If fso.FileExists(ExcelFileFolder & "\" & ConsolidatfileName_Only) Then
                    SaveConsilidat = ExcelFileFolder & "\" & ConsolidatfileName_Only
                End If
            End If

            CreateLog("Step 1", "ConsolFilename: " & ExcelFileFolder & "\" & ConsolidatfileName_Only, "FVUtilityValidate1")
            ' The dialog also opens when the consolidated file is not in the Excel folder. That
            ' includes a missing stored file, because the name part is then empty and the folder
            ' path alone is not a file.
            If SaveConsilidat = "" Or fso.FileExists(ExcelFileFolder & "\" & ConsolidatfileName_Only) = False Then
                ofSelect2.Title = "Select Consolidated TDS/FVU File"
                ofSelect2.FileName = ""
                ofSelect2.Filter = "TDS File|*.TDS| FVU File|*.FVU"
                SaveConsilidat = ""
                If ofSelect2.ShowDialog = Windows.Forms.DialogResult.OK Then
                    SaveConsilidat = ofSelect2.FileName
                End If

                If Len(SaveConsilidat) > 0 Then

                Else
                    MsgBox("Please Select Consolidated File Name")
                    Return
                End If

                curDocument.BeginUpdate()

                If FormName = "24Q" Then
                    sheetDeductor.Cells(23, 4).SetValue(SaveConsilidat)
                Else
                    sheetDeductor.Cells(15, 5).SetValue(SaveConsilidat)
                End If
                curDocument.EndUpdate()
            End If
            Dim objProcess As New ProcessStartInfo

            Threading.Thread.Sleep(2000)



            If Len(SaveFileName) > 0 Then
                SaveWhereFile = LCase(Microsoft.VisualBasic.Left(SaveFileName, Len(SaveFileName) - InStr(1, StrReverse(SaveFileName), "\")))
                ChallanFileName = SaveWhereFile & "\TDSCSI.csi"
            End If

            ' A missing challan file is passed on as an empty string rather than as a path that
            ' does not exist.
            If fso.FileExists(ChallanFileName) = False Then
                ChallanFileName = ""
            End If


            System.IO.Directory.SetCurrentDirectory(Application.StartupPath)

            ' An autovalidation.enc file in the program folder selects the external utility;
            ' without it, validation runs in-process through ValidateFVU.
            If File.Exists(Application.StartupPath & "\autovalidation.enc") Then
                If AccYear > 2009 Then
                    CreateLog("FVUPath = " & FVUPath, "", "")
                    objProcess.FileName = TDSUtilityPath & "\tdscpcutility.exe"
                    ' The two branches differ only in one fixed number and the jar path. The text,
                    ' challan, consolidated and jar paths are each wrapped in double quotes so
                    ' paths with spaces stay one argument, and C and the book-entry flag follow.
                    objProcess.Arguments = 0 & " " & 2017 & " " & 0 & " " & 13 & " " & 0 & " " & "Server" & " " & "A" & " " & """" & SaveFileName & """" & " " & """" & ChallanFileName & """" & " " & """" & SaveConsilidat & """" & " " & """" & FVUPath & """" & " " & "C" & " " & WhetherTdsDepositedbyBookEntry
                    objProcess.WindowStyle = ProcessWindowStyle.Normal
                    Process.Start(objProcess)
                Else
                    CreateLog("FVUPath = " & FVUPath1, "", "")
                    objProcess.FileName = TDSUtilityPath & "\tdscpcutility.exe"
                    objProcess.Arguments = 0 & " " & 2009 & " " & 0 & " " & 13 & " " & 0 & " " & "Server" & " " & "A" & " " & """" & SaveFileName & """" & " " & """" & ChallanFileName & """" & " " & """" & SaveConsilidat & """" & " " & """" & FVUPath1 & """" & " " & "C" & " " & WhetherTdsDepositedbyBookEntry
                    objProcess.WindowStyle = ProcessWindowStyle.Normal
                    Process.Start(objProcess)
                End If
                Threading.Thread.Sleep(10000)



                ' The buttons are re-enabled ten seconds after launch, before the utility exits.
                ' The loops below keep the form responsive with DoEvents until no process under
                ' either name is running.
                BtnVerifyData.Enabled = True
                btn_GenerateText.Enabled = True


                While isRunningExe("tdscpcutility.exe")
                    Application.DoEvents()
                End While

                While isRunningExe("tdscpc~1.exe")
                    Application.DoEvents()
                End While

            Else

                ' Uses the same year split as the launch branch; if the chosen path is empty, the
                ' jar of that name in the program folder is used instead.
                If Val(AccYear) > 2009 Then
                    FVUPath2 = FVUPath
                Else
                    FVUPath2 = FVUPath1
                End If

                If FVUPath2 = "" Then
                    If Val(AccYear) > 2009 Then
                        FVUPath2 = Application.StartupPath & "\TDS_FVU_STANDALONENEW.jar"
                    Else
                        FVUPath2 = Application.StartupPath & "\TDS_FVU_STANDALONE.jar"
                    End If

                End If

                ' ValidateFVU runs with the year stored in Global_FVUYear, and FinishWaiting
                ' closes the wait indicator afterwards; the Catch also calls it so an error does
                ' not leave the indicator showing.
                Global_FVUYear = AccYear
                If Not File.Exists(ChallanFileName) Then
                    ChallanFileName = ""
                End If
                ValidateFVU(SaveFileName, FVUPath2, ChallanFileName, SaveConsilidat)
                FinishWaiting()
            End If
        Catch ex As Exception
            FinishWaiting()
            CreateLog(ex, Me.Name, "FVUtilityValidate1")
        End Try

    End Sub

    ''' <summary>
    ''' Both the menu item and the button start FVUtilityValidate1.
    ''' </summary>
    Public Sub btnReValidate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ValidateTextFileToolStripMenuItem.Click, btnReValidate.Click
        FVUtilityValidate1()

    End Sub

    ''' <summary>
    ''' One-shot startup work: the timer disables itself at once, so the load runs a single time.
    ''' </summary>
    Public Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        StartWaiting("")

        Timer1.Enabled = False
        Me.WindowState = FormWindowState.Maximized
        pnlErrorList.Visible = False
        Dim workbook = SpreadsheetControl1.Document
        Dim firstSheet As DevExpress.Spreadsheet.Worksheet = workbook.Worksheets(0)


        CreateLog("Step 6", "Frm_ExcelUtility", "Timer1_Tick")

        ' Loads the workbook at FileName into the control in macro-enabled format, replacing
        ' whatever was shown.
        SpreadsheetControl1.Document.LoadDocument(FileName, DevExpress.Spreadsheet.DocumentFormat.Xlsm)

        GC.Collect()

        CreateLog("Step 7", "Frm_ExcelUtility", "Timer1_Tick")
        UtilityFunction.WriteErrorLog("Process End", "\Log.txt")

        ' Both flags are reset before the import, so Excel_Load below runs unless something called
        ' in between sets blExcel_Load.
        blExcel_Load = False
        ImportSuccess = False

        ExcelVersion = GetExcelVersion()

        CreateLog("Step 8", "Frm_ExcelUtility", "Timer1_Tick")
        ' Text data is imported only when a consolidated file is already known.
        If SaveConsilidat <> "" Then
            StartWaiting("")
            ImportTextData()
        End If

        If blExcel_Load = False Then
            CreateLog("Step -1 -Start", "Excel_Load", "Revise26QNew")
            Call Excel_Load()
            CreateLog("Step -1 -End", "Excel_Load", "Revise26QNew")
            ' A webapp.ini with fewer than three lines opens Frm_WebCore as a modal dialog.
            If File.Exists(Application.StartupPath & "\webapp.ini") Then
                Dim strs() As String = File.ReadAllLines(Application.StartupPath & "\webapp.ini")
                If strs.Length < 3 Then
                    Dim webCoreForm As New Frm_WebCore
                    webCoreForm.ShowDialog()
                End If
            End If
        End If

        FinishWaiting()

        CreateLog("Step -1 -Start", "DownloadUpdatedXML", "Revise26QNew")
        ' DownloadUpdatedXML runs on every load after the wait indicator is closed, and the
        ' indicator is closed again once it returns.
        DownloadUpdatedXML()
        FinishWaiting()

        CreateLog("Step -1 -End", "DownloadUpdatedXML", "Revise26QNew")


    End Sub

    ''' <summary>
    ''' Exceptions from TDSADPFile are logged, not shown to the user.
    ''' </summary>
    Public Sub btnADP_Click(sender As Object, e As EventArgs) Handles ADPToolStripMenuItem.Click, btnADP.Click
        Try

            Call TDSADPFile()

        Catch ex As Exception
            CreateLog(ex, Me.Name, "btnADP_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Hides the error list and puts groupBox2 back at a fixed top and height.
    ''' </summary>
    Private Sub LblClose_Click(sender As Object, e As EventArgs) Handles LblClose.Click
        pnlErrorList.Visible = False
        groupBox2.Top = 629
        groupBox2.Height = 80
    End Sub

    ''' <summary>
    ''' Choosing a challan selects the challan filter and resets the deductee box text, so only one
    ''' filter shows a selection; the deductee handler below mirrors this.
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
    ''' Focus on the PAN box selects the PAN filter option.
    ''' </summary>
    Private Sub txtPAN_GotFocus(sender As Object, e As EventArgs)
        rdoPAN.Checked = True
    End Sub

    ''' <summary>
    ''' The PAN text is upper-cased when the box loses focus.
    ''' </summary>
    Private Sub txtPAN_LostFocus(sender As Object, e As EventArgs)
        txtPAN.Text = txtPAN.Text.ToUpper
    End Sub

    ''' <summary>
    ''' Clicking the form's own surface opens the About dialog modally.
    ''' </summary>
    Private Sub Frm_ExcelUtility_Click(sender As Object, e As EventArgs) Handles Me.Click
        obj_frmAbout = New FormAbout
        obj_frmAbout.ShowDialog()
    End Sub

    Private Sub SpreadsheetControl1_DocumentLoaded(sender As Object, e As EventArgs) Handles SpreadsheetControl1.DocumentLoaded
        CreateLog("Step -1 -Start", "SpreadsheetControl1.Refresh", "Revise26QNew")
        SpreadsheetControl1.Refresh()
        CreateLog("Step -1 -End", "SpreadsheetControl1.Refresh", "Revise26QNew")

    End Sub

    Private Sub groupBox2_Click(sender As Object, e As EventArgs) Handles groupBox2.Click

    End Sub

    ''' <summary>
    ''' Any change to the form's maximum size brings it to the front and gives it focus; the
    ''' minimum-size handler below does the same.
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
    ''' Closing is not cancelled; the form is only maximized and raised while it closes.
    ''' </summary>
    Private Sub Frm_ExcelUtility_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Me.WindowState = FormWindowState.Maximized
        Me.BringToFront()
        Me.Focus()

    End Sub

End Class
