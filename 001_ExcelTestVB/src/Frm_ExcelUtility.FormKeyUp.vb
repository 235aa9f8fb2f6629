' Handles key releases on the spreadsheet form. F2 to F6 go to the add, modify, delete and mark
' handlers that match the active worksheet's name, while F8 and F9 are handled here. Several
' Boolean fields act as one-shot suppressors: if one is already True on key-up, the matching key
' only clears it and dispatches nothing. F8 asks for a challan serial number and filters the
' deductee or collectee sheet on it; matching rows get their amount cells zeroed, are painted
' yellow and are tagged "Modify", with the column layout chosen by FormName. F9 rebuilds
' ChallanNoList from the Challan Details sheet and then calls ImportDeducteeTemplate.
Imports System.Data.OleDb
Imports DevExpress.Spreadsheet
Imports DevExpress.Office.Utils
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrintingLinks
Imports DevExpress.Pdf
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Utils.Menu
Imports DevExpress.Spreadsheet.Functions
Imports Microsoft.VisualBasic.FileIO
Imports DevExpress.XtraEditors.Mask
Imports Newtonsoft.Json

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every key release of the form. Sheet-specific work is chosen by comparing
    ''' ActiveWorksheet.Name with fixed names, so a sheet with any other name falls through every
    ''' branch and the key does nothing. Exceptions from the called handlers or from the F8 and F9
    ''' work end in the message box of the Catch and are not passed on.
    ''' </summary>
    Private Sub Frm_ExcelUtility_KeyUp(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' workbook is re-read from the control on each key-up, so every branch works on the
        ' document currently loaded.
        workbook = SpreadsheetControl1.Document
        CreateLog("Step -1 -Start", "Frm_ExcelUtility_KeyUp", "Revise26QNew")
        ' batchOpen is True only between a BeginUpdate and its matching EndUpdate. The Catch reads
        ' it to close a batch an exception left open, keeping every BeginUpdate paired.
        Dim batchOpen As Boolean = False
        Try
            If (e.KeyCode = Keys.F2) Then
                If workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then
                    ' A True AddEditMenu means the add action must not run on this key-up. The
                    ' flag is cleared after the check either way, so it suppresses at most one F2
                    ' press.
                    If AddEditMenu = False Then
                        Call AddChallanMenuItem1_Click(sender, e)
                    End If
                    AddEditMenu = False
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "SalaryDetailsNew" Or workbook.Worksheets.ActiveWorksheet.Name = "Salary Details New" Or workbook.Worksheets.ActiveWorksheet.Name = "Salary Detail" Then
                    If AddEditMenu = False Then
                        Call AddMenuItem1_Click(sender, e)
                    End If
                    AddEditMenu = False
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "New Deductee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "Collectee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "New Collectee Details" Then
                    If AddEditMenu = False Then
                        Call AddDeducteeMenu_Click(sender, e)
                    End If
                    AddEditMenu = False
                End If
            ElseIf e.KeyCode = Keys.F3 And ModifyEditMenu Then
                ModifyEditMenu = False
            ElseIf (e.KeyCode = Keys.F3) Then
                If workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then
                    Call ModifyChallanMenuItem1_Click(sender, e)
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "SalaryDetailsNew" Or workbook.Worksheets.ActiveWorksheet.Name = "Salary Details New" Or workbook.Worksheets.ActiveWorksheet.Name = "Salary Detail" Then
                    Call ModifyAddedrecord_Click(sender, e)
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "New Deductee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "Collectee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "New Collectee Details" Then
                    Call ModifyDeducteeMenuItem1_Click(sender, e)
                End If
            ElseIf e.KeyCode = Keys.F4 And DeleteAddedDeductee Then
                DeleteAddedDeductee = False
            ElseIf (e.KeyCode = Keys.F4) Then
                If workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then
                    Call DeleteAddedChallanMenuItem1_Click(sender, e)
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "SalaryDetailsNew" Or workbook.Worksheets.ActiveWorksheet.Name = "Salary Details New" Or workbook.Worksheets.ActiveWorksheet.Name = "Salary Detail" Then
                    Call DeleteMenuItem1_Click(sender, e)
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "New Deductee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "Collectee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "New Collectee Details" Then
                    If DeleteAddedDeductee = False Then
                        Call DeleteAddedDeducteeMenuItem1_Click(sender, e)
                    End If
                    DeleteAddedDeductee = False
                End If
            ElseIf (e.KeyCode = Keys.F5) Then
                ' F5 on Challan Details does nothing.
                If workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "SalaryDetailsNew" Or workbook.Worksheets.ActiveWorksheet.Name = "Salary Details New" Or workbook.Worksheets.ActiveWorksheet.Name = "Salary Detail" Then
                    ' F5 and F6 each share one flag between the salary and deductee sheets, so a
                    ' set flag suppresses a single press on whichever sheet is active and is then
                    ' cleared.
                    If MarkDeducteeAndDeleteaddSalary = False Then
                        Call DeleteAdd_MenuItem1_Click(sender, e)
                    End If
                    MarkDeducteeAndDeleteaddSalary = False
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "New Deductee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "Collectee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "New Collectee Details" Then
                    If MarkDeducteeAndDeleteaddSalary = False Then
                        Call MarkDeducteeAmtasZeroMenuItem1_Click(sender, e)
                    End If
                    MarkDeducteeAndDeleteaddSalary = False
                End If
            ElseIf (e.KeyCode = Keys.F6) Then
                If workbook.Worksheets.ActiveWorksheet.Name = "New Deductee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "Collectee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "New Collectee Details" Then
                    If PANModifyDeducteeDeleteAddSalary = False Then
                        Call PanModifyDeducteeMenuItem1_Click(sender, e)
                    End If
                    PANModifyDeducteeDeleteAddSalary = False
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "SalaryDetailsNew" Or workbook.Worksheets.ActiveWorksheet.Name = "Salary Details New" Or workbook.Worksheets.ActiveWorksheet.Name = "Salary Detail" Then
                    If PANModifyDeducteeDeleteAddSalary = False Then
                        Call DeleteAddedRecord_Salary_MenuItem_Click(sender, e)
                    End If
                    PANModifyDeducteeDeleteAddSalary = False
                End If
            ElseIf e.KeyCode = Keys.F8 And DeleteAllWithinchallan Then
                DeleteAllWithinchallan = False
            ElseIf (e.KeyCode = Keys.F8) Then
                Dim ChallanNo As String
                ' Val keeps only the leading number of the reply, so "12abc" is treated as 12.
                ' Text with no leading digits gives 0, and the search then looks for "0".
                ChallanNo = InputBox("Please enter challan serial number", "Delete multiple deductee")

                ' FormName picks the layout. In 24Q the header is on row 3 and the challan number
                ' is in column L. 26Q and 27Q have the header on row 2 and the challan in column
                ' S. 27EQ reads column T and acts only on Collectee Details.
                If FormName = "24Q" Then
                    sheet = workbook.Worksheets("Deductee Details")
                    workbook.Worksheets.ActiveWorksheet = workbook.Worksheets("Deductee Details")
                    ' Any filter left from an earlier press is removed before the new one is
                    ' applied to the header row.
                    sheet.AutoFilter.Disable()
                    Dim r As Range = sheet.Range("A3:P3")
                    ' BeginUpdate holds back redrawing until EndUpdate; batchOpen is set right
                    ' after, so the Catch knows to close it.
                    workbook.BeginUpdate()
                    batchOpen = True
                    ' lastRow reaches 100 rows past the used data, so the number format also
                    ' covers rows below it. Example: data ending at zero-based row 49 gives
                    ' lastRow 149 and the range L3:L150.
                    Dim lastRow As Integer = sheet.GetDataRange().BottomRowIndex + 100
                    sheet.AutoFilter.Apply(r)
                    If workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Then
                        Dim CellAddress As String
                        CellAddress = "L3"
                        ' The "#####" format makes the challan column display a whole number with
                        ' no decimals. The DisplayText test in the loop depends on this: a stored
                        ' 5 shows as "5", which equals Val("5").ToString().
                        sheet.Range("L3:L" & lastRow + 1).NumberFormat = "#####"
                        ' Filter column indexes count from column A at zero, so 11 is L. The
                        ' challan number is the first criterion and a blank-value test the second.
                        sheet.AutoFilter.Columns(11).ApplyCustomFilter(Val(ChallanNo), FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal)

                        'To freeze the rows till filtered row
                        SpreadsheetControl1.ActiveWorksheet.FreezeRows(0)
                        'To select the matching filtered cell
                        SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(CellAddress)

                        'To scroll to the matching cell
                        SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)

                        Dim searchText As String
                        Dim Rowno As Integer
                        Rowno = 0
                        ' Val returns a Double, and a whole Double converts to text without a
                        ' decimal point, e.g. 7 becomes "7".
                        searchText = Val(ChallanNo).ToString()
                        ' Create search options.
                        Dim options As New SearchOptions()
                        ' Searching values with MatchEntireCellContents finds cells anywhere on
                        ' the sheet whose whole value equals searchText. An amount cell holding
                        ' the same number as the challan is returned too.
                        options.SearchBy = SearchBy.Columns
                        options.SearchIn = SearchIn.Values
                        options.MatchEntireCellContents = True

                        ' Find all cells containing the challan serial number.
                        Dim foundCells As IEnumerable(Of Cell) = sheet.Search(searchText, options)
                        ' The challan cell of each found row is re-read, so rows matched only
                        ' through another column are skipped. A row found through several columns
                        ' is processed once per hit, which rewrites the same values.
                        For Each c In foundCells
                            Rowno = c.RowIndex
                            Dim filterValue As String = sheet.Cells(Rowno, 11).DisplayText.Trim.ToUpper
                            If filterValue = Val(ChallanNo).ToString Then
                                ' Cells uses zero-based indexes: 6 to 10 and 12 are columns G to K
                                ' and M.
                                sheet.Cells(Rowno, 6).SetValue("0.00")
                                sheet.Cells(Rowno, 7).SetValue("0.00")
                                sheet.Cells(Rowno, 8).SetValue("0.00")
                                sheet.Cells(Rowno, 9).SetValue("0.00")
                                sheet.Cells(Rowno, 10).SetValue("0.00")
                                sheet.Cells(Rowno, 12).SetValue("0.00")
                                ' Range addresses are one-based, hence Rowno + 1: a found RowIndex
                                ' of 4 colours A5:P5.
                                sheet.Range("A" & Rowno + 1 & ":" & "P" & Rowno + 1).FillColor = Color.Yellow
                                ' Index 21 is column V, which carries the "Modify" marker.
                                sheet.Cells(Rowno, 21).SetValue("Modify")
                            End If
                        Next c

                        batchOpen = False
                        workbook.EndUpdate()
                        ' The message appears whenever this branch finishes, including when no row
                        ' matched.
                        MsgBox("Successfully Modifed")
                    End If
                ElseIf FormName = "26Q" Then
                    sheet = workbook.Worksheets("Deductee Details")
                    workbook.Worksheets.ActiveWorksheet = workbook.Worksheets("Deductee Details")
                    sheet.AutoFilter.Disable()
                    ' 26Q's header sits on row 2, and the filter covers A to U.
                    Dim r As Range = sheet.Range("A2:U2")
                    workbook.BeginUpdate()
                    batchOpen = True
                    Dim lastRow As Integer = sheet.GetDataRange().BottomRowIndex + 100
                    sheet.AutoFilter.Apply(r)
                    If workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Then
                        Dim CellAddress As String
                        CellAddress = "S2"
                        sheet.Range("S2:S" & lastRow + 1).NumberFormat = "#####"
                        ' Index 18 is column S, the challan column for this layout.
                        sheet.AutoFilter.Columns(18).ApplyCustomFilter(Val(ChallanNo), FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal)

                        'To freeze the rows till filtered row
                        SpreadsheetControl1.ActiveWorksheet.FreezeRows(0)
                        'To select the matching filtered cell
                        SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(CellAddress)

                        'To scroll to the matching cell
                        SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)

                        Dim searchText As String
                        Dim Rowno As Integer
                        Rowno = 0
                        searchText = Val(ChallanNo).ToString()
                        ' Create search options.
                        Dim options As New SearchOptions()
                        options.SearchBy = SearchBy.Columns
                        options.SearchIn = SearchIn.Values
                        options.MatchEntireCellContents = True

                        ' Find all cells containing the challan serial number.
                        Dim foundCells As IEnumerable(Of Cell) = sheet.Search(searchText, options)
                        For Each c In foundCells
                            Dim filterValue As String = sheet.Cells(c.RowIndex, 18).DisplayText.Trim.ToUpper
                            If filterValue = Val(ChallanNo).ToString Then
                                ' Indexes 5, 8, 10 to 13 and 15 are columns F, I, K to N and P.
                                ' The yellow fill spans A to P, and the marker goes in index 27,
                                ' column AB.
                                sheet.Cells(c.RowIndex, 5).SetValue("0.00")
                                sheet.Cells(c.RowIndex, 8).SetValue("0.00")
                                sheet.Cells(c.RowIndex, 10).SetValue("0.00")
                                sheet.Cells(c.RowIndex, 11).SetValue("0.00")
                                sheet.Cells(c.RowIndex, 12).SetValue("0.00")
                                sheet.Cells(c.RowIndex, 13).SetValue("0.00")
                                sheet.Cells(c.RowIndex, 15).SetValue("0.00")
                                sheet.Range("A" & c.RowIndex + 1 & ":" & "P" & c.RowIndex + 1).FillColor = Color.Yellow
                                sheet.Cells(c.RowIndex, 27).SetValue("Modify")
                            End If
                        Next c

                        batchOpen = False
                        workbook.EndUpdate()
                        MsgBox("Successfully Modifed")
                    End If
                ElseIf FormName = "27Q" Then
                    ' 27Q writes the same cells as 26Q. Here the filter, selection and scroll come
                    ' before BeginUpdate, so the batch wraps only the search and the cell writes.
                    Dim CellAddress As String
                    CellAddress = "S2"
                    sheet = workbook.Worksheets("Deductee Details")
                    workbook.Worksheets.ActiveWorksheet = workbook.Worksheets("Deductee Details")
                    sheet.AutoFilter.Disable()
                    Dim r As Range = sheet.Range("A2:U2")
                    Dim lastRow As Integer = sheet.GetDataRange().BottomRowIndex + 100
                    sheet.AutoFilter.Apply(r)
                    sheet.Range("S2:S" & lastRow + 1).NumberFormat = "#####"
                    sheet.AutoFilter.Columns(18).ApplyCustomFilter(Val(ChallanNo), FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal)
                    'To freeze the rows till filtered row
                    SpreadsheetControl1.ActiveWorksheet.FreezeRows(0)
                    'To select the matching filtered cell
                    SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(CellAddress)

                    'To scroll to the matching cell
                    SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)

                    workbook.BeginUpdate()
                    batchOpen = True
                    Dim searchText As String
                    Dim Rowno As Integer
                    Rowno = 0
                    searchText = Val(ChallanNo).ToString()
                    ' Create search options.
                    Dim options As New SearchOptions()
                    options.SearchBy = SearchBy.Columns
                    options.SearchIn = SearchIn.Values
                    options.MatchEntireCellContents = True

                    ' Find all cells containing the challan serial number.
                    Dim foundCells As IEnumerable(Of Cell) = sheet.Search(searchText, options)
                    For Each c In foundCells
                        Dim filterValue As String = sheet.Cells(c.RowIndex, 18).DisplayText.Trim.ToUpper
                        If filterValue = Val(ChallanNo).ToString Then
                            sheet.Cells(c.RowIndex, 5).SetValue("0.00")
                            sheet.Cells(c.RowIndex, 8).SetValue("0.00")
                            sheet.Cells(c.RowIndex, 10).SetValue("0.00")
                            sheet.Cells(c.RowIndex, 11).SetValue("0.00")
                            sheet.Cells(c.RowIndex, 12).SetValue("0.00")
                            sheet.Cells(c.RowIndex, 13).SetValue("0.00")
                            sheet.Cells(c.RowIndex, 15).SetValue("0.00")
                            sheet.Range("A" & c.RowIndex + 1 & ":" & "P" & c.RowIndex + 1).FillColor = Color.Yellow
                            sheet.Cells(c.RowIndex, 27).SetValue("Modify")
                        End If
                    Next c
                    batchOpen = False
                    workbook.EndUpdate()
                    MsgBox("Successfully Modifed")

                ElseIf FormName = "27EQ" Then
                    ' This branch does not switch the active sheet. The zeroing below runs only
                    ' when Collectee Details is already active.
                    sheet.AutoFilter.Disable()
                    Dim r As Range = sheet.Range("A2:U2")
                    workbook.BeginUpdate()
                    batchOpen = True
                    Dim lastRow As Integer = sheet.GetDataRange().BottomRowIndex + 100
                    ' Here column T gets the "#####" format before the filter is applied, for the
                    ' same DisplayText comparison as the other forms.
                    sheet.Range("T2:T" & lastRow + 1).NumberFormat = "#####"
                    sheet.AutoFilter.Apply(r)
                    If workbook.Worksheets.ActiveWorksheet.Name = "Collectee Details" Then
                        Dim CellAddress As String
                        CellAddress = "T2"
                        ' Index 19 is column T.
                        sheet.AutoFilter.Columns(19).ApplyCustomFilter(Val(ChallanNo), FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal)

                        'To freeze the rows till filtered row
                        SpreadsheetControl1.ActiveWorksheet.FreezeRows(0)
                        'To select the matching filtered cell
                        SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(CellAddress)

                        'To scroll to the matching cell
                        SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                        Dim searchText As String
                        Dim Rowno As Integer
                        Rowno = 0
                        searchText = Val(ChallanNo).ToString()
                        ' Create search options.
                        Dim options As New SearchOptions()
                        options.SearchBy = SearchBy.Columns
                        options.SearchIn = SearchIn.Values
                        options.MatchEntireCellContents = True

                        ' Find all cells containing the challan serial number.
                        Dim foundCells As IEnumerable(Of Cell) = sheet.Search(searchText, options)
                        ' Only rows whose challan cell in column T shows the same text are zeroed.
                        For Each c In foundCells
                            Rowno = c.RowIndex
                            If sheet.Cells(Rowno, 19).DisplayText.Trim = Val(ChallanNo).ToString Then
                            ' Indexes 5, 6, 9, 11 to 14 and 16 are columns F, G, J, L to O and Q.
                            sheet.Cells(Rowno, 5).SetValue("0.00")
                            sheet.Cells(Rowno, 6).SetValue("0.00")
                            sheet.Cells(Rowno, 9).SetValue("0.00")
                            sheet.Cells(Rowno, 11).SetValue("0.00")
                            sheet.Cells(Rowno, 12).SetValue("0.00")
                            sheet.Cells(Rowno, 13).SetValue("0.00")
                            sheet.Cells(Rowno, 14).SetValue("0.00")
                            sheet.Cells(Rowno, 16).SetValue("0.00")
                            sheet.Range("A" & Rowno + 1 & ":" & "U" & Rowno + 1).FillColor = Color.Yellow
                            ' Two separate ranges are coloured, A to U and AI to AS. The "Modify"
                            ' marker goes in index 28, column AC.
                            sheet.Range("AI" & Rowno + 1 & ":" & "AS" & Rowno + 1).FillColor = Color.Yellow
                            sheet.Cells(Rowno, 28).SetValue("Modify")
                            End If
                        Next c
                        batchOpen = False
                        workbook.EndUpdate()
                        MsgBox("Successfully Modifed")
                    Else
                        ' With another sheet active the batch is still closed so BeginUpdate stays
                        ' paired, but nothing is changed and no message appears.
                        batchOpen = False
                        workbook.EndUpdate()
                    End If
                End If
            ElseIf (e.KeyCode = Keys.F9) Then
                Dim TotalRows As Integer = sheet.GetDataRange().BottomRowIndex + 100
                sheetChallan = workbook.Worksheets("Challan Details")
                Dim TotalRowsChallan As Integer = sheetChallan.GetDataRange().BottomRowIndex + 100
                ' ChallanNoList is replaced on every F9 press and holds only this pass: the key is
                ' the zero-based row index and the value the challan number.
                ChallanNoList = New Dictionary(Of Integer, Integer)
                ' Reading starts at zero-based row 3, sheet row 4, in column A and stops at the
                ' first blank cell. The bound of 100 rows past the data matters only if no blank
                ' comes first.
                For j = 3 To TotalRowsChallan
                    If sheetChallan.Cells(j, 0).DisplayText = "" Then
                        Exit For
                    Else
                        ' ContainsValue skips a number already collected, so a repeated challan
                        ' keeps only its first row. Example: column A reading 1, 2, 2 from row
                        ' index 3 stores rows 3 and 4 only.
                        If ChallanNoList.ContainsValue(CInt(sheetChallan.Cells(j, 0).DisplayText)) = False Then
                            ' A non-numeric cell makes CInt throw. The Catch then reports it and
                            ' the handler ends before the import runs.
                            ChallanNoList.Add(j, CInt(sheetChallan.Cells(j, 0).DisplayText))
                        End If
                    End If
                Next j
                ' The import runs only after the dictionary has been rebuilt.
                ImportDeducteeTemplate()
            End If
            ' The end log line is written only when nothing threw.
            CreateLog("Step -1 -End", "Frm_ExcelUtility_KeyUp", "Revise26QNew")
        Catch ex As Exception
            ' If an exception interrupted a batch, the flag is cleared and EndUpdate is called, so
            ' the workbook does not stay in update mode.
            If batchOpen Then
                batchOpen = False
                workbook.EndUpdate()
            End If
            ' Only the exception text is shown, and the "Step -1 -End" log line is not written for
            ' this press.
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
