' Event handlers for a form that hosts DevExpress spreadsheet controls over a workbook with
' "Deductee Details", "Collectee Details" and "Challan Details" sheets. The handlers share
' form-level state (workbook, sheet, sheetChallan, FormName, ChallanNoList and flags), reading and
' reassigning it as they run. The menu handlers act on the details sheet chosen by FormName. The
' bulk-delete handler filters that sheet to one challan serial, then zeroes and marks each
' matching row. The add handler builds a list of challan serials before the import runs, and key
' presses on the main control re-protect the details sheet.
Imports DevExpress.Spreadsheet
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When the background check finishes, IsCDBlock decides whether the user is shown the block
    ''' message and the process is stopped with End, which ends execution at once without the normal
    ''' form closing events.
    ''' </summary>
    Private Sub BkgdworkerBlockCd_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BkgdworkerBlockCd.RunWorkerCompleted
        If IsCDBlock Then
            MsgBox("Your software has been blocked by the Vendor. " & vbCrLf & "Please contact Northwind Software at 000-00000000 or mail at contact@vendor.example.")
            End
        End If
    End Sub

    ''' <summary>
    ''' Only 26Q and 27EQ do any work; 24Q and 27Q return before the flag or prompt, and any other
    ''' FormName prompts but matches no branch.
    ''' </summary>
    Private Sub DeleteAllWithinchallanMainMenu_Click(sender As Object, e As EventArgs) Handles DeleteAllWithinchallanMainMenu.Click
        'delete multiple 26Q/27EQ 
        If FormName = "24Q" Or FormName = "27Q" Then Exit Sub
        ' The flag is set before the prompt and is not reset here on any path.
        DeleteAllWithinchallan = True
        Dim SerialNumber As String
        SerialNumber = InputBox("Please enter challan serial number", "Delete multiple deductee")
        Try
            If FormName = "26Q" Then

                ' The 26Q branch switches both sheet and the active worksheet itself, so the name
                ' check below passes; the 27EQ branch uses whatever sheet already holds.
                sheet = workbook.Worksheets("Deductee Details")
                workbook.Worksheets.ActiveWorksheet = workbook.Worksheets("Deductee Details")
                sheet.AutoFilter.Disable()
                Dim rng6 As Range
                rng6 = sheet.Range("A2:U2")
                workbook.BeginUpdate()
                ' The extra 100 rows widen the formatted range past the data: data ending at row
                ' index 50 gives 150, so the range is S2:S151.
                Dim BottomrowCount As Integer = sheet.GetDataRange().BottomRowIndex + 100
                ' The filter is rebuilt on header row 2 across A to U, after the old one was
                ' disabled above.
                sheet.AutoFilter.Apply(rng6)

                If workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Then
                    Dim c As String = "S2"
                    sheet.Range("S2:S" & BottomrowCount + 1).NumberFormat = "#####"
                    ' Filter column 18 counts from A in the filter range, so it is column S, the
                    ' serial column; rows whose serial equals the entered number stay visible.
                    sheet.AutoFilter.Columns(18).ApplyCustomFilter(Val(SerialNumber), FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal, False)
                    SpreadsheetControl1.ActiveWorksheet.FreezeRows(0)
                    SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(c)
                    SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)

                    ' Val drops trailing text, so an entry of "12abc" is searched as "12".
                    Dim sSerialNumber As String = Val(SerialNumber).ToString
                    Dim findOptions As SearchOptions = New SearchOptions()
                    findOptions.SearchBy = SearchBy.Rows
                    findOptions.SearchIn = SearchIn.Values
                    findOptions.MatchEntireCellContents = True
                    Dim RowIndex As Integer = 0
                    ' A whole-cell hit may fall in any column, so each hit is rechecked against
                    ' the serial column; a row where only an amount equals 12 but the serial is 5
                    ' is left alone, and a row hit twice just gets the same writes again.
                    For Each foundCell As Cell In sheet.Search(sSerialNumber, findOptions)
                        RowIndex = foundCell.RowIndex
                        Dim chKSerial As String = sheet.Cells(RowIndex, 18).DisplayText.Trim.ToUpper
                        If chKSerial = Val(SerialNumber).ToString Then
                            ' Amount columns F, I, K, L, M, N and P are set to "0.00" rather than
                            ' the row being removed.
                            sheet.Cells(RowIndex, 5).SetValue("0.00")
                            sheet.Cells(RowIndex, 8).SetValue("0.00")
                            sheet.Cells(RowIndex, 10).SetValue("0.00")
                            sheet.Cells(RowIndex, 11).SetValue("0.00")
                            sheet.Cells(RowIndex, 12).SetValue("0.00")
                            sheet.Cells(RowIndex, 13).SetValue("0.00")
                            sheet.Cells(RowIndex, 15).SetValue("0.00")
                            ' RowIndex is zero-based while A1 references start at 1, so RowIndex 9
                            ' colours A10:P10.
                            sheet.Range("A" & RowIndex + 1 & ":P" & RowIndex + 1).FillColor = Color.Yellow
                            ' Column index 27 is AB; "Modify" marks the row as changed.
                            sheet.Cells(RowIndex, 27).SetValue("Modify")
                        End If
                    Next
                    ' Each path through this branch closes the BeginUpdate opened above.
                    workbook.EndUpdate()
                    MsgBox("Successfully Modifed")

                Else
                    workbook.EndUpdate()
                End If
            ElseIf FormName = "27EQ" Then
                sheet.AutoFilter.Disable()
                Dim rng6 As Range
                rng6 = sheet.Range("A2:U2")
                workbook.BeginUpdate()
                Dim BottomrowCount As Integer = sheet.GetDataRange().BottomRowIndex + 100
                ' Here the serial column T is formatted before the filter is applied, and filter
                ' column 19 below is T.
                sheet.Range("T2:T" & BottomrowCount + 1).NumberFormat = "#####"
                sheet.AutoFilter.Apply(rng6)
                ' EndUpdate and the success message after this block run whether or not the active
                ' sheet is "Collectee Details".
                If workbook.Worksheets.ActiveWorksheet.Name = "Collectee Details" Then
                    Dim c As String = "T2"
                    sheet.AutoFilter.Columns(19).ApplyCustomFilter(Val(SerialNumber), FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal, False)
                    SpreadsheetControl1.ActiveWorksheet.FreezeRows(0)
                    SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(c)
                    SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)

                    Dim sSerialNumber As String = Val(SerialNumber).ToString
                    Dim findOptions As SearchOptions = New SearchOptions()
                    findOptions.SearchBy = SearchBy.Rows
                    findOptions.SearchIn = SearchIn.Values
                    findOptions.MatchEntireCellContents = True
                    Dim RowIndex As Integer = 0
                    For Each foundCell As Cell In sheet.Search(sSerialNumber, findOptions)
                        RowIndex = foundCell.RowIndex
                        If sheet.Cells(RowIndex, 19).DisplayText.Trim.ToUpper = sSerialNumber Then
                            sheet.Cells(RowIndex, 5).SetValue("0.00")
                            sheet.Cells(RowIndex, 6).SetValue("0.00")
                            sheet.Cells(RowIndex, 9).SetValue("0.00")
                            sheet.Cells(RowIndex, 11).SetValue("0.00")
                            sheet.Cells(RowIndex, 12).SetValue("0.00")
                            sheet.Cells(RowIndex, 13).SetValue("0.00")
                            sheet.Cells(RowIndex, 14).SetValue("0.00")
                            sheet.Cells(RowIndex, 16).SetValue("0.00")
                            ' Two separate bands, A:U and AI:AS, are highlighted for a matched
                            ' row.
                            sheet.Range("A" & RowIndex + 1 & ":U" & RowIndex + 1).FillColor = Color.Yellow
                            sheet.Range("AI" & RowIndex + 1 & ":AS" & RowIndex + 1).FillColor = Color.Yellow
                            ' Column index 28 is AC, the "Modify" column for this form.
                            sheet.Cells(RowIndex, 28).SetValue("Modify")
                        End If
                    Next
                End If
                workbook.EndUpdate()
                MsgBox("Successfully Modifed")

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads serials from column A of "Challan Details" starting at row index 3, stopping at the
    ''' first blank cell, and deduplicates them before ImportDeducteeTemplate runs.
    ''' </summary>
    Private Sub AddMultipleRowMainMenu_Click(sender As Object, e As EventArgs) Handles AddMultipleRowMainMenu.Click
        If FormName = "26Q" Or FormName = "27EQ" Then
            Dim checkrange As Range = sheet.GetDataRange()
            sheetChallan = workbook.Worksheets("Challan Details")
            Dim BottomrowCount As Integer = sheetChallan.GetDataRange().BottomRowIndex + 100
            ChallanNoList = New Dictionary(Of Integer, Integer)
            For ichallan As Integer = 3 To BottomrowCount

                If sheetChallan.Cells(ichallan, 0).DisplayText = "" Then Exit For
                ' Keys are row indexes and values are serials, so rows 3, 4, 5 holding 1, 1, 2
                ' give {3:1, 5:2}; only the first row of each serial is kept.
                If ChallanNoList.ContainsValue(sheetChallan.Cells(ichallan, 0).DisplayText) = False Then
                    ChallanNoList.Add(ichallan, sheetChallan.Cells(ichallan, 0).DisplayText)
                End If
            Next
            ImportDeducteeTemplate()
        End If
    End Sub

    Private Sub Label10_Click(sender As Object, e As EventArgs) Handles Label10.Click

    End Sub

    Private Sub Frm_ExcelUtility_Closed(sender As Object, e As EventArgs) Handles Me.Closed
    End Sub

    Private Sub SpreadsheetControl2_Leave(sender As Object, e As EventArgs) Handles SpreadsheetControl2.Leave
        ' Losing focus ends any open cell edit in default mode so the typed value is not left
        ' pending.
        SpreadsheetControl2.CloseCellEditor(DevExpress.XtraSpreadsheet.CellEditorEnterValueMode.Default)
    End Sub

    ''' <summary>
    ''' Every key press picks the details sheet for FormName again and protects it if it has become
    ''' unprotected, allowing only the object and scenario permissions.
    ''' </summary>
    Private Sub SpreadsheetControl1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SpreadsheetControl1.KeyDown
        If FormName = "27EQ" Then
            sheet = workbook.Worksheets("Collectee Details")
        Else
            sheet = workbook.Worksheets("Deductee Details")
        End If

        If sheet.IsProtected = False Then
            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Objects Or WorksheetProtectionPermissions.Scenarios)
        End If
    End Sub

    Private Sub SpreadsheetControl1_CopiedRangePasting(sender As Object, e As CopiedRangePastingEventArgs) Handles SpreadsheetControl1.CopiedRangePasting
        Dim selectedCell As Range = sheet.SelectedCell
    End Sub

    Private Sub SpreadsheetControl1_ClipboardDataPasting(sender As Object, e As EventArgs) Handles SpreadsheetControl1.ClipboardDataPasting
        Dim selectedCell As Range = sheet.SelectedCell
    End Sub

    Private Sub VerifyDataToolStripMenuItem_EnabledChanged(sender As Object, e As EventArgs) Handles VerifyDataToolStripMenuItem.EnabledChanged


    End Sub

End Class
