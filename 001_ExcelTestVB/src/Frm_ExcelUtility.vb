Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.XtraSpreadsheet.Commands
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System.IO
Imports System.Security
Imports System.Security.Permissions
Imports Microsoft.Win32
Imports System.Runtime.InteropServices.Marshal
Imports DevExpress.XtraEditors
Imports Excel = Microsoft.Office.Interop.Excel

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Export Deposited       Challan Sheet format"

    Private Sub btnExportTemplate_Click(sender As System.Object, e As System.EventArgs) Handles btnExportTemplate.Click

        'Checking wheather the applcation is Running or not
        If Process.GetProcessesByName("EXCEL").Count > 0 Then
            MsgBox(" Please ensure that excel program and all excel file are closed before exporting this file.", MsgBoxStyle.Information, " Excel Export")
            Exit Sub
        End If
        ' The CreateLog calls record how far the export got, with a step label, a note and this
        ' handler's name, so a failure can be placed between two logged steps.
        CreateLog("Step A", "Before Excel Workbook", "btnExportTemplate_Click")
        Dim x As Excel.Application
        Dim wb As Excel.Workbook
        Dim ws As Excel.Worksheet
        ' The Excel instance is started before any template is chosen, so it exists on every path,
        ' including the 26Q paths that only copy a file and never use it.
        x = New Excel.Application
        Try
        CreateLog("Step B", "After Excel Workbook", "btnExportTemplate_Click")
        ' An exact match on one of these four active-sheet names sends the click to a deductee or
        ' collectee template. Any other active sheet, such as a salary sheet, falls through to the
        ' salary template in the Else branch.
        If (workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "Collectee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "New Deductee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "New Collectee Details") Then
            If FormName = "24Q" Then
                ' Val reads only the leading digits, so a value such as "2026-27" gives 2026 and
                ' selects the _2026 template, while a value with no leading digits gives 0 and
                ' selects the plain template.
                If Val(AccYear) >= 2026 Then
                    ' The file is checked under Application.StartupPath but opened under
                    ' My.Application.Info.DirectoryPath, so both must point at the same folder for
                    ' this check to guard the Open call.
                    If (IO.File.Exists(Application.StartupPath & "\ReviseAddedDeducteeTemplate_2026.xlsm") = False) Then
                        MsgBox("ReviseAddedDeducteeTemplate_2026.xlsm Does Not Exists", MsgBoxStyle.Information) : Exit Sub
                    End If
                    wb = x.Workbooks.Open(My.Application.Info.DirectoryPath & "\ReviseAddedDeducteeTemplate_2026.xlsm")
                    Dim s As New Windows.Forms.SaveFileDialog
                    ' The default name ends in a timestamp with day, short month, year, hour,
                    ' minute and second separated by spaces, so exports made in different seconds
                    ' get different names.
                    s.FileName = "Template Deductee Revise24QNew " & Format(Now(), "dd MMM yyyy hh mm ss")
                    s.Filter = "Excel Files |*.xlsm"
                    ' A cancelled dialog clears FileName, so nothing is saved below.
                    If s.ShowDialog() <> Windows.Forms.DialogResult.OK Then s.FileName = ""
                    ' For 24Q the fourth sheet (Sheets is 1-based) is renamed, activated and
                    ' unhidden before sheet 1 is hidden. Excel will not hide the last visible
                    ' sheet, so this order keeps at least one sheet visible.
                    ws = wb.Sheets(4)
                    ws.Name = "Deductee Details 24Q"
                    ws.Activate()
                    ws.Visible = Excel.XlSheetVisibility.xlSheetVisible
                    CType(wb.Sheets(1), Excel.Worksheet).Visible = Excel.XlSheetVisibility.xlSheetHidden
                    If Trim(s.FileName) <> "" Then
                        ' Turning alerts off stops Excel's overwrite prompt when the chosen path
                        ' already exists, so SaveAs replaces the file. Alerts are turned back on
                        ' right after.
                        wb.Application.DisplayAlerts = False
                        wb.SaveAs(s.FileName)
                        wb.Application.DisplayAlerts = True
                        MsgBox("Exported Successfully")
                    End If
                    ' Collecting and waiting for finalizers clears unreferenced COM wrappers
                    ' first. FinalReleaseComObject then drops the workbook and application
                    ' wrappers to zero references.
                    GC.Collect()
                    GC.WaitForPendingFinalizers()
                    FinalReleaseComObject(wb)
                    Exit Sub
                End If
                ' Years before 2026 repeat the same steps on the template without the year suffix,
                ' again using sheet 4 and the same sheet name.
                If (IO.File.Exists(Application.StartupPath & "\ReviseAddedDeducteeTemplate.xlsm") = False) Then
                    MsgBox("ReviseAddedDeducteeTemplate.xlsm Does Not Exists", MsgBoxStyle.Information) : Exit Sub
                End If
                wb = x.Workbooks.Open(My.Application.Info.DirectoryPath & "\ReviseAddedDeducteeTemplate.xlsm")
                Dim d As New Windows.Forms.SaveFileDialog
                d.FileName = "Template Deductee Revise24QNew " & Format(Now(), "dd MMM yyyy hh mm ss")
                d.Filter = "Excel Files |*.xlsm"
                If d.ShowDialog() <> Windows.Forms.DialogResult.OK Then d.FileName = ""
                ws = wb.Sheets(4)
                ws.Name = "Deductee Details 24Q"
                ws.Activate()
                ws.Visible = Excel.XlSheetVisibility.xlSheetVisible
                CType(wb.Sheets(1), Excel.Worksheet).Visible = Excel.XlSheetVisibility.xlSheetHidden
                If Trim(d.FileName) <> "" Then
                    wb.Application.DisplayAlerts = False
                    wb.SaveAs(d.FileName)
                    wb.Application.DisplayAlerts = True
                    MsgBox("Exported Successfully")
                End If
                GC.Collect()
                GC.WaitForPendingFinalizers()
                FinalReleaseComObject(wb)
                Exit Sub
            ElseIf FormName = "26Q" Then
                CreateLog("Step 1", "Frm_ExcelUtility", "btnExportTemplate_Click")
                ' Both 26Q paths skip Excel's object model. They copy the template file byte for
                ' byte, so its sheet names and visibility stay exactly as stored.
                If Val(AccYear) >= 2026 Then 'Revise Return for WEF 01 04 2025
                    If (IO.File.Exists(Application.StartupPath & "\ReviseAddedDeducteeTemplate_2026.xlsm") = False) Then
                        MsgBox("ReviseAddedDeducteeTemplate_2026.xlsm Does Not Exists", MsgBoxStyle.Information) : Exit Sub
                    End If
                    CreateLog("Step 2", "Frm_ExcelUtility", "btnExportTemplate_Click")
                    Dim a As New Windows.Forms.SaveFileDialog
                    a.FileName = "Template New Deductee Revise26QNew " & Format(Now(), "dd MMM yyyy hh mm ss")
                    a.Filter = "Excel Files |*.xlsm"
                    If a.ShowDialog() <> Windows.Forms.DialogResult.OK Then a.FileName = ""
                    CreateLog("Step 3", "Frm_ExcelUtility", "btnExportTemplate_Click")
                    If Trim(a.FileName) <> "" Then
                        ' The copy and the success message run only when FileName is non-blank.
                        FileCopy(Application.StartupPath & "\ReviseAddedDeducteeTemplate_2026.xlsm", a.FileName)
                        MsgBox("Exported Successfully")
                    End If

                    CreateLog("Step 7", "Frm_ExcelUtility", "btnExportTemplate_Click")

                    GC.Collect()
                    GC.WaitForPendingFinalizers()
                    Exit Sub
                End If
                CreateLog("Step C", "Before Excel file check", "btnExportTemplate_Click")
                If (IO.File.Exists(Application.StartupPath & "\ReviseAddedDeducteeTemplate.xlsm") = False) Then
                    MsgBox("ReviseAddedDeducteeTemplate.xlsm Does Not Exists", MsgBoxStyle.Information) : Exit Sub
                End If
                CreateLog("Step 1", "Frm_ExcelUtility", "btnExportTemplate_Click")
                CreateLog("Step 2", "Frm_ExcelUtility", "btnExportTemplate_Click")
                Dim dialog As New Windows.Forms.SaveFileDialog
                dialog.FileName = "Template Deductee Revise26QNew " & Format(Now(), "dd MMM yyyy hh mm ss")
                dialog.Filter = "Excel Files |*.xlsm"
                If dialog.ShowDialog() <> Windows.Forms.DialogResult.OK Then dialog.FileName = ""
                CreateLog("Step 3", "Frm_ExcelUtility", "btnExportTemplate_Click")
                If Trim(dialog.FileName) <> "" Then
                    FileCopy(Application.StartupPath & "\ReviseAddedDeducteeTemplate.xlsm", dialog.FileName)
                    MsgBox("Exported Successfully")
                End If

                CreateLog("Step 7", "Frm_ExcelUtility", "btnExportTemplate_Click")

                GC.Collect()
                GC.WaitForPendingFinalizers()
                Exit Sub

            ElseIf FormName = "27Q" Then
                ' 27Q uses the third sheet. The 2026 path names it "New Deductee Details 27Q",
                ' while the older path below names it "Deductee Details 27Q".
                If Val(AccYear) >= 2026 Then 'Revise Return for WEF 01 04 2025
                    If (IO.File.Exists(Application.StartupPath & "\ReviseAddedDeducteeTemplate_2026.xlsm") = False) Then
                        MsgBox("ReviseAddedDeducteeTemplate_2026.xlsm Does Not Exists", MsgBoxStyle.Information) : Exit Sub
                    End If
                    wb = x.Workbooks.Open(My.Application.Info.DirectoryPath & "\ReviseAddedDeducteeTemplate_2026.xlsm")
                    Dim s As New Windows.Forms.SaveFileDialog
                    s.FileName = "Template New Deductee Revise27QNew " & Format(Now(), "dd MMM yyyy hh mm ss")
                    s.Filter = "Excel Files |*.xlsm"
                    If s.ShowDialog() <> Windows.Forms.DialogResult.OK Then s.FileName = ""
                    ws = wb.Sheets(3)
                    ws.Name = "New Deductee Details 27Q"
                    ws.Activate()
                    ws.Visible = Excel.XlSheetVisibility.xlSheetVisible
                    CType(wb.Sheets(1), Excel.Worksheet).Visible = Excel.XlSheetVisibility.xlSheetHidden
                    If Trim(s.FileName) <> "" Then
                        wb.Application.DisplayAlerts = False
                        wb.SaveAs(s.FileName)
                        wb.Application.DisplayAlerts = True
                        MsgBox("Exported Successfully")
                    End If
                    GC.Collect()
                    GC.WaitForPendingFinalizers()
                    FinalReleaseComObject(wb)
                    Exit Sub
                End If
                If (IO.File.Exists(Application.StartupPath & "\ReviseAddedDeducteeTemplate.xlsm") = False) Then
                    MsgBox("ReviseAddedDeducteeTemplate.xlsm Does Not Exists", MsgBoxStyle.Information) : Exit Sub
                End If
                wb = x.Workbooks.Open(My.Application.Info.DirectoryPath & "\ReviseAddedDeducteeTemplate.xlsm")
                Dim f As New Windows.Forms.SaveFileDialog
                f.FileName = "Template Deductee Revise27QNew " & Format(Now(), "dd MMM yyyy hh mm ss")
                f.Filter = "Excel Files |*.xlsm"
                If f.ShowDialog() <> Windows.Forms.DialogResult.OK Then f.FileName = ""
                ws = wb.Sheets(3)
                ws.Name = "Deductee Details 27Q"
                ws.Activate()
                ws.Visible = Excel.XlSheetVisibility.xlSheetVisible
                CType(wb.Sheets(1), Excel.Worksheet).Visible = Excel.XlSheetVisibility.xlSheetHidden
                If Trim(f.FileName) <> "" Then
                    wb.Application.DisplayAlerts = False
                    wb.SaveAs(f.FileName)
                    wb.Application.DisplayAlerts = True
                    MsgBox("Exported Successfully")
                End If
                GC.Collect()
                GC.WaitForPendingFinalizers()
                FinalReleaseComObject(wb)
                Exit Sub
            ElseIf FormName = "27EQ" Then
                If (IO.File.Exists(Application.StartupPath & "\ReviseAddedDeducteeTemplate.xlsm") = False) Then
                    MsgBox("ReviseAddedDeducteeTemplate.xlsm Does Not Exists", MsgBoxStyle.Information) : Exit Sub
                End If
                wb = x.Workbooks.Open(My.Application.Info.DirectoryPath & "\ReviseAddedDeducteeTemplate.xlsm")
                Dim f As New Windows.Forms.SaveFileDialog
                f.FileName = "Template Collectee Revise27EQNew " & Format(Now(), "dd MMM yyyy hh mm ss")
                f.Filter = "Excel Files |*.xlsm"
                If f.ShowDialog() <> Windows.Forms.DialogResult.OK Then f.FileName = ""
                ws = wb.Sheets(2)
                ws.Name = "Collectee Details"
                ws.Activate()
                ws.Visible = Excel.XlSheetVisibility.xlSheetVisible
                CType(wb.Sheets(1), Excel.Worksheet).Visible = Excel.XlSheetVisibility.xlSheetHidden
                If Trim(f.FileName) <> "" Then
                    ' As on the deductee paths, alerts are off so SaveAs replaces an existing file.
                    wb.Application.DisplayAlerts = False
                    wb.SaveAs(f.FileName)
                    wb.Application.DisplayAlerts = True
                    MsgBox("Exported Successfully")
                End If
                GC.Collect()
                GC.WaitForPendingFinalizers()
                FinalReleaseComObject(wb)
                Exit Sub
            End If
        Else
            ' This is the salary path, reached for any active sheet outside the four deductee and
            ' collectee names. It opens its own template before choosing a layout.
            If (IO.File.Exists(Application.StartupPath & "\ReviseAddedSalaryTemplate.xlsm") = False) Then MsgBox("ReviseAddedSalaryTemplate.xlsm Does Not Exists", MsgBoxStyle.Information) : Exit Sub
            wb = x.Workbooks.Open(My.Application.Info.DirectoryPath & "\ReviseAddedSalaryTemplate.xlsm")
            Dim f As New Windows.Forms.SaveFileDialog
            f.FileName = "Template Salary Revise24QNew " & Format(Now(), "dd MMM yyyy hh mm ss")
            f.Filter = "Excel Files |*.xlsm"
            If f.ShowDialog() <> Windows.Forms.DialogResult.OK Then f.FileName = ""
            ' The first four characters of the deductor sheet's cell text are read as a year, and
            ' that year picks one of three layouts. For example, text beginning "2019" gives 2019,
            ' which is at least 2018 and selects the newest layout. Text shorter than four
            ' characters makes Substring throw, and non-numeric text makes CDbl throw.
            If (CDbl((sheetDeductor.Cells(30, 1).DisplayText).Substring(0, 4)) >= 2018) Then
                ws = wb.Sheets("Sheet1")
                ' Each branch writes its band's year as text into A1 of "Sheet1" (interop cells
                ' are 1-based): "2018", "2017" or "2012".
                ws.Cells(1, 1) = "2018"
                ws = wb.Sheets("SalaryDetailsNew")
                ws.Activate()
                ws.Visible = Excel.XlSheetVisibility.xlSheetVisible
                ' Only the newest layout hides the two older salary sheets. The other branches
                ' hide nothing, so the other sheets keep whatever visibility the template gives
                ' them.
                CType(wb.Sheets("Salary Details New"), Excel.Worksheet).Visible = Excel.XlSheetVisibility.xlSheetHidden
                CType(wb.Sheets("Salary Detail"), Excel.Worksheet).Visible = Excel.XlSheetVisibility.xlSheetHidden
            ElseIf (CDbl((sheetDeductor.Cells(30, 1).DisplayText).Substring(0, 4)) < 2018 And CDbl((sheetDeductor.Cells(30, 1).DisplayText).Substring(0, 4)) > 2012) Then
                ws = wb.Sheets("Sheet1")
                ws.Cells(1, 1) = "2017"
                ws = wb.Sheets("Salary Details New")
                ws.Activate()
                ws.Visible = Excel.XlSheetVisibility.xlSheetVisible
                ws.Visible = Excel.XlSheetVisibility.xlSheetVisible
            ElseIf (CDbl((sheetDeductor.Cells(30, 1).DisplayText).Substring(0, 4)) < 2013) Then
                ws = wb.Sheets("Sheet1")
                ws.Cells(1, 1) = "2012"
                ws = wb.Sheets("Salary Detail")
                ws.Activate()
                ws.Visible = Excel.XlSheetVisibility.xlSheetVisible
            End If
            If Trim(f.FileName) <> "" Then
                wb.Application.DisplayAlerts = False
                wb.SaveAs(f.FileName)
                wb.Application.DisplayAlerts = True
                MsgBox("Exported Successfully")
            End If
            GC.Collect()
            GC.WaitForPendingFinalizers()
            ' This is the only path that also releases the worksheet wrapper. ws was assigned in
            ' each year branch above, so it refers to the last sheet chosen.
            FinalReleaseComObject(ws)
            FinalReleaseComObject(wb)
        End If
        Finally
            ' Every path, a missing template and an error included, ends here: Excel quits
            ' without alerts, so the template closes unsaved and the instance does not linger.
            x.DisplayAlerts = False
            x.Quit()
            FinalReleaseComObject(x)
        End Try
    End Sub

#End Region


End Class
