' Zeroes the amount cells of chosen rows in a DevExpress spreadsheet return grid and opens those
' rows for editing. The click handler picks a worksheet and a column offset from FormName and
' AccYear, then walks the 1-based row numbers of the first selected range. Each row is tested
' against the PAN text, the party name, the challan number or the select-all rule, depending on
' which radio button is set. A matching row is stamped "Modify", unlocked, shaded yellow and given
' "0.00" in its amount cells. Column letters and 0-based indices differ for 24Q, 26Q/27Q and 27EQ
' and for years from 2026 on, and each form's pass ends by protecting the sheet whether or not it
' started protected.
Imports System.Net.NetworkInformation
Imports System.Windows.Forms
Imports System.Net.Mail
Imports DevExpress.XtraSpreadsheet.Export.Xlsx
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.Utils.Edit
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet.Export
Imports DevExpress.Office
Imports DevExpress.Spreadsheet
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports DevExpress.Utils

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Menu handler that does all its work on the form-level workbook and sheet fields. Its result
    ''' depends on the selection in SpreadsheetControl1 and on the PAN, party and challan controls
    ''' and radio buttons at the moment of the click.
    ''' </summary>
    Private Sub MarkDeducteeAmtasZeroMenuItem1_Click(sender As Object, e As EventArgs) Handles MarkDeducteeAmtasZeroMenuItem1.Click
        ' The workbook is re-read from the control on every click, so the edits below go to the
        ' document currently loaded in the grid.
        workbook = SpreadsheetControl1.Document

        ' 24Q always uses the "Deductee Details" sheet with no column offset, whatever the year;
        ' the 24Q block below indexes columns directly and never reads NewSectionColno.
        If FormName = "24Q" Then
            sheet = workbook.Worksheets("Deductee Details")
            NewSectionColno = 0
        ElseIf FormName = "27EQ" Then
            ' Val reads only the leading digits, so "2026-27" gives 2026 and picks the new sheet,
            ' "2025-26" gives 2025, and text that does not start with a digit gives 0 and falls to
            ' the older sheet.
            If Val(AccYear) >= 2026 Then
                sheet = workbook.Worksheets("New Collectee Details")
                ' An offset of 2 shifts every 0-based column index used in the 27EQ block, for
                ' example the challan index 19 (T) becomes 21 (V) and the status index 28 (AC)
                ' becomes 30 (AE).
                NewSectionColno = 2
            Else
                sheet = workbook.Worksheets("Collectee Details")
                NewSectionColno = 0
            End If
        Else
            ' This branch takes 26Q, 27Q and any other form name, but the editing code further
            ' down acts only for 26Q and 27Q; other names select a sheet and then change nothing.
            If Val(AccYear) >= 2026 Then
                sheet = workbook.Worksheets("New Deductee Details")
                ' Same offset of 2 as the 27EQ case, so in the 26Q/27Q block the PAN index 2
                ' becomes 4, the name index 4 becomes 6 and the status index 27 (AB) becomes 29
                ' (AD).
                NewSectionColno = 2
            Else
                sheet = workbook.Worksheets("Deductee Details")
                NewSectionColno = 0
            End If
        End If

        ' RowIndex is 0-based and sheet addresses are 1-based, so an active cell in index row 4
        ' gives "5", and the two strings below become "A5:K5" and "M5:P5".
        Dim rowno As String = SpreadsheetControl1.ActiveCell.RowIndex + 1

        ' These start-up values are rebuilt for each row inside the loops before they are used.
        Dim cellreadonly As String = "A" + rowno + ":K" + rowno
        Dim enteredtds As String = "M" + rowno + ":P" + rowno
        ' The range strings start empty and are filled per row; in the pre-2026 27EQ layout
        ' Partycess and TDSD_Credited are never filled, which is why their use there sits behind a
        ' year check.
        Dim TDSCredited As String = ""
        Dim Amtasperitrule As String = ""
        Dim PartyAcctypeandname As String = ""
        Dim Partytds As String = ""
        Dim Partysur As String = ""
        Dim Partycess As String = ""
        Dim TDSD_Credited As String = ""


        ' These hold 1-based sheet row numbers: selecting rows 5 to 7 (indices 4 to 6) gives
        ' start_Range = 5 and end_Range = 7.
        Dim start_Range, end_Range As Integer
        ' Only the first selected area is read because of Exit For, so with several separate areas
        ' selected, the later ones are ignored.
        For Each range As Range In SpreadsheetControl1.GetSelectedRanges()
            end_Range = range.BottomRowIndex + 1
            start_Range = range.TopRowIndex + 1
            Exit For
        Next

        ' The combo text and PAN text are compared with trimmed cell text, so cells with stray
        ' spaces still match, while the control values are used as typed.
        Dim partyname As String = cboDeductee.Text
        Dim PNC As String = txtPAN.Text
        ' With no PAN, challan or deductee name to match, every selected row is edited.
        Dim MarkAllSelected As Boolean = rdoPAN.Checked = False And rbochallanno.Checked = False And (rdoNameofParty.Checked = False Or partyname.Trim = "" Or partyname = "Select Deductee")
        ' z runs over 1-based row numbers; Cells.Item takes a 0-based row, hence every lookup uses
        ' z - 1.
        Dim z As Integer

        ' 24Q layout: PAN in column index 3 (D), party name in 4 (E), challan in 11 (L) and the
        ' status flag in 21 (V).
        If FormName = "24Q" Then


            ' BeginUpdate batches every change below so the control redraws once at the matching
            ' EndUpdate.
            workbook.BeginUpdate()
            ' A protected sheet is opened with its password so lock flags and values can be
            ' changed, and it is protected again after the loop.
            If sheet.IsProtected = True Then
                sheet.Unprotect("<sheet-password>")


                ' The loop includes both ends, so a single selected row gives one pass with z
                ' equal to that row.
                For z = start_Range To end_Range

                    ' The ElseIf chain is tried in order PAN, name, challan, select-all, and only
                    ' the first true test acts on the row. A PAN match also needs the PAN radio
                    ' checked and a non-blank PAN box.
                    If PNC.Trim <> "" And sheet.Cells.Item(z - 1, 3).DisplayText.Trim = PNC And rdoPAN.Checked Then

                        ' For row 5 these become "G5:K5", "M5:M5", "A5:K5" and "M5:P5"; G:K and M
                        ' are zeroed, while A:K and M:P are unlocked.
                        Amtasperitrule = "G" + z.ToString + ":K" + z.ToString
                        TDSCredited = "M" + z.ToString + ":M" + z.ToString
                        cellreadonly = "A" + z.ToString + ":K" + z.ToString
                        enteredtds = "M" + z.ToString + ":P" + z.ToString


                        ' Column V of the row is set to "Modify", flagging the row as changed.
                        CType(sheet.Cells.Item(z - 1, 21), Cell).SetValue("Modify")
                        ' Locked = False only takes effect once the sheet is protected again, so
                        ' these cells stay editable for the user after the handler ends, and
                        ' yellow shows which rows were opened.
                        sheet.Range(cellreadonly).Protection.Locked = False
                        sheet.Range(cellreadonly).FillColor = Color.Yellow
                        sheet.Range(enteredtds).Protection.Locked = False
                        sheet.Range(enteredtds).FillColor = Color.Yellow

                        ' Only G:K and M are set to "0.00"; N:P are unlocked and shaded yellow but
                        ' keep their values.
                        sheet.Range(Amtasperitrule).SetValue("0.00")
                        sheet.Range(TDSCredited).SetValue("0.00")


                        ' Right alignment is applied only to matched rows in the 24Q block, unlike
                        ' the 26Q/27Q and 27EQ blocks that align every row in the range.
                        sheet.Range(Amtasperitrule).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                        sheet.Range(TDSCredited).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right


                    ElseIf partyname.Trim <> "" And sheet.Cells.Item(z - 1, 4).DisplayText.Trim = partyname And rdoNameofParty.Checked Then

                        ' A name match needs the name radio checked and a non-blank combo, and is
                        ' reached only when the PAN test failed for this row.
                        Amtasperitrule = "G" + z.ToString + ":K" + z.ToString
                        TDSCredited = "M" + z.ToString + ":M" + z.ToString
                        cellreadonly = "A" + z.ToString + ":K" + z.ToString
                        enteredtds = "M" + z.ToString + ":P" + z.ToString


                        ' Same treatment as a PAN match: "Modify" flag in V, A:K and M:P unlocked
                        ' and yellow.
                        CType(sheet.Cells.Item(z - 1, 21), Cell).SetValue("Modify")
                        sheet.Range(cellreadonly).Protection.Locked = False
                        sheet.Range(cellreadonly).FillColor = Color.Yellow
                        sheet.Range(enteredtds).Protection.Locked = False
                        sheet.Range(enteredtds).FillColor = Color.Yellow

                        sheet.Range(Amtasperitrule).SetValue("0.00")
                        sheet.Range(TDSCredited).SetValue("0.00")


                        sheet.Range(Amtasperitrule).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                        sheet.Range(TDSCredited).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right


                    ElseIf Val(sheet.Cells.Item(z - 1, 11).DisplayText.Trim) = Val(cboChallanNo.Text) And rbochallanno.Checked Then

                        ' The challan test compares Val of both sides, so "12" matches "012" or
                        ' "12 " and a blank cell matches a blank combo because both give 0; it
                        ' does not check that the combo is non-blank.
                        Amtasperitrule = "G" + z.ToString + ":K" + z.ToString
                        TDSCredited = "M" + z.ToString + ":M" + z.ToString
                        cellreadonly = "A" + z.ToString + ":K" + z.ToString
                        enteredtds = "M" + z.ToString + ":P" + z.ToString

                        ' Same flag, unlock, shade and zero steps as the two branches above,
                        ' applied to every row whose challan number equals the combo's.
                        CType(sheet.Cells.Item(z - 1, 21), Cell).SetValue("Modify")
                        sheet.Range(cellreadonly).Protection.Locked = False
                        sheet.Range(cellreadonly).FillColor = Color.Yellow
                        sheet.Range(enteredtds).Protection.Locked = False
                        sheet.Range(enteredtds).FillColor = Color.Yellow

                        sheet.Range(Amtasperitrule).SetValue("0.00")
                        sheet.Range(TDSCredited).SetValue("0.00")


                        sheet.Range(Amtasperitrule).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                        sheet.Range(TDSCredited).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right

                    ElseIf MarkAllSelected Then
                        ' Reached only when no specific filter applies, so every row in the
                        ' selected range gets the same edits.
                        Amtasperitrule = "G" + z.ToString + ":K" + z.ToString
                        TDSCredited = "M" + z.ToString + ":M" + z.ToString
                        cellreadonly = "A" + z.ToString + ":K" + z.ToString
                        enteredtds = "M" + z.ToString + ":P" + z.ToString

                        ' Rows edited under the select-all rule are flagged in V exactly like
                        ' filtered rows, so later code cannot tell which rule matched.
                        CType(sheet.Cells.Item(z - 1, 21), Cell).SetValue("Modify")
                        sheet.Range(cellreadonly).Protection.Locked = False
                        sheet.Range(cellreadonly).FillColor = Color.Yellow
                        sheet.Range(enteredtds).Protection.Locked = False
                        sheet.Range(enteredtds).FillColor = Color.Yellow

                        sheet.Range(Amtasperitrule).SetValue("0.00")
                        sheet.Range(TDSCredited).SetValue("0.00")


                        sheet.Range(Amtasperitrule).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                        sheet.Range(TDSCredited).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right


                    End If

                Next

                ' Protection is restored with only the Objects and Scenarios permissions; cells
                ' left unlocked above remain editable and the rest of the sheet stays locked.
                sheet.Protect("<sheet-password>", WorksheetProtectionPermissions.Objects + WorksheetProtectionPermissions.Scenarios)
            Else
                ' When the sheet was not protected, the range strings are built once per row
                ' before the tests, which gives the same addresses as the protected branch.
                For z = start_Range To end_Range

                    Amtasperitrule = "G" + z.ToString + ":K" + z.ToString
                    TDSCredited = "M" + z.ToString + ":M" + z.ToString
                    cellreadonly = "A" + z.ToString + ":K" + z.ToString
                    enteredtds = "M" + z.ToString + ":P" + z.ToString


                    ' Same PAN rule as the protected branch: radio checked, box non-blank and
                    ' trimmed column D equal to the box.
                    If PNC.Trim <> "" And sheet.Cells.Item(z - 1, 3).DisplayText.Trim = PNC And rdoPAN.Checked Then


                        ' Lock flags set here only matter because the sheet is protected after
                        ' this loop.
                        CType(sheet.Cells.Item(z - 1, 21), Cell).SetValue("Modify")
                        sheet.Range(cellreadonly).Protection.Locked = False
                        sheet.Range(cellreadonly).FillColor = Color.Yellow
                        sheet.Range(enteredtds).Protection.Locked = False
                        sheet.Range(enteredtds).FillColor = Color.Yellow

                        sheet.Range(Amtasperitrule).SetValue("0.00")
                        sheet.Range(TDSCredited).SetValue("0.00")


                        sheet.Range(Amtasperitrule).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                        sheet.Range(TDSCredited).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right


                    ElseIf partyname.Trim <> "" And sheet.Cells.Item(z - 1, 4).DisplayText.Trim = partyname And rdoNameofParty.Checked Then

                        ' Name match in column E, handled as in the PAN case.
                        CType(sheet.Cells.Item(z - 1, 21), Cell).SetValue("Modify")
                        sheet.Range(cellreadonly).Protection.Locked = False
                        sheet.Range(cellreadonly).FillColor = Color.Yellow
                        sheet.Range(enteredtds).Protection.Locked = False
                        sheet.Range(enteredtds).FillColor = Color.Yellow

                        sheet.Range(Amtasperitrule).SetValue("0.00")
                        sheet.Range(TDSCredited).SetValue("0.00")


                        sheet.Range(Amtasperitrule).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                        sheet.Range(TDSCredited).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right


                    ElseIf Val(sheet.Cells.Item(z - 1, 11).DisplayText.Trim) = Val(cboChallanNo.Text) And rbochallanno.Checked Then

                        ' Challan match in column L through Val, with the same blank-equals-blank
                        ' behaviour as above.
                        CType(sheet.Cells.Item(z - 1, 21), Cell).SetValue("Modify")
                        sheet.Range(cellreadonly).Protection.Locked = False
                        sheet.Range(cellreadonly).FillColor = Color.Yellow
                        sheet.Range(enteredtds).Protection.Locked = False
                        sheet.Range(enteredtds).FillColor = Color.Yellow

                        sheet.Range(Amtasperitrule).SetValue("0.00")
                        sheet.Range(TDSCredited).SetValue("0.00")

                        sheet.Range(Amtasperitrule).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                        sheet.Range(TDSCredited).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right

                    ElseIf MarkAllSelected Then
                        ' Select-all case: every row from start_Range to end_Range gets the same
                        ' edits.
                        CType(sheet.Cells.Item(z - 1, 21), Cell).SetValue("Modify")
                        sheet.Range(cellreadonly).Protection.Locked = False
                        sheet.Range(cellreadonly).FillColor = Color.Yellow
                        sheet.Range(enteredtds).Protection.Locked = False
                        sheet.Range(enteredtds).FillColor = Color.Yellow

                        sheet.Range(Amtasperitrule).SetValue("0.00")
                        sheet.Range(TDSCredited).SetValue("0.00")


                        sheet.Range(Amtasperitrule).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                        sheet.Range(TDSCredited).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right

                    End If

                Next
                ' This branch also ends by protecting the sheet, so a 24Q sheet is always
                ' protected after this handler, whatever its state before.
                sheet.Protect("<sheet-password>", WorksheetProtectionPermissions.Objects + WorksheetProtectionPermissions.Scenarios)

            End If

            ' Ends the batch opened at BeginUpdate, letting the control refresh once with all row
            ' changes.
            workbook.EndUpdate()


        ElseIf FormName = "26Q" Or FormName = "27Q" Then

            ' 26Q/27Q layout: PAN at index 2 + NewSectionColno, name at 4 + NewSectionColno,
            ' challan at 18 + NewSectionColno (S or U) and status at 27 + NewSectionColno (AB or
            ' AD).
            workbook.BeginUpdate()
            If sheet.IsProtected = True Then
                sheet.Unprotect("<sheet-password>")

                For z = start_Range To end_Range
                    ' Column letters are chosen per row from AccYear, which does not change during
                    ' the loop, so each pass produces the same layout. For row 5 in the new
                    ' layout: K5:M5, R5, P5, A5:M5, AF5:AG5, V5:W5.
                    If Val(AccYear) >= 2026 Then
                        ' Partytds and PartyAcctypeandname name the same single cell (H here, F in
                        ' the older layout), so that one cell receives "0.00" twice.
                        Partytds = "H" + z.ToString + ":H" + z.ToString
                        TDSCredited = "K" + z.ToString + ":M" + z.ToString
                        Partysur = "R" + z.ToString + ":R" + z.ToString
                        Partycess = "P" + z.ToString + ":P" + z.ToString
                        PartyAcctypeandname = "H" + z.ToString + ":H" + z.ToString
                        ' The unlocked block is A:M in the new layout and A:P in the older one.
                        cellreadonly = "A" + z.ToString + ":M" + z.ToString
                        enteredtds = "AF" + z.ToString + ":AG" + z.ToString
                        Amtasperitrule = "V" + z.ToString + ":W" + z.ToString
                    Else
                        Partytds = "F" + z.ToString + ":F" + z.ToString
                        TDSCredited = "K" + z.ToString + ":N" + z.ToString
                        Partysur = "I" + z.ToString + ":I" + z.ToString
                        Partycess = "P" + z.ToString + ":P" + z.ToString
                        PartyAcctypeandname = "F" + z.ToString + ":F" + z.ToString
                        cellreadonly = "A" + z.ToString + ":P" + z.ToString
                        enteredtds = "AD" + z.ToString + ":AF" + z.ToString
                        Amtasperitrule = "T" + z.ToString + ":U" + z.ToString
                    End If

                    ' The tax ID is read from column index 2 + NewSectionColno (C or E) and the
                    ' party name from 4 + NewSectionColno (E or G).
                    If PNC.Trim <> "" And sheet.Cells.Item(z - 1, 2 + NewSectionColno).DisplayText.Trim = PNC And rdoPAN.Checked Then
                        ' The status flag goes to index 27 + NewSectionColno, column AB in the
                        ' older layout and AD in the new one.
                        CType(sheet.Cells.Item(z - 1, 27 + NewSectionColno), Cell).SetValue("Modify")
                        sheet.Range(cellreadonly).Protection.Locked = False
                        sheet.Range(cellreadonly).FillColor = Color.Yellow
                        sheet.Range(enteredtds).Protection.Locked = False
                        sheet.Range(enteredtds).FillColor = Color.Yellow
                        ' Unlike 24Q, the Amtasperitrule cells (V:W or T:U) are unlocked and
                        ' shaded but not zeroed in this form.
                        sheet.Range(Amtasperitrule).Protection.Locked = False
                        sheet.Range(Amtasperitrule).FillColor = Color.Yellow
                        ' The zeroed cells are Partytds, TDSCredited, Partysur, Partycess and
                        ' PartyAcctypeandname; P is used for Partycess in both layouts.
                        sheet.Range(Partytds).SetValue("0.00")
                        sheet.Range(TDSCredited).SetValue("0.00")
                        sheet.Range(Partysur).SetValue("0.00")
                        sheet.Range(Partycess).SetValue("0.00")
                        sheet.Range(PartyAcctypeandname).SetValue("0.00")

                    ElseIf partyname.Trim <> "" And sheet.Cells.Item(z - 1, 4 + NewSectionColno).DisplayText.Trim = partyname And rdoNameofParty.Checked Then

                        ' Name match at index 4 + NewSectionColno, column E or G, with the same
                        ' edits as a PAN match.
                        CType(sheet.Cells.Item(z - 1, 27 + NewSectionColno), Cell).SetValue("Modify")
                        sheet.Range(cellreadonly).Protection.Locked = False
                        sheet.Range(cellreadonly).FillColor = Color.Yellow
                        sheet.Range(enteredtds).Protection.Locked = False
                        sheet.Range(enteredtds).FillColor = Color.Yellow
                        sheet.Range(Amtasperitrule).Protection.Locked = False
                        sheet.Range(Amtasperitrule).FillColor = Color.Yellow
                        sheet.Range(Partytds).SetValue("0.00")
                        sheet.Range(TDSCredited).SetValue("0.00")
                        sheet.Range(Partysur).SetValue("0.00")
                        sheet.Range(Partycess).SetValue("0.00")
                        sheet.Range(PartyAcctypeandname).SetValue("0.00")
                    ElseIf Val(sheet.Cells.Item(z - 1, 18 + NewSectionColno).DisplayText.Trim) = Val(cboChallanNo.Text) And rbochallanno.Checked Then

                        ' Challan match at index 18 + NewSectionColno; Val means a blank challan
                        ' cell matches a blank combo.
                        CType(sheet.Cells.Item(z - 1, 27 + NewSectionColno), Cell).SetValue("Modify")
                        sheet.Range(cellreadonly).Protection.Locked = False
                        sheet.Range(cellreadonly).FillColor = Color.Yellow
                        sheet.Range(enteredtds).Protection.Locked = False
                        sheet.Range(enteredtds).FillColor = Color.Yellow
                        sheet.Range(Amtasperitrule).Protection.Locked = False
                        sheet.Range(Amtasperitrule).FillColor = Color.Yellow
                        sheet.Range(Partytds).SetValue("0.00")
                        sheet.Range(TDSCredited).SetValue("0.00")
                        sheet.Range(Partysur).SetValue("0.00")
                        sheet.Range(Partycess).SetValue("0.00")
                        sheet.Range(PartyAcctypeandname).SetValue("0.00")
                    ElseIf MarkAllSelected Then

                        ' Select-all case for 26Q/27Q, editing every row of the range.
                        CType(sheet.Cells.Item(z - 1, 27 + NewSectionColno), Cell).SetValue("Modify")
                        sheet.Range(cellreadonly).Protection.Locked = False
                        sheet.Range(cellreadonly).FillColor = Color.Yellow
                        sheet.Range(enteredtds).Protection.Locked = False
                        sheet.Range(enteredtds).FillColor = Color.Yellow
                        sheet.Range(Amtasperitrule).Protection.Locked = False
                        sheet.Range(Amtasperitrule).FillColor = Color.Yellow
                        sheet.Range(Partytds).SetValue("0.00")
                        sheet.Range(TDSCredited).SetValue("0.00")
                        sheet.Range(Partysur).SetValue("0.00")
                        sheet.Range(Partycess).SetValue("0.00")
                        sheet.Range(PartyAcctypeandname).SetValue("0.00")

                    End If
                    ' These alignment lines sit after End If, so every row in the selected range
                    ' gets right-aligned amount cells, matched or not.
                    sheet.Range(TDSCredited).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheet.Range(Partysur).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheet.Range(Partycess).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheet.Range(PartyAcctypeandname).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheet.Range(Partytds).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                Next
                ' Re-protects with Objects and Scenarios permissions, leaving only the cells
                ' unlocked above open for editing.
                sheet.Protect("<sheet-password>", WorksheetProtectionPermissions.Objects + WorksheetProtectionPermissions.Scenarios)
            Else
                ' Unprotected 26Q/27Q sheet: same layouts and tests as above, with the sheet
                ' protected at the end.
                For z = start_Range To end_Range
                    ' Same year test as the protected branch, so the same column letters are used
                    ' whichever branch runs.
                    If Val(AccYear) >= 2026 Then
                        Partytds = "H" + z.ToString + ":H" + z.ToString
                        TDSCredited = "K" + z.ToString + ":M" + z.ToString
                        Partysur = "R" + z.ToString + ":R" + z.ToString
                        Partycess = "P" + z.ToString + ":P" + z.ToString
                        PartyAcctypeandname = "H" + z.ToString + ":H" + z.ToString
                        cellreadonly = "A" + z.ToString + ":M" + z.ToString
                        enteredtds = "AF" + z.ToString + ":AG" + z.ToString
                        Amtasperitrule = "V" + z.ToString + ":W" + z.ToString
                    Else
                        Partytds = "F" + z.ToString + ":F" + z.ToString
                        TDSCredited = "K" + z.ToString + ":N" + z.ToString
                        Partysur = "I" + z.ToString + ":I" + z.ToString
                        Partycess = "P" + z.ToString + ":P" + z.ToString
                        PartyAcctypeandname = "F" + z.ToString + ":F" + z.ToString
                        cellreadonly = "A" + z.ToString + ":P" + z.ToString
                        enteredtds = "AD" + z.ToString + ":AF" + z.ToString
                        Amtasperitrule = "T" + z.ToString + ":U" + z.ToString
                    End If

                    ' PAN test at index 2 + NewSectionColno (C or E) against the trimmed cell
                    ' text.
                    If PNC.Trim <> "" And sheet.Cells.Item(z - 1, 2 + NewSectionColno).DisplayText.Trim = PNC And rdoPAN.Checked Then


                        ' Here the values are zeroed before the cells are unlocked; with the sheet
                        ' unprotected the order gives the same final state as the protected
                        ' branch.
                        CType(sheet.Cells.Item(z - 1, 27 + NewSectionColno), Cell).SetValue("Modify")
                        sheet.Range(Partytds).SetValue("0.00")
                        sheet.Range(TDSCredited).SetValue("0.00")
                        sheet.Range(Partysur).SetValue("0.00")
                        sheet.Range(Partycess).SetValue("0.00")
                        sheet.Range(PartyAcctypeandname).SetValue("0.00")
                        sheet.Range(cellreadonly).Protection.Locked = False
                        sheet.Range(cellreadonly).FillColor = Color.Yellow
                        sheet.Range(enteredtds).Protection.Locked = False
                        sheet.Range(enteredtds).FillColor = Color.Yellow
                        sheet.Range(Amtasperitrule).Protection.Locked = False
                        sheet.Range(Amtasperitrule).FillColor = Color.Yellow


                    ElseIf partyname.Trim <> "" And sheet.Cells.Item(z - 1, 4 + NewSectionColno).DisplayText.Trim = partyname And rdoNameofParty.Checked Then

                        ' Name match in column E or G, with the same zeroing and unlocking as the
                        ' PAN case.
                        CType(sheet.Cells.Item(z - 1, 27 + NewSectionColno), Cell).SetValue("Modify")
                        sheet.Range(Partytds).SetValue("0.00")
                        sheet.Range(TDSCredited).SetValue("0.00")
                        sheet.Range(Partysur).SetValue("0.00")
                        sheet.Range(Partycess).SetValue("0.00")
                        sheet.Range(PartyAcctypeandname).SetValue("0.00")
                        sheet.Range(cellreadonly).Protection.Locked = False
                        sheet.Range(cellreadonly).FillColor = Color.Yellow

                        sheet.Range(enteredtds).Protection.Locked = False
                        sheet.Range(enteredtds).FillColor = Color.Yellow
                        sheet.Range(Amtasperitrule).Protection.Locked = False
                        sheet.Range(Amtasperitrule).FillColor = Color.Yellow


                    ElseIf Val(sheet.Cells.Item(z - 1, 18 + NewSectionColno).DisplayText.Trim) = Val(cboChallanNo.Text) And rbochallanno.Checked Then

                        ' Challan match at S or U through Val.
                        CType(sheet.Cells.Item(z - 1, 27 + NewSectionColno), Cell).SetValue("Modify")
                        sheet.Range(Partytds).SetValue("0.00")
                        sheet.Range(TDSCredited).SetValue("0.00")
                        sheet.Range(Partysur).SetValue("0.00")
                        sheet.Range(Partycess).SetValue("0.00")
                        sheet.Range(PartyAcctypeandname).SetValue("0.00")
                        sheet.Range(cellreadonly).Protection.Locked = False
                        sheet.Range(cellreadonly).FillColor = Color.Yellow

                        sheet.Range(enteredtds).Protection.Locked = False
                        sheet.Range(enteredtds).FillColor = Color.Yellow
                        sheet.Range(Amtasperitrule).Protection.Locked = False
                        sheet.Range(Amtasperitrule).FillColor = Color.Yellow

                    ElseIf MarkAllSelected Then
                        ' Select-all case, applied to every row in the range.
                        CType(sheet.Cells.Item(z - 1, 27 + NewSectionColno), Cell).SetValue("Modify")
                        sheet.Range(Partytds).SetValue("0.00")
                        sheet.Range(TDSCredited).SetValue("0.00")
                        sheet.Range(Partysur).SetValue("0.00")
                        sheet.Range(Partycess).SetValue("0.00")
                        sheet.Range(PartyAcctypeandname).SetValue("0.00")
                        sheet.Range(cellreadonly).Protection.Locked = False
                        sheet.Range(cellreadonly).FillColor = Color.Yellow
                        sheet.Range(enteredtds).Protection.Locked = False
                        sheet.Range(enteredtds).FillColor = Color.Yellow
                        sheet.Range(Amtasperitrule).Protection.Locked = False
                        sheet.Range(Amtasperitrule).FillColor = Color.Yellow

                    End If

                    ' As in the protected branch, alignment runs for each row regardless of
                    ' whether it matched.
                    sheet.Range(TDSCredited).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheet.Range(Partysur).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheet.Range(Partycess).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheet.Range(PartyAcctypeandname).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheet.Range(Partytds).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                Next
                ' A 26Q/27Q sheet ends protected after this handler whether or not it started that
                ' way.
                sheet.Protect("<sheet-password>", WorksheetProtectionPermissions.Objects + WorksheetProtectionPermissions.Scenarios)
            End If

            ' Closes the batch of updates for the 26Q/27Q pass.
            workbook.EndUpdate()

        ElseIf FormName = "27EQ" Then

            ' 27EQ layout: PAN at 2 + NewSectionColno, name at 4 + NewSectionColno, challan at 19
            ' + NewSectionColno (T or V) and status at 28 + NewSectionColno (AC or AE).
            workbook.BeginUpdate()
            If sheet.IsProtected = True Then
                sheet.Unprotect("<sheet-password>")

                For z = start_Range To end_Range
                    ' New 27EQ layout for row 5: H5:I5, L5, N5 and S5 are zeroed; A5:S5, W5,
                    ' AJ5:AM5 and AS5:AV5 are unlocked.
                    If Val(AccYear) >= 2026 Then
                        TDSCredited = "H" + z.ToString + ":I" + z.ToString
                        Partytds = "L" + z.ToString + ":L" + z.ToString
                        Partysur = "N" + z.ToString + ":N" + z.ToString
                        Partycess = "S" + z.ToString + ":S" + z.ToString
                        cellreadonly = "A" + z.ToString + ":S" + z.ToString
                        enteredtds = "W" + z.ToString + ":W" + z.ToString
                        Amtasperitrule = "AJ" + z.ToString + ":AM" + z.ToString
                        ' TDSD_Credited exists only in the new layout; the later uses are guarded
                        ' by the same year test, because the string stays empty otherwise.
                        TDSD_Credited = "AS" + z.ToString + ":AV" + z.ToString
                    Else
                        ' In the older layout Partytds covers six columns, J through O, so one
                        ' SetValue zeroes them all; Partycess is not set for this layout.
                        Partytds = "J" + z.ToString + ":O" + z.ToString
                        TDSCredited = "F" + z.ToString + ":G" + z.ToString
                        Partysur = "Q" + z.ToString + ":Q" + z.ToString
                        cellreadonly = "A" + z.ToString + ":Q" + z.ToString
                        enteredtds = "U" + z.ToString + ":U" + z.ToString
                        Amtasperitrule = "AI" + z.ToString + ":AK" + z.ToString
                    End If

                    ' Same PAN rule as the other forms: radio checked, box non-blank and a trimmed
                    ' cell equal to the box text.
                    If PNC.Trim <> "" And sheet.Cells.Item(z - 1, 2 + NewSectionColno).DisplayText.Trim = PNC And rdoPAN.Checked Then

                        ' The 27EQ status column is one further right than in 26Q/27Q: index 28 +
                        ' NewSectionColno.
                        CType(sheet.Cells.Item(z - 1, 28 + NewSectionColno), Cell).SetValue("Modify")
                        sheet.Range(cellreadonly).Protection.Locked = False
                        sheet.Range(cellreadonly).FillColor = Color.Yellow
                        sheet.Range(enteredtds).Protection.Locked = False
                        sheet.Range(enteredtds).FillColor = Color.Yellow
                        sheet.Range(Amtasperitrule).Protection.Locked = False
                        sheet.Range(Amtasperitrule).FillColor = Color.Yellow


                        ' Partytds, TDSCredited and Partysur are zeroed in both layouts;
                        ' Amtasperitrule is only unlocked.
                        sheet.Range(Partytds).SetValue("0.00")
                        sheet.Range(TDSCredited).SetValue("0.00")
                        sheet.Range(Partysur).SetValue("0.00")
                        ' From 2026, the S cell is zeroed as well and AS:AV is unlocked and shaded
                        ' but keeps its values.
                        If Val(AccYear) >= 2026 Then
                            sheet.Range(Partycess).SetValue("0.00")
                            sheet.Range(TDSD_Credited).Protection.Locked = False
                            sheet.Range(TDSD_Credited).FillColor = Color.Yellow
                        End If
                    ElseIf partyname.Trim <> "" And sheet.Cells.Item(z - 1, 4 + NewSectionColno).DisplayText.Trim = partyname And rdoNameofParty.Checked Then

                        ' Name match in column E or G, edited the same way as a PAN match.
                        CType(sheet.Cells.Item(z - 1, 28 + NewSectionColno), Cell).SetValue("Modify")
                        sheet.Range(cellreadonly).Protection.Locked = False
                        sheet.Range(cellreadonly).FillColor = Color.Yellow
                        sheet.Range(enteredtds).Protection.Locked = False
                        sheet.Range(enteredtds).FillColor = Color.Yellow
                        sheet.Range(Amtasperitrule).Protection.Locked = False
                        sheet.Range(Amtasperitrule).FillColor = Color.Yellow

                        sheet.Range(Partytds).SetValue("0.00")
                        sheet.Range(TDSCredited).SetValue("0.00")
                        sheet.Range(Partysur).SetValue("0.00")
                        ' The year check repeats in every branch because Partycess and
                        ' TDSD_Credited hold addresses only in the new layout.
                        If Val(AccYear) >= 2026 Then
                            sheet.Range(Partycess).SetValue("0.00")
                            sheet.Range(TDSD_Credited).Protection.Locked = False
                            sheet.Range(TDSD_Credited).FillColor = Color.Yellow
                        End If


                    ElseIf Val(sheet.Cells.Item(z - 1, 19 + NewSectionColno).DisplayText.Trim) = Val(cboChallanNo.Text) And rbochallanno.Checked Then

                        ' Challan match at index 19 + NewSectionColno (T or V) through Val, so a
                        ' blank cell matches a blank combo.
                        CType(sheet.Cells.Item(z - 1, 28 + NewSectionColno), Cell).SetValue("Modify")
                        sheet.Range(cellreadonly).Protection.Locked = False
                        sheet.Range(cellreadonly).FillColor = Color.Yellow
                        sheet.Range(enteredtds).Protection.Locked = False
                        sheet.Range(enteredtds).FillColor = Color.Yellow
                        sheet.Range(Amtasperitrule).Protection.Locked = False
                        sheet.Range(Amtasperitrule).FillColor = Color.Yellow


                        sheet.Range(Partytds).SetValue("0.00")
                        sheet.Range(TDSCredited).SetValue("0.00")
                        sheet.Range(Partysur).SetValue("0.00")
                        If Val(AccYear) >= 2026 Then
                            sheet.Range(Partycess).SetValue("0.00")
                            sheet.Range(TDSD_Credited).Protection.Locked = False
                            sheet.Range(TDSD_Credited).FillColor = Color.Yellow
                        End If
                    ElseIf MarkAllSelected Then

                        ' Select-all case for 27EQ.
                        CType(sheet.Cells.Item(z - 1, 28 + NewSectionColno), Cell).SetValue("Modify")
                        sheet.Range(cellreadonly).Protection.Locked = False
                        sheet.Range(cellreadonly).FillColor = Color.Yellow
                        sheet.Range(enteredtds).Protection.Locked = False
                        sheet.Range(enteredtds).FillColor = Color.Yellow
                        sheet.Range(Amtasperitrule).Protection.Locked = False
                        sheet.Range(Amtasperitrule).FillColor = Color.Yellow

                        sheet.Range(Partytds).SetValue("0.00")
                        sheet.Range(TDSCredited).SetValue("0.00")
                        sheet.Range(Partysur).SetValue("0.00")
                        If Val(AccYear) >= 2026 Then
                            sheet.Range(Partycess).SetValue("0.00")
                            sheet.Range(TDSD_Credited).Protection.Locked = False
                            sheet.Range(TDSD_Credited).FillColor = Color.Yellow
                        End If
                    End If

                    ' Alignment covers Partytds, TDSCredited and Partysur for every row in the
                    ' range; the S cell zeroed in the new layout is not aligned.
                    sheet.Range(Partytds).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheet.Range(TDSCredited).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheet.Range(Partysur).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                Next
                ' Re-protects the 27EQ sheet with Objects and Scenarios permissions.
                sheet.Protect("<sheet-password>", WorksheetProtectionPermissions.Objects + WorksheetProtectionPermissions.Scenarios)
            Else
                ' Unprotected 27EQ sheet: the same layouts, tests and edits, followed by
                ' protection.
                For z = start_Range To end_Range
                    ' The layout choice matches the protected branch, so addresses are the same
                    ' whichever branch runs.
                    If Val(AccYear) >= 2026 Then
                        TDSCredited = "H" + z.ToString + ":I" + z.ToString
                        Partytds = "L" + z.ToString + ":L" + z.ToString
                        Partysur = "N" + z.ToString + ":N" + z.ToString
                        Partycess = "S" + z.ToString + ":S" + z.ToString
                        cellreadonly = "A" + z.ToString + ":S" + z.ToString
                        enteredtds = "W" + z.ToString + ":W" + z.ToString
                        Amtasperitrule = "AJ" + z.ToString + ":AM" + z.ToString
                        TDSD_Credited = "AS" + z.ToString + ":AV" + z.ToString
                    Else
                        Partytds = "J" + z.ToString + ":O" + z.ToString
                        TDSCredited = "F" + z.ToString + ":G" + z.ToString
                        Partysur = "Q" + z.ToString + ":Q" + z.ToString
                        cellreadonly = "A" + z.ToString + ":Q" + z.ToString
                        enteredtds = "U" + z.ToString + ":U" + z.ToString
                        Amtasperitrule = "AI" + z.ToString + ":AK" + z.ToString
                    End If

                    ' PAN test at index 2 + NewSectionColno.
                    If PNC.Trim <> "" And sheet.Cells.Item(z - 1, 2 + NewSectionColno).DisplayText.Trim = PNC And rdoPAN.Checked Then

                        ' Sets the status to "Modify" at AC or AE, then unlocks and zeroes as in
                        ' the protected branch.
                        CType(sheet.Cells.Item(z - 1, 28 + NewSectionColno), Cell).SetValue("Modify")
                        sheet.Range(cellreadonly).Protection.Locked = False
                        sheet.Range(cellreadonly).FillColor = Color.Yellow
                        sheet.Range(enteredtds).Protection.Locked = False
                        sheet.Range(enteredtds).FillColor = Color.Yellow
                        sheet.Range(Amtasperitrule).Protection.Locked = False
                        sheet.Range(Amtasperitrule).FillColor = Color.Yellow


                        sheet.Range(Partytds).SetValue("0.00")
                        sheet.Range(TDSCredited).SetValue("0.00")
                        sheet.Range(Partysur).SetValue("0.00")
                        ' The Partycess and TDSD_Credited steps run only in the new layout, where
                        ' those addresses are set.
                        If Val(AccYear) >= 2026 Then
                            sheet.Range(Partycess).SetValue("0.00")
                            sheet.Range(TDSD_Credited).Protection.Locked = False
                            sheet.Range(TDSD_Credited).FillColor = Color.Yellow
                        End If
                    ElseIf partyname.Trim <> "" And sheet.Cells.Item(z - 1, 4 + NewSectionColno).DisplayText.Trim = partyname And rdoNameofParty.Checked Then

                        ' Name match in column E or G.
                        CType(sheet.Cells.Item(z - 1, 28 + NewSectionColno), Cell).SetValue("Modify")
                        sheet.Range(cellreadonly).Protection.Locked = False
                        sheet.Range(cellreadonly).FillColor = Color.Yellow
                        sheet.Range(enteredtds).Protection.Locked = False
                        sheet.Range(enteredtds).FillColor = Color.Yellow
                        sheet.Range(Amtasperitrule).Protection.Locked = False
                        sheet.Range(Amtasperitrule).FillColor = Color.Yellow

                        sheet.Range(Partytds).SetValue("0.00")
                        sheet.Range(TDSCredited).SetValue("0.00")
                        sheet.Range(Partysur).SetValue("0.00")
                        ' Same new-layout-only step for the S cell and AS:AV.
                        If Val(AccYear) >= 2026 Then
                            sheet.Range(Partycess).SetValue("0.00")
                            sheet.Range(TDSD_Credited).Protection.Locked = False
                            sheet.Range(TDSD_Credited).FillColor = Color.Yellow
                        End If

                    ElseIf Val(sheet.Cells.Item(z - 1, 19 + NewSectionColno).DisplayText.Trim) = Val(cboChallanNo.Text) And rbochallanno.Checked Then

                        ' Challan match in column T or V through Val.
                        CType(sheet.Cells.Item(z - 1, 28 + NewSectionColno), Cell).SetValue("Modify")
                        sheet.Range(cellreadonly).Protection.Locked = False
                        sheet.Range(cellreadonly).FillColor = Color.Yellow
                        sheet.Range(enteredtds).Protection.Locked = False
                        sheet.Range(enteredtds).FillColor = Color.Yellow
                        sheet.Range(Amtasperitrule).Protection.Locked = False
                        sheet.Range(Amtasperitrule).FillColor = Color.Yellow

                        sheet.Range(Partytds).SetValue("0.00")
                        sheet.Range(TDSCredited).SetValue("0.00")
                        sheet.Range(Partysur).SetValue("0.00")
                        If Val(AccYear) >= 2026 Then
                            sheet.Range(Partycess).SetValue("0.00")
                            sheet.Range(TDSD_Credited).Protection.Locked = False
                            sheet.Range(TDSD_Credited).FillColor = Color.Yellow
                        End If

                    ElseIf MarkAllSelected Then
                        ' Select-all case: every row in the selected range is flagged, unlocked
                        ' and zeroed.
                        CType(sheet.Cells.Item(z - 1, 28 + NewSectionColno), Cell).SetValue("Modify")
                        sheet.Range(cellreadonly).Protection.Locked = False
                        sheet.Range(cellreadonly).FillColor = Color.Yellow
                        sheet.Range(enteredtds).Protection.Locked = False
                        sheet.Range(enteredtds).FillColor = Color.Yellow
                        sheet.Range(Amtasperitrule).Protection.Locked = False
                        sheet.Range(Amtasperitrule).FillColor = Color.Yellow

                        sheet.Range(Partytds).SetValue("0.00")
                        sheet.Range(TDSCredited).SetValue("0.00")
                        sheet.Range(Partysur).SetValue("0.00")
                        If Val(AccYear) >= 2026 Then
                            sheet.Range(Partycess).SetValue("0.00")
                            sheet.Range(TDSD_Credited).Protection.Locked = False
                            sheet.Range(TDSD_Credited).FillColor = Color.Yellow
                        End If


                    End If
                    ' Alignment is applied per row whatever the match result, as in the protected
                    ' branch.
                    sheet.Range(Partytds).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheet.Range(TDSCredited).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheet.Range(Partysur).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                Next
                ' A 27EQ sheet is always protected when the handler returns.
                sheet.Protect("<sheet-password>", WorksheetProtectionPermissions.Objects + WorksheetProtectionPermissions.Scenarios)

            End If

            ' Ends the update batch for the 27EQ pass so the grid redraws once.
            workbook.EndUpdate()

        End If


    End Sub
End Class
