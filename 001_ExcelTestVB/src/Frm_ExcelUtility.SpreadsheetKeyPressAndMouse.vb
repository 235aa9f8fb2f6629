' Restricts and steers typing in the spreadsheet control according to FormName and the exact name
' of the active worksheet. The KeyPress handler finds the one-based row of the active cell and
' clamps it below the header rows. It then either jumps Tab to a fixed column on that row,
' swallows the key, or relocks a block of columns and protects the sheet again. The MouseLeave
' handler, for 24Q only, protects Deductee Details. On Challan Details it also unlocks and colours
' cells of the active row according to status text. Both handlers share the form-level workbook,
' sheet and sheetChallan fields, so the worksheet held in sheet when KeyPress runs can be the one
' MouseLeave assigned.
Imports DevExpress.Spreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs for each character key the control receives. Cells takes zero-based row and column
    ''' indexes, while the A1 addresses built from ord are one-based. So with ord as the active
    ''' row's number, Cells(ord - 1, c) is the active row and Cells(ord, c) is the row below it.
    ''' Setting e.KeyChar to character 0 replaces the typed character, which is how keys are
    ''' swallowed throughout.
    ''' </summary>
    Private Sub SpreadsheetControl1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles SpreadsheetControl1.KeyPress
        ' Five worksheet names are handled for 24Q; a worksheet with any other name gets no
        ' handling at all.
        If FormName = "24Q" Then
            If workbook.Worksheets.ActiveWorksheet.Name = "SalaryDetailsNew" Then
                Dim ord As Integer = 0
                ' RowIndex is zero-based, so adding 1 gives the row number for an A1 address. The
                ' clamp keeps Tab out of header rows 1-2. For example, an active cell on row 1
                ' gives ord 1, which becomes 3, so Tab goes to CQ3, the type of change.
                ord = SpreadsheetControl1.ActiveCell.RowIndex + 1
                If ord < 3 Then
                    ord = 3
                End If
                If e.KeyChar = Convert.ToChar(9) Then  'Checks whether entered key is TAB.
                    ' Range.Item with an A1 address picks the target cell on the active row, and
                    ' ScrollTo brings it into view after it becomes the selection.
                    SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range.Item("CQ" & ord)
                    SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                ElseIf e.KeyChar = "n"c Then
                    e.KeyChar = Convert.ToChar(0)
                End If
            Else
                If workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then
                    ' BottomRowIndex is zero-based, so lastrow1 adds 1 to give the end row
                    ' number in the range addresses below.
                    Dim lastrow As Integer = sheetChallan.GetDataRange.BottomRowIndex
                    Dim lastrow1 As Integer = 0
                    Dim ord As Integer = 0
                    lastrow1 = lastrow + 1

                    ' Challan Details has one more header row than the other sheets, so the floor
                    ' is 4. That keeps ord - 1 at zero-based row 3 or more, which is row 4 in A1
                    ' terms.
                    ord = SpreadsheetControl1.ActiveCell.RowIndex + 1
                    If ord < 4 Then
                        ord = 4
                    End If

                    If e.KeyChar = Convert.ToChar(9) Then  'Checks whether entered key is TAB.
                        SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range.Item("AD" & ord)
                        SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                    ElseIf sheetChallan.Cells(ord - 1, 29).DisplayText = "" Then
                        e.KeyChar = Convert.ToChar(0)
                    Else
                        ' With AD filled the key goes through, but first Y2 to AB of the last data
                        ' row is locked. BeginUpdate holds control updates until EndUpdate, so
                        ' unprotect, lock and protect appear as one change.
                        workbook.BeginUpdate()
                        ' Both branches end with the sheet protected with default permissions;
                        ' unprotecting happens only when protection is already on.
                        If sheetChallan.IsProtected = True Then
                            sheetChallan.Unprotect("456webtel123")
                            sheetChallan.Range("Y2:AB" & lastrow1).Protection.Locked = True
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            sheetChallan.Range("Y2:AB" & lastrow1).Protection.Locked = True
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    End If

                Else
                    If workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Then
                        Dim lastrow As Integer = sheet.GetDataRange.BottomRowIndex
                        Dim lastrow1 As Integer = 0
                        Dim ord As Integer = 0
                        ' The block is sized from sheet, not sheetChallan. For example, a
                        ' BottomRowIndex of 9 gives lastrow1 10, so Q2:U10 is locked below.
                        lastrow1 = lastrow + 1

                        ord = SpreadsheetControl1.ActiveCell.RowIndex + 1
                        If ord < 3 Then
                            ord = 3
                        End If

                        ' Row index ord is the row below the active row, and column indexes 22 and
                        ' 21 are W and V. ToUpper makes the ADD test case-insensitive. When either
                        ' cell says ADD, the key is left alone: no Tab jump, no blocking and no
                        ' locking.
                        If sheet.Cells(ord, 22).DisplayText.ToUpper() = "ADD" Or sheet.Cells(ord, 21).DisplayText.ToUpper() = "ADD" Then

                        Else
                            If e.KeyChar = Convert.ToChar(9) Then  'Checks whether entered key is TAB.
                                ' Tab goes to column V of the active row.
                                SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range.Item("V" & ord)
                                SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                            Else
                                If sheet.Cells(ord, 22).DisplayText.ToUpper() = "ADD" Or sheet.Cells(ord, 21).DisplayText.ToUpper() = "ADD" Then

                                Else
                                    ' The worksheet's own indexer reads the same W cell as
                                    ' Cells(ord, 22); when it is empty, the key is swallowed.
                                    If sheet(ord, 22).DisplayText = "" Then
                                        e.KeyChar = Convert.ToChar(0)
                                    Else
                                        ' The key passes, and Q2 to U of the last data row is
                                        ' locked before protection is reapplied.
                                        workbook.BeginUpdate()
                                        If sheet.IsProtected = True Then
                                            sheet.Unprotect("456webtel123")
                                            sheet.Range("Q2:U" & lastrow1).Protection.Locked = True
                                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                                        Else
                                            sheet.Range("Q2:U" & lastrow1).Protection.Locked = True
                                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                                        End If
                                        workbook.EndUpdate()
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' This name has spaces, unlike SalaryDetailsNew above, so it is a separate
                        ' case. Tab here goes to BH instead of CQ.
                        If workbook.Worksheets.ActiveWorksheet.Name = "Salary Details New" Then
                            Dim ord As Integer = 0
                            ord = SpreadsheetControl1.ActiveCell.RowIndex + 1
                            If ord < 3 Then
                                ord = 3
                            End If
                            If e.KeyChar = Convert.ToChar(9) Then  'Checks whether entered key is TAB.
                                SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range.Item("BH" & ord)
                                SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                            ElseIf e.KeyChar = "n"c Then
                                e.KeyChar = Convert.ToChar(0)
                            End If
                        Else
                            ' Same pattern as the other salary sheets, with Tab landing in AB. For
                            ' example, an active cell on row 7 selects AB7.
                            If workbook.Worksheets.ActiveWorksheet.Name = "Salary Detail" Then
                                Dim ord As Integer = 0
                                ord = SpreadsheetControl1.ActiveCell.RowIndex + 1
                                If ord < 3 Then
                                    ord = 3
                                End If
                                If e.KeyChar = Convert.ToChar(9) Then  'Checks whether entered key is TAB.
                                    SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range.Item("AB" & ord)
                                    SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                                ElseIf e.KeyChar = "n"c Then
                                    e.KeyChar = Convert.ToChar(0)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        ElseIf FormName = "26Q" Then
            ' Matches 24Q's challan handling except that the relocked block is Z to AC rather than
            ' Y to AB.
            If workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then
                Dim lastrow As Integer = sheetChallan.GetDataRange.BottomRowIndex
                Dim lastrow1 As Integer = 0
                Dim ord As Integer = 0
                ' For example, a last data row at zero-based index 14 gives lastrow1 15, so
                ' Z2:AC15 is the range locked below.
                lastrow1 = lastrow + 1

                ord = SpreadsheetControl1.ActiveCell.RowIndex + 1
                If ord < 4 Then
                    ord = 4
                End If

                If e.KeyChar = Convert.ToChar(9) Then  'Checks whether entered key is TAB.
                    SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range.Item("AD" & ord)
                    SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                ElseIf sheetChallan.Cells(ord - 1, 29).DisplayText = "" Then
                    e.KeyChar = Convert.ToChar(0)
                Else
                    workbook.BeginUpdate()
                    If sheetChallan.IsProtected = True Then
                        sheetChallan.Unprotect("456webtel123")
                        sheetChallan.Range("Z2:AC" & lastrow1).Protection.Locked = True
                        sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                    Else
                        sheetChallan.Range("Z2:AC" & lastrow1).Protection.Locked = True
                        sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                    End If
                    workbook.EndUpdate()
                End If
            ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Then
                Dim lastrow As Integer = sheet.GetDataRange.BottomRowIndex
                Dim lastrow1 As Integer = 0
                Dim ord As Integer = 0
                lastrow1 = lastrow + 1

                ord = SpreadsheetControl1.ActiveCell.RowIndex + 1
                If ord < 3 Then
                    ord = 3
                End If
                ' Column index 27 is AB, and row index ord is the row below the active row.
                ' Anything happens only when that cell is empty; otherwise every key passes
                ' unchanged.
                If sheet.Cells(ord, 27).DisplayText = "" Then
                    If e.KeyChar = Convert.ToChar(9) Then  'Checks whether entered key is TAB.
                        ' Tab goes to AB of the active row.
                        SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range.Item("AB" & ord)
                        SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                    Else
                        ' The first test repeats the outer gate, so the result turns on AB of the
                        ' active row (row index ord - 1). Empty swallows the key; filled lets it
                        ' through after V2 to Z of the last data row is locked.
                        If sheet.Cells(ord, 27).DisplayText = "" And sheet.Cells(ord - 1, 27).DisplayText = "" Then
                            e.KeyChar = Convert.ToChar(0)
                        Else

                            workbook.BeginUpdate()
                            If sheet.IsProtected = True Then
                                sheet.Unprotect("456webtel123")
                                sheet.Range("V2:Z" & lastrow1).Protection.Locked = True
                                sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                            Else
                                sheet.Range("V2:Z" & lastrow1).Protection.Locked = True
                                sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                            End If
                            workbook.EndUpdate()
                        End If
                    End If
                End If
            End If
        ElseIf FormName = "27Q" Then
            ' 27Q repeats 26Q's Challan Details and Deductee Details handling with the same
            ' columns and ranges.
            If workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then
                Dim lastrow As Integer = sheetChallan.GetDataRange.BottomRowIndex
                Dim lastrow1 As Integer = 0
                Dim ord As Integer = 0
                lastrow1 = lastrow + 1

                ord = SpreadsheetControl1.ActiveCell.RowIndex + 1
                If ord < 4 Then
                    ord = 4
                End If

                If e.KeyChar = Convert.ToChar(9) Then  'Checks whether entered key is TAB.
                    SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range.Item("AD" & ord)
                    SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                ElseIf sheetChallan.Cells(ord - 1, 29).DisplayText = "" Then
                    e.KeyChar = Convert.ToChar(0)
                Else
                    workbook.BeginUpdate()
                    If sheetChallan.IsProtected = True Then
                        sheetChallan.Unprotect("456webtel123")
                        sheetChallan.Range("Z2:AC" & lastrow1).Protection.Locked = True
                        sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                    Else
                        sheetChallan.Range("Z2:AC" & lastrow1).Protection.Locked = True
                        sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                    End If
                    workbook.EndUpdate()
                End If
            ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Then
                Dim lastrow As Integer = sheet.GetDataRange.BottomRowIndex
                Dim lastrow1 As Integer = 0
                Dim ord As Integer = 0
                lastrow1 = lastrow + 1

                ord = SpreadsheetControl1.ActiveCell.RowIndex + 1
                If ord < 3 Then
                    ord = 3
                End If
                ' Same gate as 26Q. Under it, a key other than Tab is swallowed only when AB of the
                ' active row is also empty.
                If sheet.Cells(ord, 27).DisplayText = "" Then
                    If e.KeyChar = Convert.ToChar(9) Then  'Checks whether entered key is TAB.
                        SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range.Item("AB" & ord)
                        SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                    Else
                        If sheet.Cells(ord, 27).DisplayText = "" And sheet.Cells(ord - 1, 27).DisplayText = "" Then
                            e.KeyChar = Convert.ToChar(0)
                        Else
                            workbook.BeginUpdate()
                            If sheet.IsProtected = True Then
                                sheet.Unprotect("456webtel123")
                                sheet.Range("V2:Z" & lastrow1).Protection.Locked = True
                                sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                            Else
                                sheet.Range("V2:Z" & lastrow1).Protection.Locked = True
                                sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                            End If
                            workbook.EndUpdate()
                        End If
                    End If
                End If
            End If
        ElseIf FormName = "27EQ" Then
            If workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then
                Dim lastrow As Integer = sheetChallan.GetDataRange.BottomRowIndex
                Dim lastrow1 As Integer = 0
                Dim ord As Integer = 0
                lastrow1 = lastrow + 1

                ord = SpreadsheetControl1.ActiveCell.RowIndex + 1
                If ord < 4 Then
                    ord = 4
                End If

                ' 27EQ keeps the challan status one column further right, in AE, and checks AE of
                ' the active row.
                If e.KeyChar = Convert.ToChar(9) Then  'Checks whether entered key is TAB.
                    SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range.Item("AE" & ord)
                    SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                ElseIf sheetChallan.Cells(ord - 1, 30).DisplayText = "" Then
                    e.KeyChar = Convert.ToChar(0)
                Else
                    workbook.BeginUpdate()
                    If sheetChallan.IsProtected = True Then
                        sheetChallan.Unprotect("456webtel123")
                        ' The locked block stays Z to AC even though the status column for 27EQ is
                        ' AE.
                        sheetChallan.Range("Z2:AC" & lastrow1).Protection.Locked = True
                        sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                    Else
                        sheetChallan.Range("Z2:AC" & lastrow1).Protection.Locked = True
                        sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                    End If
                    workbook.EndUpdate()
                End If
            Else
                ' Collectee Details uses column AC (index 28) as its marker, and unlike the other
                ' cases it can leave the whole sheet unprotected.
                If workbook.Worksheets.ActiveWorksheet.Name = "Collectee Details" Then
                    Dim lastrow As Integer = sheet.GetDataRange.BottomRowIndex
                    Dim lastrow1 As Integer = 0
                    Dim ord As Integer = 0
                    lastrow1 = lastrow + 1

                    ord = SpreadsheetControl1.ActiveCell.RowIndex + 1
                    If ord < 3 Then
                        ord = 3
                    End If

                    ' Cells(ord - 1, 28) is AC of the active row, compared case-insensitively.
                    ' MODIFY or ADD there removes protection from the entire sheet so the row can
                    ' be edited; the key itself is not changed.
                    If sheet.Cells(ord - 1, 28).DisplayText.ToUpper() = "Modify".ToUpper() Or sheet.Cells(ord - 1, 28).DisplayText.ToUpper() = "ADD" Then
                        workbook.BeginUpdate()
                        If sheet.IsProtected = True Then
                            sheet.Unprotect("456webtel123")
                        End If
                        workbook.EndUpdate()
                    Else
                        ' Any text in AC of the row below swallows the key and turns protection
                        ' back on if it was off.
                        If sheet.Cells(ord, 28).DisplayText <> "" Then
                            e.KeyChar = Convert.ToChar(0)
                            If sheet.IsProtected = False Then
                                sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                            End If
                        Else
                            ' Reached only when AC of the row below is empty; Tab then moves to AC
                            ' of the active row.
                            If e.KeyChar = Convert.ToChar(9) Then  'Checks whether entered key is TAB.
                                SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range.Item("AC" & ord)
                                SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
                            ElseIf sheet.Cells(ord, 28).DisplayText = "" Then
                                e.KeyChar = Convert.ToChar(0)
                                workbook.BeginUpdate()
                                If sheet.IsProtected = False Then
                                    sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                                End If
                                workbook.EndUpdate()
                            Else

                                workbook.BeginUpdate()
                                If sheet.IsProtected = True Then
                                    sheet.Unprotect("456webtel123")
                                    sheet.Range("V2:Z" & lastrow1).Protection.Locked = True
                                    sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                                Else
                                    sheet.Range("V2:Z" & lastrow1).Protection.Locked = True
                                    sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                                End If
                                workbook.EndUpdate()
                            End If
                        End If


                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs when the pointer leaves the control. Any exception is caught and its message shown, so
    ''' an error skips the rest of the work rather than reaching the caller.
    ''' </summary>
    Private Sub SpreadsheetControl1_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SpreadsheetControl1.MouseLeave
        Try
            ' The start and end log entries bracket the work; if an exception is thrown, only the
            ' start entry is written.
            CreateLog("Step -1 -Start", "SpreadsheetControl1_MouseLeave", "Revise26QNew")
            If FormName = "24Q" Then
                ' Points the shared sheet field at Deductee Details, so later KeyPress handling
                ' that reads sheet works on that worksheet. The sheet is protected if it was left
                ' unprotected.
                sheet = workbook.Worksheets.Item("Deductee Details")
                If sheet.IsProtected = False Then
                    sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                End If
                If workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then
                    Dim cell As Cell
                    Dim row As Cell
                    cell = sheetChallan.SelectedCell
                    row = SpreadsheetControl1.ActiveCell
                    Dim col As Integer
                    col = row.ColumnIndex
                    ' Sets sheetChallan to the Challan Details worksheet; all the reads and
                    ' protection changes below go to it.
                    sheetChallan = workbook.Worksheets.Item("Challan Details")
                    Dim ord2 As Integer = 0
                    Dim msgc As String
                    Dim msgc1 As String
                    Dim rowno, rowno1 As Integer
                    Dim cellloc As String

                    ' ord2 stays zero-based and is used directly as the Cells row index. The floor
                    ' of 3 keeps it on row 4 or lower.
                    ord2 = row.RowIndex
                    If ord2 < 3 Then
                        ord2 = 3
                    End If
                    ' msgc reads AD4, the first data row's status, and it sets the mode whatever
                    ' row is active. msgc1 reads column AV (index 47) of the active row. These
                    ' comparisons are exact, so Modify and Add must match in case.
                    msgc = sheetChallan.Cells(3, 29).DisplayText
                    msgc1 = sheetChallan.Cells(ord2, 47).DisplayText
                    ' rowno turns ord2 into a one-based row number, so cellloc covers A to V of
                    ' the active row. For example, ord2 9 gives A10:V10.
                    rowno = ord2 + 1
                    rowno1 = rowno

                    cellloc = "A" & rowno1 & ":V" & rowno1
                    ' Modify with U unlocks the whole A to V span of the active row and fills it
                    ' yellow; protection is reapplied afterwards in both branches.
                    If msgc = "Modify" And msgc1 = "U" Then
                        workbook.BeginUpdate()
                        If sheetChallan.IsProtected = True Then
                            sheetChallan.Unprotect("456webtel123")
                            sheetChallan.Range(cellloc).Protection.Locked = False
                            sheetChallan.Range(cellloc).FillColor = Color.Yellow
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            sheetChallan.Range(cellloc).Protection.Locked = False
                            sheetChallan.Range(cellloc).FillColor = Color.Yellow
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    ElseIf msgc = "Modify" And msgc1 = "M" Then
                        ' ord2 plus 1 is the one-based row number, so this targets column U of
                        ' the active row. For example, an active cell on row 10 gives U10.
                        rowno1 = ord2 + 1
                        cellloc = "U" & rowno1 & ":U" & rowno1
                        workbook.BeginUpdate()
                        If sheetChallan.IsProtected = True Then
                            sheetChallan.Unprotect("456webtel123")
                            sheetChallan.Range(cellloc).Protection.Locked = False
                            sheetChallan.Range(cellloc).FillColor = Color.Yellow
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            sheetChallan.Range(cellloc).Protection.Locked = False
                            sheetChallan.Range(cellloc).FillColor = Color.Yellow
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                        ' intmsg is a form-level counter raised each time the M case runs; nothing
                        ' here resets it.
                        intmsg = intmsg + 1
                    ElseIf msgc = "Add" Then
                        ' The Add case depends only on AD4, not on AV. After the message it still
                        ' unlocks A to V of the active row, filled light green.
                        MessageBox.Show("Addition of challan is only available for Central and State Government upto FY. 2012-13.")
                        workbook.BeginUpdate()
                        If sheetChallan.IsProtected = True Then
                            sheetChallan.Unprotect("456webtel123")
                            sheetChallan.Range(cellloc).Protection.Locked = False
                            sheetChallan.Range(cellloc).FillColor = Color.LightGreen
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            sheetChallan.Range(cellloc).Protection.Locked = False
                            sheetChallan.Range(cellloc).FillColor = Color.LightGreen
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    End If
                End If

            End If
            CreateLog("Step -1 -End", "SpreadsheetControl1_MouseLeave", "Revise26QNew")
        Catch ex As Exception
            MsgBox(ex.Message.ToString)
        End Try
    End Sub
    Private Sub SpreadsheetControl1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SpreadsheetControl1.MouseClick

    End Sub
End Class
