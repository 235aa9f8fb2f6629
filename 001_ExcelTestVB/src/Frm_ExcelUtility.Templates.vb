Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Imports a filled added-deductee template (26Q, 27Q, 27EQ): the user picks the file, it is
    ''' loaded into SpreadsheetControl2 and checked by DeducteeVerify. Its rows are then written
    ''' below the deductee sheet, marked Add, and sorted by challan serial so each row stands under
    ''' its challan. ChallanNoList is filled by the caller.
    ''' </summary>
    Private Sub ImportDeducteeTemplate()
        Try
            Dim opTemplate As New OpenFileDialog
            opTemplate.Filter = "Excel Files |*.xls;*.xlsm"
            opTemplate.FileName = ""
            opTemplate.ShowDialog()
            Dim TemplateFile As String = opTemplate.FileName
            If TemplateFile = "" Then Exit Sub

            SpreadsheetControl2.Document.LoadDocument(TemplateFile, DevExpress.Spreadsheet.DocumentFormat.Xlsm)
            If DeducteeVerify(TemplateFile) = False Then
                FinishWaiting()
                MsgBox("Error in template " & TemplateFile & ". Please correct it and import again.")
                Exit Sub
            End If

            ' Challan serial and type of change: S / AB (26Q, 27Q), T / AC (27EQ), L / V (24Q, whose
            ' template sheet DeducteeVerify does not read).
            Dim ChallanCol As Integer = 18 + NewSectionColno
            Dim ChangeCol As Integer = 27 + NewSectionColno
            If FormName = "27EQ" Then
                ChallanCol = 19 + NewSectionColno
                ChangeCol = 28 + NewSectionColno
            ElseIf FormName = "24Q" Then
                Tmpsheet = SpreadsheetControl2.Document.Worksheets("Deductee Details 24Q")
                ChallanCol = 11
                ChangeCol = 21
            End If
            Dim LastTmpCol As Integer = Tmpsheet.GetDataRange.RightColumnIndex
            Dim r As Integer = sheet.GetDataRange.BottomRowIndex + 1

            workbook = SpreadsheetControl1.Document
            workbook.BeginUpdate()
            If sheet.IsProtected = True Then sheet.Unprotect("456webtel123")
            For i = 2 To Tmpsheet.GetDataRange.BottomRowIndex
                If Trim(Tmpsheet.Cells(i, 0).DisplayText) = "" And Trim(Tmpsheet.Cells(i, 4 + NewSectionColno).DisplayText) = "" And Trim(Tmpsheet.Cells(i, 2 + NewSectionColno).DisplayText) = "" Then
                    Exit For
                End If
                For c = 0 To LastTmpCol
                    sheet.Cells(r, c).SetValue(Tmpsheet.Cells(i, c).Value)
                Next
                sheet.Cells(r, ChangeCol).SetValue("Add")
                sheet.Range("A" & r + 1 & ":U" & r + 1).Protection.Locked = False
                sheet.Range("A" & r + 1 & ":U" & r + 1).FillColor = Color.LightGreen
                If Not ImportDeducteeChallanNoAvailable(Val(sheet.Cells(r, ChallanCol).DisplayText), r) Then
                    sheet.Cells(r, ChallanCol).FillColor = Color.Red
                End If
                r = r + 1
            Next

            ' Row 2 (the column numbers) heads the sort, so every data row takes part in it.
            sheet.AutoFilter.Apply(sheet.Range("A2:" & sheet.Cells(r - 1, sheet.GetDataRange.RightColumnIndex).GetReferenceA1()))
            sheet.AutoFilter.SortState.Sort(ChallanCol, False)
            sheet.AutoFilter.Disable()
            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
            workbook.EndUpdate()
            ExcelUpdated = True
            MessageBox.Show("File Imported Successfully", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            FinishWaiting()
            MsgBox(ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>Saves the workbook over FileName (.xlsm) and clears the flag that asks to save on close.</summary>
    Private Sub btn_Save_Click(sender As Object, e As EventArgs) Handles btn_Save.Click, SaveExcelToolStripMenuItem.Click
        SpreadsheetControl1.CloseCellEditor(CellEditorEnterValueMode.Default)
        SpreadsheetControl1.Document.SaveDocument(FileName, DevExpress.Spreadsheet.DocumentFormat.Xlsm)
        ExcelUpdated = False
    End Sub

    ''' <summary>Closes the utility; with unsaved changes (ExcelUpdated) the user is asked to save them first.</summary>
    Private Sub btn_close_Click(sender As Object, e As EventArgs) Handles btn_close.Click, ExitToolStripMenuItem.Click
        If ExcelUpdated = True Then
            If MsgBox("Do you want to save the changes?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then
                btn_Save_Click(sender, e)
            End If
        End If
        Me.Close()
    End Sub

End Class
