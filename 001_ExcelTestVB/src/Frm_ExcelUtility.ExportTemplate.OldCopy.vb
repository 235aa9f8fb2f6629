' Exports a blank Excel template whose choice depends on the active sheet of the form's workbook
' and on FormName, driving Excel through COM interop. One Excel Application is created before any
' branch is chosen. Most branches open the matching .xlsm from the application folder, ask for a
' destination in a SaveFileDialog, expose the wanted sheet and hide another, save a copy, then
' close without saving and quit. The 26Q branch instead copies the template file byte for byte.
' Cleanup follows the order Close, Quit, forced garbage collection, then FinalReleaseComObject, so
' the started Excel process can exit.
Imports System.IO
Imports DevExpress.Spreadsheet
Imports System.Runtime.InteropServices.Marshal
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub btnExportTemplate_Click(sender As Object, e As EventArgs) Handles btnExportTemplate.Click
        ' Any running process named EXCEL blocks the export, whether or not this program started
        ' it. The check runs before the new instance below is created, which would otherwise count
        ' itself.
        If Process.GetProcessesByName("EXCEL").Count > 0 Then
            MsgBox(" Please ensure that excel program and all excel file are closed before exporting this file.", MsgBoxStyle.Information, " Excel Export")
            Return
        End If

        CreateLog("Step A", "Before Excel Workbook", "btnExportTemplate_Click")
        Dim cWork As Microsoft.Office.Interop.Excel.Workbook
        Dim cSheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing
        ' Creating the Application starts a background Excel instance at once, so each branch that
        ' runs to its end calls Quit and releases it.
        Dim cApp As New Microsoft.Office.Interop.Excel.Application
        CreateLog("Step B", "After Excel Workbook", "btnExportTemplate_Click")
        ' Deductee and collectee sheets lead to the deductee template, with FormName picking which
        ' of its sheets is exposed. Any other active sheet falls through to the salary template.
        If workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "Collectee Details" Then
            If FormName = "24Q" Then
                If Not File.Exists(Application.StartupPath & "\ReviseAddedDeducteeTemplate.xlsm") Then
                    MsgBox("ReviseAddedDeducteeTemplate.xlsm Does Not Exists", vbInformation)
                    cApp.Quit()
                    FinalReleaseComObject(cApp)
                    Exit Sub
                End If
                cWork = cApp.Workbooks.Open(My.Application.Info.DirectoryPath & "\ReviseAddedDeducteeTemplate.xlsm")
                Dim csavefiledilog As New SaveFileDialog()
                ' The default name ends in a space-separated timestamp, so it contains no colons
                ' or other characters invalid in a file name.
                csavefiledilog.FileName = "Template Deductee Revise24QNew " & Format(Now, "dd MMM yyyy hh mm ss")
                csavefiledilog.Filter = "Excel Files |*.xlsm"
                ' Cancelling blanks the file name, which the later Trim check treats as "do not
                ' save". The workbook is still opened, edited in memory and then closed.
                If csavefiledilog.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then csavefiledilog.FileName = ""
                ' Interop sheet indexes start at 1, so this is the fourth sheet. It is renamed
                ' only in the open copy.
                cSheet = cWork.Sheets(4)
                cSheet.Name = "Deductee Details 24Q"
                cSheet.Activate()
                cSheet.Visible = Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetVisible
                cWork.Sheets(1).Visible = Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetHidden
                If Trim(csavefiledilog.FileName) <> "" Then
                    ' Turning alerts off suppresses Excel's overwrite prompt when the chosen file
                    ' already exists. The setting belongs to the Application, so it is restored
                    ' right after the save.
                    cWork.Application.DisplayAlerts = False
                    cWork.SaveAs(csavefiledilog.FileName)
                    cWork.Application.DisplayAlerts = True

                    MsgBox("Exported Successfully")
                End If
                ' Close(False) discards pending changes, so the rename and visibility edits reach
                ' only the saved copy and never the template on disk.
                cWork.Close(False)
                cApp.Quit()
                ' Collecting and waiting for finalizers clears runtime wrappers for interop
                ' objects whose references were never stored, such as cWork.Sheets(1). This runs
                ' before the final releases so Excel is not held open by them.
                GC.Collect()
                GC.WaitForPendingFinalizers()
                FinalReleaseComObject(cWork)
                FinalReleaseComObject(cApp)
            ElseIf FormName = "26Q" Then
                CreateLog("Step C", "Before Excel file check", "btnExportTemplate_Click")
                If Not File.Exists(Application.StartupPath & "\ReviseAddedDeducteeTemplate.xlsm") Then
                    MsgBox("ReviseAddedDeducteeTemplate.xlsm Does Not Exists", vbInformation)
                    Exit Sub
                End If
                CreateLog("Step 1", "Frm_ExcelUtility", "btnExportTemplate_Click")
                CreateLog("Step 2", "Frm_ExcelUtility", "btnExportTemplate_Click")
                Dim csavefiledilog As New SaveFileDialog()
                csavefiledilog.FileName = "Template Deductee Revise26QNew " & Format(Now, "dd MMM yyyy hh mm ss")
                csavefiledilog.Filter = "Excel Files |*.xlsm"
                If csavefiledilog.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then csavefiledilog.FileName = ""
                CreateLog("Step 3", "Frm_ExcelUtility", "btnExportTemplate_Click")
                If Trim(csavefiledilog.FileName) <> "" Then

                    ' The 26Q copy is made without opening the workbook, so the saved file keeps
                    ' the template's own sheet names and visibility.
                    FileSystem.FileCopy(Application.StartupPath & "\ReviseAddedDeducteeTemplate.xlsm", csavefiledilog.FileName)
                    MsgBox("Exported Successfully")
                End If
                CreateLog("Step 7", "Frm_ExcelUtility", "btnExportTemplate_Click")
                GC.Collect()
                GC.WaitForPendingFinalizers()
                ' Excel was started before the branch was chosen, so it is quit and released here
                ' even though this branch only copies a file.
                cApp.Quit()
                FinalReleaseComObject(cApp)
            ElseIf FormName = "27Q" Then
                If Not File.Exists(Application.StartupPath & "\ReviseAddedDeducteeTemplate.xlsm") Then
                    MsgBox("ReviseAddedDeducteeTemplate.xlsm Does Not Exists", vbInformation)
                    Exit Sub
                End If
                cWork = cApp.Workbooks.Open(My.Application.Info.DirectoryPath & "\ReviseAddedDeducteeTemplate.xlsm")
                Dim csavefiledilog As New SaveFileDialog()
                csavefiledilog.FileName = "Template Deductee Revise27QNew " & Format(Now, "dd MMM yyyy hh mm ss")
                csavefiledilog.Filter = "Excel Files |*.xlsm"
                If csavefiledilog.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then csavefiledilog.FileName = ""
                ' The 27Q variant exposes the third sheet instead of the fourth and gives it its
                ' own name.
                cSheet = cWork.Sheets(3)
                cSheet.Name = "Deductee Details 27Q"
                cSheet.Activate()
                cSheet.Visible = Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetVisible
                cWork.Sheets(1).Visible = Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetHidden
                If Trim(csavefiledilog.FileName) <> "" Then
                    cWork.Application.DisplayAlerts = False
                    cWork.SaveAs(csavefiledilog.FileName)
                    cWork.Application.DisplayAlerts = True
                    MsgBox("Exported Successfully")
                End If
                cWork.Close(False)
                cApp.Quit()
                GC.Collect()
                GC.WaitForPendingFinalizers()
                FinalReleaseComObject(cWork)
                FinalReleaseComObject(cApp)
            ElseIf FormName = "27EQ" Then
                If Not File.Exists(Application.StartupPath & "\ReviseAddedDeducteeTemplate.xlsm") Then
                    MsgBox("ReviseAddedDeducteeTemplate.xlsm Does Not Exists", vbInformation)
                    Exit Sub
                End If
                cWork = cApp.Workbooks.Open(My.Application.Info.DirectoryPath & "\ReviseAddedDeducteeTemplate.xlsm")
                Dim csavefiledilog As New SaveFileDialog()
                csavefiledilog.FileName = "Template Collectee Revise27EQNew " & Format(Now, "dd MMM yyyy hh mm ss")
                csavefiledilog.Filter = "Excel Files |*.xlsm"
                If csavefiledilog.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then csavefiledilog.FileName = ""
                ' The 27EQ variant exposes the second sheet under the collectee name.
                cSheet = cWork.Sheets(2)
                cSheet.Name = "Collectee Details"
                cSheet.Activate()
                cSheet.Visible = Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetVisible
                cWork.Sheets(1).Visible = Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetHidden
                If Trim(csavefiledilog.FileName) <> "" Then
                    cWork.SaveAs(csavefiledilog.FileName)
                    MsgBox("Exported Successfully")
                End If
                cWork.Close(False)
                cApp.Quit()
                GC.Collect()
                GC.WaitForPendingFinalizers()
                FinalReleaseComObject(cWork)
                FinalReleaseComObject(cApp)
            End If
        Else
            If Not File.Exists(Application.StartupPath & "\ReviseAddedSalaryTemplate.xlsm") Then
                MsgBox("ReviseAddedSalaryTemplate.xlsm Does Not Exists", vbInformation)
                Exit Sub
            End If
            ' Salary exports use a separate template whose layout is picked from the year text on
            ' the deductor sheet.
            cWork = cApp.Workbooks.Open(My.Application.Info.DirectoryPath & "\ReviseAddedSalaryTemplate.xlsm")
            Dim csavefiledilog As New SaveFileDialog()
            csavefiledilog.FileName = "Template Salary Revise24QNew " & Format(Now, "dd MMM yyyy hh mm ss")
            csavefiledilog.Filter = "Excel Files |*.xlsm"
            If csavefiledilog.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then csavefiledilog.FileName = ""
            'Year Checking 
            If CDbl(sheetDeductor.Cells(30, 1).DisplayText.Substring(0, 4)) >= 2018 Then
                ' The first four characters of row 30, column 1 on sheetDeductor are parsed as a
                ' number. For example, "2019-20" gives 2019, which takes this branch, while
                ' "2016-17" gives 2016 and takes the middle one. Text shorter than four
                ' characters, or text that is not numeric, throws before any branch runs.
                cSheet = cWork.Sheets("Sheet1")
                ' The chosen layout's year is written as text into A1 of "Sheet1" in the copy
                ' being saved.
                cSheet.Cells(1, 1) = "2018"
                cSheet = cWork.Sheets("SalaryDetailsNew")
                cSheet.Activate()
                cSheet.Visible = Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetVisible
                ' Both other salary layouts are hidden, so only SalaryDetailsNew is left visible.
                cWork.Sheets("Salary Details New").Visible = Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetHidden
                cWork.Sheets("Salary Detail").Visible = Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetHidden


            ElseIf CDbl(sheetDeductor.Cells(30, 1).DisplayText.Substring(0, 4)) < 2018 And CDbl(sheetDeductor.Cells(30, 1).DisplayText.Substring(0, 4)) > 2012 Then
                cSheet = cWork.Sheets("Sheet1")
                cSheet.Cells(1, 1) = "2017"
                ' Years from 2013 through 2017 expose "Salary Details New".
                cSheet = cWork.Sheets("Salary Details New")

                cSheet.Activate()
                cSheet.Visible = Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetVisible
                cSheet.Visible = Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetVisible


            ElseIf CDbl(sheetDeductor.Cells(30, 1).DisplayText.Substring(0, 4)) < 2013 Then
                cSheet = cWork.Sheets("Sheet1")
                cSheet.Cells(1, 1) = "2012"
                ' Years up to 2012 expose the oldest "Salary Detail" layout.
                cSheet = cWork.Sheets("Salary Detail")

                cSheet.Activate()
                cSheet.Visible = Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetVisible
            End If
            If Trim(csavefiledilog.FileName) <> "" Then
                cWork.SaveAs(csavefiledilog.FileName)
                MsgBox("Exported Successfully")
            End If
            cWork.Close(False)
            cApp.Quit()
            GC.Collect()
            GC.WaitForPendingFinalizers()
            ' cSheet holds whichever sheet was assigned last in the year branch, so that wrapper
            ' is released along with the workbook and the application.
            FinalReleaseComObject(cSheet)
            FinalReleaseComObject(cWork)
            FinalReleaseComObject(cApp)
        End If
    End Sub


End Class
