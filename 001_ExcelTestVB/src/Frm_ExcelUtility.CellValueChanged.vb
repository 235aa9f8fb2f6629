Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraEditors
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reacts to an edited cell by changing which cells of the active worksheet can be edited. It
    ''' branches first on FormName and then on the active sheet's name. Each branch unlocks and
    ''' colours either fixed header cells or a span of the edited row, with the row spans built as
    ''' A1-style text from the zero-based e.Cell.RowIndex plus one. Most branches follow the same
    ''' order: BeginUpdate, unprotect with the sheet password if needed, set Protection.Locked and
    ''' FillColor, protect again with default permissions, then EndUpdate. The workbook,
    ''' sheetDeductor, sheetChallan, sheet and SheetSalary fields are shared with the rest of the
    ''' form and are rebound to SpreadsheetControl1.Document on each call. Yellow marks cells opened
    ''' for a modify, light green marks cells opened for an add, and white or gray marks cells that
    ''' are locked.
    ''' </summary>
    Private Sub SpreadsheetControl1_CellValueChanged(sender As Object, e As DevExpress.XtraSpreadsheet.SpreadsheetCellEventArgs) Handles SpreadsheetControl1.CellValueChanged
        Try
            ' Writes the opening log entry. The matching end entry at the bottom of the Try is
            ' written only when no exception escapes the branches.
            CreateLog("Step -1 -Start", "SpreadsheetControl1_CellValueChanged", "Revise26QNew")
            ' FormName picks one of four return layouts: 24Q, 26Q, 27Q or 27EQ. Any other value
            ' skips every branch and goes straight to the closing log entry.
            If FormName = "24Q" Then
                ' The active-sheet test reads the workbook field before it is rebound on the next
                ' line, so the field must already hold a document when the event fires. If it is
                ' Nothing, the resulting exception goes to the Catch block and is shown as a
                ' message.
                If workbook.Worksheets.ActiveWorksheet.Name = "Deductor Details" Then
                    ' Rebinds the shared field to the control's current document before the sheet
                    ' is looked up by name. Every later branch relies on sheetDeductor belonging
                    ' to that document.
                    workbook = SpreadsheetControl1.Document
                    sheetDeductor = workbook.Worksheets("Deductor Details")
                    ' Cells is zero-based, so (1, 2) is C2. Only the exact display text "Modify
                    ' without TAN" opens most of the header. Any other text, including a blank
                    ' cell, takes the narrow reset branch below.
                    If sheetDeductor.Cells(1, 2).DisplayText = "Modify without TAN" Then
                        ' BeginUpdate batches the many lock and colour writes that follow, so the
                        ' control applies them together at EndUpdate.
                        workbook.BeginUpdate()
                        ' Unprotecting only when the sheet is protected lets the same steps run
                        ' whether or not the sheet was already open.
                        If sheetDeductor.IsProtected Then
                            sheetDeductor.Unprotect("456webtel123")
                        End If
                        ' The writes in this branch overlap, and later ones win. Net result:
                        ' B2:B28, B33:B38, B40:B44, B47:B52 and C15 end up unlocked and yellow,
                        ' while B1, B29:B32, B39 and B45 end up locked and gray.
                        sheetDeductor.Range.Item("B1:B1").Protection.Locked = True
                        sheetDeductor.Range.Item("B1:B1").FillColor = Color.Gray
                        ' B16 is set gray here, but the B2:B44 write four lines below covers it.
                        ' Its final state is therefore unlocked and yellow, not gray.
                        sheetDeductor.Range.Item("B16:B16").Protection.Locked = False 'allow editing of cells
                        sheetDeductor.Range.Item("B16:B16").FillColor = Color.Gray
                        sheetDeductor.Range.Item("C15:C15").Protection.Locked = False
                        sheetDeductor.Range.Item("C15:C15").FillColor = Color.Yellow
                        ' Unlocks the whole B2:B44 block at once. The later lock steps on B39 and
                        ' B29:B32 carve those cells back out, so moving this line below them would
                        ' leave those cells editable.
                        sheetDeductor.Range.Item("B2:B44").Protection.Locked = False
                        sheetDeductor.Range.Item("B2:B44").FillColor = Color.Yellow
                        ' B39 sits inside B2:B44, so this lock has to come after the block unlock
                        ' to take effect.
                        sheetDeductor.Range.Item("B39:B39").Protection.Locked = True
                        sheetDeductor.Range.Item("B39:B39").FillColor = Color.Gray
                        sheetDeductor.Range.Item("B47:B52").Protection.Locked = False
                        sheetDeductor.Range.Item("B47:B52").FillColor = Color.Yellow
                        ' B29:B32 is closed again after the block unlock. These four rows end up
                        ' locked gray inside an otherwise open column.
                        sheetDeductor.Range.Item("B29:B32").Protection.Locked = True
                        sheetDeductor.Range.Item("B29:B32").FillColor = Color.Gray
                        ' B45 lies outside B2:B44 and is locked on its own, so the open column
                        ' stops at B44 and resumes at B47.
                        sheetDeductor.Range.Item("B45:B45").Protection.Locked = True
                        sheetDeductor.Range.Item("B45:B45").FillColor = Color.Gray
                        sheetDeductor.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        workbook.EndUpdate()
                    Else
                        ' Any other text in C2 resets the header. Of the cells touched here, only
                        ' C15, B16 and B47:B52 end up unlocked and yellow; the rest end up locked
                        ' and white.
                        workbook.BeginUpdate()
                        ' Unprotect is called here without an IsProtected check, so the lock flags
                        ' that follow are written on an unprotected sheet.
                        sheetDeductor.Unprotect("456webtel123")
                        sheetDeductor.Range.Item("B1:B1").Protection.Locked = True
                        sheetDeductor.Range.Item("B1:B1").FillColor = Color.White
                        sheetDeductor.Range.Item("B16:B16").Protection.Locked = True
                        sheetDeductor.Range.Item("B16:B16").FillColor = Color.White
                        ' C15 is opened in both header branches, so it stays editable whatever C2
                        ' holds.
                        sheetDeductor.Range.Item("C15:C15").Protection.Locked = False

                        sheetDeductor.Range.Item("C15:C15").FillColor = Color.Yellow

                        ' Locking B2:B44 white also closes B16, which was set two steps earlier.
                        ' B16 is reopened on the next pair of lines, so that reopen must stay
                        ' below this line.
                        sheetDeductor.Range.Item("B2:B44").Protection.Locked = True
                        sheetDeductor.Range.Item("B2:B44").FillColor = Color.White
                        ' This is what finally decides B16: unlocked and yellow, overriding both
                        ' the earlier lock and the block lock.
                        sheetDeductor.Range.Item("B16:B16").Protection.Locked = False
                        sheetDeductor.Range.Item("B16:B16").FillColor = Color.Yellow
                        ' B39 is already covered by the block lock above. Repeating the lock here
                        ' keeps its state the same as in the other branch, where it is explicitly
                        ' closed.
                        sheetDeductor.Range.Item("B39:B39").Protection.Locked = True
                        sheetDeductor.Range.Item("B39:B39").FillColor = Color.White
                        ' B47:B52 is locked white here and reopened a few lines below, so the
                        ' final state of these six cells is unlocked and yellow.
                        sheetDeductor.Range.Item("B47:B52").Protection.Locked = True
                        sheetDeductor.Range.Item("B47:B52").FillColor = Color.White
                        ' B29:B32 and B45 were already locked and white by the block lock or are
                        ' outside it. Locking them here keeps them closed after the other branch
                        ' had shown them gray.
                        sheetDeductor.Range.Item("B29:B32").Protection.Locked = True
                        sheetDeductor.Range.Item("B29:B32").FillColor = Color.White
                        sheetDeductor.Range.Item("B45:B45").Protection.Locked = True
                        sheetDeductor.Range.Item("B45:B45").FillColor = Color.White

                        ' This later unlock decides B47:B52 and overrides the lock applied above.
                        ' Removing it would leave the block closed in this branch.
                        sheetDeductor.Range.Item("B47:B52").Protection.Locked = False
                        sheetDeductor.Range.Item("B47:B52").FillColor = Color.Yellow

                        ' B54:B57 is forced locked and white only in this branch. The "Modify
                        ' without TAN" branch never touches those cells.
                        sheetDeductor.Range.Item("B54:B57").Protection.Locked = True
                        sheetDeductor.Range.Item("B54:B57").FillColor = Color.White
                        sheetDeductor.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        ' Ends the batched update so the control applies the whole reset at once.
                        workbook.EndUpdate()
                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then
                    ' sect holds the action text and Resen a one-letter status, both read from the
                    ' edited row. Together they choose which span of the row opens.
                    Dim sect, Resen As String
                    ' Rebinds the shared workbook field before the challan sheet is looked up, as
                    ' in the header branch.
                    workbook = SpreadsheetControl1.Document
                    sheetChallan = workbook.Worksheets("Challan Details")

                    ' Column index 29 is AD and 47 is AV, both zero-based. For 24Q the action is
                    ' read from the row's own AD cell rather than from e.Value, so it is evaluated
                    ' whatever column was edited in that row.
                    sect = sheetChallan.Cells(e.RowIndex, 29).DisplayText
                    Resen = sheetChallan.Cells(e.RowIndex, 47).DisplayText
                    ' RowIndex is zero-based while A1 references are one-based, so the index is
                    ' raised by one and turned into text. An edit on RowIndex 9 gives "10".
                    Dim row As String = (e.Cell.RowIndex + 1)

                    ' The default span is the whole A:V part of the row. For row "10" this is
                    ' "A10:V10", and the Add branch uses it unchanged.
                    Dim RangeLock As String = "A" & row & ":V" & row
                    ' A Modify on a row whose AV status is U opens the full row span. Any other
                    ' status falls through to the narrower M case or to nothing.
                    If (sect = "Modify" And Resen = "U") Then
                        workbook.BeginUpdate()
                        ' The two arms differ only in whether Unprotect is called first. Both end
                        ' by protecting again with default permissions, because the Locked flag
                        ' only restricts editing while the sheet is protected.
                        If sheetChallan.IsProtected Then
                            sheetChallan.Unprotect("456webtel123")
                            sheetChallan.Range(RangeLock).Protection.Locked = False
                            sheetChallan.Range(RangeLock).FillColor = Color.Yellow
                            ' Protecting again straight after the unlock means only the newly
                            ' opened cells and those already unlocked stay editable.
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            sheetChallan.Range(RangeLock).Protection.Locked = False
                            sheetChallan.Range(RangeLock).FillColor = Color.Yellow
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    ElseIf sect = "Modify" And Resen = "M" Then
                        row = (e.Cell.RowIndex + 1)
                        ' Val reads the leading number of AccYear. "2026-27" gives 2026 and opens
                        ' U:V; "2025-26" gives 2025 and an empty or non-numeric value gives 0, and
                        ' both of those open U alone.
                        If Val(AccYear) >= 2026 Then
                            ' For RowIndex 9 and a year of 2026 or more, this is "U10:V10".
                            RangeLock = "U" & row & ":V" & row
                        Else
                            ' A single-column range written as a pair, for example "U10:U10", so
                            ' Range receives the same A1 form in both cases.
                            RangeLock = "U" & row & ":U" & row
                        End If
                        ' The narrow span is unlocked and coloured under the same protect-again
                        ' pattern as the full span.
                        workbook.BeginUpdate()
                        If sheetChallan.IsProtected Then
                            sheetChallan.Unprotect("456webtel123")
                            sheetChallan.Range(RangeLock).Protection.Locked = False
                            sheetChallan.Range(RangeLock).FillColor = Color.Yellow
                            ' Protection is restored before the notice is shown, so while the
                            ' message is open only the narrow span is editable.
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            sheetChallan.Range(RangeLock).Protection.Locked = False
                            sheetChallan.Range(RangeLock).FillColor = Color.Yellow
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If

                        ' EndUpdate runs before the message box, so the user sees the yellow cells
                        ' while reading the notice.
                        workbook.EndUpdate()
                        ' Sets intmsg to 1 just before the notice. Within this handler, only this
                        ' 24Q challan branch assigns it.
                        intmsg = 1
                        ' DefaultDesktopOnly shows the notice on the active desktop rather than as
                        ' a child of this form. The handler waits here until the user clicks OK.
                        MessageBox.Show("For Matched/Provisionally Booked Challan modify is allowed only for Section code,Interest and others (Interest and others Amount auto fill columns).", "Web-e-Tds", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2, MessageBoxOptions.DefaultDesktopOnly)
                    ElseIf sect = "Add" Then
                        workbook.BeginUpdate()
                        If sheetChallan.IsProtected Then
                            sheetChallan.Unprotect("456webtel123")
                            sheetChallan.Range(RangeLock).Protection.Locked = False
                            ' Light green marks a row opened for an add, setting it apart from the
                            ' yellow used for a modify on the same sheet.
                            sheetChallan.Range(RangeLock).FillColor = Color.LightGreen
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            sheetChallan.Range(RangeLock).Protection.Locked = False
                            sheetChallan.Range(RangeLock).FillColor = Color.LightGreen
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Then
                    ' For 24Q deductee rows, the sheet is looked up in the freshly rebound
                    ' document before any action is checked.
                    workbook = SpreadsheetControl1.Document
                    sheet = workbook.Worksheets("Deductee Details")
                    ' Forces the sheet into a protected state before the action is read, so the
                    ' unlock-then-protect steps below start from a known state.
                    If sheet.IsProtected = False Then
                        sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                    End If
                    Dim modechk As String
                    modechk = sheet.Cells(3, 22).DisplayText
                    ' The action is the text just typed into the changed cell, compared
                    ' case-sensitively. "modify" in lower case falls through with no change.
                    If e.Value.ToString = "Modify" Then
                        ' For RowIndex 4 the one-based row is "5", giving spans "A5:K5", "M5:P5"
                        ' and "V5:V5".
                        Dim rowmodify As String = (e.Cell.RowIndex + 1)
                        ' Columns L and Q:U are not in any span, so they keep their earlier lock
                        ' state and colour.
                        Dim RangeLock As String = "A" & rowmodify & ":K" & rowmodify
                        Dim RangeLock1 As String = "M" & rowmodify & ":P" & rowmodify
                        ' Column V of the row is opened for every action on this sheet: Modify,
                        ' Pan Modify and Add.
                        Dim RangeLock2 As String = "V" & rowmodify & ":V" & rowmodify
                        ' Starts the batch before protection is lifted, so the unlock and colour
                        ' writes reach the control together.
                        workbook.BeginUpdate()
                        If sheet.IsProtected Then
                            sheet.Unprotect("456webtel123")
                            ' V is unlocked without a fill change, so it becomes editable but
                            ' keeps its existing look.
                            sheet.Range(RangeLock2).Protection.Locked = False
                            sheet.Range(RangeLock).Protection.Locked = False
                            sheet.Range(RangeLock).FillColor = Color.Yellow
                            ' The second modify span M:P is opened after A:K. The order between
                            ' the two does not matter, since they do not overlap.
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.Yellow
                            ' Protecting again makes L and Q:U read-only for this row, while the
                            ' three opened spans stay editable.
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            sheet.Range(RangeLock2).Protection.Locked = False
                            sheet.Range(RangeLock).Protection.Locked = False
                            sheet.Range(RangeLock).FillColor = Color.Yellow
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    ElseIf e.Value.ToString = "Pan Modify" Then
                        Dim rowmodify As String = (e.Cell.RowIndex + 1)
                        ' Only D is coloured yellow; V is unlocked without a colour change, as in
                        ' the Modify branch.
                        Dim rf As String = "D" & rowmodify & ":D" & rowmodify

                        Dim RangeLock2 As String = "V" & rowmodify & ":V" & rowmodify
                        workbook.BeginUpdate()
                        If sheet.IsProtected Then

                            sheet.Unprotect("456webtel123")
                            sheet.Range(RangeLock2).Protection.Locked = False
                            ' The rest of A:P is not relocked here, so cells opened by an earlier
                            ' Modify on this row stay open.
                            sheet.Range(rf).Protection.Locked = False
                            sheet.Range(rf).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else

                            sheet.Range(RangeLock2).Protection.Locked = False
                            sheet.Range(rf).Protection.Locked = False
                            sheet.Range(rf).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    ElseIf e.Value.ToString = "Add" Then
                        Dim rowno As String = (e.Cell.RowIndex + 1)
                        ' With RowIndex 2 this is "A3:P3". It is coloured light green, while
                        ' "V3:V3" is only unlocked.
                        Dim RangeLock As String = "A" & rowno & ":P" & rowno
                        Dim RangeLock2 As String = "V" & rowno & ":V" & rowno
                        workbook.BeginUpdate()
                        If sheet.IsProtected Then
                            sheet.Unprotect("456webtel123")
                            sheet.Range(RangeLock2).Protection.Locked = False
                            sheet.Range(RangeLock).Protection.Locked = False
                            ' The green fill covers A:P only, so the unlocked V cell looks
                            ' unchanged.
                            sheet.Range(RangeLock).FillColor = Color.LightGreen
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            sheet.Range(RangeLock2).Protection.Locked = False
                            sheet.Range(RangeLock).Protection.Locked = False
                            sheet.Range(RangeLock).FillColor = Color.LightGreen
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "SalaryDetailsNew" Then

                    ' The sheet named SalaryDetailsNew, written without spaces, is handled apart
                    ' from "Salary Details New" below and uses a wider column span.
                    workbook = SpreadsheetControl1.Document
                    ' These CreateLog calls mark progress. Each passes a step label, this
                    ' handler's name and a tag.
                    CreateLog("Step -1", "SpreadsheetControl1_CellValueChanged", "SalaryDetailsNew")
                    SheetSalary = workbook.Worksheets("SalaryDetailsNew")

                    ' Delete locks the row's A:CP cells and tints them yellow, so the row is
                    ' marked but its data can no longer be changed.
                    If e.Value.ToString = "Delete" Then
                        Dim rowmodify As String = (e.Cell.RowIndex + 1)
                        ' With RowIndex 7 this is "A8:CP8", limited to the edited row.
                        Dim RangeLock As String = "A" & rowmodify & ":CP" & rowmodify
                        ' "CQ:CR" names two whole columns, so CQ and CR are unlocked on every row,
                        ' not just the deleted one.
                        Dim RangeLock2 As String = "CQ:CR"
                        CreateLog("Step -2", "SpreadsheetControl1_CellValueChanged", "SalaryDetailsNew")

                        workbook.BeginUpdate()
                        If SheetSalary.IsProtected Then
                            SheetSalary.Unprotect("456webtel123")
                            ' Locking comes before the unlock of CQ:CR. The two ranges do not
                            ' overlap, so the order has no effect on the result.
                            SheetSalary.Range(RangeLock).Protection.Locked = True
                            SheetSalary.Range(RangeLock2).Protection.Locked = False
                            ' Yellow here marks a row that has just been locked, not one opened
                            ' for editing as on the deductee sheets.
                            SheetSalary.Range(RangeLock).FillColor = Color.Yellow
                            ' Protecting again makes the lock on A:CP binding. CQ:CR stay
                            ' editable, so whatever the edited cell was can still be changed back.
                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            SheetSalary.Range(RangeLock).Protection.Locked = True
                            SheetSalary.Range(RangeLock2).Protection.Locked = False
                            SheetSalary.Range(RangeLock).FillColor = Color.Yellow
                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    ElseIf e.Value.ToString = "Add" Then
                        Dim rowno As String = (e.Cell.RowIndex + 1)
                        ' With RowIndex 7 this is "A8:CP8", the same span that Delete locks, so
                        ' Add and Delete are mirror images on this sheet.
                        Dim RangeLock As String = "A" & rowno & ":CP" & rowno
                        Dim RangeLock2 As String = "CQ:CR"
                        CreateLog("Step -1", "SpreadsheetControl1_CellValueChanged", "SalaryDetailsNew - Add")

                        workbook.BeginUpdate()
                        If SheetSalary.IsProtected Then
                            ' Protection is lifted only for the time the flags are written, then
                            ' restored on the lines below.
                            SheetSalary.Unprotect("456webtel123")

                            SheetSalary.Range(RangeLock).Protection.Locked = False
                            SheetSalary.Range(RangeLock2).Protection.Locked = False
                            ' Only the row span is coloured. The whole columns CQ:CR are unlocked
                            ' without a colour change.
                            SheetSalary.Range(RangeLock).FillColor = Color.LightGreen
                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else

                            SheetSalary.Range(RangeLock).Protection.Locked = False
                            SheetSalary.Range(RangeLock2).Protection.Locked = False
                            SheetSalary.Range(RangeLock).FillColor = Color.LightGreen
                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()

                        ' The closing progress entry is written only for Add. Delete logs just its
                        ' earlier step label.
                        CreateLog("Step -2.3", "SpreadsheetControl1_CellValueChanged", "SalaryDetailsNew - Add")

                    End If

                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Salary Details New" Then
                    ' The "Salary Details New" layout uses the narrower A:BG row span and keeps
                    ' the three columns BH:BJ open on every row.
                    workbook = SpreadsheetControl1.Document
                    SheetSalary = workbook.Worksheets("Salary Details New")

                    ' As in the other salary layout, Delete locks the row and marks it yellow
                    ' while leaving the trailing columns editable for all rows.
                    If e.Value.ToString = "Delete" Then
                        Dim rowmodify As String = (e.Cell.RowIndex + 1)
                        ' With RowIndex 11 this is "A12:BG12".
                        Dim RangeLock As String = "A" & rowmodify & ":BG" & rowmodify
                        ' "BH:BJ" is a whole-column range, so it does not depend on the edited
                        ' row.
                        Dim RangeLock2 As String = "BH:BJ"

                        workbook.BeginUpdate()
                        If SheetSalary.IsProtected Then
                            SheetSalary.Unprotect("456webtel123")
                            ' The lock on A:BG only restricts editing once Protect runs a few
                            ' lines below.
                            SheetSalary.Range(RangeLock).Protection.Locked = True
                            SheetSalary.Range(RangeLock2).Protection.Locked = False
                            SheetSalary.Range(RangeLock).FillColor = Color.Yellow
                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            SheetSalary.Range(RangeLock).Protection.Locked = True
                            SheetSalary.Range(RangeLock2).Protection.Locked = False
                            SheetSalary.Range(RangeLock).FillColor = Color.Yellow
                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    ElseIf e.Value.ToString = "Add" Then
                        ' Add uses the same spans as Delete: for RowIndex 11 these are "A12:BG12"
                        ' and the fixed "BH:BJ".
                        Dim rowno As String = (e.Cell.RowIndex + 1)
                        Dim RangeLock As String = "A" & rowno & ":BG" & rowno
                        Dim RangeLock2 As String = "BH:BJ"
                        workbook.BeginUpdate()
                        If SheetSalary.IsProtected Then
                            SheetSalary.Unprotect("456webtel123")

                            ' Opening the row and the trailing columns together lets the user fill
                            ' in a new row, including its BH:BJ cells.
                            SheetSalary.Range(RangeLock).Protection.Locked = False
                            SheetSalary.Range(RangeLock2).Protection.Locked = False
                            ' Light green marks the added row, unlike the yellow that marks a
                            ' deleted row on this sheet.
                            SheetSalary.Range(RangeLock).FillColor = Color.LightGreen
                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else

                            SheetSalary.Range(RangeLock).Protection.Locked = False
                            SheetSalary.Range(RangeLock2).Protection.Locked = False
                            SheetSalary.Range(RangeLock).FillColor = Color.LightGreen
                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Salary Detail" Then

                    'Add salary Details 22-01-2018
                    workbook = SpreadsheetControl1.Document
                    ' The "Salary Detail" layout uses A:Z for the row and keeps only column AB
                    ' open. Column AA is not touched by either action.
                    SheetSalary = workbook.Worksheets("Salary Detail")

                    ' Delete freezes A:Z of the row and tints it yellow. The whole of column AB
                    ' stays editable.
                    If e.Value.ToString = "Delete" Then
                        Dim rowmodify As String = (e.Cell.RowIndex + 1)
                        ' With RowIndex 0 this is "A1:Z1". In general the row number is always one
                        ' more than the zero-based index.
                        Dim RangeLock As String = "A" & rowmodify & ":Z" & rowmodify
                        Dim RangeLock2 As String = "AB:AB"

                        workbook.BeginUpdate()
                        If SheetSalary.IsProtected Then
                            SheetSalary.Unprotect("456webtel123")
                            ' Locking A:Z before opening AB keeps the two writes independent,
                            ' since the ranges do not overlap.
                            SheetSalary.Range(RangeLock).Protection.Locked = True
                            SheetSalary.Range(RangeLock2).Protection.Locked = False
                            SheetSalary.Range(RangeLock).FillColor = Color.Yellow
                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            SheetSalary.Range(RangeLock).Protection.Locked = True
                            SheetSalary.Range(RangeLock2).Protection.Locked = False
                            SheetSalary.Range(RangeLock).FillColor = Color.Yellow
                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    ElseIf e.Value.ToString = "Add" Then
                        ' Add opens A:Z of the row and all of column AB, tinting the row light
                        ' green.
                        Dim rowno As String = (e.Cell.RowIndex + 1)
                        Dim RangeLock As String = "A" & rowno & ":Z" & rowno
                        Dim RangeLock2 As String = "AB:AB"
                        workbook.BeginUpdate()
                        If SheetSalary.IsProtected Then
                            SheetSalary.Unprotect("456webtel123")

                            ' The row span is opened first and coloured after. Both writes happen
                            ' while the sheet is unprotected and take effect when it is protected
                            ' again.
                            SheetSalary.Range(RangeLock).Protection.Locked = False
                            SheetSalary.Range(RangeLock2).Protection.Locked = False
                            SheetSalary.Range(RangeLock).FillColor = Color.LightGreen
                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else

                            SheetSalary.Range(RangeLock).Protection.Locked = False
                            SheetSalary.Range(RangeLock2).Protection.Locked = False
                            SheetSalary.Range(RangeLock).FillColor = Color.LightGreen
                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    End If
                End If
            ElseIf FormName = "26Q" Then
                ' For 26Q, the header sheet gets the same cell-by-cell rules as for 24Q. The reset
                ' branch ends by protecting the sheet with default permissions.
                If workbook.Worksheets.ActiveWorksheet.Name = "Deductor Details" Then
                    workbook = SpreadsheetControl1.Document
                    sheetDeductor = workbook.Worksheets("Deductor Details")
                    ' Same C2 test as for 24Q. The overlapping writes below give the same net
                    ' result: B2:B28, B33:B38, B40:B44, B47:B52 and C15 open and yellow.
                    If sheetDeductor.Cells(1, 2).DisplayText = "Modify without TAN" Then
                        workbook.BeginUpdate()
                        If sheetDeductor.IsProtected Then
                            sheetDeductor.Unprotect("456webtel123")
                        End If
                        ' B1 is locked gray first. Nothing later in the branch reopens it, so it
                        ' stays closed.
                        sheetDeductor.Range.Item("B1:B1").Protection.Locked = True
                        sheetDeductor.Range.Item("B1:B1").FillColor = Color.Gray
                        sheetDeductor.Range.Item("B16:B16").Protection.Locked = False 'allow editing of cells
                        sheetDeductor.Range.Item("B16:B16").FillColor = Color.Gray
                        sheetDeductor.Range.Item("C15:C15").Protection.Locked = False
                        sheetDeductor.Range.Item("C15:C15").FillColor = Color.Yellow
                        ' The block unlock must come before the B39, B29:B32 and B45 locks, or
                        ' those cells would stay open.
                        sheetDeductor.Range.Item("B2:B44").Protection.Locked = False
                        sheetDeductor.Range.Item("B2:B44").FillColor = Color.Yellow
                        sheetDeductor.Range.Item("B39:B39").Protection.Locked = True
                        sheetDeductor.Range.Item("B39:B39").FillColor = Color.Gray
                        sheetDeductor.Range.Item("B47:B52").Protection.Locked = False
                        sheetDeductor.Range.Item("B47:B52").FillColor = Color.Yellow
                        sheetDeductor.Range.Item("B29:B32").Protection.Locked = True
                        sheetDeductor.Range.Item("B29:B32").FillColor = Color.Gray
                        sheetDeductor.Range.Item("B45:B45").Protection.Locked = True
                        sheetDeductor.Range.Item("B45:B45").FillColor = Color.Gray
                        sheetDeductor.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        workbook.EndUpdate()
                    Else
                        ' The reset branch unlocks, rewrites the same flags as for 24Q, and then
                        ' protects again before EndUpdate.
                        workbook.BeginUpdate()
                        sheetDeductor.Unprotect("456webtel123")
                        sheetDeductor.Range.Item("B1:B1").Protection.Locked = True
                        sheetDeductor.Range.Item("B1:B1").FillColor = Color.White
                        sheetDeductor.Range.Item("B16:B16").Protection.Locked = True
                        sheetDeductor.Range.Item("B16:B16").FillColor = Color.White
                        sheetDeductor.Range.Item("C15:C15").Protection.Locked = False

                        sheetDeductor.Range.Item("C15:C15").FillColor = Color.Yellow

                        ' Locking B2:B44 also closes B16. B16 is reopened two lines below, and
                        ' that line must stay after this one.
                        sheetDeductor.Range.Item("B2:B44").Protection.Locked = True
                        sheetDeductor.Range.Item("B2:B44").FillColor = Color.White
                        sheetDeductor.Range.Item("B16:B16").Protection.Locked = False
                        sheetDeductor.Range.Item("B16:B16").FillColor = Color.Yellow
                        sheetDeductor.Range.Item("B39:B39").Protection.Locked = True
                        sheetDeductor.Range.Item("B39:B39").FillColor = Color.White
                        sheetDeductor.Range.Item("B47:B52").Protection.Locked = True
                        sheetDeductor.Range.Item("B47:B52").FillColor = Color.White
                        sheetDeductor.Range.Item("B29:B32").Protection.Locked = True
                        sheetDeductor.Range.Item("B29:B32").FillColor = Color.White
                        sheetDeductor.Range.Item("B45:B45").Protection.Locked = True
                        sheetDeductor.Range.Item("B45:B45").FillColor = Color.White

                        ' B47:B52 was locked four lines up. This unlock overrides that, leaving
                        ' the six cells open and yellow.
                        sheetDeductor.Range.Item("B47:B52").Protection.Locked = False
                        sheetDeductor.Range.Item("B47:B52").FillColor = Color.Yellow

                        sheetDeductor.Range.Item("B54:B57").Protection.Locked = True
                        sheetDeductor.Range.Item("B54:B57").FillColor = Color.White
                        ' Protecting after all flags are set makes the white cells read-only,
                        ' while C15, B16 and B47:B52 stay editable.
                        sheetDeductor.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        workbook.EndUpdate()
                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then
                    ' sect and Resen are declared together; only Resen decides the span in this
                    ' 26Q branch.
                    Dim sect, Resen As String
                    ' Rebinds the workbook field to the control's document before the challan
                    ' sheet is fetched by name.
                    workbook = SpreadsheetControl1.Document
                    sheetChallan = workbook.Worksheets("Challan Details")

                    sect = sheetChallan.Cells(3, 29).DisplayText
                    ' Resen is read from column AV of the edited row. The action itself is the
                    ' value just typed, taken from e.Value.
                    Resen = sheetChallan.Cells(e.RowIndex, 47).DisplayText
                    ' The one-based row number as text. For RowIndex 14 it is "15".
                    Dim row As String = (e.Cell.RowIndex + 1)

                    ' 26Q uses the wider A:Y span. For row "15" this is "A15:Y15", used by both
                    ' the U-status modify and the Add branch.
                    Dim RangeLock As String = "A" & row & ":Y" & row
                    ' A typed Modify on a row whose AV cell shows U opens the whole A:Y span in
                    ' yellow.
                    If e.Value.ToString = "Modify" And Resen = "U" Then
                        workbook.BeginUpdate()
                        If sheetChallan.IsProtected Then
                            sheetChallan.Unprotect("456webtel123")
                            ' The whole span is unlocked in one write, then protection is restored
                            ' so only the opened cells and those already unlocked stay editable.
                            sheetChallan.Range(RangeLock).Protection.Locked = False
                            sheetChallan.Range(RangeLock).FillColor = Color.Yellow
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            sheetChallan.Range(RangeLock).Protection.Locked = False
                            sheetChallan.Range(RangeLock).FillColor = Color.Yellow
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    ElseIf e.Value.ToString = "Modify" And Resen = "M" Then
                        row = (e.Cell.RowIndex + 1)
                        ' RangeLock2 is assigned only for years before 2026 and is read only under
                        ' the same test, so column B opens only in that case.
                        Dim RangeLock2 As String = ""
                        ' A Val(AccYear) of 2026 or more opens V:W. A lower value opens V alone
                        ' plus column B of the row: for row 15 and AccYear "2025-26" that is
                        ' "V15:V15" and "B15:B15".
                        If Val(AccYear) >= 2026 Then
                            RangeLock = "V" & row & ":W" & row
                        Else
                            RangeLock = "V" & row & ":V" & row
                            RangeLock2 = "B" & row & ":B" & row
                        End If

                        ' The batch starts only after both ranges are built, so the year test runs
                        ' once more inside each protection arm.
                        workbook.BeginUpdate()
                        If sheetChallan.IsProtected Then
                            sheetChallan.Unprotect("456webtel123")
                            ' The year test is repeated inside each arm because the B cell is
                            ' opened only when RangeLock2 was built.
                            If Val(AccYear) >= 2026 Then
                                sheetChallan.Range(RangeLock).Protection.Locked = False
                                sheetChallan.Range(RangeLock).FillColor = Color.Yellow
                            Else
                                sheetChallan.Range(RangeLock).Protection.Locked = False
                                sheetChallan.Range(RangeLock).FillColor = Color.Yellow
                                ' Column B is opened next to V for earlier years, which is why
                                ' RangeLock2 exists at all.
                                sheetChallan.Range(RangeLock2).Protection.Locked = False
                                sheetChallan.Range(RangeLock2).FillColor = Color.Yellow
                            End If

                            ' Protection is restored after either year path, so the rest of the
                            ' row stays read-only.
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            ' Same year split as the protected arm, but without Unprotect, since
                            ' the sheet was already open.
                            If Val(AccYear) >= 2026 Then
                                sheetChallan.Range(RangeLock).Protection.Locked = False
                                sheetChallan.Range(RangeLock).FillColor = Color.Yellow
                            Else
                                sheetChallan.Range(RangeLock).Protection.Locked = False
                                sheetChallan.Range(RangeLock).FillColor = Color.Yellow
                                sheetChallan.Range(RangeLock2).Protection.Locked = False
                                sheetChallan.Range(RangeLock2).FillColor = Color.Yellow
                            End If

                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        ' EndUpdate comes before the notice, as in 24Q, so the opened cells are
                        ' already shown when the message appears.
                        workbook.EndUpdate()
                        ' The same notice text as for 24Q, shown on the active desktop with
                        ' DefaultDesktopOnly. It blocks until the user clicks OK.
                        MessageBox.Show("For Matched/Provisionally Booked Challan modify is allowed only for Section code,Interest and others (Interest and others Amount auto fill columns).", "Web-e-Tds", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2, MessageBoxOptions.DefaultDesktopOnly)
                    ElseIf e.Value.ToString = "Add" Then
                        workbook.BeginUpdate()
                        If sheetChallan.IsProtected Then
                            sheetChallan.Unprotect("456webtel123")
                            ' The new row's whole A:Y span is unlocked in one write before
                            ' protection returns.
                            sheetChallan.Range(RangeLock).Protection.Locked = False
                            sheetChallan.Range(RangeLock).FillColor = Color.LightGreen
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            sheetChallan.Range(RangeLock).Protection.Locked = False
                            sheetChallan.Range(RangeLock).FillColor = Color.LightGreen
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Then
                    ' For 26Q deductee rows, the sheet is taken from the rebound document. Unlike
                    ' 24Q, its protection state is not forced first.
                    workbook = SpreadsheetControl1.Document
                    sheet = workbook.Worksheets("Deductee Details")
                    Dim modechk As String
                    modechk = sheet.Cells(3, 22).DisplayText
                    ' The action is compared case-sensitively, unlike the New Deductee Details
                    ' branch below.
                    If e.Value.ToString = "Modify" Then
                        Dim rowmodify As String = (e.Cell.RowIndex + 1)
                        ' With the sheet protected at entry, Modify opens A:R and T:U and leaves S
                        ' closed. For RowIndex 6 the spans are "A7:R7" and "T7:U7".
                        Dim RangeLock As String = "A" & rowmodify & ":R" & rowmodify
                        Dim RangeLock1 As String = "T" & rowmodify & ":U" & rowmodify
                        workbook.BeginUpdate()
                        If sheet.IsProtected Then
                            sheet.Unprotect("456webtel123")
                            ' The two spans are coloured yellow one after the other. Column S
                            ' between them keeps its lock and colour.
                            sheet.Range(RangeLock).Protection.Locked = False
                            sheet.Range(RangeLock).FillColor = Color.Yellow
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            ' When the sheet was not protected at entry, the wider A:U span is
                            ' opened instead, which includes S. The result therefore depends on
                            ' the protection state at the start.
                            RangeLock = "A" & rowmodify & ":U" & rowmodify
                            sheet.Range(RangeLock).Protection.Locked = False
                            sheet.Range(RangeLock).FillColor = Color.Yellow
                            ' Protecting here turns the sheet on, so the next edit on this sheet
                            ' takes the protected arm above.
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    ElseIf e.Value.ToString = "Pan Modify" Then
                        Dim rowmodify As String = (e.Cell.RowIndex + 1)
                        Dim RangeLock As String = "A" & rowmodify & ":U" & rowmodify
                        Dim RangeLock1 As String = "C" & rowmodify & ":C" & rowmodify
                        workbook.BeginUpdate()
                        If sheet.IsProtected Then
                            sheet.Unprotect("456webtel123")
                            ' With protection on at entry, the whole A:U row is first locked and
                            ' whitened. Only C is then reopened, so C is the single editable cell
                            ' of the row.
                            sheet.Range(RangeLock).Protection.Locked = True
                            sheet.Range(RangeLock).FillColor = Color.White
                            ' The reopen of C must follow the row-wide lock, or the lock would
                            ' close C again.
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.Yellow

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else

                            ' Without protection at entry, only C is unlocked. The rest of the row
                            ' keeps whatever lock state and colour it had.
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.Yellow

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    ElseIf e.Value.ToString = "Add" Then
                        Dim rowno As String = (e.Cell.RowIndex + 1)
                        Dim RangeLock As String = "A" & rowno & ":U" & rowno
                        workbook.BeginUpdate()
                        If sheet.IsProtected Then
                            sheet.Unprotect("456webtel123")
                            ' The new row is unlocked as one span, so every column from A to U can
                            ' be filled before protection returns.
                            sheet.Range(RangeLock).Protection.Locked = False
                            sheet.Range(RangeLock).FillColor = Color.LightGreen
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            sheet.Range(RangeLock).Protection.Locked = False
                            sheet.Range(RangeLock).FillColor = Color.LightGreen
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)

                        End If
                        workbook.EndUpdate()
                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "New Deductee Details" Then
                    ' The New Deductee Details layout has extra columns, so its spans reach past
                    ' column W.
                    workbook = SpreadsheetControl1.Document
                    sheet = workbook.Worksheets("New Deductee Details")
                    Dim str1 As String = sheet.Cells(3, 24).DisplayText
                    ' Both sides are upper-cased, so "modify", "Modify" and "MODIFY" all match
                    ' here, unlike the Deductee Details branch above.
                    If e.Value.ToString.ToUpper = ("Modify").ToUpper Then
                        Dim rowmodify As String = (e.Cell.RowIndex + 1)
                        ' With the sheet protected, three spans open: A:R, V:W and FB1 as AE:AH.
                        ' For RowIndex 9 these are "A10:R10", "V10:W10" and "AE10:AH10", leaving
                        ' S:U and X:AD closed.
                        Dim RangeLock As String = "A" & rowmodify & ":R" & rowmodify
                        Dim RangeLock1 As String = "V" & rowmodify & ":W" & rowmodify
                        Dim FB1 As String = "AE" & rowmodify & ":AH" & rowmodify
                        workbook.BeginUpdate()
                        If sheet.IsProtected Then
                            sheet.Unprotect("456webtel123")
                            sheet.Range(RangeLock).Protection.Locked = False
                            sheet.Range(RangeLock).FillColor = Color.Yellow
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.Yellow
                            ' FB1 is opened last. It does not overlap the other spans, so it ends
                            ' up open and yellow regardless of order.
                            sheet.Range(FB1).Protection.Locked = False
                            sheet.Range(FB1).FillColor = Color.Yellow

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            ' Unprotected at entry, the code opens A:W in one span instead and
                            ' does not touch AE:AH.
                            RangeLock = "A" & rowmodify & ":W" & rowmodify
                            sheet.Range(RangeLock).Protection.Locked = False
                            sheet.Range(RangeLock).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    ElseIf e.Value.ToString.ToUpper = ("Pan Modify").ToUpper Then
                        Dim rowmodify As String = (e.Cell.RowIndex + 1)
                        Dim RangeLock As String = "A" & rowmodify & ":W" & rowmodify
                        Dim RangeLock1 As String = "E" & rowmodify & ":E" & rowmodify
                        workbook.BeginUpdate()
                        If sheet.IsProtected Then
                            sheet.Unprotect("456webtel123")
                            ' The whole A:W row is locked white before E is reopened, so E is the
                            ' only editable cell left in that span.
                            sheet.Range(RangeLock).Protection.Locked = True
                            sheet.Range(RangeLock).FillColor = Color.White
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.Yellow

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else

                            ' Without protection at entry, only E is unlocked. The rest of the row
                            ' keeps its previous state.
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    ElseIf e.Value.ToString.ToUpper = ("Add").ToUpper Then
                        Dim ln0 As String = (e.Cell.RowIndex + 1)
                        ' For RowIndex 20, ln0 is "21", giving "A21:W21" and "AE21:AH21".
                        Dim RangeLock As String = "A" & ln0 & ":W" & ln0
                        Dim FB1 As String = "AE" & ln0 & ":AH" & ln0
                        workbook.BeginUpdate()
                        If sheet.IsProtected Then
                            sheet.Unprotect("456webtel123")
                            sheet.Range(RangeLock).Protection.Locked = False
                            sheet.Range(RangeLock).FillColor = Color.LightGreen
                            sheet.Range(FB1).Protection.Locked = False
                            sheet.Range(FB1).FillColor = Color.LightGreen
                            ' Protection returns after both spans are open, leaving X:AD of the
                            ' new row closed.
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            sheet.Range(RangeLock).Protection.Locked = False
                            sheet.Range(RangeLock).FillColor = Color.LightGreen
                            sheet.Range(FB1).Protection.Locked = False
                            sheet.Range(FB1).FillColor = Color.LightGreen
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    End If
                End If
            ElseIf FormName = "27Q" Then
                ' For 27Q, the deductor header repeats the 26Q rules unchanged, including the
                ' final Protect in the reset branch.
                If workbook.Worksheets.ActiveWorksheet.Name = "Deductor Details" Then
                    workbook = SpreadsheetControl1.Document
                    sheetDeductor = workbook.Worksheets("Deductor Details")
                    ' The C2 text again decides between the wide and narrow header. Only the exact
                    ' text "Modify without TAN" chooses the wide one.
                    If sheetDeductor.Cells(1, 2).DisplayText = "Modify without TAN" Then
                        workbook.BeginUpdate()
                        If sheetDeductor.IsProtected Then
                            sheetDeductor.Unprotect("456webtel123")
                        End If
                        sheetDeductor.Range.Item("B1:B1").Protection.Locked = True
                        sheetDeductor.Range.Item("B1:B1").FillColor = Color.Gray
                        sheetDeductor.Range.Item("B16:B16").Protection.Locked = False 'allow editing of cells
                        sheetDeductor.Range.Item("B16:B16").FillColor = Color.Gray
                        sheetDeductor.Range.Item("C15:C15").Protection.Locked = False
                        sheetDeductor.Range.Item("C15:C15").FillColor = Color.Yellow
                        ' As before, this block unlock must stay ahead of the B39, B29:B32 and B45
                        ' locks that carve cells back out.
                        sheetDeductor.Range.Item("B2:B44").Protection.Locked = False
                        sheetDeductor.Range.Item("B2:B44").FillColor = Color.Yellow
                        sheetDeductor.Range.Item("B39:B39").Protection.Locked = True
                        sheetDeductor.Range.Item("B39:B39").FillColor = Color.Gray
                        sheetDeductor.Range.Item("B47:B52").Protection.Locked = False
                        sheetDeductor.Range.Item("B47:B52").FillColor = Color.Yellow
                        sheetDeductor.Range.Item("B29:B32").Protection.Locked = True
                        sheetDeductor.Range.Item("B29:B32").FillColor = Color.Gray
                        sheetDeductor.Range.Item("B45:B45").Protection.Locked = True
                        sheetDeductor.Range.Item("B45:B45").FillColor = Color.Gray
                        sheetDeductor.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        workbook.EndUpdate()
                    Else
                        workbook.BeginUpdate()
                        ' The reset branch starts with an unconditional Unprotect and ends with
                        ' Protect, so the flags set in between take effect.
                        sheetDeductor.Unprotect("456webtel123")
                        sheetDeductor.Range.Item("B1:B1").Protection.Locked = True
                        sheetDeductor.Range.Item("B1:B1").FillColor = Color.White
                        sheetDeductor.Range.Item("B16:B16").Protection.Locked = True
                        sheetDeductor.Range.Item("B16:B16").FillColor = Color.White
                        sheetDeductor.Range.Item("C15:C15").Protection.Locked = False

                        sheetDeductor.Range.Item("C15:C15").FillColor = Color.Yellow

                        ' B16 is closed by this block lock and reopened two lines below. Keep that
                        ' order.
                        sheetDeductor.Range.Item("B2:B44").Protection.Locked = True
                        sheetDeductor.Range.Item("B2:B44").FillColor = Color.White
                        sheetDeductor.Range.Item("B16:B16").Protection.Locked = False
                        sheetDeductor.Range.Item("B16:B16").FillColor = Color.Yellow
                        sheetDeductor.Range.Item("B39:B39").Protection.Locked = True
                        sheetDeductor.Range.Item("B39:B39").FillColor = Color.White
                        sheetDeductor.Range.Item("B47:B52").Protection.Locked = True
                        sheetDeductor.Range.Item("B47:B52").FillColor = Color.White
                        sheetDeductor.Range.Item("B29:B32").Protection.Locked = True
                        sheetDeductor.Range.Item("B29:B32").FillColor = Color.White
                        sheetDeductor.Range.Item("B45:B45").Protection.Locked = True
                        sheetDeductor.Range.Item("B45:B45").FillColor = Color.White

                        ' Reopens B47:B52 after the lock above, so these six cells end up open and
                        ' yellow.
                        sheetDeductor.Range.Item("B47:B52").Protection.Locked = False
                        sheetDeductor.Range.Item("B47:B52").FillColor = Color.Yellow

                        sheetDeductor.Range.Item("B54:B57").Protection.Locked = True
                        sheetDeductor.Range.Item("B54:B57").FillColor = Color.White
                        ' Protecting before EndUpdate makes the reset header binding as soon as
                        ' the batch is applied.
                        sheetDeductor.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        workbook.EndUpdate()
                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then
                    ' For 27Q, Resen from column AV of the edited row decides between the full A:Y
                    ' span and the narrow one.
                    Dim sect, Resen As String
                    workbook = SpreadsheetControl1.Document
                    sheetChallan = workbook.Worksheets("Challan Details")

                    sect = sheetChallan.Cells(3, 29).DisplayText
                    ' Column index 47 is AV, read on the edited row itself, so each row carries
                    ' its own status.
                    Resen = sheetChallan.Cells(e.RowIndex, 47).DisplayText
                    Dim row As String = (e.Cell.RowIndex + 1)

                    ' The default span for this form is A:Y. For RowIndex 14 it is "A15:Y15".
                    Dim RangeLock As String = "A" & row & ":Y" & row
                    ' A Modify typed on a U-status row opens the whole span in yellow.
                    If e.Value.ToString = "Modify" And Resen = "U" Then
                        workbook.BeginUpdate()
                        If sheetChallan.IsProtected Then
                            sheetChallan.Unprotect("456webtel123")
                            sheetChallan.Range(RangeLock).Protection.Locked = False
                            sheetChallan.Range(RangeLock).FillColor = Color.Yellow
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            sheetChallan.Range(RangeLock).Protection.Locked = False
                            sheetChallan.Range(RangeLock).FillColor = Color.Yellow
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    ElseIf e.Value.ToString = "Modify" And Resen = "M" Then
                        ' Here the notice is shown with MsgBox before any cell is unlocked, so the
                        ' user reads it while the row is still closed.
                        MsgBox("For Matched/Provisionally Booked Challan modify is allowed only for Section code,Interest and others (Interest and others Amount auto fill columns).")
                        row = (e.Cell.RowIndex + 1)
                        ' RangeLock2 is assigned only on the pre-2026 path and read only on the
                        ' same path.
                        Dim RangeLock2 As String
                        ' A year of 2026 or more opens V:W, as in 26Q. An earlier or non-numeric
                        ' year opens V and column B.
                        If Val(AccYear) >= 2026 Then
                            RangeLock = "V" & row & ":W" & row
                        Else
                            RangeLock = "V" & row & ":V" & row
                            RangeLock2 = "B" & row & ":B" & row
                        End If

                        workbook.BeginUpdate()
                        If sheetChallan.IsProtected Then
                            sheetChallan.Unprotect("456webtel123")
                            ' The year split is repeated inside the protected arm because column B
                            ' exists only on the earlier-year path.
                            If Val(AccYear) >= 2026 Then
                                sheetChallan.Range(RangeLock).Protection.Locked = False
                                sheetChallan.Range(RangeLock).FillColor = Color.Yellow
                            Else
                                sheetChallan.Range(RangeLock).Protection.Locked = False
                                sheetChallan.Range(RangeLock).FillColor = Color.Yellow
                                sheetChallan.Range(RangeLock2).Protection.Locked = False
                                sheetChallan.Range(RangeLock2).FillColor = Color.Yellow
                            End If

                            ' Protection is restored after the narrow span opens, so the rest of
                            ' the matched row stays read-only.
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            ' The unprotected arm applies the same split without Unprotect, then
                            ' protects the sheet.
                            If Val(AccYear) >= 2026 Then
                                sheetChallan.Range(RangeLock).Protection.Locked = False
                                sheetChallan.Range(RangeLock).FillColor = Color.Yellow
                            Else
                                sheetChallan.Range(RangeLock).Protection.Locked = False
                                sheetChallan.Range(RangeLock).FillColor = Color.Yellow
                                sheetChallan.Range(RangeLock2).Protection.Locked = False
                                sheetChallan.Range(RangeLock2).FillColor = Color.Yellow
                            End If

                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()

                    ElseIf e.Value.ToString = "Add" Then
                        ' Add builds its own A:Y span under a new name. It equals RangeLock as
                        ' built above for the same row.
                        Dim row1 As String = (e.Cell.RowIndex + 1)
                        Dim RangeLock1 As String = "A" & row1 & ":Y" & row1
                        workbook.BeginUpdate()
                        If sheetChallan.IsProtected Then
                            sheetChallan.Unprotect("456webtel123")
                            ' The full span is opened in light green for a new challan row.
                            sheetChallan.Range(RangeLock1).Protection.Locked = False
                            sheetChallan.Range(RangeLock1).FillColor = Color.LightGreen
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            sheetChallan.Range(RangeLock1).Protection.Locked = False
                            sheetChallan.Range(RangeLock1).FillColor = Color.LightGreen
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Then
                    ' For 27Q deductee rows, the sheet is looked up in the current document before
                    ' the action is checked.
                    workbook = SpreadsheetControl1.Document
                    sheet = workbook.Worksheets("Deductee Details")
                    Dim str1 As String = sheet.Cells(3, 22).DisplayText
                    ' Modify opens A:R, T:U and AC:AZ on both protection paths. For RowIndex 5
                    ' these are "A6:R6", "T6:U6" and "AC6:AZ6", leaving S and V:AB closed.
                    If e.Value.ToString = ("Modify") Then
                        Dim rowmodify As String = (e.Cell.RowIndex + 1)
                        ' RangeLock1 covers the long AC:AZ block at the right of the row and is
                        ' opened alongside the main spans.
                        Dim RangeLock1 As String = "AC" & rowmodify & ":AZ" & rowmodify
                        Dim RangeLock As String = "A" & rowmodify & ":R" & rowmodify
                        Dim RangeLock2 As String = "T" & rowmodify & ":U" & rowmodify
                        workbook.BeginUpdate()
                        If sheet.IsProtected Then
                            sheet.Unprotect("456webtel123")
                            ' The three spans do not overlap, so the order of the writes does not
                            ' change the result.
                            sheet.Range(RangeLock).Protection.Locked = False
                            sheet.Range(RangeLock).FillColor = Color.Yellow
                            sheet.Range(RangeLock2).Protection.Locked = False
                            sheet.Range(RangeLock2).FillColor = Color.Yellow
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            ' Unlike 26Q, the unprotected arm opens exactly the same three spans
                            ' as the protected one.
                            sheet.Range(RangeLock).Protection.Locked = False
                            sheet.Range(RangeLock).FillColor = Color.Yellow
                            sheet.Range(RangeLock2).Protection.Locked = False
                            sheet.Range(RangeLock2).FillColor = Color.Yellow
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    ElseIf e.Value.ToString = ("Pan Modify") Then
                        Dim rowmodify As String = (e.Cell.RowIndex + 1)
                        Dim RangeLock As String = "A" & rowmodify & ":U" & rowmodify
                        Dim RangeLock1 As String = "C" & rowmodify & ":C" & rowmodify
                        workbook.BeginUpdate()
                        If sheet.IsProtected Then
                            sheet.Unprotect("456webtel123")
                            ' Relocking A:U white clears any Modify or Add opening earlier on this
                            ' row before C is reopened.
                            sheet.Range(RangeLock).Protection.Locked = True
                            sheet.Range(RangeLock).FillColor = Color.White
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.Yellow

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else

                            ' Without protection at entry, only C is opened. Earlier openings on
                            ' the row remain.
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    ElseIf e.Value.ToString = ("Add") Then
                        Dim ln As String = (e.Cell.RowIndex + 1)
                        Dim RangeLock As String = "A" & ln & ":U" & ln
                        ' For RowIndex 5, ln is "6", giving "A6:U6" and "AC6:AZ6".
                        Dim RangeLock1 As String = "AC" & ln & ":AZ" & ln
                        workbook.BeginUpdate()
                        If sheet.IsProtected Then
                            sheet.Unprotect("456webtel123")
                            sheet.Range(RangeLock).Protection.Locked = False
                            sheet.Range(RangeLock).FillColor = Color.LightGreen
                            'Locking related
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.LightGreen

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            sheet.Range(RangeLock).Protection.Locked = False
                            sheet.Range(RangeLock).FillColor = Color.LightGreen
                            'Locking related
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.LightGreen
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)

                        End If
                        workbook.EndUpdate()
                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "New Deductee Details" Then
                    ' The 27Q New Deductee Details layout reaches out to column BA.
                    workbook = SpreadsheetControl1.Document
                    sheet = workbook.Worksheets("New Deductee Details")
                    Dim str1 As String = sheet.Cells(3, 24).DisplayText
                    ' Before the action test, an edit whose text equals one of two fixed codes
                    ' writes a matching fixed label into column index 1 of the same row. Cells
                    ' takes the zero-based RowIndex directly, with no +1.
                    If e.Value.ToString = "1050" Then
                        sheet.Cells(e.Cell.RowIndex, 1).SetValue("393(2) [Table: Sl. No.  10]")
                    ElseIf e.Value.ToString = "1057" Then
                        sheet.Cells(e.Cell.RowIndex, 1).SetValue("393(2) [Table: Sl. No.17]")
                    End If
                    ' Here Modify is compared exactly, while Pan Modify below is compared
                    ' case-insensitively.
                    If e.Value.ToString = "Modify" Then
                        Dim rowmodify As String = (e.Cell.RowIndex + 1)
                        ' Modify opens A:R, V:W and AE:BA. For RowIndex 12 these are "A13:R13",
                        ' "V13:W13" and "AE13:BA13".
                        Dim RangeLock1 As String = "AE" & rowmodify & ":BA" & rowmodify
                        Dim RangeLock As String = "A" & rowmodify & ":R" & rowmodify
                        Dim RangeLock2 As String = "V" & rowmodify & ":W" & rowmodify
                        workbook.BeginUpdate()
                        If sheet.IsProtected Then
                            sheet.Unprotect("456webtel123")
                            sheet.Range(RangeLock).Protection.Locked = False
                            sheet.Range(RangeLock).FillColor = Color.Yellow
                            sheet.Range(RangeLock2).Protection.Locked = False
                            sheet.Range(RangeLock2).FillColor = Color.Yellow
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            ' Both protection arms open the same three spans here.
                            sheet.Range(RangeLock).Protection.Locked = False
                            sheet.Range(RangeLock).FillColor = Color.Yellow
                            sheet.Range(RangeLock2).Protection.Locked = False
                            sheet.Range(RangeLock2).FillColor = Color.Yellow
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    ElseIf e.Value.ToString.ToUpper = ("Pan Modify").ToUpper Then
                        Dim rowmodify As String = (e.Cell.RowIndex + 1)
                        Dim RangeLock As String = "A" & rowmodify & ":W" & rowmodify
                        Dim RangeLock1 As String = "E" & rowmodify & ":E" & rowmodify
                        workbook.BeginUpdate()
                        If sheet.IsProtected Then
                            sheet.Unprotect("456webtel123")
                            ' The row-wide A:W lock comes first, so E is the only editable cell of
                            ' that span afterwards.
                            sheet.Range(RangeLock).Protection.Locked = True
                            sheet.Range(RangeLock).FillColor = Color.White
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.Yellow

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else

                            ' Without protection at entry, only E is unlocked and the rest of the
                            ' row keeps its state.
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    ElseIf e.Value.ToString = ("Add") Then
                        Dim ln As String = (e.Cell.RowIndex + 1)
                        Dim RangeLock As String = "A" & ln & ":W" & ln
                        Dim RangeLock1 As String = "AE" & ln & ":BA" & ln
                        workbook.BeginUpdate()
                        If sheet.IsProtected Then
                            sheet.Unprotect("456webtel123")
                            ' The main span is opened before the trailing AE:BA block. They do not
                            ' overlap, so the order does not matter.
                            sheet.Range(RangeLock).Protection.Locked = False
                            sheet.Range(RangeLock).FillColor = Color.LightGreen
                            'Locking related
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.LightGreen

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            sheet.Range(RangeLock).Protection.Locked = False
                            sheet.Range(RangeLock).FillColor = Color.LightGreen
                            'Locking related
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.LightGreen
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)

                        End If
                        workbook.EndUpdate()
                    End If
                End If
            ElseIf FormName = "27EQ" Then
                ' For 27EQ the header sheet is named Collector Details, and its cell rules match
                ' the deductor header of the other forms.
                If workbook.Worksheets.ActiveWorksheet.Name = "Collector Details" Then
                    workbook = SpreadsheetControl1.Document
                    sheetDeductor = workbook.Worksheets("Collector Details")
                    ' The same C2 test chooses the wide or narrow header layout.
                    If sheetDeductor.Cells(1, 2).DisplayText = "Modify without TAN" Then
                        workbook.BeginUpdate()
                        If sheetDeductor.IsProtected Then
                            sheetDeductor.Unprotect("456webtel123")
                        End If
                        sheetDeductor.Range.Item("B1:B1").Protection.Locked = True
                        sheetDeductor.Range.Item("B1:B1").FillColor = Color.Gray
                        sheetDeductor.Range.Item("B16:B16").Protection.Locked = False 'allow editing of cells
                        sheetDeductor.Range.Item("B16:B16").FillColor = Color.Gray
                        sheetDeductor.Range.Item("C15:C15").Protection.Locked = False
                        sheetDeductor.Range.Item("C15:C15").FillColor = Color.Yellow
                        ' Unlocks B2:B44 as a block, then closes B39, B29:B32 and B45 again on the
                        ' lines that follow.
                        sheetDeductor.Range.Item("B2:B44").Protection.Locked = False
                        sheetDeductor.Range.Item("B2:B44").FillColor = Color.Yellow
                        sheetDeductor.Range.Item("B39:B39").Protection.Locked = True
                        sheetDeductor.Range.Item("B39:B39").FillColor = Color.Gray
                        sheetDeductor.Range.Item("B47:B52").Protection.Locked = False
                        sheetDeductor.Range.Item("B47:B52").FillColor = Color.Yellow
                        sheetDeductor.Range.Item("B29:B32").Protection.Locked = True
                        sheetDeductor.Range.Item("B29:B32").FillColor = Color.Gray
                        sheetDeductor.Range.Item("B45:B45").Protection.Locked = True
                        sheetDeductor.Range.Item("B45:B45").FillColor = Color.Gray
                        sheetDeductor.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        workbook.EndUpdate()
                    Else
                        workbook.BeginUpdate()
                        ' The reset branch lifts protection, rewrites the flags and protects again
                        ' before EndUpdate.
                        sheetDeductor.Unprotect("456webtel123")
                        sheetDeductor.Range.Item("B1:B1").Protection.Locked = True
                        sheetDeductor.Range.Item("B1:B1").FillColor = Color.White
                        sheetDeductor.Range.Item("B16:B16").Protection.Locked = True
                        sheetDeductor.Range.Item("B16:B16").FillColor = Color.White
                        sheetDeductor.Range.Item("C15:C15").Protection.Locked = False

                        sheetDeductor.Range.Item("C15:C15").FillColor = Color.Yellow

                        ' Closes the block, including B16, which is reopened two lines below.
                        sheetDeductor.Range.Item("B2:B44").Protection.Locked = True
                        sheetDeductor.Range.Item("B2:B44").FillColor = Color.White
                        sheetDeductor.Range.Item("B16:B16").Protection.Locked = False
                        sheetDeductor.Range.Item("B16:B16").FillColor = Color.Yellow
                        sheetDeductor.Range.Item("B39:B39").Protection.Locked = True
                        sheetDeductor.Range.Item("B39:B39").FillColor = Color.White
                        sheetDeductor.Range.Item("B47:B52").Protection.Locked = True
                        sheetDeductor.Range.Item("B47:B52").FillColor = Color.White
                        sheetDeductor.Range.Item("B29:B32").Protection.Locked = True
                        sheetDeductor.Range.Item("B29:B32").FillColor = Color.White
                        sheetDeductor.Range.Item("B45:B45").Protection.Locked = True
                        sheetDeductor.Range.Item("B45:B45").FillColor = Color.White

                        ' Reopens B47:B52 after the lock above, so the later write decides.
                        sheetDeductor.Range.Item("B47:B52").Protection.Locked = False
                        sheetDeductor.Range.Item("B47:B52").FillColor = Color.Yellow

                        sheetDeductor.Range.Item("B54:B57").Protection.Locked = True
                        sheetDeductor.Range.Item("B54:B57").FillColor = Color.White
                        ' Protection is restored with default permissions, making every locked
                        ' white cell read-only.
                        sheetDeductor.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        workbook.EndUpdate()
                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then
                    Dim sect, Resen As String
                    workbook = SpreadsheetControl1.Document
                    ' The challan sheet for 27EQ shares the "Challan Details" name with the other
                    ' forms.
                    sheetChallan = workbook.Worksheets("Challan Details")

                    sect = sheetChallan.Cells(3, 30).DisplayText
                    ' Resen is read from column AV of the edited row. The action comes from
                    ' e.Value.
                    Resen = sheetChallan.Cells(e.RowIndex, 47).DisplayText
                    Dim row As String = (e.Cell.RowIndex + 1)

                    ' The default A:Y span for this row, for example "A15:Y15" for RowIndex 14.
                    Dim RangeLock As String = "A" & row & ":Y" & row
                    ' A Modify on a U-status row opens the whole span in yellow.
                    If e.Value.ToString = "Modify" And Resen = "U" Then
                        workbook.BeginUpdate()
                        If sheetChallan.IsProtected Then
                            sheetChallan.Unprotect("456webtel123")
                            sheetChallan.Range(RangeLock).Protection.Locked = False
                            sheetChallan.Range(RangeLock).FillColor = Color.Yellow
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            sheetChallan.Range(RangeLock).Protection.Locked = False
                            sheetChallan.Range(RangeLock).FillColor = Color.Yellow
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    ElseIf e.Value.ToString = "Modify" And Resen = "M" Then
                        ' As for 27Q, the notice comes first and the narrow span opens only after
                        ' the user closes it.
                        MsgBox("For Matched/Provisionally Booked Challan modify is allowed only for Section code,Interest and others (Interest and others Amount auto fill columns).")
                        row = (e.Cell.RowIndex + 1)
                        Dim RangeLock2 As String

                        ' For 27EQ the span for 2026 or later is U:V, one column left of the V:W
                        ' used by 26Q and 27Q. Earlier years still open V and B.
                        If Val(AccYear) >= 2026 Then
                            ' For row 15 and AccYear "2026-27" this gives "U15:V15".
                            RangeLock = "U" & row & ":V" & row
                        Else
                            RangeLock = "V" & row & ":V" & row
                            RangeLock2 = "B" & row & ":B" & row
                        End If

                        workbook.BeginUpdate()
                        If sheetChallan.IsProtected Then
                            sheetChallan.Unprotect("456webtel123")
                            ' The split is repeated inside each arm because only the earlier-year
                            ' path built the B-column range.
                            If Val(AccYear) >= 2026 Then
                                sheetChallan.Range(RangeLock).Protection.Locked = False
                                sheetChallan.Range(RangeLock).FillColor = Color.Yellow
                            Else
                                sheetChallan.Range(RangeLock).Protection.Locked = False
                                sheetChallan.Range(RangeLock).FillColor = Color.Yellow
                                sheetChallan.Range(RangeLock2).Protection.Locked = False
                                sheetChallan.Range(RangeLock2).FillColor = Color.Yellow
                            End If

                            ' Protection returns after the narrow span is opened.
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else

                            If Val(AccYear) >= 2026 Then
                                sheetChallan.Range(RangeLock).Protection.Locked = False
                                sheetChallan.Range(RangeLock).FillColor = Color.Yellow
                            Else
                                sheetChallan.Range(RangeLock).Protection.Locked = False
                                sheetChallan.Range(RangeLock).FillColor = Color.Yellow
                                sheetChallan.Range(RangeLock2).Protection.Locked = False
                                sheetChallan.Range(RangeLock2).FillColor = Color.Yellow
                            End If

                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    ElseIf e.Value.ToString = "Add" Then
                        ' Add uses its own A:Y span, identical to the default built above.
                        Dim row1 As String = (e.Cell.RowIndex + 1)
                        Dim RangeLock1 As String = "A" & row1 & ":Y" & row1
                        workbook.BeginUpdate()
                        If sheetChallan.IsProtected Then
                            sheetChallan.Unprotect("456webtel123")

                            ' The whole new row is opened in light green before protection
                            ' returns.
                            sheetChallan.Range(RangeLock1).Protection.Locked = False
                            sheetChallan.Range(RangeLock1).FillColor = Color.LightGreen
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else

                            sheetChallan.Range(RangeLock1).Protection.Locked = False
                            sheetChallan.Range(RangeLock1).FillColor = Color.LightGreen
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    End If

                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Collectee Details" Then
                    ' The Collectee Details sheet for 27EQ has spans that reach past column S.
                    workbook = SpreadsheetControl1.Document
                    sheet = workbook.Worksheets("Collectee Details")
                    Dim str1 As String = sheet.Cells(3, 22).DisplayText
                    ' Modify opens A:S, U and FB1 as AD:AT. For RowIndex 3 these are "A4:S4",
                    ' "U4:U4" and "AD4:AT4", leaving T and V:AC closed.
                    If e.Value.ToString = "Modify" Then
                        Dim rowmodify As String = (e.Cell.RowIndex + 1)

                        Dim RangeLock As String = "A" & rowmodify & ":S" & rowmodify
                        Dim FB1 As String = "AD" & rowmodify & ":AT" & rowmodify
                        Dim RangeLock1 As String = "U" & rowmodify & ":U" & rowmodify
                        workbook.BeginUpdate()
                        If sheet.IsProtected Then
                            sheet.Unprotect("456webtel123")
                            sheet.Range(RangeLock).Protection.Locked = False
                            sheet.Range(RangeLock).FillColor = Color.Yellow
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.Yellow

                            ' FB1 is opened after the other two spans. The three do not overlap.
                            sheet.Range(FB1).Protection.Locked = False
                            sheet.Range(FB1).FillColor = Color.Yellow

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            ' Both protection arms open the same three spans here, unlike the
                            ' deductee layouts where the unprotected arm opens a wider span.
                            sheet.Range(RangeLock).Protection.Locked = False
                            sheet.Range(RangeLock).FillColor = Color.Yellow
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.Yellow
                            sheet.Range(FB1).Protection.Locked = False
                            sheet.Range(FB1).FillColor = Color.Yellow

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    ElseIf e.Value.ToString = "Pan Modify" Then
                        Dim rowmodify As String = (e.Cell.RowIndex + 1)
                        Dim RangeLock As String = "A" & rowmodify & ":U" & rowmodify
                        Dim RangeLock1 As String = "C" & rowmodify & ":C" & rowmodify
                        workbook.BeginUpdate()
                        If sheet.IsProtected Then
                            sheet.Unprotect("456webtel123")
                            ' The row-wide lock clears earlier openings on this row before C is
                            ' reopened.
                            sheet.Range(RangeLock).Protection.Locked = True
                            sheet.Range(RangeLock).FillColor = Color.White
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.Yellow

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else

                            ' Without protection at entry, only C is unlocked and the rest of the
                            ' row stays as it was.
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    ElseIf e.Value.ToString = "Add" Then
                        Dim ln As String = (e.Cell.RowIndex + 1)
                        Dim RangeLock As String = "A" & ln & ":U" & ln
                        Dim FB1 As String = "AD" & ln & ":AT" & ln
                        workbook.BeginUpdate()
                        If sheet.IsProtected Then
                            sheet.Unprotect("456webtel123")
                            ' The main span is opened first and the FB1 block after, under both
                            ' protection states.
                            sheet.Range(RangeLock).Protection.Locked = False
                            sheet.Range(RangeLock).FillColor = Color.LightGreen
                            sheet.Range(FB1).Protection.Locked = False
                            sheet.Range(FB1).FillColor = Color.LightGreen

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            sheet.Range(RangeLock).Protection.Locked = False
                            sheet.Range(RangeLock).FillColor = Color.LightGreen

                            sheet.Range(FB1).Protection.Locked = False
                            sheet.Range(FB1).FillColor = Color.LightGreen

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)

                        End If
                        workbook.EndUpdate()
                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "New Collectee Details" Then
                    ' The New Collectee Details layout places its trailing block at AF:AV.
                    workbook = SpreadsheetControl1.Document
                    sheet = workbook.Worksheets("New Collectee Details")
                    Dim str1 As String = sheet.Cells(3, 24).DisplayText
                    ' The action test is case-insensitive. Modify opens A:S, W and AF:AV: for
                    ' RowIndex 7 that is "A8:S8", "W8:W8" and "AF8:AV8".
                    If e.Value.ToString.ToUpper = ("Modify").ToUpper Then
                        Dim rowmodify As String = (e.Cell.RowIndex + 1)
                        Dim RangeLock As String = "A" & rowmodify & ":S" & rowmodify
                        Dim RangeLock1 As String = "W" & rowmodify & ":W" & rowmodify
                        Dim FB1 As String = "AF" & rowmodify & ":AV" & rowmodify
                        workbook.BeginUpdate()
                        If sheet.IsProtected Then
                            sheet.Unprotect("456webtel123")
                            sheet.Range(RangeLock).Protection.Locked = False
                            sheet.Range(RangeLock).FillColor = Color.Yellow
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.Yellow


                            ' FB1 is opened inside the same unprotected window as the other spans,
                            ' then the sheet is protected.
                            sheet.Range(FB1).Protection.Locked = False
                            sheet.Range(FB1).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            ' The unprotected arm opens the same three spans, so the result does
                            ' not depend on the state at entry.
                            sheet.Range(RangeLock).Protection.Locked = False
                            sheet.Range(RangeLock).FillColor = Color.Yellow
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.Yellow

                            sheet.Range(FB1).Protection.Locked = False
                            sheet.Range(FB1).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    ElseIf e.Value.ToString.ToUpper = ("Pan Modify").ToUpper Then
                        Dim rowmodify As String = (e.Cell.RowIndex + 1)
                        Dim RangeLock As String = "A" & rowmodify & ":W" & rowmodify
                        Dim RangeLock1 As String = "E" & rowmodify & ":E" & rowmodify
                        workbook.BeginUpdate()
                        If sheet.IsProtected Then
                            sheet.Unprotect("456webtel123")
                            ' E is reopened after the row-wide lock, leaving it as the only
                            ' editable cell in A:W.
                            sheet.Range(RangeLock).Protection.Locked = True
                            sheet.Range(RangeLock).FillColor = Color.White
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.Yellow

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else

                            ' Without protection at entry, only E is opened.
                            sheet.Range(RangeLock1).Protection.Locked = False
                            sheet.Range(RangeLock1).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        End If
                        workbook.EndUpdate()
                    ElseIf e.Value.ToString.ToUpper = ("Add").ToUpper Then
                        Dim ln As String = (e.Cell.RowIndex + 1)
                        Dim RangeLock As String = "A" & ln & ":W" & ln
                        Dim FB1 As String = "AF" & ln & ":AV" & ln
                        workbook.BeginUpdate()
                        If sheet.IsProtected Then
                            sheet.Unprotect("456webtel123")
                            ' The main span and the trailing block are opened in the same
                            ' unprotected window.
                            sheet.Range(RangeLock).Protection.Locked = False
                            sheet.Range(RangeLock).FillColor = Color.LightGreen
                            'Locking related
                            sheet.Range(FB1).Protection.Locked = False
                            sheet.Range(FB1).FillColor = Color.LightGreen

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                        Else
                            sheet.Range(RangeLock).Protection.Locked = False
                            sheet.Range(RangeLock).FillColor = Color.LightGreen
                            'Locking related
                            sheet.Range(FB1).Protection.Locked = False
                            sheet.Range(FB1).FillColor = Color.LightGreen
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)

                        End If
                        ' Ends the batch so the newly opened cells show at once.
                        workbook.EndUpdate()
                    End If
                End If
            End If
            ' Closing log entry. It is skipped when an exception jumps to the Catch block.
            CreateLog("Step -1 -End", "SpreadsheetControl1_CellValueChanged", "Revise26QNew")
        Catch ex As Exception
            ' Any exception is reported by its message text only and is not rethrown, so the event
            ' returns normally to the control.
            MsgBox(ex.Message.ToString)
        End Try
    End Sub

End Class
