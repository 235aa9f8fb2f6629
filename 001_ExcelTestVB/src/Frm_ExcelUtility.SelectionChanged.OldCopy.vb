' Reacts to each selection change in the spreadsheet control and, depending on the loaded form
' (FormName) and the active worksheet, sets up the action choices for the selected row. For most
' sheets it checks one key cell in the selected row. When that cell is empty it offers "Add";
' otherwise it offers "Modify", "Pan Modify" or "Delete". The choices are either written into
' fixed cells in rows 3 and 4 or attached as a list data validation to the row's action cell. It
' relies on form-level fields (workbook, sheet, sheetChallan, sheetDeductor, SheetSalary,
' FormName) set elsewhere, and refreshes several of them from the control's current document. Cell
' edits are mostly wrapped in BeginUpdate/EndUpdate, and any exception ends in a message box.
Imports DevExpress.Spreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs after each selection move. Dispatch is by FormName first, then by the active
    ''' worksheet's name, then usually by the zero-based column index of the active cell, so the
    ''' same index means different things on each sheet.
    ''' </summary>
    Private Sub SpreadsheetControl1_SelectionChanged(sender As Object, e As System.EventArgs) Handles SpreadsheetControl1.SelectionChanged
        Try
            ' The start and end log calls bracket the whole handler; if anything throws, the end
            ' entry below is skipped and the Catch shows the message instead.
            CreateLog("Step -1 -Start", "SpreadsheetControl1_SelectionChanged", "Revise26QNew")
            If FormName = "24Q" Then

                ' Sheet names are compared exactly, so a sheet with any other name matches no
                ' branch and only the two log calls run.
                If workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then
                    ' sr is read from the sheetChallan field as it stands before the field is
                    ' refreshed below; only its TopRowIndex, the first row of the selection, is
                    ' used.
                    Dim sr As Range = sheetChallan.SelectedCell

                    Dim cur_cell As DevExpress.Spreadsheet.Cell = SpreadsheetControl1.ActiveCell
                    Dim colm As Integer = cur_cell.ColumnIndex
                    Dim rowm As Integer = cur_cell.RowIndex + 1
                    ' Index 29 is column AD, since indices start at 0 (A=0, Z=25, AA=26).
                    If colm = 29 Then
                        ' Refreshing workbook and sheetChallan from the control's document makes
                        ' the writes below land in the document currently loaded.
                        workbook = SpreadsheetControl1.Document
                        sheetChallan = workbook.Worksheets("Challan Details")

                        ' BeginUpdate batches the cell writes; the Finally makes EndUpdate run
                        ' even when the year parsing below throws.
                        workbook.BeginUpdate()
                        Try
                        With sheetChallan
                            ' Index 25 (column Z) of the selected row is the key cell: empty means
                            ' the row is treated as new, filled as existing.
                            If .Cells(sr.TopRowIndex, 25).DisplayText = "" Then
                                ' Cells(15, 1) is B16 on the deductor sheet.
                                Dim Deductor_Nature As String = sheetDeductor.Cells(15, 1).DisplayText

                                ' The first four characters of B31's display text are taken as the
                                ' year; text shorter than four characters makes Substring throw,
                                ' which the outer Catch reports.
                                Dim Book_Year As String = sheetDeductor.Cells(30, 1).DisplayText.ToString.Substring(0, 4)
                                ' Val reads leading digits, so "2011-12" gives 2011 and
                                ' non-numeric text gives 0. Example: nature "A" with "2011-12"
                                ' gives 2011 <= 2012, so "Add" is written; nature "C" with the
                                ' same year clears the cell.
                                If (Deductor_Nature = "A" Or Deductor_Nature = "S") And Val(Book_Year) <= 2012 Then
                                    ' Cells(3, 30) is the fixed cell AE4, not a cell of the
                                    ' selected row; each selection in column AD overwrites it.
                                    .Cells(3, 30).SetValue("Add")
                                Else
                                    .Cells(3, 30).SetValue("")
                                End If
                            ElseIf .Cells(sr.TopRowIndex, 25).DisplayText <> "" Then
                                .Cells(3, 30).SetValue("Modify")
                            End If
                        End With
                        Finally
                        workbook.EndUpdate()
                        End Try
                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Then
                    ' sr comes from the sheet field before that field is reassigned to "Deductee
                    ' Details" below.
                    Dim sr As Range = sheet.SelectedCell
                    Dim curcell As DevExpress.Spreadsheet.Cell = SpreadsheetControl1.ActiveCell

                    ' The Integer is converted to String implicitly; row index 4 gives "5" and
                    ' E_Rng "V5:V5", the V cell of the active row.
                    Dim rowm As String = curcell.RowIndex + 1
                    Dim E_Rng As String = "V" & rowm & ":" & "V" & rowm

                    ' Index 21 is column V, the same column as E_Rng, so the cell unlocked is the
                    ' one just selected.
                    If curcell.ColumnIndex = 21 Then
                        workbook = SpreadsheetControl1.Document
                        sheet = workbook.Worksheets("Deductee Details")

                        workbook.BeginUpdate()
                        With sheet

                            ' Clearing Locked lets this cell be edited while the sheet is
                            ' protected; the sheet's protection state itself is not touched here.
                            sheet.Range(E_Rng).Protection.Locked = False
                            ' The key cell is index 20 (U) of the selected row; results go into
                            ' the fixed cells W3 and W4.
                            If .Cells(sr.TopRowIndex, 20).DisplayText = "" Then
                                .Cells(2, 22).SetValue("Add")
                                .Cells(3, 22).SetValue("")
                            ElseIf .Cells(sr.TopRowIndex, 20).DisplayText <> "" Then
                                .Cells(2, 22).SetValue("Modify")
                                .Cells(3, 22).SetValue("Pan Modify")
                            End If


                        End With
                        workbook.EndUpdate()
                    End If

                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "SalaryDetailsNew" Then
                    ' This branch protects the sheet on every selection within it, so protection
                    ' is restored whenever the user moves inside the sheet.
                    SheetSalary = workbook.Worksheets("SalaryDetailsNew")
                    If Not SheetSalary.IsProtected Then
                        SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                    End If
                    CreateLog("Step -1", "SpreadsheetControl1_SelectionChanged", "SalaryDetailsNew")

                    Dim sr As Range = SheetSalary.SelectedCell

                    Dim curcell As DevExpress.Spreadsheet.Cell = SpreadsheetControl1.ActiveCell

                    Dim rowm As Integer = curcell.RowIndex
                    Dim colm As Integer = curcell.ColumnIndex
                    CreateLog("Step -2", "SpreadsheetControl1_SelectionChanged", "SalaryDetailsNew")
                    ' Index 94 is column CQ.
                    If colm = 94 Then
                        workbook = SpreadsheetControl1.Document
                        SheetSalary = workbook.Worksheets("SalaryDetailsNew")

                        ' Because the sheet was just protected above, this normally takes the
                        ' Unprotect path, leaving the sheet editable until the next selection
                        ' change protects it again.
                        If SheetSalary.IsProtected Then
                            SheetSalary.Unprotect("456webtel123")

                        Else
                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If

                        workbook.BeginUpdate()
                        With SheetSalary
                            ' The key cell is index 96 (CS) of the selected row; its state chooses
                            ' "Add" or "Delete" for the fixed cell CS3.
                            If .Cells(sr.TopRowIndex, 96).DisplayText = "" Then
                                .Cells(2, 96).SetValue("Add")
                                CreateLog("Step -3.1", "SpreadsheetControl1_SelectionChanged", "SalaryDetailsNew")
                            ElseIf .Cells(sr.TopRowIndex, 96).DisplayText <> "" Then
                                .Cells(2, 96).SetValue("Delete")
                                CreateLog("Step -3.2", "SpreadsheetControl1_SelectionChanged", "SalaryDetailsNew")
                            End If

                        End With
                        CreateLog("Step -4", "SpreadsheetControl1_SelectionChanged", "SalaryDetailsNew")
                        workbook.EndUpdate()
                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Salary Details New" Then
                    ' sr is taken from the SheetSalary field before it is reassigned, so its
                    ' TopRowIndex assumes that field already refers to this sheet.
                    Dim sr As Range = SheetSalary.SelectedCell

                    Dim curcell As DevExpress.Spreadsheet.Cell = SpreadsheetControl1.ActiveCell

                    Dim colm As Integer = curcell.ColumnIndex
                    ' Index 59 is column BH; the key cell is index 80 (CC) and the result goes
                    ' into BJ3.
                    If colm = 59 Then
                        workbook = SpreadsheetControl1.Document
                        SheetSalary = workbook.Worksheets("Salary Details New")
                        workbook.BeginUpdate()
                        With SheetSalary
                            If .Cells(sr.TopRowIndex, 80).DisplayText = "" Then
                                .Cells(2, 61).SetValue("Add")
                            ElseIf .Cells(sr.TopRowIndex, 80).DisplayText <> "" Then
                                .Cells(2, 61).SetValue("Delete")
                            End If

                        End With
                        workbook.EndUpdate()
                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Salary Detail" Then
                    Dim sr As Range = SheetSalary.SelectedCell

                    Dim curcell As DevExpress.Spreadsheet.Cell = SpreadsheetControl1.ActiveCell

                    ' "AB:AB" is the whole column AB, index 27, the same column tested next, so
                    ' the entire column is unlocked rather than one cell.
                    Dim Erng As String = "AB:AB"
                    If curcell.ColumnIndex = 27 Then
                        workbook = SpreadsheetControl1.Document
                        SheetSalary = workbook.Worksheets("Salary Detail")

                        workbook.BeginUpdate()
                        With SheetSalary

                            ' The key cell is index 26 (AA); the result goes into AC3.
                            If .Cells(sr.TopRowIndex, 26).DisplayText = "" Then
                                .Cells(2, 28).SetValue("Add")
                            ElseIf .Cells(sr.TopRowIndex, 26).DisplayText <> "" Then
                                .Cells(2, 28).SetValue("Delete")
                            End If
                        End With

                        ' Both paths end with column AB unlocked and the sheet protected, so under
                        ' protection the AB cells stay editable while locked cells do not.
                        If SheetSalary.IsProtected Then
                            SheetSalary.Unprotect("456webtel123")
                            SheetSalary.Range(Erng).Protection.Locked = False
                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            SheetSalary.Range(Erng).Protection.Locked = False
                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    End If
                End If
            ElseIf FormName = "26Q" Then
                If workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then
                    ' As in the 24Q branch, sr comes from the sheetChallan field before it is
                    ' refreshed; the output cell is again AE4.
                    Dim sr As Range = sheetChallan.SelectedCell

                    Dim cur_cell As DevExpress.Spreadsheet.Cell = SpreadsheetControl1.ActiveCell
                    Dim colm As Integer = cur_cell.ColumnIndex
                    If colm = 29 Then
                        workbook = SpreadsheetControl1.Document
                        sheetChallan = workbook.Worksheets("Challan Details")

                        workbook.BeginUpdate()
                        With sheetChallan
                            ' Add is decided by column 31, and Modify is offered when column 31
                            ' is filled.
                            If .Cells(sr.TopRowIndex, 31).DisplayText = "" Then
                                Dim Deductor_Nature As String = sheetDeductor.Cells(15, 1).DisplayText

                                Dim Book_Year As String = sheetDeductor.Cells(30, 1).DisplayText.ToString.Substring(0, 4)
                                If (Deductor_Nature = "A" Or Deductor_Nature = "S") And Val(Book_Year) <= 2012 Then
                                    .Cells(3, 30).SetValue("Add")
                                Else
                                    .Cells(3, 30).SetValue("")
                                End If
                            ElseIf .Cells(sr.TopRowIndex, 31).DisplayText <> "" Then
                                .Cells(3, 30).SetValue("Modify")
                            End If
                        End With
                        workbook.EndUpdate()
                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "New Deductee Details" Then

                    ' Here the sheet field is set before SelectedCell is read, so sr reflects this
                    ' sheet's selection.
                    sheet = workbook.Worksheets("New Deductee Details")
                    Dim sr As Range = sheet.SelectedCell
                    ' c keeps the active column: AD (29) gets the action list and AH (33) a YES/NO
                    ' list.
                    Dim c As Integer = SpreadsheetControl1.ActiveCell.ColumnIndex
                    If c = 29 Then
                        workbook = SpreadsheetControl1.Document

                        workbook.BeginUpdate()
                        With sheet

                            ' Trim makes a key cell holding only spaces count as empty.
                            If .Cells(sr.TopRowIndex, 27).DisplayText.Trim = "" Then
                                ' The A1 address is one-based, so TopRowIndex 9 becomes
                                ' "AD10:AD10", the action cell of the selected row.
                                Dim rowm As String = "AD" & sr.TopRowIndex + 1 & ":" & "AD" & sr.TopRowIndex + 1
                                ' A list validation with one item limits the cell to "Add"; in the
                                ' filled case the comma separates two allowed items, "Modify" and
                                ' "PAN Modify".
                                sheet.DataValidations.Add(sheet(rowm), DataValidationType.List, "Add")
                            ElseIf .Cells(sr.TopRowIndex, 27).DisplayText.Trim <> "" Then
                                Dim rowm As String = "AD" & sr.TopRowIndex + 1 & ":" & "AD" & sr.TopRowIndex + 1
                                sheet.DataValidations.Add(sheet(rowm), DataValidationType.List, "Modify,PAN Modify")
                            End If
                        End With
                        workbook.EndUpdate()
                    ElseIf c = 33 Then
                        ' The YES/NO list is added directly to the row's AH cell, outside any
                        ' BeginUpdate/EndUpdate pair.
                        Dim rowm As String = "AH" & sr.TopRowIndex + 1 & ":" & "AH" & sr.TopRowIndex + 1
                        sheet.DataValidations.Add(sheet(rowm), DataValidationType.List, "YES,NO")
                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Then
                    sheet = workbook.Worksheets("Deductee Details")
                    Dim sr As Range = sheet.SelectedCell

                    Dim curcell As DevExpress.Spreadsheet.Cell = SpreadsheetControl1.ActiveCell

                    ' Index 27 (AB) triggers this; the key cell is Z and the results go into AK3
                    ' and AK4.
                    If curcell.ColumnIndex = 27 Then
                        workbook = SpreadsheetControl1.Document
                        sheet = workbook.Worksheets("Deductee Details")

                        workbook.BeginUpdate()
                        With sheet

                            If .Cells(sr.TopRowIndex, 25).DisplayText = "" Then
                                .Cells(2, 36).SetValue("Add")
                                .Cells(3, 36).SetValue("")
                            ElseIf .Cells(sr.TopRowIndex, 25).DisplayText <> "" Then
                                .Cells(2, 36).SetValue("Modify")
                                .Cells(3, 36).SetValue("Pan Modify")
                            End If


                        End With
                        workbook.EndUpdate()
                    End If

                End If
            ElseIf FormName = "27Q" Then
                ' There is no column test here, so every selection on this sheet rewrites AE4.
                If workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then
                    Dim sr As Range = sheetChallan.SelectedCell

                    workbook = SpreadsheetControl1.Document
                    sheetChallan = workbook.Worksheets("Challan Details")

                    workbook.BeginUpdate()
                    With sheetChallan
                        If .Cells(sr.TopRowIndex, 25).DisplayText = "" Then
                            Dim Deductor_Nature As String = sheetDeductor.Cells(15, 1).DisplayText

                            Dim Book_Year As String = sheetDeductor.Cells(30, 1).DisplayText.ToString.Substring(0, 4)
                            ' The year test is reversed from 24Q and 26Q: nature "S" with
                            ' "2013-14" gives 2013 > 2012, so "Add" is written, while "2011-12"
                            ' clears AE4.
                            If (Deductor_Nature = "A" Or Deductor_Nature = "S") And Val(Book_Year) > 2012 Then
                                .Cells(3, 30).SetValue("Add")
                            Else
                                .Cells(3, 30).SetValue("")
                            End If
                        ElseIf .Cells(sr.TopRowIndex, 25).DisplayText <> "" Then
                            .Cells(3, 30).SetValue("Modify")
                        End If
                    End With
                    workbook.EndUpdate()
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Then
                    ' There is no column check; each selection rewrites AP3 and AP4 from the key
                    ' cell Z.
                    Dim sr As Range = sheet.SelectedCell
                    workbook = SpreadsheetControl1.Document
                    sheet = workbook.Worksheets("Deductee Details")

                    workbook.BeginUpdate()
                    With sheet
                        If .Cells(sr.TopRowIndex, 25).DisplayText = "" Then
                            .Cells(2, 41).SetValue("Add")
                            .Cells(3, 41).SetValue("")
                        ElseIf .Cells(sr.TopRowIndex, 25).DisplayText <> "" Then

                            .Cells(2, 41).SetValue("Modify")
                            .Cells(3, 41).SetValue("Pan Modify")
                        End If

                    End With
                    workbook.EndUpdate()

                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "New Deductee Details" Then
                    ' The action list on AD is re-added on every selection in this sheet whatever
                    ' column is active; c only gates the section-based list below.
                    sheet = workbook.Worksheets("New Deductee Details")
                    Dim sr As Range = sheet.SelectedCell
                    Dim c As Integer = SpreadsheetControl1.ActiveCell.ColumnIndex

                    workbook = SpreadsheetControl1.Document
                    sheet = workbook.Worksheets("New Deductee Details")

                    workbook.BeginUpdate()
                    With sheet

                        If .Cells(sr.TopRowIndex, 27).DisplayText = "" Then
                            Dim rowm As String = "AD" & sr.TopRowIndex + 1 & ":" & "AD" & sr.TopRowIndex + 1
                            sheet.DataValidations.Add(sheet(rowm), DataValidationType.List, "Add")
                        ElseIf .Cells(sr.TopRowIndex, 27).DisplayText <> "" Then
                            Dim rowm As String = "AD" & sr.TopRowIndex + 1 & ":" & "AD" & sr.TopRowIndex + 1
                            sheet.DataValidations.Add(sheet(rowm), DataValidationType.List, "Modify,PAN Modify")
                        End If
                    End With

                    ' Index 45 is column AT; the section code is read from column C (index 2) of
                    ' the selected row.
                    If c = 45 Then
                        Dim sec As String = ""
                        ' Value.ToString gives the raw cell value as text, so Contains below needs
                        ' an exact match with a listed code; a value with surrounding spaces
                        ' passes the Trim test but not the match.
                        sec = sheet.Cells(sr.TopRowIndex, 2).Value.ToString()
                        Dim rowm As String = "AT" & sr.TopRowIndex + 1 & ":" & "AT" & sr.TopRowIndex + 1
                        Dim rng As Range = sheet.Range(rowm)
                        Dim sec_code As String = ""

                        ' s holds the codes that get a section-specific list; any other non-empty
                        ' code gets "Not Applicable".
                        Dim s() As String = {
                            "1040", "1041", "1042", "1043", "1044", "1045", "1046", "1048", "1049", "1050", "1051", "1052", "1053", "1054", "1055", "1056", "1057"}
                        If sec.Trim <> "" Then

                            If s.Contains(sec) Then
                                ' The result is used as a count: its Val plus one is the last row
                                ' of the source list, so "5" gives "CP3:CP6", four cells from row
                                ' 3. A blank result leaves the AT cell's validation untouched.
                                sec_code = GetSectionRemittnceDesc(sec)
                                If sec_code.Trim <> "" Then
                                    Dim reference As String = ""
                                    reference = "CP3:CP" + CStr(Val(sec_code) + 1)
                                    Dim sourceRange As Range = sheet.Range(reference)
                                    ' Existing validations on the AT cell are cleared first so the
                                    ' new list replaces them; the absolute reference keeps the
                                    ' list fixed at CP3 onward.
                                    sheet.DataValidations.Clear(rng)
                                    sheet.DataValidations.Add(rng, DataValidationType.List, ValueObject.FromRange(sourceRange.GetRangeWithAbsoluteReference))
                                End If
                            Else
                                ' This path adds the validation without clearing any earlier one
                                ' on the cell.
                                sheet.DataValidations.Add(rng, DataValidationType.List, "Not Applicable")
                            End If
                        End If
                    End If

                    ' EndUpdate sits outside the column check, so it pairs with the BeginUpdate
                    ' above for every selection in this sheet.
                    workbook.EndUpdate()
                End If
            ElseIf FormName = "27EQ" Then
                If workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then
                    Dim sr As Range = sheetChallan.SelectedCell

                    workbook = SpreadsheetControl1.Document
                    sheetChallan = workbook.Worksheets("Challan Details")

                    workbook.BeginUpdate()
                    With sheetChallan
                        ' The key cell is index 29 (AD) and the output is AF4, with the same year
                        ' rule as 27Q.
                        If .Cells(sr.TopRowIndex, 29).DisplayText = "" Then
                            Dim Deductor_Nature As String = sheetDeductor.Cells(15, 1).DisplayText

                            Dim Book_Year As String = sheetDeductor.Cells(30, 1).DisplayText.ToString.Substring(0, 4)
                            If (Deductor_Nature = "A" Or Deductor_Nature = "S") And Val(Book_Year) > 2012 Then
                                .Cells(3, 31).SetValue("Add")
                            Else
                                .Cells(3, 31).SetValue("")
                            End If
                        ElseIf .Cells(sr.TopRowIndex, 29).DisplayText <> "" Then
                            .Cells(3, 31).SetValue("Modify")
                        End If
                    End With
                    workbook.EndUpdate()
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "New Collectee Details" Then

                    ' This uses the same Add/Modify lists as the deductee sheets, placed on AE
                    ' keyed on AC (index 28), and is applied on every selection in this sheet.
                    sheet = workbook.Worksheets("New Collectee Details")
                    Dim sr As Range = sheet.SelectedCell

                    workbook = SpreadsheetControl1.Document

                    workbook.BeginUpdate()
                    With sheet

                        If .Cells(sr.TopRowIndex, 28).DisplayText.Trim = "" Then
                            Dim rowm As String = "AE" & sr.TopRowIndex + 1 & ":" & "AE" & sr.TopRowIndex + 1
                            sheet.DataValidations.Add(sheet(rowm), DataValidationType.List, "Add")
                        ElseIf .Cells(sr.TopRowIndex, 28).DisplayText.Trim <> "" Then
                            Dim rowm As String = "AE" & sr.TopRowIndex + 1 & ":" & "AE" & sr.TopRowIndex + 1
                            sheet.DataValidations.Add(sheet(rowm), DataValidationType.List, "Modify,PAN Modify")
                        End If
                    End With
                    workbook.EndUpdate()
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Collectee Details" Then
                    sheet = workbook.Worksheets("Collectee Details")
                    Dim sr As Range = sheet.SelectedCell

                    workbook = SpreadsheetControl1.Document
                    sheet = workbook.Worksheets("Collectee Details")

                    workbook.BeginUpdate()
                    With sheet

                        ' Results go into AL3 and AL4, keyed on column Z of the selected row.
                        If .Cells(sr.TopRowIndex, 25).DisplayText = "" Then
                            .Cells(2, 37).SetValue("Add")
                            .Cells(3, 37).SetValue("")
                        ElseIf .Cells(sr.TopRowIndex, 25).DisplayText <> "" Then
                            .Cells(2, 37).SetValue("Modify")
                            .Cells(3, 37).SetValue("Pan Modify")
                        End If

                    End With
                    workbook.EndUpdate()
                End If
            End If
            CreateLog("Step -1 -End", "SpreadsheetControl1_SelectionChanged", "Revise26QNew")
        Catch ex As Exception
            ' Any exception from any branch ends here as a message box; cell writes made before
            ' the exception are not undone.
            MsgBox(ex.Message.ToString)
        End Try
    End Sub

End Class
