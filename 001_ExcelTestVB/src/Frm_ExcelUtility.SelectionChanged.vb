Imports System.Data.OleDb
Imports DevExpress.Spreadsheet
Imports DevExpress.Spreadsheet.Drawings

Partial Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Reacts to a selection change in the embedded spreadsheet by branching first on FormName
    ''' (24Q, 26Q, 27Q, 27EQ) and then on the active worksheet's name, filling in the actions the
    ''' selected row allows. A row counts as existing when a key column of the selected row has
    ''' text, and then it gets Modify, PAN Modify or Delete; otherwise it gets Add. Some sheets
    ''' write these choices into fixed cells near the top, and others attach a list data validation
    ''' to the selected row's action cell. The method shares the workbook, sheet, sheetChallan,
    ''' SheetSalary and sheetDeductor fields with the rest of the form, reassigns them from
    ''' SpreadsheetControl1.Document as it goes, and wraps each edit in BeginUpdate/EndUpdate. Any
    ''' exception is caught and shown in a message box.
    ''' </summary>
    Private Sub SpreadsheetControl1_SelectionChanged(sender As Object, e As EventArgs) Handles SpreadsheetControl1.SelectionChanged
        Try
            ' The matching end log runs only when no exception is thrown, so a missing end entry
            ' marks a pass that failed.
            CreateLog("Step -1 -Start", "SpreadsheetControl1_SelectionChanged", "Revise26QNew")
            If FormName = "24Q" Then
                ' On the 24Q Challan sheet, only a selection in column index 29 (AD) changes
                ' anything; other columns fall through with no edit.
                If workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then
                    ' The selection is read from the sheetChallan field before that field is
                    ' refreshed from the document below, so it depends on the field already
                    ' pointing at this sheet.
                    Dim selectedRangeSalary As Range = sheetChallan.SelectedCell
                    Dim data As Cell = SpreadsheetControl1.ActiveCell
                    Dim ColumnNo As Integer = data.ColumnIndex
                    Dim RowNumberValue As String = data.RowIndex + 1
                    If ColumnNo = 29 Then
                        workbook = SpreadsheetControl1.Document
                        sheetChallan = workbook.Worksheets("Challan Details")
                        workbook.BeginUpdate()
                        Try
                        With sheetChallan
                            ' Column index 25 of the selected row decides the choice: blank means
                            ' a new challan row and any text means an existing one. The result
                            ' goes to the fixed cell at row index 3, column index 30, not to the
                            ' selected row.
                            If .Cells(selectedRangeSalary.TopRowIndex, 25).DisplayText = "" Then
                                Dim AnnexureType As String = sheetDeductor.Cells(15, 1).DisplayText
                                ' The first four characters of the deductor sheet's cell at row
                                ' index 30, column index 1 are taken as a year. Text shorter than
                                ' four characters makes Substring throw, which lands in the Catch
                                ' and shows the message.
                                Dim YearValue As String = sheetDeductor.Cells(30, 1).DisplayText.ToString.Substring(0, 4)
                                ' Add is offered only for annexure type A or S with that year at
                                ' or below 2012. Val returns 0 for text without leading digits,
                                ' and 0 also passes this test. In every other case the cell is
                                ' cleared, so no action is offered.
                                If (AnnexureType = "A" Or AnnexureType = "S") And Val(YearValue) <= 2012 Then
                                    .Cells(3, 30).SetValue("Add")
                                Else
                                    .Cells(3, 30).SetValue("")
                                End If
                            ElseIf .Cells(selectedRangeSalary.TopRowIndex, 25).DisplayText <> "" Then
                                .Cells(3, 30).SetValue("Modify")
                            End If
                        End With
                        Finally
                            workbook.EndUpdate()
                        End Try
                    End If

                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Then

                    ' For Deductee Details under 24Q, the trigger is column index 21, which is
                    ' column V, so the V address built below is the selected cell itself.
                    Dim selectedRangeDeductee As Range = sheet.SelectedCell
                    Dim data As Cell = SpreadsheetControl1.ActiveCell
                    Dim ColumnNo As Integer = data.ColumnIndex
                    Dim RowNumberValue As String = data.RowIndex + 1
                    ' Builds a single-cell address from the 1-based row number; selecting row
                    ' index 4 gives "V5:V5".
                    Dim ROw As String = "V" & RowNumberValue & ":V" & RowNumberValue
                    If ColumnNo = 21 Then
                        workbook = SpreadsheetControl1.Document
                        sheet = workbook.Worksheets("Deductee Details")
                        workbook.BeginUpdate()
                        With sheet
                            ' Clears the Locked flag on the selected V cell so it stays editable
                            ' when the sheet is protected.
                            sheet.Range(ROw).Protection.Locked = False
                            ' A blank column index 20 means a new deductee, so only Add is offered
                            ' and the second choice cell is cleared. Otherwise Modify and Pan
                            ' Modify go to the fixed cells at row indexes 2 and 3 of column index
                            ' 22.
                            If .Cells(selectedRangeDeductee.TopRowIndex, 20).DisplayText = "" Then
                                .Cells(2, 22).SetValue("Add")
                                .Cells(3, 22).SetValue("")
                            ElseIf .Cells(selectedRangeDeductee.TopRowIndex, 20).DisplayText <> "" Then
                                .Cells(2, 22).SetValue("Modify")
                                .Cells(3, 22).SetValue("Pan Modify")
                            End If
                        End With
                        workbook.EndUpdate()
                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "SalaryDetailsNew" Then
                    ' Makes sure the salary sheet is protected on every selection change, before
                    ' any column check.
                    SheetSalary = workbook.Worksheets("SalaryDetailsNew")
                    If SheetSalary.IsProtected() = False Then
                        SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                    End If
                    CreateLog("Step -1", "SpreadsheetControl1_SelectionChanged", "SalaryDetailsNew")
                    Dim selectedRangeSalary As Range = SheetSalary.SelectedCell
                    Dim data As Cell = SpreadsheetControl1.ActiveCell
                    Dim RowNo As Integer = data.RowIndex
                    Dim ColumnNo As Integer = data.ColumnIndex
                    CreateLog("Step -2", "SpreadsheetControl1_SelectionChanged", "SalaryDetailsNew")
                    ' Only column index 94 triggers the action update.
                    If ColumnNo = 94 Then
                        workbook = SpreadsheetControl1.Document
                        SheetSalary = workbook.Worksheets("SalaryDetailsNew")
                        ' When SheetSalary still refers to the sheet protected above, this takes
                        ' the Unprotect branch, so the writes below leave the sheet unprotected.
                        If SheetSalary.IsProtected() = False Then
                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            SheetSalary.Unprotect("456webtel123")
                        End If
                        workbook.BeginUpdate()
                        With SheetSalary
                            ' Column index 96 is both the indicator read from the selected row
                            ' and, at row index 2, the cell that receives Add or Delete.
                            If .Cells(selectedRangeSalary.TopRowIndex, 96).DisplayText = "" Then
                                .Cells(2, 96).SetValue("Add")
                                CreateLog("Step -3.1", "SpreadsheetControl1_SelectionChanged", "SalaryDetailsNew")
                            ElseIf .Cells(selectedRangeSalary.TopRowIndex, 96).DisplayText <> "" Then
                                .Cells(2, 96).SetValue("Delete")
                                CreateLog("Step -3.2", "SpreadsheetControl1_SelectionChanged", "SalaryDetailsNew")
                            End If
                        End With
                        CreateLog("Step -4", "SpreadsheetControl1_SelectionChanged", "SalaryDetailsNew")
                        workbook.EndUpdate()
                    End If

                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Salary Details New" Then

                    ' The selection comes from whatever sheet SheetSalary holds from an earlier
                    ' pass; the field is pointed at this sheet only inside the column check.
                    Dim selectedRangeSalary As Range = SheetSalary.SelectedCell
                    Dim data As Cell
                    data = SpreadsheetControl1.ActiveCell
                    Dim ColumnNo As Integer = data.ColumnIndex
                    ' Column index 59 is the trigger. The indicator is column index 80 of the
                    ' selected row, and the choice lands at row index 2, column index 61.
                    If ColumnNo = 59 Then
                        workbook = SpreadsheetControl1.Document
                        SheetSalary = workbook.Worksheets("Salary Details New")
                        workbook.BeginUpdate()
                        With SheetSalary
                            If .Cells(selectedRangeSalary.TopRowIndex, 80).DisplayText = "" Then
                                .Cells(2, 61).SetValue("Add")
                            ElseIf .Cells(selectedRangeSalary.TopRowIndex, 80).DisplayText <> "" Then
                                .Cells(2, 61).SetValue("Delete")
                            End If
                        End With
                        workbook.EndUpdate()
                    End If


                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Salary Detail" Then

                    Dim selectedRangeSalary As Range = SheetSalary.SelectedCell
                    Dim data As Cell = SpreadsheetControl1.ActiveCell
                    Dim ColumnNo As Integer = data.ColumnIndex
                    ' A whole-column address for AB, which is column index 27, the same column
                    ' that triggers this branch.
                    Dim ROw As String = "AB" & ":AB"
                    If ColumnNo = 27 Then
                        workbook = SpreadsheetControl1.Document
                        SheetSalary = workbook.Worksheets("Salary Detail")
                        workbook.BeginUpdate()
                        With SheetSalary
                            ' A blank column index 26 in the selected row offers Add and any text
                            ' offers Delete, written to row index 2, column index 28.
                            If .Cells(selectedRangeSalary.TopRowIndex, 26).DisplayText = "" Then
                                .Cells(2, 28).SetValue("Add")
                            ElseIf .Cells(selectedRangeSalary.TopRowIndex, 26).DisplayText <> "" Then
                                .Cells(2, 28).SetValue("Delete")
                            End If
                        End With
                        ' Either way, column AB ends up unlocked and the sheet ends up protected.
                        ' A protected sheet is first unprotected, then the lock flag is changed,
                        ' then protection is restored.
                        If SheetSalary.IsProtected() = True Then
                            SheetSalary.Unprotect("456webtel123")
                            SheetSalary.Range(ROw).Protection.Locked = False
                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            SheetSalary.Range(ROw).Protection.Locked = False
                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If

                        workbook.EndUpdate()
                    End If
                End If
            ElseIf FormName = "26Q" Then


                ' The 26Q Challan branch uses the same trigger column as 24Q. A blank column index
                ' 31 leads to the year-gated Add, and text in column index 31 leads to Modify.
                If workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then

                    Dim selectedRangeSalary As Range = sheetChallan.SelectedCell
                    Dim data As Cell = SpreadsheetControl1.ActiveCell
                    Dim ColumnNo As Integer = data.ColumnIndex
                    If ColumnNo = 29 Then
                        workbook = SpreadsheetControl1.Document
                        sheetChallan = workbook.Worksheets("Challan Details")
                        workbook.BeginUpdate()
                        With sheetChallan
                            If .Cells(selectedRangeSalary.TopRowIndex, 31).DisplayText = "" Then

                                Dim AnnexureType As String = sheetDeductor.Cells(15, 1).DisplayText
                                Dim YearValue As String = sheetDeductor.Cells(30, 1).DisplayText.ToString.Substring(0, 4)
                                If (AnnexureType = "A" Or AnnexureType = "S") And Val(YearValue) <= 2012 Then
                                    .Cells(3, 30).SetValue("Add")
                                Else
                                    .Cells(3, 30).SetValue("")
                                End If

                            ElseIf .Cells(selectedRangeSalary.TopRowIndex, 31).DisplayText <> "" Then
                                .Cells(3, 30).SetValue("Modify")
                            End If
                        End With
                        workbook.EndUpdate()
                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "New Deductee Details" Then
                    ' Here sheet is pointed at the active sheet before its selection is read, so
                    ' SelectedCell always comes from this sheet.
                    sheet = workbook.Worksheets("New Deductee Details")
                    Dim selectedRangeDeductee As Range = sheet.SelectedCell
                    Dim data As Cell
                    data = SpreadsheetControl1.ActiveCell
                    Dim ColumnNo As Integer = data.ColumnIndex
                    ' Column index 29 is AD, the action column. Instead of writing fixed cells,
                    ' this branch attaches a list validation to the AD cell of the selected row.
                    If ColumnNo = 29 Then
                        workbook = SpreadsheetControl1.Document
                        workbook.BeginUpdate()
                        With sheet
                            ' Trim makes whitespace-only text in column index 27 count as blank,
                            ' so such a row is offered only Add.
                            If .Cells(selectedRangeDeductee.TopRowIndex, 27).DisplayText.Trim() = "" Then
                                ' For row index 9 this gives "AD10:AD10".
                                Dim ROw As String = "AD" & selectedRangeDeductee.TopRowIndex + 1 & ":AD" & selectedRangeDeductee.TopRowIndex + 1
                                sheet.DataValidations.Add(sheet(ROw), DataValidationType.List, "Add")
                            ElseIf .Cells(selectedRangeDeductee.TopRowIndex, 27).DisplayText.Trim() <> "" Then
                                Dim ROw As String = "AD" & selectedRangeDeductee.TopRowIndex + 1 & ":AD" & selectedRangeDeductee.TopRowIndex + 1
                                ' The comma-separated string becomes the drop-down entries Modify
                                ' and PAN Modify.
                                sheet.DataValidations.Add(sheet(ROw), DataValidationType.List, "Modify,PAN Modify")
                            End If
                        End With
                        workbook.EndUpdate()

                    ElseIf ColumnNo = 33 Then
                        Dim ROw As String = "AH" & selectedRangeDeductee.TopRowIndex + 1 & ":AH" & selectedRangeDeductee.TopRowIndex + 1
                        sheet.DataValidations.Add(sheet(ROw), DataValidationType.List, "YES,NO")
                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Then
                    Dim selectedRangeDeductee As Range = workbook.Worksheets("Deductee Details").SelectedCell
                    Dim data As Cell = SpreadsheetControl1.ActiveCell
                    Dim ColumnNo As Integer = data.ColumnIndex
                    ' For 26Q Deductee Details, column index 27 is the trigger. The indicator is
                    ' column index 25, and the choices go to row indexes 2 and 3 of column index
                    ' 36.
                    If ColumnNo = 27 Then
                        workbook = SpreadsheetControl1.Document
                        sheet = workbook.Worksheets("Deductee Details")
                        workbook.BeginUpdate()
                        With sheet
                            If .Cells(selectedRangeDeductee.TopRowIndex, 25).DisplayText = "" Then
                                .Cells(2, 36).SetValue("Add")
                                .Cells(3, 36).SetValue("")
                            ElseIf .Cells(selectedRangeDeductee.TopRowIndex, 25).DisplayText <> "" Then
                                .Cells(2, 36).SetValue("Modify")
                                .Cells(3, 36).SetValue("Pan Modify")
                            End If
                        End With
                        workbook.EndUpdate()
                    End If
                End If
            ElseIf FormName = "27Q" Then
                ' The 27Q Challan branch runs on every selection in the sheet, with no column
                ' check. It offers Add only when the year is above 2012, the reverse of the 24Q
                ' and 26Q test.
                If workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then

                    Dim selectedRangeSalary As Range = sheetChallan.SelectedCell
                    workbook = SpreadsheetControl1.Document
                    sheetChallan = workbook.Worksheets("Challan Details")
                    workbook.BeginUpdate()
                    With sheetChallan
                        If .Cells(selectedRangeSalary.TopRowIndex, 25).DisplayText = "" Then

                            Dim AnnexureType As String = sheetDeductor.Cells(15, 1).DisplayText
                            Dim YearValue As String = sheetDeductor.Cells(30, 1).DisplayText.ToString.Substring(0, 4)
                            If (AnnexureType = "A" Or AnnexureType = "S") And Val(YearValue) > 2012 Then
                                .Cells(3, 30).SetValue("Add")
                            Else
                                .Cells(3, 30).SetValue("")
                            End If

                        ElseIf .Cells(selectedRangeSalary.TopRowIndex, 25).DisplayText <> "" Then
                            .Cells(3, 30).SetValue("Modify")
                        End If
                    End With
                    workbook.EndUpdate()
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Then

                    ' The 27Q Deductee Details branch also runs for any column and writes its
                    ' choices to column index 41.
                    Dim selectedRangeDeductee As Range = workbook.Worksheets("Deductee Details").SelectedCell
                    workbook = SpreadsheetControl1.Document
                    sheet = workbook.Worksheets("Deductee Details")
                    workbook.BeginUpdate()
                    With sheet
                        If .Cells(selectedRangeDeductee.TopRowIndex, 25).DisplayText = "" Then
                            .Cells(2, 41).SetValue("Add")
                            .Cells(3, 41).SetValue("")
                        ElseIf .Cells(selectedRangeDeductee.TopRowIndex, 25).DisplayText <> "" Then
                            .Cells(2, 41).SetValue("Modify")
                            .Cells(3, 41).SetValue("Pan Modify")
                        End If
                    End With
                    workbook.EndUpdate()
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "New Deductee Details" Then

                    ' For 27Q New Deductee Details, the AD validation is refreshed on every
                    ' selection, and the column-specific lists below are added on top of it.
                    Dim selectedRangeDeductee As Range = workbook.Worksheets("New Deductee Details").SelectedCell
                    Dim data As Cell
                    data = SpreadsheetControl1.ActiveCell
                    Dim ColumnNo As Integer = data.ColumnIndex
                    workbook = SpreadsheetControl1.Document
                    sheet = workbook.Worksheets("New Deductee Details")
                    workbook.BeginUpdate()
                    With sheet
                        If .Cells(selectedRangeDeductee.TopRowIndex, 27).DisplayText = "" Then
                            Dim ROw As String = "AD" & selectedRangeDeductee.TopRowIndex + 1 & ":AD" & selectedRangeDeductee.TopRowIndex + 1
                            sheet.DataValidations.Add(sheet(ROw), DataValidationType.List, "Add")
                        ElseIf .Cells(selectedRangeDeductee.TopRowIndex, 27).DisplayText <> "" Then
                            Dim ROw As String = "AD" & selectedRangeDeductee.TopRowIndex + 1 & ":AD" & selectedRangeDeductee.TopRowIndex + 1
                            sheet.DataValidations.Add(sheet(ROw), DataValidationType.List, "Modify,PAN Modify")
                        End If
                        ' When the selected cell is in column C (index 2), column A of the row
                        ' reads 195 and column index 29 has text, column C gets a list limited to
                        ' 1050 and 1057.
                        If ColumnNo = 2 AndAlso sheet.Cells(selectedRangeDeductee.TopRowIndex, 0).DisplayText = "195" AndAlso sheet.Cells(selectedRangeDeductee.TopRowIndex, 29).DisplayText <> "" Then
                            Dim ROw As String = "C" & selectedRangeDeductee.TopRowIndex + 1 & ":C" & selectedRangeDeductee.TopRowIndex + 1
                            sheet.DataValidations.Add(sheet(ROw), DataValidationType.List, "1050,1057")
                        End If

                        ' Column index 45 is AT; its list depends on the code in column C of the
                        ' same row.
                        If ColumnNo = 45 Then
                            Dim value As String = ""
                            ' Value.ToString gives the cell's text. It must be an integer string
                            ' for CInt below; otherwise CInt throws and the Catch shows the
                            ' message.
                            value = sheet.Cells(selectedRangeDeductee.TopRowIndex, 2).Value.ToString()
                            Dim Deducteerange As String = "AT" & selectedRangeDeductee.TopRowIndex + 1 & ":AT" & selectedRangeDeductee.TopRowIndex + 1
                            Dim selectedRange2 As Range = sheet.Range(Deducteerange)
                            Dim nOprationAnnexureXIVPart11 As String = ""
                            ' Holds the codes that have a dedicated source list, with each quoted
                            ' string converted to Integer on assignment. Declaring size 16 gives
                            ' 17 slots, indexes 0 to 16, and all of them are filled.
                            Dim intArray(16) As Integer
                            intArray(0) = "1040"
                            intArray(1) = "1041"
                            intArray(2) = "1042"
                            intArray(3) = "1043"
                            intArray(4) = "1044"
                            intArray(5) = "1045"
                            intArray(6) = "1046"
                            intArray(7) = "1048"
                            intArray(8) = "1049"
                            intArray(9) = "1050"
                            intArray(10) = "1051"
                            intArray(11) = "1052"
                            intArray(12) = "1053"
                            intArray(13) = "1054"
                            intArray(14) = "1055"
                            intArray(15) = "1056"
                            intArray(16) = "1057"
                            ' A blank column C leaves AT untouched.
                            If value.Trim() <> "" Then
                                If intArray.Contains(CInt(value)) Then
                                    ' The returned text is then read by Val, which takes its
                                    ' leading digits as a number.
                                    nOprationAnnexureXIVPart11 = GetSectionRemittnceDesc(CInt(value))
                                    If nOprationAnnexureXIVPart11.Trim() <> "" Then
                                        Dim PosVlaue As String = ""
                                        ' The list source always starts at CP3. A result of "5"
                                        ' gives "CP3:CP6"; a result with no leading digits gives 0
                                        ' and so "CP3:CP1".
                                        PosVlaue = "CP3:CP" & Val(nOprationAnnexureXIVPart11) + 1
                                        Dim selectedRange2Source As Range = sheet.Range(PosVlaue)
                                        ' Existing rules on the AT cell are cleared first, so the
                                        ' new reference list is the only validation on it.
                                        sheet.DataValidations.Clear(selectedRange2)
                                        ' The source range is made absolute, so the list keeps
                                        ' pointing at the same CP cells.
                                        sheet.DataValidations.Add(selectedRange2, DataValidationType.List, DevExpress.Spreadsheet.ValueObject.FromRange(selectedRange2Source.GetRangeWithAbsoluteReference()))
                                    End If
                                Else
                                    ' Codes outside the array get a single Not Applicable entry,
                                    ' added without clearing earlier validations on the cell.
                                    sheet.DataValidations.Add(selectedRange2, DataValidationType.List, "Not Applicable")
                                End If
                            End If
                        End If
                    End With
                    workbook.EndUpdate()
                End If
            ElseIf FormName = "27EQ" Then
                ' The 27EQ Challan branch follows 27Q but reads column index 29 and writes to row
                ' index 3, column index 31.
                If workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then

                    Dim selectedRangeSalary As Range = sheetChallan.SelectedCell
                    workbook = SpreadsheetControl1.Document
                    sheetChallan = workbook.Worksheets("Challan Details")
                    workbook.BeginUpdate()
                    With sheetChallan
                        If .Cells(selectedRangeSalary.TopRowIndex, 29).DisplayText = "" Then

                            Dim AnnexureType As String = sheetDeductor.Cells(15, 1).DisplayText
                            Dim YearValue As String = sheetDeductor.Cells(30, 1).DisplayText.ToString.Substring(0, 4)
                            If (AnnexureType = "A" Or AnnexureType = "S") And Val(YearValue) > 2012 Then
                                .Cells(3, 31).SetValue("Add")
                            Else
                                .Cells(3, 31).SetValue("")
                            End If

                        ElseIf .Cells(selectedRangeSalary.TopRowIndex, 29).DisplayText <> "" Then
                            .Cells(3, 31).SetValue("Modify")
                        End If
                    End With
                    workbook.EndUpdate()

                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "New Collectee Details" Then

                    ' For New Collectee Details, the indicator is column index 28 and the list
                    ' goes on column AE (index 30) of the selected row, for any selection in the
                    ' sheet.
                    sheet = workbook.Worksheets("New Collectee Details")
                    Dim selectedRangeDeductee As Range = sheet.SelectedCell
                    workbook = SpreadsheetControl1.Document
                    workbook.BeginUpdate()
                    With sheet
                        If .Cells(selectedRangeDeductee.TopRowIndex, 28).DisplayText.Trim() = "" Then
                            Dim ROw As String = "AE" & selectedRangeDeductee.TopRowIndex + 1 & ":AE" & selectedRangeDeductee.TopRowIndex + 1
                            sheet.DataValidations.Add(sheet(ROw), DataValidationType.List, "Add")
                        ElseIf .Cells(selectedRangeDeductee.TopRowIndex, 28).DisplayText.Trim() <> "" Then
                            Dim ROw As String = "AE" & selectedRangeDeductee.TopRowIndex + 1 & ":AE" & selectedRangeDeductee.TopRowIndex + 1
                            sheet.DataValidations.Add(sheet(ROw), DataValidationType.List, "Modify,PAN Modify")
                        End If
                    End With
                    workbook.EndUpdate()
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Collectee Details" Then

                    ' Collectee Details writes its choices to row indexes 2 and 3 of column index
                    ' 37. The selection is read from this sheet itself.
                    Dim selectedRangeDeductee As Range = workbook.Worksheets("Collectee Details").SelectedCell
                    workbook = SpreadsheetControl1.Document
                    sheet = workbook.Worksheets("Collectee Details")
                    workbook.BeginUpdate()
                    With sheet
                        If .Cells(selectedRangeDeductee.TopRowIndex, 25).DisplayText = "" Then
                            .Cells(2, 37).SetValue("Add")
                            .Cells(3, 37).SetValue("")
                        ElseIf .Cells(selectedRangeDeductee.TopRowIndex, 25).DisplayText <> "" Then
                            .Cells(2, 37).SetValue("Modify")
                            .Cells(3, 37).SetValue("Pan Modify")
                        End If
                    End With
                    workbook.EndUpdate()
                End If

            End If
            CreateLog("Step -1 -End", "SpreadsheetControl1_SelectionChanged", "Revise26QNew")
        Catch ex As Exception
            ' A failure in any branch ends here: the message is shown and the end log is skipped.
            MsgBox(ex.Message.ToString())
        End Try

    End Sub

End Class
