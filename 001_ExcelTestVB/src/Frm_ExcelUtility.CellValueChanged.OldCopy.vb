Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Security.Cryptography.X509Certificates
Imports System.Threading.Thread

Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' This handler runs on every cell edit in the spreadsheet control. It branches on FormName and
    ''' then on the name of the active sheet. On row sheets the edited row is opened by unlocking
    ''' its input columns and filling them yellow for a modify or light green for an add. The sheet
    ''' is then protected again with FormatCells removed from the allowed actions. A sheet or value
    ''' that matches no branch leaves the workbook unchanged.
    ''' </summary>
    Private Sub SpreadsheetControl1_CellValueChanged(sender As Object, e As DevExpress.XtraSpreadsheet.SpreadsheetCellEventArgs) Handles SpreadsheetControl1.CellValueChanged

        ' Every branch sits inside this one Try. If any step throws, such as a failed Unprotect or
        ' a sheet lookup, control leaves the branch at once and goes past any EndUpdate that
        ' follows. The lock and fill changes already made before the failure stay in place.
        Try
            ' The start entry and the end entry carry the same third argument whatever form or
            ' sheet is active. Only the SalaryDetailsNew branch writes further entries that say
            ' which sheet was edited.
            CreateLog("Step -1 -Start", "SpreadsheetControl1_CellValueChanged", "Revise26QNew")

            ' FormName is compared exactly with "24Q", "26Q", "27Q" and "27EQ". Any other value
            ' skips straight to the closing log line.
            If FormName = "24Q" Then

                ' This test reads the workbook field before the next line reassigns it. The field
                ' must therefore already refer to this control's document when the event fires, or
                ' the wrong sheet name is compared.
                If workbook.Worksheets.ActiveWorksheet.Name = "Deductor Details" Then
                    ' The workbook field is pointed at the control's document again in every sheet
                    ' branch. From here on, every range call in the branch goes through that
                    ' document.
                    workbook = SpreadsheetControl1.Document
                    ' sheetDeductor is a class field, not a local, so it keeps referring to this
                    ' sheet after the handler returns.
                    sheetDeductor = workbook.Worksheets("Deductor Details")

                    ' Cells takes zero-based indexes, so (1, 2) is cell C2. Any edit anywhere on
                    ' this sheet reaches this test, not only an edit of C2, so the whole header
                    ' layout is reapplied on every change to the sheet.
                    If sheetDeductor.Cells(1, 2).DisplayText = "Modify without TAN" Then
                        ' With C2 showing this text, the steps below leave B1, B29:B32, B39 and
                        ' B45 locked and grey. B2:B28, B33:B38 and B40:B44 (B16 among them) end
                        ' unlocked and yellow, and so do B47:B52 and C15. B46 and the cells from
                        ' B53 down are not touched in this arm.
                        workbook.BeginUpdate()
                        ' Only this arm tests IsProtected before unprotecting. The Else arm below
                        ' calls Unprotect directly.
                        If sheetDeductor.IsProtected = True Then
                            sheetDeductor.Unprotect("456webtel123")
                        End If
                        ' The order of the next assignments matters because later ranges overlap
                        ' earlier ones and the last assignment to a cell wins. B16 lies inside
                        ' B2:B44, so it ends unlocked and yellow rather than grey. B39 and B29:B32
                        ' also lie inside B2:B44, so their lock and grey fill hold only because
                        ' they are set after that range is opened. Moving those lines above the
                        ' B2:B44 lines would leave them editable.
                        sheetDeductor.Range("B1:B1").Protection.Locked = True
                        ' B1 is locked in both arms, so the cell just above B2:B44 is never opened
                        ' by this handler. Only its fill, grey here and white in the other arm,
                        ' differs between the two layouts.
                        sheetDeductor.Range("B1:B1").FillColor = Color.Gray
                        sheetDeductor.Range("B16:B16").Protection.Locked = False
                        sheetDeductor.Range("B16:B16").FillColor = Color.Gray

                        ' C15 is unlocked and yellow in both arms, so it stays editable whatever
                        ' C2 shows.
                        sheetDeductor.Range("C15:C15").Protection.Locked = False
                        sheetDeductor.Range("C15:C15").FillColor = Color.Yellow
                        sheetDeductor.Range("B2:B44").Protection.Locked = False
                        sheetDeductor.Range("B2:B44").FillColor = Color.Yellow
                        sheetDeductor.Range("B39:B39").Protection.Locked = True
                        sheetDeductor.Range("B39:B39").FillColor = Color.Gray
                        ' B47:B52 lies outside B2:B44 and ends unlocked and yellow in both arms.
                        ' Switching the text in C2 therefore never closes these six cells.
                        sheetDeductor.Range("B47:B52").Protection.Locked = False
                        sheetDeductor.Range("B47:B52").FillColor = Color.Yellow

                        sheetDeductor.Range("B29:B32").Protection.Locked = True
                        sheetDeductor.Range("B29:B32").FillColor = Color.Gray
                        ' B45 lies just past B2:B44, so its lock and grey fill do not depend on
                        ' where these lines sit among the others.
                        sheetDeductor.Range("B45:B45").Protection.Locked = True
                        sheetDeductor.Range("B45:B45").FillColor = Color.Gray
                        ' Lock flags only restrict editing while the sheet is protected. This call
                        ' is what turns the flags set above into read-only and editable cells for
                        ' the user.
                        sheetDeductor.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        ' EndUpdate closes the batch opened at the top of this arm, so the control
                        ' shows all the lock and fill changes together.
                        workbook.EndUpdate()
                    Else
                        ' For any other text in C2, the steps below leave B1:B15, B17:B44, B45 and
                        ' B54:B57 locked and white. B16, B47:B52 and C15 end unlocked and yellow,
                        ' and B46 and B53 are not touched.
                        workbook.BeginUpdate()
                        sheetDeductor.Unprotect("456webtel123")
                        ' B1 stays locked, as in the other arm. Only its fill goes back to white.
                        sheetDeductor.Range("B1:B1").Protection.Locked = True
                        sheetDeductor.Range("B1:B1").FillColor = Color.White
                        sheetDeductor.Range("B16:B16").Protection.Locked = True
                        sheetDeductor.Range("B16:B16").FillColor = Color.White

                        sheetDeductor.Range("C15:C15").Protection.Locked = False
                        sheetDeductor.Range("C15:C15").FillColor = Color.Yellow
                        ' Locking B2:B44 closes every cell in that block, and the fill goes back
                        ' to white. This includes the B29:B32 and B39 cells that the other arm had
                        ' greyed and the yellow cells it had opened.
                        sheetDeductor.Range("B2:B44").Protection.Locked = True
                        sheetDeductor.Range("B2:B44").FillColor = Color.White
                        ' B16 sits inside B2:B44, which was just locked and whitened. This line
                        ' must stay below the B2:B44 lines, or B16 would end locked and white
                        ' instead of unlocked and yellow.
                        sheetDeductor.Range("B16:B16").Protection.Locked = False
                        sheetDeductor.Range("B16:B16").FillColor = Color.Yellow
                        ' B39 and B29:B32 lie inside B2:B44, which already locked and whitened
                        ' them, so these assignments leave their state as it was.
                        sheetDeductor.Range("B39:B39").Protection.Locked = True
                        sheetDeductor.Range("B39:B39").FillColor = Color.White
                        sheetDeductor.Range("B47:B52").Protection.Locked = True
                        sheetDeductor.Range("B47:B52").FillColor = Color.White

                        sheetDeductor.Range("B29:B32").Protection.Locked = True
                        sheetDeductor.Range("B29:B32").FillColor = Color.White
                        ' B45 lies outside B2:B44. These two lines are what lock and whiten it
                        ' when the sheet switches back from the grey layout.
                        sheetDeductor.Range("B45:B45").Protection.Locked = True
                        sheetDeductor.Range("B45:B45").FillColor = Color.White

                        ' B47:B52 was locked and whitened a few lines above. This later assignment
                        ' overrides that, so the range ends unlocked and yellow.
                        sheetDeductor.Range("B47:B52").Protection.Locked = False
                        sheetDeductor.Range("B47:B52").FillColor = Color.Yellow

                        ' B54:B57 is set only in this arm. The Modify without TAN arm leaves these
                        ' four cells as they were.
                        sheetDeductor.Range("B54:B57").Protection.Locked = True
                        sheetDeductor.Range("B54:B57").FillColor = Color.White

                        sheetDeductor.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        workbook.EndUpdate()
                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then
                    workbook = SpreadsheetControl1.Document
                    ' The sheet is fetched by the name that just matched the active sheet.
                    ' sheetChallan, a class field, therefore refers to the sheet on screen and
                    ' keeps that reference after the handler returns.
                    sheetChallan = workbook.Worksheets("Challan Details")
                    ' Cells is zero-based, so column 29 is AD and column 47 is AV of the edited
                    ' row. For 24Q the branch is chosen from these two cells, not from the value
                    ' just typed. An edit in any other column of a row whose AD reads "Modify" or
                    ' "Add" therefore opens that row again.
                    Dim ChkQoute As String = sheetChallan.Cells(e.RowIndex, 29).DisplayText
                    ' ChkType holds the displayed text of AV in the edited row. Only the exact
                    ' upper-case U and M reach the two Modify branches; any other text, lower case
                    ' included, matches neither.
                    Dim ChkType As String = sheetChallan.Cells(e.RowIndex, 47).DisplayText
                    ' RowIndex is zero-based while A1 references are one-based. For example,
                    ' RowIndex 4 gives "5" and the range "A5:V5". The Integer becomes a String by
                    ' implicit conversion.
                    Dim f As String = e.Cell.RowIndex + 1
                    Dim RangeName As String = "A" & f & ":V" & f


                    ' A "U" row opens the whole A:V span, and an "M" row opens only the columns
                    ' named in the message below. An "Add" row opens A:V in light green. Any other
                    ' combination of AD and AV changes nothing.
                    If ChkQoute = "Modify" And ChkType = "U" Then
                        ' BeginUpdate and EndUpdate group the lock and fill changes so the control
                        ' applies them together. Each BeginUpdate in this handler is matched by
                        ' one EndUpdate on the normal path.
                        workbook.BeginUpdate()

                        ' Both arms make the same range changes; the protected arm only adds the
                        ' Unprotect first. Both arms end with Protect, so the sheet is left
                        ' protected either way.
                        If sheetChallan.IsProtected = True Then
                            sheetChallan.Unprotect("456webtel123")
                            ' For example, an edit in row index 4 unlocks A5:V5 and fills all 22
                            ' cells from A to V yellow.
                            sheetChallan.Range(RangeName).Protection.Locked = False
                            sheetChallan.Range(RangeName).FillColor = Color.Yellow
                            ' WorksheetProtectionPermissions values are flags, and subtracting one
                            ' is plain arithmetic. The result equals Default with FormatCells
                            ' cleared only while Default contains FormatCells. Every Protect call
                            ' in this handler uses this same value.
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            sheetChallan.Range(RangeName).Protection.Locked = False
                            sheetChallan.Range(RangeName).FillColor = Color.Yellow
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If
                        ' This EndUpdate closes the batch for both arms of the IsProtected test,
                        ' since it sits after their End If.
                        workbook.EndUpdate()

                    ElseIf ChkQoute = "Modify" And ChkType = "M" Then

                        ' f already holds this value from before the branches. It is computed
                        ' again from the same row index, so the result does not change.
                        f = e.Cell.RowIndex + 1

                        ' Val reads only the leading number of the text. For example, "2026-27"
                        ' gives 2026, and a year text that does not start with digits gives 0,
                        ' which takes the older range. From 2026 on U:V is opened; before that
                        ' only U is opened.
                        If Val(AccYear) >= 2026 Then
                            ' For example, with AccYear reading 2026-27 and row index 9, RangeName
                            ' becomes U10:V10.
                            RangeName = "U" & f & ":V" & f
                        Else
                            ' For example, with a year below 2026 and row index 9, RangeName
                            ' becomes U10:U10, a single cell.
                            RangeName = "U" & f & ":U" & f
                        End If

                        workbook.BeginUpdate()

                        If sheetChallan.IsProtected = True Then
                            sheetChallan.Unprotect("456webtel123")
                            ' Only U, or U:V, is opened here, and the rest of the row keeps its
                            ' lock state. This differs from the U branch, which opens the whole
                            ' A:V span.
                            sheetChallan.Range(RangeName).Protection.Locked = False
                            sheetChallan.Range(RangeName).FillColor = Color.Yellow
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            sheetChallan.Range(RangeName).Protection.Locked = False
                            sheetChallan.Range(RangeName).FillColor = Color.Yellow
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If
                        workbook.EndUpdate()
                        ' intmsg is a class field. Within this handler only this branch assigns
                        ' it, setting it to 1 just before the message appears.
                        intmsg = 1
                        ' The message is shown after EndUpdate, so the opened columns are already
                        ' visible behind it.
                        MessageBox.Show("For Matched/Provisionally Booked Challan modify is allowed only for Section code,Interest and others (Interest and others Amount auto fill columns).", "Web-e-Tds", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2, MessageBoxOptions.DefaultDesktopOnly)

                    ElseIf ChkQoute = "Add" Then
                        ' This branch reuses the A:V RangeName built above from the edited row
                        ' number.
                        workbook.BeginUpdate()

                        If sheetChallan.IsProtected = True Then
                            sheetChallan.Unprotect("456webtel123")
                            sheetChallan.Range(RangeName).Protection.Locked = False
                            ' The Add arm makes the same range changes as the U Modify arm, but
                            ' with a light green fill. Added rows and modified rows therefore end
                            ' with different fills.
                            sheetChallan.Range(RangeName).FillColor = Color.LightGreen
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            sheetChallan.Range(RangeName).Protection.Locked = False
                            sheetChallan.Range(RangeName).FillColor = Color.LightGreen
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If


                        workbook.EndUpdate()

                    End If

                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Then
                    workbook = SpreadsheetControl1.Document
                    ' sheet is a class field shared by all the Deductee and Collectee branches in
                    ' this handler. Each branch points it at its own sheet before using it.
                    sheet = workbook.Worksheets("Deductee Details")
                    ' The sheet is protected here before any branch runs. After a successful
                    ' Protect, each IsProtected test below finds the sheet protected and takes its
                    ' first arm.
                    If Not sheet.IsProtected Then sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                    ' ChkQoute reads the fixed cell W4, which is zero-based row 3 and column 22.
                    ' The tests below look only at the typed value, so this text takes no part in
                    ' choosing a branch.
                    Dim ChkQoute As String = sheet.Cells(3, 22).DisplayText


                    ' dwRdr is declared once as a String. Each branch fills it from the zero-based
                    ' row index plus one, through implicit conversion.
                    Dim dwRdr As String
                    ' Only the new value is compared, not the column of the edited cell. Typing
                    ' one of these words into any cell of a row opens that row. The comparison is
                    ' case-sensitive.
                    If e.Value.ToString() = "Modify" Then
                        ' For example, typing Modify into any cell of row index 7 gives dwRdr "8".
                        ' That opens A8:K8 and M8:P8 in yellow and unlocks V8.
                        dwRdr = e.Cell.RowIndex + 1
                        Dim RangeName As String = "A" & dwRdr & ":K" & dwRdr
                        Dim RangeName1 As String = "M" & dwRdr & ":P" & dwRdr
                        ' Column V is unlocked but keeps its fill, so it stays editable without
                        ' being highlighted. Column L, between K and M, is in neither range and
                        ' keeps its current lock and fill.
                        Dim RangeName2 As String = "V" & dwRdr & ":V" & dwRdr
                        workbook.BeginUpdate()

                        If sheet.IsProtected = True Then
                            sheet.Unprotect("456webtel123")
                            ' V is unlocked before the other two ranges. The three ranges do not
                            ' overlap, so their order does not change the result.
                            sheet.Range(RangeName2).Protection.Locked = False
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.Yellow

                            sheet.Range(RangeName1).Protection.Locked = False
                            sheet.Range(RangeName1).FillColor = Color.Yellow


                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            sheet.Range(RangeName2).Protection.Locked = False
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.Yellow

                            sheet.Range(RangeName1).Protection.Locked = False
                            sheet.Range(RangeName1).FillColor = Color.Yellow

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If

                        workbook.EndUpdate()

                    ElseIf e.Value.ToString() = "Pan Modify" Then
                        ' For example, Pan Modify typed in row index 2 opens D3 in yellow and
                        ' unlocks V3.
                        dwRdr = e.Cell.RowIndex + 1
                        ' Only column D, plus the unhighlighted V, is opened for a PAN change. The
                        ' rest of the row keeps its current lock and colour.
                        Dim RangeName As String = "D" & dwRdr & ":D" & dwRdr
                        Dim RangeName2 As String = "V" & dwRdr & ":V" & dwRdr
                        workbook.BeginUpdate()

                        If sheet.IsProtected = True Then
                            sheet.Unprotect("456webtel123")
                            sheet.Range(RangeName2).Protection.Locked = False
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.Yellow


                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            sheet.Range(RangeName2).Protection.Locked = False
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.Yellow

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If

                        workbook.EndUpdate()

                    ElseIf e.Value.ToString() = "Add" Then
                        ' For example, Add typed in row index 11 opens A12:P12 in light green and
                        ' unlocks V12.
                        dwRdr = e.Cell.RowIndex + 1
                        ' Add opens the full A:P span, including L, which Modify leaves out.
                        Dim RangeName As String = "A" & dwRdr & ":P" & dwRdr
                        Dim RangeName2 As String = "V" & dwRdr & ":V" & dwRdr
                        workbook.BeginUpdate()

                        If sheet.IsProtected = True Then
                            sheet.Unprotect("456webtel123")
                            sheet.Range(RangeName2).Protection.Locked = False
                            sheet.Range(RangeName).Protection.Locked = False
                            ' A:P covers column D from Pan Modify and both Modify ranges, and it
                            ' adds L. An Add after either of them widens the open area and turns
                            ' it light green.
                            sheet.Range(RangeName).FillColor = Color.LightGreen


                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            sheet.Range(RangeName2).Protection.Locked = False
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.LightGreen

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If

                        workbook.EndUpdate()

                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "SalaryDetailsNew" Then
                    workbook = SpreadsheetControl1.Document

                    ' This entry is written for every edit on this sheet, before the typed value
                    ' is tested. The log therefore also records edits that match neither Delete
                    ' nor Add.
                    CreateLog("Step -1", "SpreadsheetControl1_CellValueChanged", "SalaryDetailsNew")
                    ' SheetSalary is the class field shared by the three salary sheet branches.
                    ' Each branch points it at its own sheet.
                    SheetSalary = workbook.Worksheets("SalaryDetailsNew")
                    ' A row marked Delete is locked across A:CP and filled yellow, so its data can
                    ' no longer be edited. The whole columns CQ:CR are unlocked.
                    If e.Value.ToString() = "Delete" Then
                        ' For example, Delete typed in row index 5 gives f "6", so A6:CP6 is
                        ' locked and filled yellow.
                        Dim f As String = e.Cell.RowIndex + 1
                        Dim RangeName As String = "A" & f & ":CP" & f
                        ' CQ:CR has no row number, so it covers those two columns in every row,
                        ' not just the edited one. Each Delete or Add therefore unlocks the same
                        ' two whole columns again.
                        Dim RangeName1 As String = "CQ:CR"
                        CreateLog("Step -2", "SpreadsheetControl1_CellValueChanged", "SalaryDetailsNew")
                        workbook.BeginUpdate()

                        If SheetSalary.IsProtected = True Then
                            SheetSalary.Unprotect("456webtel123")
                            ' RangeName and RangeName1 do not overlap. Locking the row and
                            ' unlocking CQ:CR would give the same result in either order.
                            SheetSalary.Range(RangeName).Protection.Locked = True
                            SheetSalary.Range(RangeName1).Protection.Locked = False
                            ' Delete fills the row yellow, the same colour the other sheets use
                            ' for Modify. Add below uses light green instead.
                            SheetSalary.Range(RangeName).FillColor = Color.Yellow
                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            SheetSalary.Range(RangeName).Protection.Locked = True
                            SheetSalary.Range(RangeName1).Protection.Locked = False
                            SheetSalary.Range(RangeName).FillColor = Color.Yellow
                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If
                        workbook.EndUpdate()

                    ElseIf e.Value.ToString() = "Add" Then
                        Dim f As String = e.Cell.RowIndex + 1
                        Dim RangeName As String = "A" & f & ":CP" & f
                        Dim RangeName1 As String = "CQ:CR"
                        ' This entry has the same step text as the one written on entering the
                        ' sheet branch. The Add path therefore writes two Step -1 entries that
                        ' differ only in the third argument.
                        CreateLog("Step -1", "SpreadsheetControl1_CellValueChanged", "SalaryDetailsNew - Add")
                        workbook.BeginUpdate()

                        If SheetSalary.IsProtected = True Then
                            SheetSalary.Unprotect("456webtel123")
                            ' Add unlocks A:CP of the row, while Delete locks it. The later edit's
                            ' settings replace the earlier ones, so a row marked Delete and then
                            ' Add ends unlocked and light green.
                            SheetSalary.Range(RangeName).Protection.Locked = False
                            SheetSalary.Range(RangeName1).Protection.Locked = False
                            SheetSalary.Range(RangeName).FillColor = Color.LightGreen


                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            SheetSalary.Range(RangeName).Protection.Locked = False
                            SheetSalary.Range(RangeName1).Protection.Locked = False
                            SheetSalary.Range(RangeName).FillColor = Color.LightGreen

                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If

                        workbook.EndUpdate()

                        ' This entry is written only after EndUpdate has returned without an
                        ' exception, so it marks a completed Add batch.
                        CreateLog("Step -2.3", "SpreadsheetControl1_CellValueChanged", "SalaryDetailsNew - Add")

                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Salary Details New" Then
                    workbook = SpreadsheetControl1.Document
                    ' This branch looks up the sheet name with spaces, which is a different sheet
                    ' from SalaryDetailsNew above and has its own column layout.
                    SheetSalary = workbook.Worksheets("Salary Details New")
                    If e.Value.ToString() = "Delete" Then
                        ' For example, Delete in row index 5 locks A6:BG6 with a yellow fill and
                        ' unlocks the whole columns BH:BJ.
                        Dim f As String = e.Cell.RowIndex + 1
                        ' This sheet uses the same layout as SalaryDetailsNew, with the row ending
                        ' at BG and the whole columns BH:BJ kept open.
                        Dim RangeName As String = "A" & f & ":BG" & f
                        ' Like CQ:CR above, BH:BJ has no row numbers, but here it spans three
                        ' whole columns.
                        Dim RangeName1 As String = "BH:BJ"
                        workbook.BeginUpdate()

                        If SheetSalary.IsProtected = True Then
                            SheetSalary.Unprotect("456webtel123")
                            SheetSalary.Range(RangeName).Protection.Locked = True
                            SheetSalary.Range(RangeName1).Protection.Locked = False
                            SheetSalary.Range(RangeName).FillColor = Color.Yellow
                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            SheetSalary.Range(RangeName).Protection.Locked = True
                            SheetSalary.Range(RangeName1).Protection.Locked = False
                            SheetSalary.Range(RangeName).FillColor = Color.Yellow
                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If

                        workbook.EndUpdate()

                    ElseIf e.Value.ToString() = "Add" Then
                        Dim f As String = e.Cell.RowIndex + 1
                        ' For example, Add in row index 5 unlocks A6:BG6 and fills it light green.
                        ' BH:BJ is unlocked again as whole columns.
                        Dim RangeName As String = "A" & f & ":BG" & f
                        Dim RangeName1 As String = "BH:BJ"
                        workbook.BeginUpdate()

                        If SheetSalary.IsProtected = True Then
                            SheetSalary.Unprotect("456webtel123")
                            SheetSalary.Range(RangeName).Protection.Locked = False
                            SheetSalary.Range(RangeName1).Protection.Locked = False
                            SheetSalary.Range(RangeName).FillColor = Color.LightGreen


                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            SheetSalary.Range(RangeName).Protection.Locked = False
                            SheetSalary.Range(RangeName1).Protection.Locked = False
                            SheetSalary.Range(RangeName).FillColor = Color.LightGreen

                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If

                        workbook.EndUpdate()

                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Salary Detail" Then
                    workbook = SpreadsheetControl1.Document
                    SheetSalary = workbook.Worksheets("Salary Detail")
                    If e.Value.ToString() = "Delete" Then
                        ' For example, Delete in row index 3 locks A4:Z4 and fills it yellow,
                        ' while the whole column AB is unlocked.
                        Dim f As String = e.Cell.RowIndex + 1
                        ' The row runs A:Z and AB is the column kept open. Column AA is in neither
                        ' range, so it keeps its current lock state.
                        Dim RangeName As String = "A" & f & ":Z" & f
                        Dim RangeName1 As String = "AB:AB"
                        workbook.BeginUpdate()

                        If SheetSalary.IsProtected = True Then
                            SheetSalary.Unprotect("456webtel123")
                            SheetSalary.Range(RangeName).Protection.Locked = True
                            SheetSalary.Range(RangeName1).Protection.Locked = False
                            SheetSalary.Range(RangeName).FillColor = Color.Yellow
                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            SheetSalary.Range(RangeName).Protection.Locked = True
                            SheetSalary.Range(RangeName1).Protection.Locked = False
                            SheetSalary.Range(RangeName).FillColor = Color.Yellow
                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If

                        workbook.EndUpdate()

                    ElseIf e.Value.ToString() = "Add" Then
                        Dim f As String = e.Cell.RowIndex + 1
                        ' For example, Add in row index 3 unlocks A4:Z4 in light green and unlocks
                        ' the whole column AB again.
                        Dim RangeName As String = "A" & f & ":Z" & f
                        Dim RangeName1 As String = "AB:AB"
                        workbook.BeginUpdate()

                        If SheetSalary.IsProtected = True Then
                            SheetSalary.Unprotect("456webtel123")
                            SheetSalary.Range(RangeName).Protection.Locked = False
                            SheetSalary.Range(RangeName1).Protection.Locked = False
                            SheetSalary.Range(RangeName).FillColor = Color.LightGreen


                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            SheetSalary.Range(RangeName).Protection.Locked = False
                            SheetSalary.Range(RangeName1).Protection.Locked = False
                            SheetSalary.Range(RangeName).FillColor = Color.LightGreen

                            SheetSalary.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If

                        workbook.EndUpdate()

                    End If

                End If

            ElseIf FormName = "26Q" Then
                ' The 26Q, 27Q and 27EQ header branches repeat the 24Q Deductor Details layout
                ' cell for cell. They stay identical only if they are changed together.
                If workbook.Worksheets.ActiveWorksheet.Name = "Deductor Details" Then
                    workbook = SpreadsheetControl1.Document
                    sheetDeductor = workbook.Worksheets("Deductor Details")

                    ' Only the exact text Modify without TAN in C2 selects the grey layout. Any
                    ' difference in case or spacing falls through to the Else arm.
                    If sheetDeductor.Cells(1, 2).DisplayText = "Modify without TAN" Then
                        workbook.BeginUpdate()
                        If sheetDeductor.IsProtected = True Then
                            sheetDeductor.Unprotect("456webtel123")
                        End If
                        sheetDeductor.Range("B1:B1").Protection.Locked = True
                        sheetDeductor.Range("B1:B1").FillColor = Color.Gray
                        sheetDeductor.Range("B16:B16").Protection.Locked = False
                        sheetDeductor.Range("B16:B16").FillColor = Color.Gray

                        sheetDeductor.Range("C15:C15").Protection.Locked = False
                        sheetDeductor.Range("C15:C15").FillColor = Color.Yellow
                        sheetDeductor.Range("B2:B44").Protection.Locked = False
                        sheetDeductor.Range("B2:B44").FillColor = Color.Yellow
                        sheetDeductor.Range("B39:B39").Protection.Locked = True
                        sheetDeductor.Range("B39:B39").FillColor = Color.Gray
                        sheetDeductor.Range("B47:B52").Protection.Locked = False
                        sheetDeductor.Range("B47:B52").FillColor = Color.Yellow

                        sheetDeductor.Range("B29:B32").Protection.Locked = True
                        sheetDeductor.Range("B29:B32").FillColor = Color.Gray
                        sheetDeductor.Range("B45:B45").Protection.Locked = True
                        sheetDeductor.Range("B45:B45").FillColor = Color.Gray
                        sheetDeductor.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        workbook.EndUpdate()
                    Else
                        workbook.BeginUpdate()
                        sheetDeductor.Unprotect("456webtel123")
                        sheetDeductor.Range("B1:B1").Protection.Locked = True
                        sheetDeductor.Range("B1:B1").FillColor = Color.White
                        sheetDeductor.Range("B16:B16").Protection.Locked = True
                        sheetDeductor.Range("B16:B16").FillColor = Color.White

                        sheetDeductor.Range("C15:C15").Protection.Locked = False
                        sheetDeductor.Range("C15:C15").FillColor = Color.Yellow
                        sheetDeductor.Range("B2:B44").Protection.Locked = True
                        sheetDeductor.Range("B2:B44").FillColor = Color.White
                        sheetDeductor.Range("B16:B16").Protection.Locked = False
                        sheetDeductor.Range("B16:B16").FillColor = Color.Yellow
                        sheetDeductor.Range("B39:B39").Protection.Locked = True
                        sheetDeductor.Range("B39:B39").FillColor = Color.White
                        sheetDeductor.Range("B47:B52").Protection.Locked = True
                        sheetDeductor.Range("B47:B52").FillColor = Color.White

                        sheetDeductor.Range("B29:B32").Protection.Locked = True
                        sheetDeductor.Range("B29:B32").FillColor = Color.White
                        sheetDeductor.Range("B45:B45").Protection.Locked = True
                        sheetDeductor.Range("B45:B45").FillColor = Color.White

                        sheetDeductor.Range("B47:B52").Protection.Locked = False
                        sheetDeductor.Range("B47:B52").FillColor = Color.Yellow

                        sheetDeductor.Range("B54:B57").Protection.Locked = True
                        sheetDeductor.Range("B54:B57").FillColor = Color.White

                        ' This arm ends by protecting the sheet again before EndUpdate.
                        sheetDeductor.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        workbook.EndUpdate()
                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then
                    workbook = SpreadsheetControl1.Document
                    sheetChallan = workbook.Worksheets("Challan Details")
                    ' The branch here depends on the typed value. ChkQoute reads the fixed cell
                    ' AD4, and ChkType reads column AV of the edited row; only ChkType takes part
                    ' in the choice.
                    Dim ChkQoute As String = sheetChallan.Cells(3, 29).DisplayText
                    ' ChkType reads AV of the edited row, as in 24Q. Here it is combined with the
                    ' typed value, not with the row's AD cell.
                    Dim ChkType As String = sheetChallan.Cells(e.RowIndex, 47).DisplayText
                    ' For example, row index 6 gives f "7", so RangeName becomes A7:Y7.
                    Dim f As String = e.Cell.RowIndex + 1
                    ' Challan rows in this form run to column Y, against V in the 24Q sheet. The
                    ' "U" Modify and the Add branches both use this A:Y range.
                    Dim RangeName As String = "A" & f & ":Y" & f

                    ' ToString without parentheses is the same call as ToString() in Visual Basic,
                    ' so this test behaves like the Add test further down.
                    If e.Value.ToString = "Modify" And ChkType = "U" Then

                        workbook.BeginUpdate()

                        If sheetChallan.IsProtected = True Then
                            sheetChallan.Unprotect("456webtel123")
                            ' A:Y is 25 columns wide, three more than the A:V range opened by the
                            ' 24Q U branch.
                            sheetChallan.Range(RangeName).Protection.Locked = False
                            sheetChallan.Range(RangeName).FillColor = Color.Yellow
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            sheetChallan.Range(RangeName).Protection.Locked = False
                            sheetChallan.Range(RangeName).FillColor = Color.Yellow
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If
                        workbook.EndUpdate()

                    ElseIf e.Value.ToString = "Modify" And ChkType = "M" Then

                        ' f is assigned again from the same row index, so it keeps the value set
                        ' before the branches. Only RangeName is replaced by the year test below.
                        f = e.Cell.RowIndex + 1
                        ' RangeName1 starts empty because it is set and used only when the year is
                        ' before 2026.
                        Dim RangeName1 As String = ""
                        ' From 2026 on, V:W is opened as one range; before that V and B are opened
                        ' separately. The year is tested again below with the same Val(AccYear),
                        ' so RangeName1 is used only on the path that assigned it.
                        If Val(AccYear) >= 2026 Then
                            ' For example, AccYear 2026-27 with row index 6 gives V7:W7.
                            RangeName = "V" & f & ":W" & f
                        Else
                            RangeName = "V" & f & ":V" & f
                            ' For example, a year before 2026 with row index 6 gives V7:V7 and
                            ' B7:B7.
                            RangeName1 = "B" & f & ":B" & f
                        End If

                        workbook.BeginUpdate()

                        If sheetChallan.IsProtected = True Then
                            sheetChallan.Unprotect("456webtel123")
                            If Val(AccYear) >= 2026 Then
                                sheetChallan.Range(RangeName).Protection.Locked = False
                                sheetChallan.Range(RangeName).FillColor = Color.Yellow
                            Else
                                sheetChallan.Range(RangeName).Protection.Locked = False
                                sheetChallan.Range(RangeName).FillColor = Color.Yellow

                                ' B and V are far apart, so they are opened as two separate ranges
                                ' rather than one span. From 2026 on, column B stays locked.
                                sheetChallan.Range(RangeName1).Protection.Locked = False
                                sheetChallan.Range(RangeName1).FillColor = Color.Yellow
                            End If

                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            If Val(AccYear) >= 2026 Then
                                sheetChallan.Range(RangeName).Protection.Locked = False
                                sheetChallan.Range(RangeName).FillColor = Color.Yellow
                            Else
                                sheetChallan.Range(RangeName).Protection.Locked = False
                                sheetChallan.Range(RangeName).FillColor = Color.Yellow

                                sheetChallan.Range(RangeName1).Protection.Locked = False
                                sheetChallan.Range(RangeName1).FillColor = Color.Yellow
                            End If


                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If


                        workbook.EndUpdate()


                        ' The message is shown after EndUpdate, so the columns are already open
                        ' when it appears.
                        MessageBox.Show("For Matched/Provisionally Booked Challan modify is allowed only for Section code,Interest and others (Interest and others Amount auto fill columns).", "Web-e-Tds", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2, MessageBoxOptions.DefaultDesktopOnly)

                    ElseIf e.Value.ToString() = "Add" Then

                        ' RangeName still holds A:Y of the edited row from before the branches,
                        ' because only the M branch reassigns it.
                        workbook.BeginUpdate()

                        If sheetChallan.IsProtected = True Then
                            sheetChallan.Unprotect("456webtel123")

                            sheetChallan.Range(RangeName).Protection.Locked = False
                            sheetChallan.Range(RangeName).FillColor = Color.LightGreen


                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            sheetChallan.Range(RangeName).Protection.Locked = False
                            sheetChallan.Range(RangeName).FillColor = Color.LightGreen

                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If


                        workbook.EndUpdate()

                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Then
                    workbook = SpreadsheetControl1.Document
                    sheet = workbook.Worksheets("Deductee Details")
                    Dim ChkQoute As String = sheet.Cells(3, 22).DisplayText


                    Dim dwRdr As String
                    ' Unlike 24Q, this branch does not protect the sheet before the tests. Which
                    ' IsProtected arm runs depends on the sheet's state at the moment of the edit.
                    If e.Value.ToString() = "Modify" Then
                        ' For example, Modify in row index 4 gives dwRdr "5". The protected arm
                        ' then opens A5:R5 and T5:U5.
                        dwRdr = e.Cell.RowIndex + 1
                        ' Column S lies between the two ranges and is not opened in this arm.
                        Dim RangeName As String = "A" & dwRdr & ":R" & dwRdr
                        Dim RangeName1 As String = "T" & dwRdr & ":U" & dwRdr
                        workbook.BeginUpdate()

                        If sheet.IsProtected = True Then
                            sheet.Unprotect("456webtel123")
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.Yellow

                            sheet.Range(RangeName1).Protection.Locked = False
                            sheet.Range(RangeName1).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            ' In this arm the range is widened to A:U, so column S is unlocked too
                            ' and the row gets one continuous yellow block. The protected arm
                            ' leaves S out.
                            RangeName = "A" & dwRdr & ":U" & dwRdr
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.Yellow

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If

                        workbook.EndUpdate()

                    ElseIf e.Value.ToString() = "Pan Modify" Then

                        ' For example, Pan Modify in row index 4 on a protected sheet locks and
                        ' whitens A5:U5, then reopens C5 in yellow.
                        dwRdr = e.Cell.RowIndex + 1
                        ' The full row is relocked before C is reopened, so a row previously
                        ' opened by Modify or Add is narrowed back to C.
                        Dim RangeName As String = "A" & dwRdr & ":U" & dwRdr
                        Dim RangeName2 As String = "C" & dwRdr & ":C" & dwRdr

                        workbook.BeginUpdate()

                        If sheet.IsProtected = True Then
                            sheet.Unprotect("456webtel123")
                            ' The whole row is locked and whitened first, then C is reopened. This
                            ' order keeps C editable because the later assignment wins; swapping
                            ' the two steps would lock C again. When the sheet was not protected,
                            ' only C is changed and the rest of the row keeps its current state.
                            sheet.Range(RangeName).Protection.Locked = True
                            sheet.Range(RangeName).FillColor = Color.White

                            sheet.Range(RangeName2).Protection.Locked = False
                            sheet.Range(RangeName2).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            ' Without the relock step, columns other than C keep whatever lock and
                            ' fill they had. For example, a row still open from Modify stays open.
                            sheet.Range(RangeName2).Protection.Locked = False
                            sheet.Range(RangeName2).FillColor = Color.Yellow

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If

                        workbook.EndUpdate()

                    ElseIf e.Value.ToString() = "Add" Then
                        ' For example, Add in row index 4 opens A5:U5 in light green.
                        dwRdr = e.Cell.RowIndex + 1
                        ' Add opens A:U in one block, column S included.
                        Dim RangeName As String = "A" & dwRdr & ":U" & dwRdr
                        workbook.BeginUpdate()

                        If sheet.IsProtected = True Then
                            sheet.Unprotect("456webtel123")
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.LightGreen


                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.LightGreen

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If

                        workbook.EndUpdate()

                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "New Deductee Details" Then
                    workbook = SpreadsheetControl1.Document
                    sheet = workbook.Worksheets("New Deductee Details")
                    ' Zero-based column 24 is Y, so this reads Y4. The typed value alone picks the
                    ' branch.
                    Dim ChkQoute As String = sheet.Cells(3, 24).DisplayText


                    Dim dwRdr As String
                    ' ToUpper on both sides makes this test ignore case, so "modify" and "MODIFY"
                    ' also match. The Deductee Details branches above compare with exact case.
                    If e.Value.ToString().ToUpper = "Modify".ToUpper Then
                        ' For example, modify typed in lower case in row index 8 gives dwRdr "9".
                        ' The protected arm then opens A9:R9, V9:W9 and AE9:AH9.
                        dwRdr = e.Cell.RowIndex + 1
                        Dim RangeName As String = "A" & dwRdr & ":R" & dwRdr
                        Dim RangeName1 As String = "V" & dwRdr & ":W" & dwRdr

                        ' AE:AH is opened only in the protected arm. The arm without protection
                        ' opens A:W and leaves AE:AH as they were.
                        Dim RangeName2 As String = "AE" & dwRdr & ":AH" & dwRdr
                        workbook.BeginUpdate()

                        If sheet.IsProtected = True Then
                            sheet.Unprotect("456webtel123")
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.Yellow

                            sheet.Range(RangeName1).Protection.Locked = False
                            sheet.Range(RangeName1).FillColor = Color.Yellow

                            sheet.Range(RangeName2).Protection.Locked = False
                            sheet.Range(RangeName2).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            ' A:W here also covers S:U, which the protected arm leaves untouched.
                            RangeName = "A" & dwRdr & ":W" & dwRdr
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.Yellow

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If

                        workbook.EndUpdate()

                    ElseIf e.Value.ToString().ToUpper = "Pan Modify".ToUpper Then

                        ' For example, PAN MODIFY in row index 8 on a protected sheet relocks
                        ' A9:W9 in white and then opens E9 in yellow.
                        dwRdr = e.Cell.RowIndex + 1
                        ' Column E is the only column left open here, and the rest of A:W is
                        ' relocked and whitened first.
                        Dim RangeName As String = "A" & dwRdr & ":W" & dwRdr
                        Dim RangeName2 As String = "E" & dwRdr & ":E" & dwRdr

                        workbook.BeginUpdate()

                        If sheet.IsProtected = True Then
                            sheet.Unprotect("456webtel123")
                            ' The lock and white fill go on first, so the later unlock of E, which
                            ' lies inside A:W, is the setting that remains.
                            sheet.Range(RangeName).Protection.Locked = True
                            sheet.Range(RangeName).FillColor = Color.White

                            sheet.Range(RangeName2).Protection.Locked = False
                            sheet.Range(RangeName2).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            ' When the sheet was not protected, only E changes, and the other
                            ' columns of the row keep their earlier state.
                            sheet.Range(RangeName2).Protection.Locked = False
                            sheet.Range(RangeName2).FillColor = Color.Yellow

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If

                        workbook.EndUpdate()

                    ElseIf e.Value.ToString().ToUpper = "Add".ToUpper Then
                        ' For example, Add in row index 8 opens A9:W9 and AE9:AH9 in light green
                        ' and leaves X:AD as they were.
                        dwRdr = e.Cell.RowIndex + 1
                        ' Add opens A:W and AE:AH in light green, the same ranges as the protected
                        ' Modify arm plus S:U.
                        Dim RangeName As String = "A" & dwRdr & ":W" & dwRdr
                        Dim RangeName2 As String = "AE" & dwRdr & ":AH" & dwRdr

                        workbook.BeginUpdate()

                        If sheet.IsProtected = True Then
                            sheet.Unprotect("456webtel123")
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.LightGreen


                            sheet.Range(RangeName2).Protection.Locked = False
                            sheet.Range(RangeName2).FillColor = Color.LightGreen
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.LightGreen

                            sheet.Range(RangeName2).Protection.Locked = False
                            sheet.Range(RangeName2).FillColor = Color.LightGreen

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If

                        workbook.EndUpdate()

                    End If

                End If
            ElseIf FormName = "27Q" Then
                If workbook.Worksheets.ActiveWorksheet.Name = "Deductor Details" Then
                    workbook = SpreadsheetControl1.Document
                    sheetDeductor = workbook.Worksheets("Deductor Details")

                    If sheetDeductor.Cells(1, 2).DisplayText = "Modify without TAN" Then
                        workbook.BeginUpdate()
                        If sheetDeductor.IsProtected = True Then
                            sheetDeductor.Unprotect("456webtel123")
                        End If
                        sheetDeductor.Range("B1:B1").Protection.Locked = True
                        sheetDeductor.Range("B1:B1").FillColor = Color.Gray
                        sheetDeductor.Range("B16:B16").Protection.Locked = False
                        sheetDeductor.Range("B16:B16").FillColor = Color.Gray

                        sheetDeductor.Range("C15:C15").Protection.Locked = False
                        sheetDeductor.Range("C15:C15").FillColor = Color.Yellow
                        sheetDeductor.Range("B2:B44").Protection.Locked = False
                        sheetDeductor.Range("B2:B44").FillColor = Color.Yellow
                        sheetDeductor.Range("B39:B39").Protection.Locked = True
                        sheetDeductor.Range("B39:B39").FillColor = Color.Gray
                        sheetDeductor.Range("B47:B52").Protection.Locked = False
                        sheetDeductor.Range("B47:B52").FillColor = Color.Yellow

                        sheetDeductor.Range("B29:B32").Protection.Locked = True
                        sheetDeductor.Range("B29:B32").FillColor = Color.Gray
                        sheetDeductor.Range("B45:B45").Protection.Locked = True
                        sheetDeductor.Range("B45:B45").FillColor = Color.Gray
                        sheetDeductor.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        workbook.EndUpdate()
                    Else
                        workbook.BeginUpdate()
                        sheetDeductor.Unprotect("456webtel123")
                        sheetDeductor.Range("B1:B1").Protection.Locked = True
                        sheetDeductor.Range("B1:B1").FillColor = Color.White
                        sheetDeductor.Range("B16:B16").Protection.Locked = True
                        sheetDeductor.Range("B16:B16").FillColor = Color.White

                        sheetDeductor.Range("C15:C15").Protection.Locked = False
                        sheetDeductor.Range("C15:C15").FillColor = Color.Yellow
                        sheetDeductor.Range("B2:B44").Protection.Locked = True
                        sheetDeductor.Range("B2:B44").FillColor = Color.White
                        sheetDeductor.Range("B16:B16").Protection.Locked = False
                        sheetDeductor.Range("B16:B16").FillColor = Color.Yellow
                        sheetDeductor.Range("B39:B39").Protection.Locked = True
                        sheetDeductor.Range("B39:B39").FillColor = Color.White
                        sheetDeductor.Range("B47:B52").Protection.Locked = True
                        sheetDeductor.Range("B47:B52").FillColor = Color.White

                        sheetDeductor.Range("B29:B32").Protection.Locked = True
                        sheetDeductor.Range("B29:B32").FillColor = Color.White
                        sheetDeductor.Range("B45:B45").Protection.Locked = True
                        sheetDeductor.Range("B45:B45").FillColor = Color.White

                        sheetDeductor.Range("B47:B52").Protection.Locked = False
                        sheetDeductor.Range("B47:B52").FillColor = Color.Yellow

                        sheetDeductor.Range("B54:B57").Protection.Locked = True
                        sheetDeductor.Range("B54:B57").FillColor = Color.White

                        sheetDeductor.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        workbook.EndUpdate()
                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then
                    workbook = SpreadsheetControl1.Document
                    sheetChallan = workbook.Worksheets("Challan Details")
                    ' Zero-based column 29 is AD, so this reads the fixed cell AD4. The branch
                    ' test uses the typed value and AV of the edited row instead.
                    Dim ChkQoute As String = sheetChallan.Cells(3, 29).DisplayText
                    Dim ChkType As String = sheetChallan.Cells(e.RowIndex, 47).DisplayText
                    Dim f As String = e.Cell.RowIndex + 1
                    Dim RangeName As String = "A" & f & ":Y" & f

                    If e.Value.ToString = "Modify" And ChkType = "U" Then

                        workbook.BeginUpdate()

                        If sheetChallan.IsProtected = True Then
                            sheetChallan.Unprotect("456webtel123")
                            sheetChallan.Range(RangeName).Protection.Locked = False
                            sheetChallan.Range(RangeName).FillColor = Color.Yellow
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            sheetChallan.Range(RangeName).Protection.Locked = False
                            sheetChallan.Range(RangeName).FillColor = Color.Yellow
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If
                        workbook.EndUpdate()

                    ElseIf e.Value.ToString = "Modify" And ChkType = "M" Then

                        ' MsgBox is modal, so the cells are unlocked only after the user closes
                        ' it. In the 26Q branch the message comes after the change instead.
                        MsgBox("For Matched/Provisionally Booked Challan modify is allowed only for Section code,Interest and others (Interest and others Amount auto fill columns).")

                        ' f is set again from the same row index, so it keeps its earlier value.
                        ' The year test below then replaces RangeName.
                        f = e.Cell.RowIndex + 1
                        ' RangeName1 is declared without a value. It is assigned only in the
                        ' before-2026 arm and read only under the same Val(AccYear) test below.
                        Dim RangeName1 As String
                        If Val(AccYear) >= 2026 Then
                            ' From 2026 on, V:W is opened as one range, the same columns as in
                            ' 26Q.
                            RangeName = "V" & f & ":W" & f
                        Else
                            RangeName = "V" & f & ":V" & f
                            RangeName1 = "B" & f & ":B" & f
                        End If

                        workbook.BeginUpdate()

                        If sheetChallan.IsProtected = True Then
                            sheetChallan.Unprotect("456webtel123")
                            If Val(AccYear) >= 2026 Then
                                sheetChallan.Range(RangeName).Protection.Locked = False
                                sheetChallan.Range(RangeName).FillColor = Color.Yellow
                            Else
                                sheetChallan.Range(RangeName).Protection.Locked = False
                                sheetChallan.Range(RangeName).FillColor = Color.Yellow

                                ' Column B is opened only for years before 2026. For a year text
                                ' such as 2026-27, B stays as it was.
                                sheetChallan.Range(RangeName1).Protection.Locked = False
                                sheetChallan.Range(RangeName1).FillColor = Color.Yellow
                            End If

                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            If Val(AccYear) >= 2026 Then
                                sheetChallan.Range(RangeName).Protection.Locked = False
                                sheetChallan.Range(RangeName).FillColor = Color.Yellow
                            Else
                                sheetChallan.Range(RangeName).Protection.Locked = False
                                sheetChallan.Range(RangeName).FillColor = Color.Yellow

                                sheetChallan.Range(RangeName1).Protection.Locked = False
                                sheetChallan.Range(RangeName1).FillColor = Color.Yellow
                            End If

                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If


                        workbook.EndUpdate()

                    ElseIf e.Value.ToString() = "Add" Then

                        f = e.Cell.RowIndex + 1
                        ' These two lines rebuild the same A:Y range that RangeName already held,
                        ' so Add opens the full row width.
                        RangeName = "A" & f & ":Y" & f
                        workbook.BeginUpdate()

                        If sheetChallan.IsProtected = True Then
                            sheetChallan.Unprotect("456webtel123")

                            sheetChallan.Range(RangeName).Protection.Locked = False
                            sheetChallan.Range(RangeName).FillColor = Color.LightGreen


                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            sheetChallan.Range(RangeName).Protection.Locked = False
                            sheetChallan.Range(RangeName).FillColor = Color.LightGreen

                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If


                        workbook.EndUpdate()

                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Then
                    workbook = SpreadsheetControl1.Document
                    sheet = workbook.Worksheets("Deductee Details")
                    Dim ChkQoute As String = sheet.Cells(3, 22).DisplayText


                    Dim dwRdr As String
                    ' As in 26Q, the sheet is not protected before the tests. Here, though, both
                    ' IsProtected arms open the same three ranges, so the result is the same
                    ' either way apart from the Unprotect call.
                    If e.Value.ToString() = "Modify" Then
                        ' For example, Modify in row index 2 gives dwRdr "3". It opens A3:R3,
                        ' T3:U3 and AC3:AZ3 in yellow.
                        dwRdr = e.Cell.RowIndex + 1
                        ' AC:AZ is opened together with A:R and T:U, and column S stays as it was.
                        ' Unlike 26Q, both arms here open the same three ranges.
                        Dim RangeNameFirstA As String = "AC" & dwRdr & ":AZ" & dwRdr
                        Dim RangeName As String = "A" & dwRdr & ":R" & dwRdr
                        Dim RangeName1 As String = "T" & dwRdr & ":U" & dwRdr
                        workbook.BeginUpdate()

                        If sheet.IsProtected = True Then
                            sheet.Unprotect("456webtel123")
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.Yellow

                            sheet.Range(RangeName1).Protection.Locked = False
                            sheet.Range(RangeName1).FillColor = Color.Yellow


                            sheet.Range(RangeNameFirstA).Protection.Locked = False
                            sheet.Range(RangeNameFirstA).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.Yellow

                            sheet.Range(RangeName1).Protection.Locked = False
                            sheet.Range(RangeName1).FillColor = Color.Yellow


                            sheet.Range(RangeNameFirstA).Protection.Locked = False
                            sheet.Range(RangeNameFirstA).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If

                        workbook.EndUpdate()

                    ElseIf e.Value.ToString() = "Pan Modify" Then

                        ' For example, Pan Modify in row index 2 on a protected sheet relocks
                        ' A3:U3 in white and reopens C3 in yellow.
                        dwRdr = e.Cell.RowIndex + 1
                        Dim RangeName As String = "A" & dwRdr & ":U" & dwRdr
                        Dim RangeName2 As String = "C" & dwRdr & ":C" & dwRdr

                        workbook.BeginUpdate()

                        If sheet.IsProtected = True Then
                            sheet.Unprotect("456webtel123")
                            ' A:U stops before AC:AZ. A row opened earlier by Modify or Add
                            ' therefore keeps its AC:AZ block open after a Pan Modify.
                            sheet.Range(RangeName).Protection.Locked = True
                            sheet.Range(RangeName).FillColor = Color.White

                            sheet.Range(RangeName2).Protection.Locked = False
                            sheet.Range(RangeName2).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            sheet.Range(RangeName2).Protection.Locked = False
                            sheet.Range(RangeName2).FillColor = Color.Yellow

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If

                        workbook.EndUpdate()

                    ElseIf e.Value.ToString() = "Add" Then
                        ' For example, Add in row index 2 opens A3:U3 and AC3:AZ3 in light green
                        ' and leaves V:AB as they were.
                        dwRdr = e.Cell.RowIndex + 1
                        ' Add opens A:U, S included, and the same AC:AZ block as Modify.
                        Dim RangeName As String = "A" & dwRdr & ":U" & dwRdr
                        Dim RangeNameFirstA As String = "AC" & dwRdr & ":AZ" & dwRdr
                        workbook.BeginUpdate()

                        If sheet.IsProtected = True Then
                            sheet.Unprotect("456webtel123")
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.LightGreen


                            sheet.Range(RangeNameFirstA).Protection.Locked = False
                            sheet.Range(RangeNameFirstA).FillColor = Color.LightGreen
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.LightGreen

                            sheet.Range(RangeNameFirstA).Protection.Locked = False
                            sheet.Range(RangeNameFirstA).FillColor = Color.LightGreen

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If

                        workbook.EndUpdate()

                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "New Deductee Details" Then
                    workbook = SpreadsheetControl1.Document
                    sheet = workbook.Worksheets("New Deductee Details")
                    Dim ChkQoute As String = sheet.Cells(3, 24).DisplayText


                    Dim dwRdr As String
                    ' This test compares with exact case, while the Pan Modify test below ignores
                    ' case.
                    If e.Value.ToString() = "Modify" Then
                        ' For example, Modify in row index 10 gives dwRdr "11". It opens A11:R11,
                        ' V11:W11 and AE11:BA11.
                        dwRdr = e.Cell.RowIndex + 1
                        ' On this sheet the extra block runs AE:BA, and A:R with V:W leave S:U as
                        ' they were.
                        Dim RangeNameFirstA As String = "AE" & dwRdr & ":BA" & dwRdr
                        Dim RangeName As String = "A" & dwRdr & ":R" & dwRdr
                        Dim RangeName1 As String = "V" & dwRdr & ":W" & dwRdr
                        workbook.BeginUpdate()

                        If sheet.IsProtected = True Then
                            sheet.Unprotect("456webtel123")
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.Yellow

                            sheet.Range(RangeName1).Protection.Locked = False
                            sheet.Range(RangeName1).FillColor = Color.Yellow


                            sheet.Range(RangeNameFirstA).Protection.Locked = False
                            sheet.Range(RangeNameFirstA).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.Yellow

                            sheet.Range(RangeName1).Protection.Locked = False
                            sheet.Range(RangeName1).FillColor = Color.Yellow


                            sheet.Range(RangeNameFirstA).Protection.Locked = False
                            sheet.Range(RangeNameFirstA).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If

                        workbook.EndUpdate()

                    ElseIf e.Value.ToString().ToUpper = "Pan Modify".ToUpper Then

                        ' For example, pan modify typed in lower case still matches. In row index
                        ' 10 on a protected sheet, it relocks A11:W11 and reopens E11.
                        dwRdr = e.Cell.RowIndex + 1
                        Dim RangeName As String = "A" & dwRdr & ":W" & dwRdr
                        Dim RangeName2 As String = "E" & dwRdr & ":E" & dwRdr

                        workbook.BeginUpdate()

                        If sheet.IsProtected = True Then
                            sheet.Unprotect("456webtel123")
                            ' A:W stops before AE:BA, so the extra block opened by Modify or Add
                            ' stays open after a Pan Modify.
                            sheet.Range(RangeName).Protection.Locked = True
                            sheet.Range(RangeName).FillColor = Color.White

                            sheet.Range(RangeName2).Protection.Locked = False
                            sheet.Range(RangeName2).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            sheet.Range(RangeName2).Protection.Locked = False
                            sheet.Range(RangeName2).FillColor = Color.Yellow

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If

                        workbook.EndUpdate()

                    ElseIf e.Value.ToString() = "Add" Then
                        dwRdr = e.Cell.RowIndex + 1
                        ' For example, Add in row index 10 opens A11:W11 and AE11:BA11 in light
                        ' green and leaves X:AD as they were.
                        Dim RangeName As String = "A" & dwRdr & ":W" & dwRdr
                        Dim RangeNameFirstA As String = "AE" & dwRdr & ":BA" & dwRdr
                        workbook.BeginUpdate()

                        If sheet.IsProtected = True Then
                            sheet.Unprotect("456webtel123")
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.LightGreen


                            sheet.Range(RangeNameFirstA).Protection.Locked = False
                            sheet.Range(RangeNameFirstA).FillColor = Color.LightGreen
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.LightGreen

                            sheet.Range(RangeNameFirstA).Protection.Locked = False
                            sheet.Range(RangeNameFirstA).FillColor = Color.LightGreen

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If

                        workbook.EndUpdate()

                    End If
                End If
            ElseIf FormName = "27EQ" Then
                ' For 27EQ, the header test looks for a sheet named Collector Details. An active
                ' sheet named Deductor Details matches no branch under this form.
                If workbook.Worksheets.ActiveWorksheet.Name = "Collector Details" Then
                    workbook = SpreadsheetControl1.Document
                    ' The 27EQ header sheet is named "Collector Details" but is held in
                    ' sheetDeductor and gets the same cell layout as Deductor Details.
                    sheetDeductor = workbook.Worksheets("Collector Details")

                    If sheetDeductor.Cells(1, 2).DisplayText = "Modify without TAN" Then
                        workbook.BeginUpdate()
                        If sheetDeductor.IsProtected = True Then
                            sheetDeductor.Unprotect("456webtel123")
                        End If
                        sheetDeductor.Range("B1:B1").Protection.Locked = True
                        sheetDeductor.Range("B1:B1").FillColor = Color.Gray
                        sheetDeductor.Range("B16:B16").Protection.Locked = False
                        sheetDeductor.Range("B16:B16").FillColor = Color.Gray

                        sheetDeductor.Range("C15:C15").Protection.Locked = False
                        sheetDeductor.Range("C15:C15").FillColor = Color.Yellow
                        sheetDeductor.Range("B2:B44").Protection.Locked = False
                        sheetDeductor.Range("B2:B44").FillColor = Color.Yellow
                        sheetDeductor.Range("B39:B39").Protection.Locked = True
                        sheetDeductor.Range("B39:B39").FillColor = Color.Gray
                        sheetDeductor.Range("B47:B52").Protection.Locked = False
                        sheetDeductor.Range("B47:B52").FillColor = Color.Yellow

                        sheetDeductor.Range("B29:B32").Protection.Locked = True
                        sheetDeductor.Range("B29:B32").FillColor = Color.Gray
                        sheetDeductor.Range("B45:B45").Protection.Locked = True
                        sheetDeductor.Range("B45:B45").FillColor = Color.Gray
                        sheetDeductor.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        workbook.EndUpdate()
                    Else
                        workbook.BeginUpdate()
                        sheetDeductor.Unprotect("456webtel123")
                        sheetDeductor.Range("B1:B1").Protection.Locked = True
                        sheetDeductor.Range("B1:B1").FillColor = Color.White
                        sheetDeductor.Range("B16:B16").Protection.Locked = True
                        sheetDeductor.Range("B16:B16").FillColor = Color.White

                        sheetDeductor.Range("C15:C15").Protection.Locked = False
                        sheetDeductor.Range("C15:C15").FillColor = Color.Yellow
                        sheetDeductor.Range("B2:B44").Protection.Locked = True
                        sheetDeductor.Range("B2:B44").FillColor = Color.White
                        sheetDeductor.Range("B16:B16").Protection.Locked = False
                        sheetDeductor.Range("B16:B16").FillColor = Color.Yellow
                        sheetDeductor.Range("B39:B39").Protection.Locked = True
                        sheetDeductor.Range("B39:B39").FillColor = Color.White
                        sheetDeductor.Range("B47:B52").Protection.Locked = True
                        sheetDeductor.Range("B47:B52").FillColor = Color.White

                        sheetDeductor.Range("B29:B32").Protection.Locked = True
                        sheetDeductor.Range("B29:B32").FillColor = Color.White
                        sheetDeductor.Range("B45:B45").Protection.Locked = True
                        sheetDeductor.Range("B45:B45").FillColor = Color.White

                        sheetDeductor.Range("B47:B52").Protection.Locked = False
                        sheetDeductor.Range("B47:B52").FillColor = Color.Yellow

                        sheetDeductor.Range("B54:B57").Protection.Locked = True
                        sheetDeductor.Range("B54:B57").FillColor = Color.White

                        sheetDeductor.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        workbook.EndUpdate()
                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then
                    workbook = SpreadsheetControl1.Document
                    sheetChallan = workbook.Worksheets("Challan Details")
                    ' Zero-based column 30 is AE, so this reads AE4, one column to the right of
                    ' the cell read for 26Q and 27Q.
                    Dim ChkQoute As String = sheetChallan.Cells(3, 30).DisplayText
                    Dim ChkType As String = sheetChallan.Cells(e.RowIndex, 47).DisplayText
                    ' For example, row index 12 gives f "13", so RangeName becomes A13:Y13.
                    Dim f As String = e.Cell.RowIndex + 1
                    Dim RangeName As String = "A" & f & ":Y" & f

                    ' As in 26Q and 27Q, the typed value and column AV of the edited row choose
                    ' the branch.
                    If e.Value.ToString = "Modify" And ChkType = "U" Then

                        workbook.BeginUpdate()

                        If sheetChallan.IsProtected = True Then
                            sheetChallan.Unprotect("456webtel123")
                            sheetChallan.Range(RangeName).Protection.Locked = False
                            sheetChallan.Range(RangeName).FillColor = Color.Yellow
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            sheetChallan.Range(RangeName).Protection.Locked = False
                            sheetChallan.Range(RangeName).FillColor = Color.Yellow
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If
                        workbook.EndUpdate()

                    ElseIf e.Value.ToString = "Modify" And ChkType = "M" Then

                        ' This message appears before any range changes, as in 27Q.
                        MsgBox("For Matched/Provisionally Booked Challan modify is allowed only for Section code,Interest and others (Interest and others Amount auto fill columns).")

                        f = e.Cell.RowIndex + 1
                        Dim RangeName1 As String
                        If Val(AccYear) >= 2026 Then
                            ' 27EQ opens U:V from 2026, one column to the left of the V:W used by
                            ' 26Q and 27Q. Before 2026 it opens V and B like them.
                            RangeName = "U" & f & ":V" & f
                        Else
                            ' For example, a year before 2026 with row index 12 opens V13 and B13.
                            RangeName = "V" & f & ":V" & f
                            RangeName1 = "B" & f & ":B" & f
                        End If

                        workbook.BeginUpdate()

                        If sheetChallan.IsProtected = True Then
                            sheetChallan.Unprotect("456webtel123")
                            ' RangeName, either U:V or V, is opened before the year test. Column B
                            ' is opened afterwards, and only when the year is before 2026.
                            sheetChallan.Range(RangeName).Protection.Locked = False
                            sheetChallan.Range(RangeName).FillColor = Color.Yellow
                            ' This is the same year test as above, so RangeName1 is read only when
                            ' it was assigned.
                            If Val(AccYear) < 2026 Then
                                sheetChallan.Range(RangeName1).Protection.Locked = False
                                sheetChallan.Range(RangeName1).FillColor = Color.Yellow
                            End If
                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            sheetChallan.Range(RangeName).Protection.Locked = False
                            sheetChallan.Range(RangeName).FillColor = Color.Yellow
                            If Val(AccYear) < 2026 Then
                                sheetChallan.Range(RangeName1).Protection.Locked = False
                                sheetChallan.Range(RangeName1).FillColor = Color.Yellow
                            End If

                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If


                        workbook.EndUpdate()

                    ElseIf e.Value.ToString() = "Add" Then

                        ' f and RangeName are rebuilt with the values they already held, which
                        ' span A to Y of the edited row.
                        f = e.Cell.RowIndex + 1
                        RangeName = "A" & f & ":Y" & f
                        workbook.BeginUpdate()

                        If sheetChallan.IsProtected = True Then
                            sheetChallan.Unprotect("456webtel123")

                            sheetChallan.Range(RangeName).Protection.Locked = False
                            sheetChallan.Range(RangeName).FillColor = Color.LightGreen


                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            sheetChallan.Range(RangeName).Protection.Locked = False
                            sheetChallan.Range(RangeName).FillColor = Color.LightGreen

                            sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If


                        workbook.EndUpdate()

                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Collectee Details" Then
                    workbook = SpreadsheetControl1.Document
                    sheet = workbook.Worksheets("Collectee Details")
                    ' W4 is read here, as on the Deductee sheets, and the tests below use only the
                    ' typed value.
                    Dim ChkQoute As String = sheet.Cells(3, 22).DisplayText


                    ' These Collectee Details tests compare with exact case. The New Collectee
                    ' Details tests below ignore case.
                    If e.Value.ToString() = "Modify" Then
                        ' For example, Modify in row index 3 gives dwRdr "4". It opens A4:S4, U4
                        ' and AD4:AT4 in yellow.
                        Dim dwRdr As String = e.Cell.RowIndex + 1
                        Dim RangeName As String = "A" & dwRdr & ":S" & dwRdr
                        ' Column T, between S and U, is not opened; U is opened separately.
                        Dim RangeName1 As String = "AD" & dwRdr & ":AT" & dwRdr
                        Dim RangeName2 As String = "U" & dwRdr & ":U" & dwRdr
                        workbook.BeginUpdate()

                        If sheet.IsProtected = True Then
                            sheet.Unprotect("456webtel123")
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.Yellow

                            sheet.Range(RangeName2).Protection.Locked = False
                            sheet.Range(RangeName2).FillColor = Color.Yellow

                            sheet.Range(RangeName1).Protection.Locked = False
                            sheet.Range(RangeName1).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.Yellow

                            sheet.Range(RangeName2).Protection.Locked = False
                            sheet.Range(RangeName2).FillColor = Color.Yellow

                            sheet.Range(RangeName1).Protection.Locked = False
                            sheet.Range(RangeName1).FillColor = Color.Yellow

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If

                        workbook.EndUpdate()

                    ElseIf e.Value.ToString() = "Pan Modify" Then

                        ' For example, Pan Modify in row index 3 on a protected sheet relocks
                        ' A4:U4 in white and reopens C4. AD4:AT4 is left as it was.
                        Dim dwRdr As String = e.Cell.RowIndex + 1
                        ' The full row is relocked and whitened before C is reopened, when the
                        ' sheet was protected.
                        Dim RangeName As String = "A" & dwRdr & ":U" & dwRdr
                        Dim RangeName2 As String = "C" & dwRdr & ":C" & dwRdr

                        workbook.BeginUpdate()

                        If sheet.IsProtected = True Then
                            sheet.Unprotect("456webtel123")
                            sheet.Range(RangeName).Protection.Locked = True
                            sheet.Range(RangeName).FillColor = Color.White

                            sheet.Range(RangeName2).Protection.Locked = False
                            sheet.Range(RangeName2).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            sheet.Range(RangeName2).Protection.Locked = False
                            sheet.Range(RangeName2).FillColor = Color.Yellow

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If

                        workbook.EndUpdate()

                    ElseIf e.Value.ToString() = "Add" Then
                        ' For example, Add in row index 3 opens A4:U4 and AD4:AT4 in light green
                        ' and leaves V:AC as they were.
                        Dim dwRdr As String = e.Cell.RowIndex + 1
                        ' Add opens A:U as one block, so T is opened here although Modify leaves
                        ' it out.
                        Dim RangeName As String = "A" & dwRdr & ":U" & dwRdr
                        Dim RangeName1 As String = "AD" & dwRdr & ":AT" & dwRdr
                        workbook.BeginUpdate()

                        If sheet.IsProtected = True Then
                            sheet.Unprotect("456webtel123")
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.LightGreen


                            sheet.Range(RangeName1).Protection.Locked = False
                            sheet.Range(RangeName1).FillColor = Color.LightGreen
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.LightGreen

                            sheet.Range(RangeName1).Protection.Locked = False
                            sheet.Range(RangeName1).FillColor = Color.LightGreen

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If

                        workbook.EndUpdate()

                    End If
                ElseIf workbook.Worksheets.ActiveWorksheet.Name = "New Collectee Details" Then
                    workbook = SpreadsheetControl1.Document
                    sheet = workbook.Worksheets("New Collectee Details")
                    ' Y4 is read here, the same cell as on New Deductee Details.
                    Dim ChkQoute As String = sheet.Cells(3, 24).DisplayText


                    ' ToUpper() on both sides makes all three tests in this branch ignore case, so
                    ' MODIFY or add also match.
                    If e.Value.ToString().ToUpper() = "Modify".ToUpper Then
                        ' For example, Modify in row index 6 gives dwRdr "7". It opens A7:S7, W7
                        ' and AF7:AV7 in yellow.
                        Dim dwRdr As String = e.Cell.RowIndex + 1
                        Dim RangeName As String = "A" & dwRdr & ":S" & dwRdr
                        ' Column W is opened on its own, and T:V stay as they were. AF:AV is the
                        ' extra block on this sheet.
                        Dim RangeName2 As String = "W" & dwRdr & ":W" & dwRdr

                        Dim RangeName1 As String = "AF" & dwRdr & ":AV" & dwRdr
                        workbook.BeginUpdate()

                        If sheet.IsProtected = True Then
                            sheet.Unprotect("456webtel123")
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.Yellow

                            sheet.Range(RangeName2).Protection.Locked = False
                            sheet.Range(RangeName2).FillColor = Color.Yellow

                            sheet.Range(RangeName1).Protection.Locked = False
                            sheet.Range(RangeName1).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.Yellow

                            sheet.Range(RangeName2).Protection.Locked = False
                            sheet.Range(RangeName2).FillColor = Color.Yellow

                            sheet.Range(RangeName1).Protection.Locked = False
                            sheet.Range(RangeName1).FillColor = Color.Yellow

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If

                        workbook.EndUpdate()

                    ElseIf e.Value.ToString().ToUpper() = "Pan Modify".ToUpper Then

                        ' For example, pan modify in row index 6 on a protected sheet relocks
                        ' A7:W7 and reopens E7. AF7:AV7 keeps its state.
                        Dim dwRdr As String = e.Cell.RowIndex + 1
                        ' Column E is the PAN column here, as on New Deductee Details; the rest of
                        ' A:W is relocked first.
                        Dim RangeName As String = "A" & dwRdr & ":W" & dwRdr
                        Dim RangeName2 As String = "E" & dwRdr & ":E" & dwRdr

                        workbook.BeginUpdate()

                        If sheet.IsProtected = True Then
                            sheet.Unprotect("456webtel123")
                            sheet.Range(RangeName).Protection.Locked = True
                            sheet.Range(RangeName).FillColor = Color.White

                            sheet.Range(RangeName2).Protection.Locked = False
                            sheet.Range(RangeName2).FillColor = Color.Yellow
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            sheet.Range(RangeName2).Protection.Locked = False
                            sheet.Range(RangeName2).FillColor = Color.Yellow

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If

                        workbook.EndUpdate()

                    ElseIf e.Value.ToString().ToUpper() = "Add".ToUpper Then
                        ' For example, Add in row index 6 opens A7:W7 and AF7:AV7 in light green
                        ' and leaves X:AE as they were.
                        Dim dwRdr As String = e.Cell.RowIndex + 1
                        ' Add opens A:W, including T:V, and the same AF:AV block as Modify.
                        Dim RangeName As String = "A" & dwRdr & ":W" & dwRdr
                        Dim RangeName1 As String = "AF" & dwRdr & ":AV" & dwRdr
                        workbook.BeginUpdate()

                        If sheet.IsProtected = True Then
                            sheet.Unprotect("456webtel123")
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.LightGreen


                            sheet.Range(RangeName1).Protection.Locked = False
                            sheet.Range(RangeName1).FillColor = Color.LightGreen
                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        Else
                            sheet.Range(RangeName).Protection.Locked = False
                            sheet.Range(RangeName).FillColor = Color.LightGreen

                            sheet.Range(RangeName1).Protection.Locked = False
                            sheet.Range(RangeName1).FillColor = Color.LightGreen

                            sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default - WorksheetProtectionPermissions.FormatCells)
                        End If

                        workbook.EndUpdate()

                    End If
                End If
            End If

            ' This line runs whenever no exception was raised, whether or not any branch matched
            ' the form, the sheet or the typed value.
            CreateLog("Step -1 -End", "SpreadsheetControl1_CellValueChanged", "Revise26QNew")
        Catch ex As Exception
            ' Any exception raised in the branches is shown as a message box and not rethrown. The
            ' handler then returns without writing the closing log line.
            MsgBox(ex.Message.ToString())
        End Try
    End Sub
End Class
