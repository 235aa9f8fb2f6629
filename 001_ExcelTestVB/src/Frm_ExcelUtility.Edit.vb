Imports DevExpress.Spreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ' One-shot flags for F3 and F8, kept as AddEditMenu and DeleteAddedDeductee are for F2 and F4:
    ' the Edit menu shortcut sets them, and Frm_ExcelUtility_KeyUp then skips the same key once.
    Private ModifyEditMenu As Boolean = False
    Private DeleteAllWithinchallan As Boolean = False

    ''' <summary>
    ''' Points sheet and NewSectionColno at the deductee or collectee sheet of the return, chosen by
    ''' FormName and AccYear as MarkDeducteeAmtasZeroMenuItem1_Click chooses it, and returns the
    ''' zero-based type-of-change column of that sheet (24Q V, 26Q/27Q AB, 27EQ AC, plus the offset).
    ''' </summary>
    Private Function SelectDeducteeSheet() As Integer
        workbook = SpreadsheetControl1.Document
        If FormName = "24Q" Then
            sheet = workbook.Worksheets("Deductee Details")
            NewSectionColno = 0
            Return 21
        End If
        NewSectionColno = If(Val(AccYear) >= 2026, 2, 0)
        If FormName = "27EQ" Then
            sheet = workbook.Worksheets(If(NewSectionColno = 2, "New Collectee Details", "Collectee Details"))
            Return 28 + NewSectionColno
        End If
        sheet = workbook.Worksheets(If(NewSectionColno = 2, "New Deductee Details", "Deductee Details"))
        Return 27 + NewSectionColno
    End Function

    ''' <summary>
    ''' Adds one deductee/collectee row below the last used row: "Add" in its type-of-change cell,
    ''' and the same columns unlocked in light green as typing "Add" there opens
    ''' (SpreadsheetControl1_CellValueChanged).
    ''' </summary>
    Private Sub AddDeducteeMenu_Click(sender As Object, e As EventArgs) Handles AddDeducteeMenu.Click
        Dim TypeColno As Integer = SelectDeducteeSheet()
        Dim RowIndex As Integer = sheet.GetDataRange().BottomRowIndex + 1
        Dim rowno As String = RowIndex + 1
        Dim RangeLock As String = "A" & rowno & ":U" & rowno
        Dim RangeLock1 As String = ""
        If FormName = "24Q" Then
            RangeLock = "A" & rowno & ":P" & rowno
        ElseIf NewSectionColno = 2 Then
            RangeLock = "A" & rowno & ":W" & rowno
            If FormName = "26Q" Then
                RangeLock1 = "AE" & rowno & ":AH" & rowno
            ElseIf FormName = "27Q" Then
                RangeLock1 = "AE" & rowno & ":BA" & rowno
            Else
                RangeLock1 = "AF" & rowno & ":AV" & rowno
            End If
        ElseIf FormName = "27Q" Then
            RangeLock1 = "AC" & rowno & ":AZ" & rowno
        ElseIf FormName = "27EQ" Then
            RangeLock1 = "AD" & rowno & ":AT" & rowno
        End If

        workbook.BeginUpdate()
        If sheet.IsProtected Then
            sheet.Unprotect("456webtel123")
        End If
        sheet.Cells(RowIndex, TypeColno).SetValue("Add")
        sheet.Range(RangeLock).Protection.Locked = False
        sheet.Range(RangeLock).FillColor = Color.LightGreen
        If RangeLock1 <> "" Then
            sheet.Range(RangeLock1).Protection.Locked = False
            sheet.Range(RangeLock1).FillColor = Color.LightGreen
        End If
        sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
        workbook.EndUpdate()

        SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells.Item("A" & rowno)
        SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
    End Sub

    ''' <summary>
    ''' Removes the active deductee/collectee row when it was added ("Add" in its type-of-change
    ''' cell); an existing record is refused with a message.
    ''' </summary>
    Private Sub DeleteAddedDeducteeMenuItem1_Click(sender As Object, e As EventArgs) Handles DeleteAddedDeducteeMenuItem1.Click
        Dim TypeColno As Integer = SelectDeducteeSheet()
        DeleteAddedRow(sheet, SpreadsheetControl1.ActiveCell.RowIndex, TypeColno, "You can't delete existing Deductee Details")
    End Sub

    ''' <summary>
    ''' Removes a row of the sheet when its type-of-change cell reads "Add" (a row added here);
    ''' an existing record is refused with the message given.
    ''' </summary>
    Private Sub DeleteAddedRow(ByVal TargetSheet As Worksheet, ByVal RowIndex As Integer, ByVal TypeColno As Integer, ByVal Refusal As String)
        If TargetSheet.Cells(RowIndex, TypeColno).DisplayText <> "Add" Then
            MsgBox(Refusal)
            Exit Sub
        End If
        workbook.BeginUpdate()
        If TargetSheet.IsProtected Then
            TargetSheet.Unprotect("456webtel123")
        End If
        TargetSheet.Rows(RowIndex).Delete()
        TargetSheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
        workbook.EndUpdate()
    End Sub

    ''' <summary>
    ''' Removes the added rows left blank: "Add" in the type-of-change cell while the columns the
    ''' verification reads a row by (A, PAN reference/PAN and name) are empty. Such a row would end
    ''' the reading of the sheet there.
    ''' </summary>
    Private Sub DeleteBlankAddedRecordMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteBlankAddedRecordMenuItem.Click, DeleteBlankAddedRecordMenu.Click
        Dim TypeColno As Integer = SelectDeducteeSheet()
        workbook.BeginUpdate()
        If sheet.IsProtected Then
            sheet.Unprotect("456webtel123")
        End If
        For RowIndex As Integer = sheet.GetDataRange().BottomRowIndex To 2 Step -1
            If sheet.Cells(RowIndex, TypeColno).DisplayText = "Add" And Trim(sheet.Cells(RowIndex, 0).DisplayText) = "" And Trim(sheet.Cells(RowIndex, 2 + NewSectionColno).DisplayText) = "" And Trim(sheet.Cells(RowIndex, 4 + NewSectionColno).DisplayText) = "" Then
                sheet.Rows(RowIndex).Delete()
            End If
        Next
        sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
        workbook.EndUpdate()
    End Sub

    ''' <summary>
    ''' Opens the "Pan Modify" panel for the deductee of the active row: its name and old PAN are
    ''' shown, the new PAN is typed and BtnOK writes it.
    ''' </summary>
    Private Sub PanModifyDeducteeMenuItem1_Click(sender As Object, e As EventArgs) Handles PanModifyDeducteeMenuItem1.Click
        SelectDeducteeSheet()
        Dim RowIndex As Integer = SpreadsheetControl1.ActiveCell.RowIndex
        Dim PanColno As Integer = If(FormName = "24Q", 3, 2 + NewSectionColno)
        CboDeducteePan.Text = sheet.Cells(RowIndex, 4 + NewSectionColno).DisplayText
        txtOLDPan.Text = sheet.Cells(RowIndex, PanColno).DisplayText
        txtNewPAN.Text = ""
        GroupBox5.Visible = True
        GroupBox5.BringToFront()
        txtNewPAN.Focus()
    End Sub

    ''' <summary>
    ''' Writes the new PAN into every row of the deductee with the old PAN, marks the rows "Pan
    ''' Modify" and leaves their PAN cell unlocked in yellow, as choosing "Pan Modify" inline does.
    ''' </summary>
    Private Sub BtnOK_Click(sender As Object, e As EventArgs) Handles BtnOK.Click
        Dim TypeColno As Integer = SelectDeducteeSheet()
        Dim PanColno As Integer = If(FormName = "24Q", 3, 2 + NewSectionColno)
        If IsValidPAN(txtNewPAN.Text) = False Then
            MsgBox("Please Fill PAN")
            Exit Sub
        End If
        workbook.BeginUpdate()
        If sheet.IsProtected Then
            sheet.Unprotect("456webtel123")
        End If
        For RowIndex As Integer = 2 To sheet.GetDataRange().BottomRowIndex
            If sheet.Cells(RowIndex, PanColno).DisplayText.Trim = txtOLDPan.Text.Trim And sheet.Cells(RowIndex, 4 + NewSectionColno).DisplayText.Trim = CboDeducteePan.Text.Trim Then
                sheet.Cells(RowIndex, PanColno).SetValue(txtNewPAN.Text.Trim)
                sheet.Cells(RowIndex, TypeColno).SetValue("Pan Modify")
                sheet.Cells(RowIndex, PanColno).Protection.Locked = False
                sheet.Cells(RowIndex, PanColno).FillColor = Color.Yellow
            End If
        Next
        sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
        workbook.EndUpdate()
        GroupBox5.Visible = False
    End Sub

    Private Sub BtnPanClose_Click(sender As Object, e As EventArgs) Handles BtnPanClose.Click
        GroupBox5.Visible = False
    End Sub

    ''' <summary>
    ''' Routes the Edit menu's sixth item (F6): PAN Modify on the deductee/collectee sheets, and
    ''' "Delete Added Record" (its caption there) on the salary sheets.
    ''' </summary>
    Private Sub PANModifyDeducteeMenuItem_Click(sender As Object, e As EventArgs) Handles PANModifyDeducteeMenuItem.Click
        workbook = SpreadsheetControl1.Document
        If workbook.Worksheets.ActiveWorksheet.Name = "New Deductee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "Collectee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "New Collectee Details" Then
            PanModifyDeducteeMenuItem1_Click(sender, e)
            PANModifyDeducteeDeleteAddSalary = True
        ElseIf workbook.Worksheets.ActiveWorksheet.Name = "SalaryDetailsNew" Or workbook.Worksheets.ActiveWorksheet.Name = "Salary Details New" Or workbook.Worksheets.ActiveWorksheet.Name = "Salary Detail" Then
            DeleteAddedRecord_Salary_MenuItem_Click(sender, e)
            PANModifyDeducteeDeleteAddSalary = True
        End If
    End Sub

    ''' <summary>
    ''' Points SheetSalary at the salary sheet of the year, as AddMenuItem1_Click picks it, and
    ''' returns its type-of-change column; LastColumn gets its last data column.
    ''' </summary>
    Private Function SelectSalarySheet(ByRef LastColumn As String) As Integer
        Dim FY As String = sheetDeductor.Cells.Item(30, 1).DisplayText.ToString.Substring(0, 4)
        workbook = SpreadsheetControl1.Document
        If Val(FY) >= 2018 Then
            SheetSalary = workbook.Worksheets.Item("SalaryDetailsNew")
            LastColumn = "CO"
            Return 94
        ElseIf Val(FY) >= 2013 Then
            SheetSalary = workbook.Worksheets.Item("Salary Details New")
            LastColumn = "BG"
            Return 59
        End If
        SheetSalary = workbook.Worksheets.Item("Salary Detail")
        LastColumn = "Z"
        Return 27
    End Function

    ''' <summary>
    ''' "Delete and Add": the active existing salary row is flagged "Delete" and locked in yellow, as
    ''' DeleteMenuItem1_Click does, and a copy of it is added below the data, marked "Add" and
    ''' opened in light green, as AddMenuItem1_Click opens a row, to be corrected there.
    ''' </summary>
    Private Sub DeleteAdd_MenuItem1_Click(sender As Object, e As EventArgs) Handles DeleteAdd_MenuItem1.Click
        Dim LastColumn As String = ""
        Dim TypeColno As Integer = SelectSalarySheet(LastColumn)
        Dim sNumber As Integer = SpreadsheetControl1.ActiveCell.RowIndex
        If SheetSalary.Cells.Item(sNumber, TypeColno).DisplayText = "Add" Then
            MessageBox.Show("You can't delete added New Salary Details")
            Exit Sub
        End If
        Dim lastRow As Integer = SheetSalary.GetDataRange().BottomRowIndex + 1
        Dim sno As Double = Val(SheetSalary.Cells.Item(lastRow - 1, 0).DisplayText) + 1
        Dim strItemRowRange1 As String = "A" & sNumber + 1 & ":" & LastColumn & sNumber + 1
        Dim strItemRowRangeTarget As String = "A" & lastRow + 1 & ":" & LastColumn & lastRow + 1

        workbook.BeginUpdate()
        If SheetSalary.IsProtected = True Then
            SheetSalary.Unprotect("456webtel123")
        End If
        SheetSalary.Cells.Item(sNumber, TypeColno).SetValue("Delete")
        SheetSalary.Range(strItemRowRange1).Protection.Locked = True
        SheetSalary.Range(strItemRowRange1).FillColor = System.Drawing.Color.Yellow

        SheetSalary.Range(strItemRowRangeTarget).CopyFrom(SheetSalary.Range(strItemRowRange1), PasteSpecial.Formulas)
        SheetSalary.Cells.Item(lastRow, 0).SetValue(sno)
        SheetSalary.Cells.Item(lastRow, TypeColno).SetValue("Add")
        SheetSalary.Range(strItemRowRangeTarget).Protection.Locked = False
        SheetSalary.Range(strItemRowRangeTarget).FillColor = System.Drawing.Color.LightGreen
        SheetSalary.Protect("456webtel123", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
        workbook.EndUpdate()

        SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells.Item("A" & lastRow + 1)
        SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
    End Sub

    ''' <summary>
    ''' Removes the active salary row when it was added ("Add" in its type-of-change cell); an
    ''' existing record is refused with a message.
    ''' </summary>
    Private Sub DeleteAddedRecord_Salary_MenuItem_Click(sender As Object, e As EventArgs) Handles DeleteAddedRecord_Salary_MenuItem.Click
        Dim LastColumn As String = ""
        Dim TypeColno As Integer = SelectSalarySheet(LastColumn)
        DeleteAddedRow(SheetSalary, SpreadsheetControl1.ActiveCell.RowIndex, TypeColno, "You can't delete existing New Salary Details")
    End Sub

End Class
