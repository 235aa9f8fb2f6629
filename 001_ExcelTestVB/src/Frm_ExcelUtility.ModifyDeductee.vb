Imports ExcelTestVB.Frm_ExcelUtility
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Pdf.Native
Imports DevExpress.Utils
Imports DevExpress.XtraSpreadsheet.Model

Partial Public Class Frm_ExcelUtility


    ''' <summary>
    ''' Handles the Modify Deductee menu item. For each row in the first selected range, it writes
    ''' "Modify" into the form's marker column, clears the Locked flag on the form's editable
    ''' columns and fills them yellow, then leaves the sheet protected. Which rows qualify depends
    ''' on which filter option is checked.
    ''' </summary>
    Private Sub ModifyDeducteeMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ModifyDeducteeMenuItem1.Click
        ' CurrentRow only seeds the first range strings in each form branch. Every row loop
        ' rebuilds those strings from Srno before any range is touched, so the active cell's row
        ' never decides which rows change.
        Dim CurrentRow As String
        ' RowIndex is zero-based and A1 references are one-based, so one is added. For example,
        ' RowIndex 4 gives "5", which builds "A5:K5". The value is converted to a String
        ' implicitly.
        CurrentRow = SpreadsheetControl1.ActiveCell.RowIndex + 1

        ' Both range strings are unlocked and filled yellow when a row matches. Neither is ever
        ' set to Locked = True here; cells outside them keep whatever lock state they already had.
        Dim MdfyLoockRange As String = ""
        Dim MdfyUnLoockRange As String = ""
        ' AlldedRange is used only in the 26Q branch, where it holds that form's third editable
        ' block for the current row.
        Dim AlldedRange As String = ""
        ' FromRowNo and ToRowNo start at 0 and are replaced by the one-based bounds of the first
        ' selected area before any loop runs.
        Dim FromRowNo As Integer = 0
        Dim ToRowNo As Integer = 0
        ' Srno is the one-based row used in the A1 range strings. Srno - 1 is the zero-based row
        ' passed to Cells, so one counter drives both kinds of addressing.
        Dim Srno As Integer
        Dim Deducteename As String
        Dim DeducteePAN As String
        ' SelectedRanges receives the control's selection as a list, and only its first entry is
        ' read.
        Dim SelectedRanges As IList(Of Range)

        ' The deductee text and PAN text are read once, before the loop, and compared with every
        ' row. Only the cell side is trimmed, so a combo value with a trailing space never
        ' matches.
        Deducteename = cboDeductee.Text
        ' DeducteePAN is compared with the trimmed DisplayText of the PAN column. A box holding
        ' "ABCDE1234F " with a trailing space fails every row even when the cell shows the same
        ' letters.
        DeducteePAN = txtPAN.Text
        ' With no PAN, challan or deductee name to match, every selected row is marked.
        Dim MarkAllSelected As Boolean = rdoPAN.Checked = False And rbochallanno.Checked = False And (rdoNameofParty.Checked = False Or Deducteename.Trim = "" Or Deducteename = "Select Deductee")

        ' GetSelectedRanges gives one Range per selected area. A single block from B3 to D5 gives
        ' one entry with TopRowIndex 2 and BottomRowIndex 4.
        SelectedRanges = SpreadsheetControl1.GetSelectedRanges()

        ' The loop exits after the first range, so with a multi-area selection only the rows of
        ' the first area are processed. Rows are one-based and inclusive; selecting rows 3 to 5
        ' gives From = 3, To = 5.
        For Each Selectrag In SelectedRanges
            ' BottomRowIndex is never below TopRowIndex, so each For loop below runs at least
            ' once. A single selected cell at row index 6 gives From = To = 7 and one iteration.
            ToRowNo = Selectrag.BottomRowIndex + 1
            FromRowNo = Selectrag.TopRowIndex + 1
            Exit For
        Next

        ' Each form has its own column layout, so ranges and cell indexes are fixed per form. A
        ' FormName that matches none of the branches leaves the sheet untouched.
        If FormName = "24Q" Then
            ' This A:K string is the same shape the loop rebuilds per row. It is overwritten
            ' before first use, so changing it alone changes nothing.
            MdfyLoockRange = "A" & CurrentRow & ":K" & CurrentRow
            MdfyUnLoockRange = "M" & CurrentRow & ":P" & CurrentRow

            ' BeginUpdate batches all the lock and fill changes until EndUpdate. Every branch that
            ' calls BeginUpdate must reach its EndUpdate.
            workbook.BeginUpdate()
            ' The sheet is unprotected with the same password that Protect uses at the end of this
            ' branch. Locked flags only restrict editing while the sheet is protected.
            If sheet.IsProtected Then
                ' Unprotect comes before the loop, so the marker writes and lock changes for every
                ' row happen while the sheet is open, and protection is restored only once, after
                ' the last row.
                sheet.Unprotect("456webtel123")
                ' The bounds are inclusive. From = 7 and To = 9 runs three times, building
                ' "A7:K7", "A8:K8" and "A9:K9", while Cells uses row indexes 6, 7 and 8.
                For Srno = FromRowNo To ToRowNo
                    MdfyLoockRange = "A" & Srno & ":K" & Srno
                    MdfyUnLoockRange = "M" & Srno & ":P" & Srno

                    ' Conditions are joined with VB And, which does not short-circuit, so the cell
                    ' text is read even when the PAN box is empty. The trimmed cell text must
                    ' equal the box text exactly, including case; spaces around the box text
                    ' prevent a match. For 24Q, Cells(row, 3) is column D, name is column E (index
                    ' 4), challan number is column L (index 11) and the marker is column V (index
                    ' 21).
                    If DeducteePAN.Trim <> "" And sheet.Cells(Srno - 1, 3).DisplayText.Trim = DeducteePAN And rdoPAN.Checked = True Then
                        ' Srno is one-based and Cells takes a zero-based row, hence Srno - 1. Row
                        ' 5 becomes index 4.
                        sheet.Cells(Srno - 1, 21).SetValue("Modify")
                        ' Column L, which holds the challan number, lies between A:K and M:P and
                        ' is never unlocked here.
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        ' Every unlock is paired with a yellow fill, so the yellow cells are the
                        ' ones the handler made editable. A row that matches no branch keeps its
                        ' previous lock state and colour.
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        ' M:P is the second editable block for 24Q. It starts one column after the
                        ' challan column L, which stays locked.
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                    ElseIf Deducteename.Trim <> "" And sheet.Cells(Srno - 1, 4).DisplayText.Trim = Deducteename And rdoNameofParty.Checked = True Then
                        ' The name branch writes the same "Modify" marker to column V and unlocks
                        ' the same A:K and M:P blocks as a PAN match, so the row ends up in the
                        ' same state whichever test caught it.
                        sheet.Cells(Srno - 1, 21).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                    ElseIf Val(sheet.Cells(Srno - 1, 11).DisplayText.Trim) = Val(cboChallanNo.Text) And rbochallanno.Checked = True Then
                        sheet.Cells(Srno - 1, 21).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                    ElseIf MarkAllSelected Then
                        sheet.Cells(Srno - 1, 21).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                    End If
                Next
                ' Protect is applied again so that the cells cleared above are the only editable
                ' ones.
                sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
            Else
                ' When the sheet was not protected on entry, no Unprotect is needed. The loop
                ' repeats the four-way test of the protected branch unchanged, so both paths leave
                ' matching rows in the same state.
                For Srno = FromRowNo To ToRowNo
                    MdfyLoockRange = "A" & Srno & ":K" & Srno
                    MdfyUnLoockRange = "M" & Srno & ":P" & Srno

                    ' Same precedence as above: PAN, then name, then challan, then the fallback.
                    ' Only the first true condition acts on a row.
                    If DeducteePAN.Trim <> "" And sheet.Cells(Srno - 1, 3).DisplayText.Trim = DeducteePAN And rdoPAN.Checked = True Then
                        ' The marker write comes before the unlocks, which is fine because nothing
                        ' is protected during this loop.
                        sheet.Cells(Srno - 1, 21).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                    ElseIf Deducteename.Trim <> "" And sheet.Cells(Srno - 1, 4).DisplayText.Trim = Deducteename And rdoNameofParty.Checked = True Then
                        sheet.Cells(Srno - 1, 21).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                    ElseIf Val(sheet.Cells(Srno - 1, 11).DisplayText.Trim) = Val(cboChallanNo.Text) And rbochallanno.Checked = True Then
                        sheet.Cells(Srno - 1, 21).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                    ElseIf MarkAllSelected Then
                        sheet.Cells(Srno - 1, 21).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                    End If
                Next
                ' This branch also ends with Protect, so after the handler runs the sheet is
                ' protected whether or not it was protected on entry.
                sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
            End If
            ' EndUpdate comes after Protect, so re-protection falls inside the same update batch
            ' as the lock and fill changes for 24Q.
            workbook.EndUpdate()
        ElseIf FormName = "26Q" Then
            ' For 26Q the fixed block is A:R and the pre-2026 second block is T:U. The loop
            ' rebuilds both for each row and decides the layout year by year.
            MdfyLoockRange = "A" & CurrentRow & ":R" & CurrentRow
            MdfyUnLoockRange = "T" & CurrentRow & ":U" & CurrentRow
            ' Repeating AD on both sides gives a one-cell range, so "AD9:AD9" unlocks just that
            ' cell.
            AlldedRange = "AD" & CurrentRow & ":AD" & CurrentRow

            ' The 26Q branch opens its own BeginUpdate, which its EndUpdate closes after both
            ' protection paths.
            workbook.BeginUpdate()
            If sheet.IsProtected Then
                ' Unprotect is issued once for the whole 26Q row loop, as in the 24Q branch.
                sheet.Unprotect("456webtel123")
                ' AccYear is tested again for each row, but it does not change inside the loop, so
                ' every row gets the same layout.
                For Srno = FromRowNo To ToRowNo
                    ' AccYear is read with Val. Text that does not start with a number gives 0 and
                    ' selects the older layout. From 2026 on, the unlocked block moves from T:U to
                    ' V:W, and AlldedRange widens from AD to AE:AH.
                    If Val(AccYear) >= 2026 Then
                        ' A:R is the same in both layouts; only the second and third blocks move.
                        ' An AccYear of "2026-27" gives Val 2026 and takes this path, while
                        ' "2025-26" gives 2025 and takes the else path.
                        MdfyLoockRange = "A" & Srno & ":R" & Srno
                        MdfyUnLoockRange = "V" & Srno & ":W" & Srno
                        ' AE:AH is four columns, where the older layout uses the single cell AD.
                        AlldedRange = "AE" & Srno & ":AH" & Srno
                    Else
                        MdfyLoockRange = "A" & Srno & ":R" & Srno
                        MdfyUnLoockRange = "T" & Srno & ":U" & Srno
                        AlldedRange = "AD" & Srno & ":AD" & Srno
                    End If
                    ' For 26Q and later forms, column indexes are shifted by NewSectionColno. With
                    ' an offset of 0, PAN is index 2 (column C), name is index 4 (E), challan is
                    ' index 18 (S) and the marker is index 27 (AB). Column S lies just outside
                    ' A:R.
                    If DeducteePAN.Trim <> "" And sheet.Cells(Srno - 1, 2 + NewSectionColno).DisplayText.Trim = DeducteePAN And rdoPAN.Checked = True Then
                        ' With NewSectionColno 0 the marker goes to AB. An offset of 1 moves the
                        ' PAN read to D and the marker to AC, but the lettered ranges above stay
                        ' where they are.
                        sheet.Cells(Srno - 1, 27 + NewSectionColno).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                        ' AlldedRange is the third editable block for 26Q. It is unlocked on every
                        ' match path, not only for PAN.
                        sheet.Range(AlldedRange).Protection.Locked = False
                        sheet.Range(AlldedRange).FillColor = System.Drawing.Color.Yellow
                    ElseIf Deducteename.Trim <> "" And sheet.Cells(Srno - 1, 4 + NewSectionColno).DisplayText.Trim = Deducteename And rdoNameofParty.Checked = True Then
                        sheet.Cells(Srno - 1, 27 + NewSectionColno).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                        ' When the match is by name or challan, AlldedRange is unlocked for every
                        ' year, as it is for a PAN match and the fallback branch.
                        sheet.Range(AlldedRange).Protection.Locked = False
                        sheet.Range(AlldedRange).FillColor = System.Drawing.Color.Yellow
                    ElseIf Val(sheet.Cells(Srno - 1, 18 + NewSectionColno).DisplayText.Trim) = Val(cboChallanNo.Text) And rbochallanno.Checked = True Then
                        sheet.Cells(Srno - 1, 27 + NewSectionColno).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(AlldedRange).Protection.Locked = False
                        sheet.Range(AlldedRange).FillColor = System.Drawing.Color.Yellow
                    ElseIf MarkAllSelected Then
                        sheet.Cells(Srno - 1, 27 + NewSectionColno).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(AlldedRange).Protection.Locked = False
                        sheet.Range(AlldedRange).FillColor = System.Drawing.Color.Yellow
                    End If
                Next
                ' Protect restores protection after the loop, leaving only the yellow blocks
                ' editable on the marked rows.
                sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
            Else
                ' In the unprotected 26Q path the year check and the four match tests repeat the
                ' protected path, so only the missing Unprotect differs.
                For Srno = FromRowNo To ToRowNo
                    ' Val(AccYear) is evaluated on every row. Text that starts with a non-digit
                    ' gives 0 and always selects the older T:U and AD layout.
                    If Val(AccYear) >= 2026 Then
                        MdfyLoockRange = "A" & Srno & ":R" & Srno
                        MdfyUnLoockRange = "V" & Srno & ":W" & Srno
                        AlldedRange = "AE" & Srno & ":AH" & Srno
                    Else
                        MdfyLoockRange = "A" & Srno & ":R" & Srno
                        MdfyUnLoockRange = "T" & Srno & ":U" & Srno
                        AlldedRange = "AD" & Srno & ":AD" & Srno
                    End If
                    ' In the unprotected 26Q branch, PAN, name and challan are read with the
                    ' NewSectionColno offset, as is the marker column.
                    If DeducteePAN.Trim <> "" And sheet.Cells(Srno - 1, 2 + NewSectionColno).DisplayText.Trim = DeducteePAN And rdoPAN.Checked = True Then
                        ' The marker column keeps the NewSectionColno offset here, so the marker
                        ' follows the shifted PAN and name columns rather than the fixed range
                        ' letters.
                        sheet.Cells(Srno - 1, 27 + NewSectionColno).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                        ' The AD or AE:AH block is unlocked together with the other two, keeping
                        ' the three blocks in step on a PAN match.
                        sheet.Range(AlldedRange).Protection.Locked = False
                        sheet.Range(AlldedRange).FillColor = System.Drawing.Color.Yellow
                    ElseIf Deducteename.Trim <> "" And sheet.Cells(Srno - 1, 4 + NewSectionColno).DisplayText.Trim = Deducteename And rdoNameofParty.Checked = True Then
                        sheet.Cells(Srno - 1, 27 + NewSectionColno).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(AlldedRange).Protection.Locked = False
                        sheet.Range(AlldedRange).FillColor = System.Drawing.Color.Yellow
                    ElseIf Val(sheet.Cells(Srno - 1, 18 + NewSectionColno).DisplayText.Trim) = Val(cboChallanNo.Text) And rbochallanno.Checked = True Then
                        sheet.Cells(Srno - 1, 27 + NewSectionColno).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                        ' Here AlldedRange is unlocked for all years in every branch, as in the
                        ' protected branch above.
                        sheet.Range(AlldedRange).Protection.Locked = False
                        sheet.Range(AlldedRange).FillColor = System.Drawing.Color.Yellow
                    ElseIf MarkAllSelected Then
                        sheet.Cells(Srno - 1, 27 + NewSectionColno).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(AlldedRange).Protection.Locked = False
                        sheet.Range(AlldedRange).FillColor = System.Drawing.Color.Yellow
                    End If
                Next
                ' As in the other forms, Protect runs on this path too, so a sheet that was open
                ' when the handler began ends up protected.
                sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
            End If
            ' EndUpdate closes the 26Q batch after protection is restored.
            workbook.EndUpdate()
        ElseIf FormName = "27Q" Then
            ' 27Q uses the same A:R and T:U starting blocks as 26Q. The third block is held in
            ' othdedrange instead of AlldedRange.
            MdfyLoockRange = "A" & CurrentRow & ":R" & CurrentRow
            MdfyUnLoockRange = "T" & CurrentRow & ":U" & CurrentRow
            ' othdedrange is declared inside the 27Q branch and is reassigned at the top of each
            ' row. The AS:BA value that the inner blocks leave in it therefore does not carry over
            ' to the next row.
            Dim othdedrange As String = "AC" & CurrentRow & ":AZ" & CurrentRow
            ' BeginUpdate for 27Q comes after othdedrange is declared and before any lock is
            ' changed.
            workbook.BeginUpdate()
            If sheet.IsProtected Then
                ' The sheet is unprotected once for the 27Q loop, using the same password string
                ' as the other branches.
                sheet.Unprotect("456webtel123")
                ' Each pass sets the three range strings for the year layout and then runs the
                ' four match tests in order.
                For Srno = FromRowNo To ToRowNo
                    ' For 27Q, from 2026 on, the editable blocks become V:W, AE:AM and a further
                    ' AS:BA. Before 2026 they are T:U and the wide block AC:AZ.
                    If Val(AccYear) >= 2026 Then
                        ' A:R stays the fixed block in both 27Q layouts.
                        MdfyLoockRange = "A" & Srno & ":R" & Srno
                        MdfyUnLoockRange = "V" & Srno & ":W" & Srno
                        ' AE:AM covers nine columns (AE to AM). With the AS:BA block added below,
                        ' a 2026-and-later row gets two separate blocks in place of one.
                        othdedrange = "AE" & Srno & ":AM" & Srno
                    Else
                        MdfyLoockRange = "A" & Srno & ":R" & Srno
                        MdfyUnLoockRange = "T" & Srno & ":U" & Srno
                        ' AC:AZ covers 24 columns in one block, so the older layout needs no
                        ' second unlock.
                        othdedrange = "AC" & Srno & ":AZ" & Srno
                    End If
                    ' PAN is read from index 2 plus the offset, as in 26Q, so the two forms share
                    ' the PAN column position.
                    If DeducteePAN.Trim <> "" And sheet.Cells(Srno - 1, 2 + NewSectionColno).DisplayText.Trim = DeducteePAN And rdoPAN.Checked = True Then
                        ' At offset 0 the marker goes to AB, one column left of AC, so it sits
                        ' outside the older AC:AZ block and is not unlocked by it.
                        sheet.Cells(Srno - 1, 27 + NewSectionColno).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(othdedrange).Protection.Locked = False
                        sheet.Range(othdedrange).FillColor = System.Drawing.Color.Yellow
                        ' This second block is unlocked after AE:AM because the variable is
                        ' reused. Setting AS:BA first would skip AE:AM.
                        If Val(AccYear) >= 2026 Then
                            othdedrange = "AS" & Srno & ":BA" & Srno
                            ' AS:BA is nine columns. Because othdedrange now holds this range, any
                            ' later use of the variable in the same row would refer to AS:BA, not
                            ' AE:AM.
                            sheet.Range(othdedrange).Protection.Locked = False
                            sheet.Range(othdedrange).FillColor = System.Drawing.Color.Yellow
                        End If
                    ElseIf Deducteename.Trim <> "" And sheet.Cells(Srno - 1, 4 + NewSectionColno).DisplayText.Trim = Deducteename And rdoNameofParty.Checked = True Then
                        sheet.Cells(Srno - 1, 27 + NewSectionColno).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(othdedrange).Protection.Locked = False
                        sheet.Range(othdedrange).FillColor = System.Drawing.Color.Yellow
                        ' The year is checked again here instead of reusing the earlier result;
                        ' the answer is the same, since AccYear has not changed.
                        If Val(AccYear) >= 2026 Then
                            othdedrange = "AS" & Srno & ":BA" & Srno
                            sheet.Range(othdedrange).Protection.Locked = False
                            sheet.Range(othdedrange).FillColor = System.Drawing.Color.Yellow
                        End If
                    ElseIf Val(sheet.Cells(Srno - 1, 18 + NewSectionColno).DisplayText.Trim) = Val(cboChallanNo.Text) And rbochallanno.Checked = True Then
                        sheet.Cells(Srno - 1, 27 + NewSectionColno).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(othdedrange).Protection.Locked = False
                        sheet.Range(othdedrange).FillColor = System.Drawing.Color.Yellow
                        If Val(AccYear) >= 2026 Then
                            othdedrange = "AS" & Srno & ":BA" & Srno
                            sheet.Range(othdedrange).Protection.Locked = False
                            sheet.Range(othdedrange).FillColor = System.Drawing.Color.Yellow
                        End If
                    ElseIf MarkAllSelected Then
                        sheet.Cells(Srno - 1, 27 + NewSectionColno).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(othdedrange).Protection.Locked = False
                        sheet.Range(othdedrange).FillColor = System.Drawing.Color.Yellow
                        If Val(AccYear) >= 2026 Then
                            othdedrange = "AS" & Srno & ":BA" & Srno
                            sheet.Range(othdedrange).Protection.Locked = False
                            sheet.Range(othdedrange).FillColor = System.Drawing.Color.Yellow
                        End If
                    End If
                Next
                ' Protection is restored after every row in the 27Q selection has been handled.
                sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
            Else
                ' In the unprotected 27Q path, the per-row layout choice and match tests are the
                ' same as in the protected path.
                For Srno = FromRowNo To ToRowNo
                    If Val(AccYear) >= 2026 Then
                        MdfyLoockRange = "A" & Srno & ":R" & Srno
                        MdfyUnLoockRange = "V" & Srno & ":W" & Srno
                        othdedrange = "AE" & Srno & ":AM" & Srno

                        ' AS:BA is unlocked after AE:AM inside the match blocks below, as in the
                        ' protected 27Q branch.
                    Else
                        MdfyLoockRange = "A" & Srno & ":R" & Srno
                        MdfyUnLoockRange = "T" & Srno & ":U" & Srno
                        othdedrange = "AC" & Srno & ":AZ" & Srno
                    End If
                    ' Only one branch runs per row. A row whose PAN matches is never also checked
                    ' against the name or challan.
                    If DeducteePAN.Trim <> "" And sheet.Cells(Srno - 1, 2 + NewSectionColno).DisplayText.Trim = DeducteePAN And rdoPAN.Checked = True Then
                        sheet.Cells(Srno - 1, 27 + NewSectionColno).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(othdedrange).Protection.Locked = False
                        sheet.Range(othdedrange).FillColor = System.Drawing.Color.Yellow
                        ' For an older year this inner block is skipped, and AC:AZ, already
                        ' unlocked, is the only third block.
                        If Val(AccYear) >= 2026 Then
                            othdedrange = "AS" & Srno & ":BA" & Srno
                            sheet.Range(othdedrange).Protection.Locked = False
                            sheet.Range(othdedrange).FillColor = System.Drawing.Color.Yellow
                        End If
                    ElseIf Deducteename.Trim <> "" And sheet.Cells(Srno - 1, 4 + NewSectionColno).DisplayText.Trim = Deducteename And rdoNameofParty.Checked = True Then
                        sheet.Cells(Srno - 1, 27 + NewSectionColno).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(othdedrange).Protection.Locked = False
                        sheet.Range(othdedrange).FillColor = System.Drawing.Color.Yellow
                        If Val(AccYear) >= 2026 Then
                            othdedrange = "AS" & Srno & ":BA" & Srno
                            sheet.Range(othdedrange).Protection.Locked = False
                            sheet.Range(othdedrange).FillColor = System.Drawing.Color.Yellow
                        End If
                    ElseIf Val(sheet.Cells(Srno - 1, 18 + NewSectionColno).DisplayText.Trim) = Val(cboChallanNo.Text) And rbochallanno.Checked = True Then
                        sheet.Cells(Srno - 1, 27 + NewSectionColno).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(othdedrange).Protection.Locked = False
                        sheet.Range(othdedrange).FillColor = System.Drawing.Color.Yellow
                        If Val(AccYear) >= 2026 Then
                            othdedrange = "AS" & Srno & ":BA" & Srno
                            sheet.Range(othdedrange).Protection.Locked = False
                            sheet.Range(othdedrange).FillColor = System.Drawing.Color.Yellow
                        End If
                    ElseIf MarkAllSelected Then
                        sheet.Cells(Srno - 1, 27 + NewSectionColno).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(othdedrange).Protection.Locked = False
                        sheet.Range(othdedrange).FillColor = System.Drawing.Color.Yellow
                        If Val(AccYear) >= 2026 Then
                            othdedrange = "AS" & Srno & ":BA" & Srno
                            sheet.Range(othdedrange).Protection.Locked = False
                            sheet.Range(othdedrange).FillColor = System.Drawing.Color.Yellow
                        End If
                    End If

                Next
                ' The unprotected 27Q path also ends with Protect, so the sheet's state on entry
                ' does not affect its state on exit.
                sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
            End If
            ' EndUpdate closes the 27Q batch after protection is back in place.
            workbook.EndUpdate()
        ElseIf FormName = "27EQ" Then
            ' For 27EQ, the fixed block runs to column S (index 18), so the challan column at
            ' index 19 (T) stays outside it. The marker is at index 28 plus NewSectionColno, which
            ' is column AC when the offset is 0.
            MdfyLoockRange = "A" & CurrentRow & ":S" & CurrentRow
            ' AD:AT spans 17 columns (AD to AT) and is the wide editable block of the older 27EQ
            ' layout.
            MdfyUnLoockRange = "AD" & CurrentRow & ":AT" & CurrentRow
            ' In the older layout ddifferencerange holds the single cell U. From 2026 on, the loop
            ' reuses the same variable for AS:AV.
            Dim ddifferencerange As String = "U" & CurrentRow & ":U" & CurrentRow
            ' surprange is assigned only in the 2026-and-later path and is used only under the
            ' same condition. sheet.Range therefore never receives the empty initial string.
            Dim surprange As String = ""
            ' BeginUpdate for 27EQ comes after the three range variables are declared, matching
            ' the order in the other branches.
            workbook.BeginUpdate()
            If sheet.IsProtected Then
                ' Unprotect once before the 27EQ loop, as in the other forms.
                sheet.Unprotect("456webtel123")
                ' For each row the layout is picked first, then the four match tests run on that
                ' row.
                For Srno = FromRowNo To ToRowNo
                    ' From 2026 on, 27EQ unlocks A:S, W, AJ:AM and AS:AV. Before 2026 it unlocks
                    ' A:S, AD:AT and U.
                    If Val(AccYear) >= 2026 Then
                        MdfyLoockRange = "A" & Srno & ":S" & Srno
                        ' W gives a one-cell range such as "W8:W8", which is unlocked only for
                        ' 2026 and later.
                        surprange = "W" & Srno & ":W" & Srno
                        MdfyUnLoockRange = "AJ" & Srno & ":AM" & Srno
                        ' AS:AV is four columns and replaces the single cell U held in the older
                        ' layout.
                        ddifferencerange = "AS" & Srno & ":AV" & Srno
                    Else
                        MdfyLoockRange = "A" & Srno & ":S" & Srno
                        MdfyUnLoockRange = "AD" & Srno & ":AT" & Srno
                        ddifferencerange = "U" & Srno & ":U" & Srno
                    End If
                    ' As in the other forms, the first matching condition wins. The fallback
                    ' branch further down marks every row only when neither the PAN nor the
                    ' challan option is checked and no deductee name is chosen.
                    If DeducteePAN.Trim <> "" And sheet.Cells(Srno - 1, 2 + NewSectionColno).DisplayText.Trim = DeducteePAN And rdoPAN.Checked = True Then
                        ' The 27EQ marker is at index 28 plus the offset, one column further right
                        ' than in 26Q and 27Q, because this form's PAN and challan layout differs.
                        sheet.Cells(Srno - 1, 28 + NewSectionColno).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                        ' ddifferencerange is unlocked on every match path, U for older years and
                        ' AS:AV for later ones.
                        sheet.Range(ddifferencerange).Protection.Locked = False
                        sheet.Range(ddifferencerange).FillColor = System.Drawing.Color.Yellow
                        If Val(AccYear) >= 2026 Then
                            sheet.Range(surprange).Protection.Locked = False
                            sheet.Range(surprange).FillColor = System.Drawing.Color.Yellow
                        End If
                    ElseIf Deducteename.Trim <> "" And sheet.Cells(Srno - 1, 4 + NewSectionColno).DisplayText.Trim = Deducteename And rdoNameofParty.Checked = True Then
                        sheet.Cells(Srno - 1, 28 + NewSectionColno).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(ddifferencerange).Protection.Locked = False
                        sheet.Range(ddifferencerange).FillColor = System.Drawing.Color.Yellow
                        If Val(AccYear) >= 2026 Then
                            sheet.Range(surprange).Protection.Locked = False
                            sheet.Range(surprange).FillColor = System.Drawing.Color.Yellow
                        End If
                    ElseIf Val(sheet.Cells(Srno - 1, 19 + NewSectionColno).DisplayText.Trim) = Val(cboChallanNo.Text) And rbochallanno.Checked = True Then
                        sheet.Cells(Srno - 1, 28 + NewSectionColno).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(ddifferencerange).Protection.Locked = False
                        sheet.Range(ddifferencerange).FillColor = System.Drawing.Color.Yellow
                        If Val(AccYear) >= 2026 Then
                            sheet.Range(surprange).Protection.Locked = False
                            sheet.Range(surprange).FillColor = System.Drawing.Color.Yellow
                        End If
                    ElseIf MarkAllSelected Then
                        sheet.Cells(Srno - 1, 28 + NewSectionColno).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(ddifferencerange).Protection.Locked = False
                        sheet.Range(ddifferencerange).FillColor = System.Drawing.Color.Yellow
                        If Val(AccYear) >= 2026 Then
                            sheet.Range(surprange).Protection.Locked = False
                            sheet.Range(surprange).FillColor = System.Drawing.Color.Yellow
                        End If
                    End If
                Next
                ' The sheet is protected again with the same password and default permissions.
                ' Only the cells unlocked above stay editable.
                sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
            Else
                ' In the unprotected 27EQ path the layout choice and match order are the same as
                ' in the protected path above.
                For Srno = FromRowNo To ToRowNo
                    ' The year is taken per row here too, and surprange is set only on this path,
                    ' so W is unlocked only for 2026 and later.
                    If Val(AccYear) >= 2026 Then
                        MdfyLoockRange = "A" & Srno & ":S" & Srno
                        surprange = "W" & Srno & ":W" & Srno
                        MdfyUnLoockRange = "AJ" & Srno & ":AM" & Srno
                        ddifferencerange = "AS" & Srno & ":AV" & Srno
                    Else
                        MdfyLoockRange = "A" & Srno & ":S" & Srno
                        MdfyUnLoockRange = "AD" & Srno & ":AT" & Srno
                        ddifferencerange = "U" & Srno & ":U" & Srno
                    End If
                    ' A PAN match unlocks A:S, the year's second block and ddifferencerange, as in
                    ' the protected path.
                    If DeducteePAN.Trim <> "" And sheet.Cells(Srno - 1, 2 + NewSectionColno).DisplayText.Trim = DeducteePAN And rdoPAN.Checked = True Then
                        sheet.Cells(Srno - 1, 28 + NewSectionColno).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(ddifferencerange).Protection.Locked = False
                        sheet.Range(ddifferencerange).FillColor = System.Drawing.Color.Yellow
                        ' This test matches the one that set surprange, so the range passed here
                        ' is always a W cell.
                        If Val(AccYear) >= 2026 Then
                            sheet.Range(surprange).Protection.Locked = False
                            sheet.Range(surprange).FillColor = System.Drawing.Color.Yellow
                        End If
                    ElseIf Deducteename.Trim <> "" And sheet.Cells(Srno - 1, 4 + NewSectionColno).DisplayText.Trim = Deducteename And rdoNameofParty.Checked = True Then
                        sheet.Cells(Srno - 1, 28 + NewSectionColno).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(ddifferencerange).Protection.Locked = False
                        sheet.Range(ddifferencerange).FillColor = System.Drawing.Color.Yellow
                        If Val(AccYear) >= 2026 Then
                            sheet.Range(surprange).Protection.Locked = False
                            sheet.Range(surprange).FillColor = System.Drawing.Color.Yellow
                        End If
                    ElseIf Val(sheet.Cells(Srno - 1, 19 + NewSectionColno).DisplayText.Trim) = Val(cboChallanNo.Text) And rbochallanno.Checked = True Then
                        sheet.Cells(Srno - 1, 28 + NewSectionColno).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(ddifferencerange).Protection.Locked = False
                        sheet.Range(ddifferencerange).FillColor = System.Drawing.Color.Yellow
                        If Val(AccYear) >= 2026 Then
                            sheet.Range(surprange).Protection.Locked = False
                            sheet.Range(surprange).FillColor = System.Drawing.Color.Yellow
                        End If
                    ElseIf MarkAllSelected Then
                        sheet.Cells(Srno - 1, 28 + NewSectionColno).SetValue("Modify")
                        sheet.Range(MdfyLoockRange).Protection.Locked = False
                        sheet.Range(MdfyLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(MdfyUnLoockRange).Protection.Locked = False
                        sheet.Range(MdfyUnLoockRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(ddifferencerange).Protection.Locked = False
                        sheet.Range(ddifferencerange).FillColor = System.Drawing.Color.Yellow
                        If Val(AccYear) >= 2026 Then
                            sheet.Range(surprange).Protection.Locked = False
                            sheet.Range(surprange).FillColor = System.Drawing.Color.Yellow
                        End If
                    End If
                Next
                ' Protect runs even when the sheet was not protected on entry.
                sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)
            End If
            ' EndUpdate closes the 27EQ batch. If FormName matches none of the four forms, no
            ' update batch is opened at all.
            workbook.EndUpdate()
        End If
    End Sub

End Class
