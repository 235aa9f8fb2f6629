' Handles three menu actions on a salary worksheet in the spreadsheet control: appending editable
' rows, marking an existing row for deletion, and reapplying the editable state of an appended
' row. Each handler takes a four-character year from cell B31 of the deductor sheet and uses it to
' pick one of three worksheet layouts. Each layout has its own data-column span, marker column and
' unlocked helper columns. Rows are tracked by a text marker in the marker column: "Add" for
' appended rows and "Delete" for rows marked for removal, and the delete and modify handlers
' branch on it. Every branch that changes the sheet runs inside BeginUpdate/EndUpdate and ends by
' calling Protect with the same fixed password, so the sheet is left protected even if it started
' unprotected.
Imports DevExpress.Spreadsheet
Imports ExcelTestVB.mdlData.BatchHeader
Imports System.Xml.XPath


Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private BH As mdlData.BatchHeader

    ''' <summary>
    ''' Appends rows to the salary sheet for the layout chosen by year. The two newer layouts ask
    ''' how many rows to add; the oldest layout always adds exactly one.
    ''' </summary>
    Private Sub AddMenuItem1_Click(sender As Object, e As EventArgs) Handles AddMenuItem1.Click
        Dim FY As String
        ' Substring(0, 4) throws if the display text of B31 is shorter than four characters. For
        ' "2019-20" FY becomes "2019". Text that does not start with digits gives Val = 0, which
        ' falls through to the oldest "Salary Detail" layout.
        FY = sheetDeductor.Cells.Item(30, 1).DisplayText.ToString.Substring(0, 4)
        workbook = SpreadsheetControl1.Document

        ' In this layout data cells span A:CO, the marker sits at column index 94 (CQ), and
        ' columns CP:CR stay unlocked.
        If Val(FY) >= 2018 Then
            SheetSalary = workbook.Worksheets.Item("SalaryDetailsNew")
            Dim range1 As Range
            Dim lastRow, i As Integer
            Dim strItemRowRange As String
            Dim strItemRangeCellFont As String
            Dim strValidation As String
            Dim rowInsert As Integer
            Dim rowLast As Integer

            range1 = SheetSalary.GetDataRange()
            lastRow = 0

            ' Counts rows from index 0 while column E (index 4) is non-blank after trimming, and
            ' stops at the first blank. Header rows with text in E are counted too. Example: rows
            ' 0-9 filled and row 10 blank gives lastRow = 10, the zero-based index of the first
            ' free row. With no blank row, lastRow ends at BottomRowIndex + 1.
            For r = 0 To range1.BottomRowIndex
                If Trim(SheetSalary.Cells.Item(r, 4).DisplayText.ToString) = "" Then
                    Exit For
                Else
                    lastRow = lastRow + 1
                End If
            Next

            i = lastRow

            ' A1 notation is one-based, so "A" & lastRow names zero-based row lastRow - 1, the
            ' last counted row. This is the cell selected once the rows are added.
            strItemRowRange = "A" & i
            strItemRangeCellFont = "A" & i & ":CO" & i
            strValidation = "CP:CR"
            Dim insertRow As String = ""

            rowInsert = 0
            rowLast = 0

            ' InputBox returns an empty string on Cancel, so Cancel, a blank entry and an
            ' unchanged default prompt all take the rejection path below. The default-text check
            ' ignores case.
            insertRow = InputBox("How many row to be added?", "Insert Row", "Enter your row no", -1, -1)
            If insertRow <> "" And insertRow.ToUpper <> "Enter your row no".ToUpper Then
                ' IsNumeric also accepts inputs such as "-2" or "2.5". Assigning Val to the
                ' Integer converts with rounding.
                If IsNumeric(insertRow) Then
                    rowInsert = Val(insertRow)
                Else
                    MessageBox.Show("Please enter row no. only")
                    Exit Sub
                End If
            Else
                MessageBox.Show("Please enter row no. only")
                Exit Sub
            End If

            ' The insert loop is inclusive (lastRow To rowLast), so n requested rows need rowLast
            ' = lastRow + n - 1. Entering 0 leaves rowInsert at 0 and still adds one row. A
            ' negative entry makes rowLast smaller than lastRow, so no row is added, though the
            ' sheet is still protected and the selection still moves.
            If rowInsert > 0 Then
                rowInsert = rowInsert - 1
            End If

            ' Example: lastRow = 10 and input 3 gives rowInsert = 2 and rowLast = 12, so rows 10,
            ' 11 and 12 are added.
            rowLast = lastRow + rowInsert
            ' The next serial number is read from column A of the used range's bottom row, not
            ' from the last counted row. If that cell is blank, Val gives 0 and numbering starts
            ' at 1.
            Dim sno As Double = Val(SheetSalary.Cells.Item(range1.BottomRowIndex, 0).DisplayText) + 1

            ' All early exits for bad input happen before this call, so BeginUpdate is always
            ' matched by the EndUpdate below.
            workbook.BeginUpdate()

            ' The two branches differ only in whether Unprotect is called first and in the order
            ' of the two SetValue calls. Both end by protecting the sheet.
            If SheetSalary.IsProtected = True Then
                SheetSalary.Unprotect("456webtel123")
                For r1 = lastRow To rowLast
                    ' i is incremented before the range string is built, so its A1 row always
                    ' equals r1 + 1. Example: r1 = 10 gives i = 11 and "A11:CO11", the same row
                    ' SetValue writes.
                    i = i + 1
                    strItemRangeCellFont = "A" & i & ":CO" & i

                    ' The "Add" marker is what the delete handler refuses and the modify handler
                    ' requires.
                    SheetSalary.Cells.Item(r1, 94).SetValue("Add")

                    SheetSalary.Cells.Item(r1, 0).SetValue(sno)


                    ' Unlocked cells stay editable once Protect is called again, so the user can
                    ' fill in the new row. Unlocking the whole CP:CR columns is repeated on every
                    ' pass with the same result.
                    SheetSalary.Range(strItemRangeCellFont).Protection.Locked = False
                    SheetSalary.Range(strValidation).Protection.Locked = False
                    SheetSalary.Range(strItemRangeCellFont).FillColor = System.Drawing.Color.LightGreen

                    sno = sno + 1
                Next
                SheetSalary.Protect("456webtel123", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
            Else
                ' Same per-row steps as the protected branch, without the initial Unprotect.
                For r1 = lastRow To rowLast
                    i = i + 1
                    strItemRangeCellFont = "A" & i & ":CO" & i

                    SheetSalary.Cells.Item(r1, 0).SetValue(sno)
                    SheetSalary.Cells.Item(r1, 94).SetValue("Add")

                    SheetSalary.Range(strItemRangeCellFont).Protection.Locked = False
                    SheetSalary.Range(strValidation).Protection.Locked = False
                    SheetSalary.Range(strItemRangeCellFont).FillColor = System.Drawing.Color.LightGreen

                    sno = sno + 1
                Next

                SheetSalary.Protect("456webtel123", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
            End If
            workbook.EndUpdate()

            ' The selection is made on whichever worksheet is active in the control, which may
            ' differ from SheetSalary.
            SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells.Item(strItemRowRange)
            SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
            Exit Sub
        ElseIf Val(FY) < 2018 And Val(FY) >= 2013 Then
            SheetSalary = workbook.Worksheets.Item("Salary Details New")

            Dim range1 As Range
            Dim lastRow, i As Integer
            Dim strItemRowRange As String
            Dim strItemRangeCellFont As String
            Dim strValidation As String

            range1 = SheetSalary.GetDataRange()
            lastRow = 0

            For r = 0 To range1.BottomRowIndex
                If Trim(SheetSalary.Cells.Item(r, 4).DisplayText.ToString) = "" Then
                    Exit For
                Else
                    lastRow = lastRow + 1
                End If
            Next

            i = lastRow

            strItemRowRange = "A" & i
            strItemRangeCellFont = "A" & i & ":BG" & i
            strValidation = "BH:BI"

            ' Here the serial number is read before the prompt rather than after it. The value is
            ' the same because nothing is written in between.
            Dim sno As Double = Val(SheetSalary.Cells.Item(range1.BottomRowIndex, 0).DisplayText) + 1

            Dim insertRow As String = ""
            Dim rowInsert As Integer = 0
            Dim rowLast As Integer = 0

            insertRow = InputBox("How many row to be added?", "Insert Row", "Enter your row no", -1, -1)
            If insertRow <> "" And insertRow.ToUpper <> "Enter your row no".ToUpper Then
                If IsNumeric(insertRow) Then
                    rowInsert = Val(insertRow)
                Else
                    MessageBox.Show("Please enter row no. only")
                    Exit Sub
                End If
            Else
                MessageBox.Show("Please enter row no. only")
                Exit Sub
            End If

            If rowInsert > 0 Then
                rowInsert = rowInsert - 1
            End If

            rowLast = lastRow + rowInsert

            workbook.BeginUpdate()

            If SheetSalary.IsProtected = True Then
                SheetSalary.Unprotect("456webtel123")
                For r1 = lastRow To rowLast
                    i = i + 1
                    strItemRangeCellFont = "A" & i & ":BG" & i
                    ' Writes the marker at index 59 (BH), the column the delete and modify
                    ' handlers check in this layout.
                    SheetSalary.Cells.Item(r1, 59).SetValue("Add")
                    SheetSalary.Cells.Item(r1, 0).SetValue(sno)

                    SheetSalary.Range(strItemRangeCellFont).Protection.Locked = False
                    SheetSalary.Range(strValidation).Protection.Locked = False
                    SheetSalary.Range(strItemRangeCellFont).FillColor = System.Drawing.Color.LightGreen

                    sno = sno + 1
                Next
                SheetSalary.Protect("456webtel123", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
            Else
                For r1 = lastRow To rowLast
                    i = i + 1
                    strItemRangeCellFont = "A" & i & ":BG" & i
                    SheetSalary.Cells.Item(r1, 0).SetValue(sno)
                    SheetSalary.Cells.Item(r1, 59).SetValue("Add")

                    SheetSalary.Range(strItemRangeCellFont).Protection.Locked = False
                    SheetSalary.Range(strValidation).Protection.Locked = False
                    SheetSalary.Range(strItemRangeCellFont).FillColor = System.Drawing.Color.LightGreen

                    sno = sno + 1
                Next

                SheetSalary.Protect("456webtel123", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
            End If
            workbook.EndUpdate()

            SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells.Item(strItemRowRange)
            SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
            Exit Sub
        End If

        ' Reached for years below 2013 and for any FY that Val turns into 0. There is no prompt
        ' and no column-E scan: exactly one row is added after the used range.
        SheetSalary = workbook.Worksheets.Item("Salary Detail")
        Dim range11 As Range
        Dim lastRow1 As Integer, i1 As String
        Dim strItemRowRange1 As String
        Dim strItemRangeCellFont1 As String
        Dim strValidation1 As String

        range11 = SheetSalary.GetDataRange()
        ' lastRow1 is the zero-based index just past the used range. i1 holds the one-based A1
        ' number for that same row as a string. Example: BottomRowIndex 20 gives lastRow1 = 21, i1
        ' = "22" and range "A22:Z22", which is row index 21.
        lastRow1 = range11.BottomRowIndex + 1
        i1 = lastRow1 + 1

        strItemRowRange1 = "A" & i1
        strItemRangeCellFont1 = "A" & i1 & ":Z" & i1
        ' Column AB is index 27, the marker column, so the marker stays editable after protection.
        strValidation1 = "AB:AB"

        Dim sno1 As Double = Val(SheetSalary.Cells.Item(range11.BottomRowIndex, 0).DisplayText) + 1

        workbook.BeginUpdate()

        If SheetSalary.IsProtected = True Then
            SheetSalary.Unprotect("456webtel123")
            SheetSalary.Cells.Item(lastRow1, 27).SetValue("Add")
            SheetSalary.Cells.Item(lastRow1, 0).SetValue(sno1)
            SheetSalary.Range(strItemRangeCellFont1).Protection.Locked = False
            SheetSalary.Range(strValidation1).Protection.Locked = False
            SheetSalary.Range(strItemRangeCellFont1).FillColor = System.Drawing.Color.LightGreen
            SheetSalary.Protect("456webtel123", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
        Else
            SheetSalary.Cells.Item(lastRow1, 0).SetValue(sno1)
            SheetSalary.Cells.Item(lastRow1, 27).SetValue("Add")
            SheetSalary.Range(strItemRangeCellFont1).Protection.Locked = False
            SheetSalary.Range(strValidation1).Protection.Locked = False
            SheetSalary.Range(strItemRangeCellFont1).FillColor = System.Drawing.Color.LightGreen
            SheetSalary.Protect("456webtel123", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
        End If
        workbook.EndUpdate()

        ' As in the other layouts, the selection is made on the control's active worksheet.
        SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells.Item(strItemRowRange1)
        SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
    End Sub

    ''' <summary>
    ''' Marks the row of the active cell for deletion rather than removing it: it writes "Delete" in
    ''' the marker column, locks the row's data cells and fills them yellow. Rows already marked
    ''' "Add" are refused.
    ''' </summary>
    Private Sub DeleteMenuItem1_Click(sender As Object, e As EventArgs) Handles DeleteMenuItem1.Click
        Dim FY As String
        ' Same year parsing and layout choice as the add handler, with the same exception on short
        ' text.
        FY = sheetDeductor.Cells.Item(30, 1).DisplayText.ToString.Substring(0, 4)
        workbook = SpreadsheetControl1.Document

        If Val(FY) >= 2018 Then
            SheetSalary = workbook.Worksheets.Item("SalaryDetailsNew")
            Dim sNumber As Integer
            Dim strItemRowRange1, i1 As String
            Dim strItemRangeCellFont1 As String
            Dim strValidation1 As String
            ' The row index comes from the control's active cell, whichever sheet is active, but
            ' it is applied to SheetSalary.
            sNumber = SpreadsheetControl1.ActiveCell.RowIndex
            ' i1 is the one-based A1 row number held as a string. Example: active row index 7
            ' gives "A8:CO8".
            i1 = sNumber + 1
            strItemRowRange1 = "A" & i1 & ":CO" & i1
            strItemRangeCellFont1 = "CP:CR"

            ' Any marker other than "Add", including blank or an earlier "Delete", is marked
            ' again, so repeating the action on the same row gives the same result.
            If SheetSalary.Cells.Item(sNumber, 94).DisplayText <> "Add" Then
                workbook.BeginUpdate()
                If SheetSalary.IsProtected = True Then
                    SheetSalary.Unprotect("456webtel123")
                    SheetSalary.Cells.Item(sNumber, 94).SetValue("Delete")
                    ' Locking takes effect through the Protect call that follows: the data cells
                    ' become read-only, while the unlocked CP:CR columns, which hold the marker at
                    ' CQ, stay editable.
                    SheetSalary.Range(strItemRowRange1).Protection.Locked = True
                    SheetSalary.Range(strItemRangeCellFont1).Protection.Locked = False
                    ' Yellow marks deleted rows, as against the light green used for added ones.
                    SheetSalary.Range(strItemRowRange1).FillColor = System.Drawing.Color.Yellow
                    SheetSalary.Protect("456webtel123", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                Else
                    SheetSalary.Cells.Item(sNumber, 94).SetValue("Delete")
                    SheetSalary.Range(strItemRowRange1).Protection.Locked = True
                    SheetSalary.Range(strItemRangeCellFont1).Protection.Locked = False
                    SheetSalary.Range(strItemRowRange1).FillColor = System.Drawing.Color.Yellow
                    SheetSalary.Protect("456webtel123", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                End If
                workbook.EndUpdate()
            Else
                MessageBox.Show("You can't delete added New Salary Details")
            End If
            Exit Sub
        ElseIf Val(FY) < 2018 And Val(FY) >= 2013 Then
            SheetSalary = workbook.Worksheets.Item("Salary Details New")
            Dim sNumber As Integer
            Dim strItemRowRange1, i1 As String
            Dim strItemRangeCellFont1 As String
            Dim strValidation1 As String
            sNumber = SpreadsheetControl1.ActiveCell.RowIndex
            i1 = sNumber + 1
            strItemRowRange1 = "A" & i1 & ":BG" & i1
            strItemRangeCellFont1 = "BH:BH"

            If SheetSalary.Cells.Item(sNumber, 59).DisplayText <> "Add" Then
                workbook.BeginUpdate()
                If SheetSalary.IsProtected = True Then
                    SheetSalary.Unprotect("456webtel123")
                    SheetSalary.Cells.Item(sNumber, 59).SetValue("Delete")
                    SheetSalary.Range(strItemRowRange1).Protection.Locked = True
                    SheetSalary.Range(strItemRangeCellFont1).Protection.Locked = False
                    SheetSalary.Range(strItemRowRange1).FillColor = System.Drawing.Color.Yellow
                    SheetSalary.Protect("456webtel123", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                Else
                    SheetSalary.Cells.Item(sNumber, 59).SetValue("Delete")
                    SheetSalary.Range(strItemRowRange1).Protection.Locked = True
                    SheetSalary.Range(strItemRangeCellFont1).Protection.Locked = False
                    SheetSalary.Range(strItemRowRange1).FillColor = System.Drawing.Color.Yellow
                    SheetSalary.Protect("456webtel123", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                End If
                workbook.EndUpdate()
            Else
                MessageBox.Show("You can't delete added New Salary Details")
            End If
            Exit Sub
        End If

        ' Years below 2013, or an FY that Val reads as 0, use marker index 27 (AB) and data A:Z.
        SheetSalary = workbook.Worksheets.Item("Salary Detail")

        Dim sNumber1 As Integer
        Dim strItemRowRange11, i11 As String
        Dim strItemRangeCellFont11 As String
        Dim strValidation11 As String
        sNumber1 = SpreadsheetControl1.ActiveCell.RowIndex
        i11 = sNumber1 + 1
        strItemRowRange11 = "A" & i11 & ":Z" & i11
        strValidation11 = "AB:AB"

        ' As in the other layouts, only rows whose marker is not "Add" are marked.
        If SheetSalary.Cells.Item(sNumber1, 27).DisplayText <> "Add" Then
            workbook.BeginUpdate()
            If SheetSalary.IsProtected = True Then
                SheetSalary.Unprotect("456webtel123")
                SheetSalary.Cells.Item(sNumber1, 27).SetValue("Delete")
                SheetSalary.Range(strItemRowRange11).Protection.Locked = True
                ' Keeps the AB marker column unlocked while the row's A:Z cells are locked.
                SheetSalary.Range(strValidation11).Protection.Locked = False
                SheetSalary.Range(strItemRowRange11).FillColor = System.Drawing.Color.Yellow
                SheetSalary.Protect("456webtel123", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
            Else
                SheetSalary.Cells.Item(sNumber1, 27).SetValue("Delete")
                SheetSalary.Range(strItemRowRange11).Protection.Locked = True
                SheetSalary.Range(strValidation11).Protection.Locked = False
                SheetSalary.Range(strItemRowRange11).FillColor = System.Drawing.Color.Yellow
                SheetSalary.Protect("456webtel123", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
            End If
            workbook.EndUpdate()
        Else
            ' Rows marked "Add" are not marked "Delete" in any layout.
            MessageBox.Show("You can't delete added New Salary Details")
        End If
    End Sub

    Private Sub AddSheets()

    End Sub

    ''' <summary>
    ''' Acts only on rows marked "Add". It copies the row's formulas onto the same row, writes the
    ''' marker again, unlocks the row and the helper columns, and fills the row light green. Any
    ''' other row is refused with a message.
    ''' </summary>
    Private Sub ModifyAddedrecord_Click(sender As Object, e As EventArgs) Handles ModifyAddedrecord.Click
        Dim FY As String
        FY = sheetDeductor.Cells.Item(30, 1).DisplayText.ToString.Substring(0, 4)
        workbook = SpreadsheetControl1.Document
        If Val(FY) >= 2018 Then
            SheetSalary = workbook.Worksheets.Item("SalaryDetailsNew")
            Dim sNumber As Integer
            Dim strItemRowRange1, i1 As String
            Dim strItemRangeCellFont1 As String
            Dim strValidation1 As String

            Dim strItemRowRangeSource As String

            Dim strItemRowRangeTarget As String

            ' The row again comes from the control's active cell, applied to SheetSalary.
            sNumber = SpreadsheetControl1.ActiveCell.RowIndex
            i1 = sNumber + 1
            strItemRowRange1 = "A" & i1 & ":CN" & i1
            strItemRangeCellFont1 = "CO:CQ"


            ' Source and target are built from the same string, so CopyFrom copies the row's
            ' formulas onto the very cells they came from.
            strItemRowRangeSource = "A" & i1 & ":CN" & i1

            ' In this layout the marker is read and written back at column index 94 (CQ), where
            ' AddMenuItem1_Click writes it.
            If SheetSalary.Cells.Item(sNumber, 94).DisplayText = "Add" Then
                ' These reassign the same values already set above.
                strItemRowRange1 = "A" & i1 & ":CN" & i1
                strItemRangeCellFont1 = "CO:CQ"

                workbook.BeginUpdate()
                If SheetSalary.IsProtected = True Then
                    SheetSalary.Unprotect("456webtel123")

                    ' Only formulas are pasted (PasteSpecial.Formulas), and the target is the same
                    ' A:CN range the unlock and fill below act on.
                    SheetSalary.Range(strItemRowRange1).CopyFrom(SheetSalary.Range(strItemRowRangeSource), PasteSpecial.Formulas)

                    ' Writing "Add" again keeps the row eligible for later modify calls and still
                    ' refused by delete.
                    SheetSalary.Cells.Item(sNumber, 94).SetValue("Add")
                    SheetSalary.Range(strItemRowRange1).Protection.Locked = False
                    SheetSalary.Range(strItemRangeCellFont1).Protection.Locked = False
                    SheetSalary.Range(strItemRowRange1).FillColor = System.Drawing.Color.LightGreen
                    SheetSalary.Protect("456webtel123", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                Else
                    SheetSalary.Range(strItemRowRange1).CopyFrom(SheetSalary.Range(strItemRowRangeSource), PasteSpecial.Formulas)

                    SheetSalary.Cells.Item(sNumber, 94).SetValue("Add")
                    SheetSalary.Range(strItemRowRange1).Protection.Locked = False
                    SheetSalary.Range(strItemRangeCellFont1).Protection.Locked = False
                    SheetSalary.Range(strItemRowRange1).FillColor = System.Drawing.Color.LightGreen
                    SheetSalary.Protect("456webtel123", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                End If
                workbook.EndUpdate()
            Else
                ' Rows not marked "Add", including rows marked "Delete", cannot be modified.
                MessageBox.Show("You can't modify existing New Salary Details")
            End If

            Exit Sub
        ElseIf Val(FY) < 2018 And Val(FY) >= 2013 Then
            ' Years 2013-2017: data A:BG, marker at index 59 (BH), and only BH unlocked.
            SheetSalary = workbook.Worksheets.Item("Salary Details New")
            Dim sNumber As Integer
            Dim strItemRowRange1, i1 As String
            Dim strItemRangeCellFont1 As String
            Dim strValidation1 As String

            Dim strItemRowRangeSource As String

            Dim strItemRowRangeTarget As String

            sNumber = SpreadsheetControl1.ActiveCell.RowIndex
            i1 = sNumber + 1
            strItemRowRange1 = "A" & i1 & ":BG" & i1
            strItemRangeCellFont1 = "BH:BH"


            strItemRowRangeSource = "A" & i1 & ":BG" & i1


            ' Same gate as the newer layout, checking the BH marker.
            If SheetSalary.Cells.Item(sNumber, 59).DisplayText = "Add" Then
                strItemRowRange1 = "A" & i1 & ":BG" & i1
                strItemRangeCellFont1 = "BH:BH"

                workbook.BeginUpdate()
                If SheetSalary.IsProtected = True Then
                    SheetSalary.Unprotect("456webtel123")

                    SheetSalary.Range(strItemRowRange1).CopyFrom(SheetSalary.Range(strItemRowRangeSource), PasteSpecial.Formulas)

                    SheetSalary.Cells.Item(sNumber, 59).SetValue("Add")
                    SheetSalary.Range(strItemRowRange1).Protection.Locked = False
                    SheetSalary.Range(strItemRangeCellFont1).Protection.Locked = False
                    SheetSalary.Range(strItemRowRange1).FillColor = System.Drawing.Color.LightGreen
                    SheetSalary.Protect("456webtel123", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                Else

                    SheetSalary.Range(strItemRowRange1).CopyFrom(SheetSalary.Range(strItemRowRangeSource), PasteSpecial.Formulas)

                    SheetSalary.Cells.Item(sNumber, 59).SetValue("Add")
                    SheetSalary.Range(strItemRowRange1).Protection.Locked = False
                    SheetSalary.Range(strItemRangeCellFont1).Protection.Locked = False
                    SheetSalary.Range(strItemRowRange1).FillColor = System.Drawing.Color.LightGreen
                    SheetSalary.Protect("456webtel123", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                End If
                workbook.EndUpdate()
            Else
                MessageBox.Show("You can't modify existing New Salary Details")
            End If

            Exit Sub
        End If

        ' Years below 2013, or an FY that Val reads as 0: data A:Z, marker at index 27 (AB).
        SheetSalary = workbook.Worksheets.Item("Salary Detail")

        Dim sNumber11 As Integer
        Dim strItemRowRange11, i11 As String
        Dim strItemRangeCellFont11 As String
        Dim strValidation11 As String

        Dim strItemRowRangeSource1 As String

        Dim strItemRowRangeTarget1 As String

        sNumber11 = SpreadsheetControl1.ActiveCell.RowIndex
        i11 = sNumber11 + 1
        strItemRowRange11 = "A" & i11 & ":Z" & i11
        strItemRangeCellFont11 = "AB:AB"


        strItemRowRangeSource1 = "A" & i11 & ":Z" & i11

        ' Only rows whose AB marker reads "Add" get their formulas recopied and editable state
        ' restored.
        If SheetSalary.Cells.Item(sNumber11, 27).DisplayText = "Add" Then
            strItemRowRange11 = "A" & i11 & ":Z" & i11
            strItemRangeCellFont11 = "AB:AB"

            workbook.BeginUpdate()
            If SheetSalary.IsProtected = True Then
                SheetSalary.Unprotect("456webtel123")

                ' Copies the row's A:Z formulas onto the same cells, since source and target
                ' strings match.
                SheetSalary.Range(strItemRowRange11).CopyFrom(SheetSalary.Range(strItemRowRangeSource1), PasteSpecial.Formulas)

                SheetSalary.Cells.Item(sNumber11, 27).SetValue("Add")
                SheetSalary.Range(strItemRowRange11).Protection.Locked = False
                SheetSalary.Range(strItemRangeCellFont11).Protection.Locked = False
                SheetSalary.Range(strItemRowRange11).FillColor = System.Drawing.Color.LightGreen
                SheetSalary.Protect("456webtel123", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
            Else

                SheetSalary.Range(strItemRowRange11).CopyFrom(SheetSalary.Range(strItemRowRangeSource1), PasteSpecial.Formulas)

                SheetSalary.Cells.Item(sNumber11, 27).SetValue("Add")
                SheetSalary.Range(strItemRowRange11).Protection.Locked = False
                SheetSalary.Range(strItemRangeCellFont11).Protection.Locked = False
                SheetSalary.Range(strItemRowRange11).FillColor = System.Drawing.Color.LightGreen
                SheetSalary.Protect("456webtel123", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
            End If
            workbook.EndUpdate()
        Else
            ' Any row not marked "Add" is left unchanged, and the sheet's protection state is not
            ' touched.
            MessageBox.Show("You can't modify existing New Salary Details")
        End If
    End Sub


End Class
