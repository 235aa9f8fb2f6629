Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports System.Data.OleDb
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports DevExpress.Spreadsheet.Functions
Imports DevExpress.Office.Utils
Imports Microsoft.VisualBasic.FileIO
Imports DevExpress.XtraEditors
Imports System.Net.Dns
Imports Newtonsoft.Json
Imports System.Net.Http
Imports BrasatiaDownload
Imports BrasatiaDownload.Ext
Imports MySql.Data.MySqlClient
Imports Express


Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Resets the amounts of the selected return rows to zero and opens them for correction. It
    ''' first picks the worksheet and a column offset from FormName and from the year in AccYear,
    ''' then reads the first selected range to get the span of rows to process. Each row in that
    ''' span gets "Modify" in a status column, has its amount cells set to 0.00 and right-aligned,
    ''' and has its editable columns unlocked and filled yellow. If the sheet is protected on entry,
    ''' it is unprotected before these edits. Every branch protects it again at the end, inside one
    ''' BeginUpdate/EndUpdate pair, so the unlocked cells are the only ones the user can type into
    ''' afterwards.
    ''' </summary>
    Private Sub MarkDeducteeAmtasZeroMenuItem1_Click(sender As Object, e As EventArgs) Handles MarkDeducteeAmtasZeroMenuItem1.Click

        ' workbook, sheet and NewSectionColno are not declared in this handler, so the choices
        ' made here outlast the call; everything below edits the document currently loaded in the
        ' control.
        workbook = SpreadsheetControl1.Document
        ' Only 24Q always uses the one "Deductee Details" sheet. 27EQ, and every other form name,
        ' switch to a "New ..." sheet when the year is 2026 or later. NewSectionColno is 2 for
        ' those new sheets and 0 otherwise, and it is added to zero-based column indexes later,
        ' shifting those lookups two columns to the right.
        If FormName = "24Q" Then
            sheet = workbook.Worksheets("Deductee Details")
            NewSectionColno = 0
        ElseIf FormName = "27EQ" Then
            ' Val reads only the leading number of AccYear, so "2026-27" gives 2026 and picks the
            ' new sheet, "2025-26" gives 2025 and keeps the old one, and text with no leading
            ' digits gives 0, which also keeps the old sheet.
            If Val(AccYear) >= 2026 Then
                sheet = workbook.Worksheets("New Collectee Details")
                NewSectionColno = 2
            Else
                sheet = workbook.Worksheets("Collectee Details")
                NewSectionColno = 0
            End If
        Else
            If Val(AccYear) >= 2026 Then
                sheet = workbook.Worksheets("New Deductee Details")
                NewSectionColno = 2
            Else
                sheet = workbook.Worksheets("Deductee Details")
                NewSectionColno = 0
            End If
        End If


        ' ActiveCell.RowIndex is zero-based, and adding 1 gives the row number used in A1-style
        ' addresses. For example, RowIndex 4 gives "5", so range1 starts as "A5:K5". These
        ' starting ranges cover the active row, and the loops rebuild them for each processed row.
        Dim rwno As String = SpreadsheetControl1.ActiveCell.RowIndex + 1

        Dim range1 As String = "A" & rwno & ":" & "K" & rwno
        Dim range2 As String = "M" & rwno & ":" & "P" & rwno
        ' Each of these address strings names a group of amount columns for one row; the letters
        ' behind each name change with the form and with the old or new layout.
        Dim tdsrange As String = ""
        Dim othrange As String = ""
        Dim AmtPaidCredRange As String = ""
        Dim IT_Deducatbleis As String = ""
        Dim IT_Depositedis As String = ""
        ' ch and ck will hold the first and last 1-based row numbers of the selection, and they
        ' bound every loop below.
        Dim ch As Integer = 0
        Dim ck As Integer = 0
        Dim i As Integer
        ' range3 and range4 are used only by the 27EQ branch, and range4 only in its new layout.
        Dim range3 As String = ""
        Dim range4 As String = ""
        Dim DateRange As String = ""
        ' Only the first selected range is read, because Exit For leaves after one pass; with
        ' several areas selected, the rows of the others are not processed. Example: selecting
        ' B5:D8 gives TopRowIndex 4 and BottomRowIndex 7, so ch is 5, ck is 8, and rows 5 to 8 are
        ' processed.
        For Each rg As DevExpress.Spreadsheet.Range In SpreadsheetControl1.GetSelectedRanges()
            ck = rg.BottomRowIndex + 1
            ch = rg.TopRowIndex + 1
            Exit For
        Next
        ' Read once from the form so every row is compared against the same search values. The
        ' trimmed PAN is used only to test for emptiness; the comparison itself uses the text as
        ' typed against the trimmed cell text.
        Dim DeducteeName As String = cboDeductee.Text
        Dim DeducteePan As String = txtPAN.Text
        ' With no PAN, challan or deductee name to match, every selected row is edited.
        Dim MarkAllSelected As Boolean = rdoPAN.Checked = False And rbochallanno.Checked = False And (rdoNameofParty.Checked = False Or DeducteeName.Trim = "" Or DeducteeName = "Select Deductee")
        ' 24Q rows use a fixed column layout that depends neither on the year nor on
        ' NewSectionColno.
        If FormName = "24Q" Then
            ' BeginUpdate batches every cell change below until the matching EndUpdate, so the
            ' control redraws once rather than after each cell.
            workbook.BeginUpdate()
            ' A protected sheet is unprotected first so the Locked flags and values can be
            ' changed, and protection is restored after the loop.
            If sheet.IsProtected Then
                ' Unprotect and every Protect call in this handler use the same password string,
                ' so a sheet protected here can be unprotected here again on a later call.
                sheet.Unprotect("456webtel123")
                ' i is a 1-based row number: range addresses use it directly, while Cells(i - 1,
                ' col) turns it back into the zero-based index of the same row.
                For i = ch To ck
                    ' The tests are tried in order: PAN, then party name, then challan. The PAN
                    ' and name tests also need a non-empty search value. VB's And evaluates every
                    ' operand, so the cell text is read even when the radio button is off. In this
                    ' sheet the PAN test reads column index 3, which is column D.
                    If (DeducteePan.Trim() <> "") And sheet.Cells(i - 1, 3).DisplayText.Trim() = DeducteePan And rdoPAN.Checked = True Then
                        othrange = "G" & i & ":" & "K" & i
                        tdsrange = "M" & i & ":" & "M" & i
                        range1 = "A" & i & ":" & "K" & i
                        range2 = "M" & i & ":" & "P" & i
                        ' Column index 21 is column V, the status cell that receives "Modify" for
                        ' 24Q rows.
                        sheet.Cells(i - 1, 21).SetValue("Modify")
                        sheet.Range(range1).Protection.Locked = False
                        sheet.Range(range1).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range2).Protection.Locked = False
                        sheet.Range(range2).FillColor = System.Drawing.Color.Yellow
                        ' G:K and M are set to 0.00, while A:K and M:P are unlocked and filled
                        ' yellow. Column L, which the challan test reads, is neither unlocked nor
                        ' changed.
                        sheet.Range(othrange).SetValue("0.00")
                        sheet.Range(tdsrange).SetValue("0.00")
                        sheet.Range(othrange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                        sheet.Range(tdsrange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    ElseIf (DeducteeName.Trim() <> "") And sheet.Cells(i - 1, 4).DisplayText.Trim() = DeducteeName And rdoNameofParty.Checked = True Then
                        othrange = "G" & i & ":" & "K" & i
                        tdsrange = "M" & i & ":" & "M" & i
                        range1 = "A" & i & ":" & "K" & i
                        range2 = "M" & i & ":" & "P" & i
                        sheet.Cells(i - 1, 21).SetValue("Modify")
                        sheet.Range(range1).Protection.Locked = False
                        sheet.Range(range1).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range2).Protection.Locked = False
                        sheet.Range(range2).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(othrange).SetValue("0.00")
                        sheet.Range(tdsrange).SetValue("0.00")
                        sheet.Range(othrange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                        sheet.Range(tdsrange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    ElseIf Val(sheet.Cells(i - 1, 11).DisplayText.Trim()) = Val(cboChallanNo.Text) And rbochallanno.Checked = True Then
                        othrange = "G" & i & ":" & "K" & i
                        tdsrange = "M" & i & ":" & "M" & i
                        range1 = "A" & i & ":" & "K" & i
                        range2 = "M" & i & ":" & "P" & i
                        sheet.Cells(i - 1, 21).SetValue("Modify")
                        sheet.Range(range1).Protection.Locked = False
                        sheet.Range(range1).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range2).Protection.Locked = False
                        sheet.Range(range2).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(othrange).SetValue("0.00")
                        sheet.Range(tdsrange).SetValue("0.00")
                        sheet.Range(othrange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                        sheet.Range(tdsrange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    ElseIf MarkAllSelected Then
                        othrange = "G" & i & ":" & "K" & i
                        tdsrange = "M" & i & ":" & "M" & i
                        range1 = "A" & i & ":" & "K" & i
                        range2 = "M" & i & ":" & "P" & i
                        sheet.Cells(i - 1, 21).SetValue("Modify")
                        sheet.Range(range1).Protection.Locked = False
                        sheet.Range(range1).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range2).Protection.Locked = False
                        sheet.Range(range2).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(othrange).SetValue("0.00")
                        sheet.Range(tdsrange).SetValue("0.00")
                        sheet.Range(othrange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                        sheet.Range(tdsrange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    End If
                Next
                ' DefaultDesktop permissions restore protection, so only cells whose Locked flag
                ' was cleared above stay editable for the user.
                sheet.Protect("456webtel123", WorksheetProtectionPermissions.DefaultDesktop)
            Else

                ' This path makes the same per-row edits as the protected path; the addresses are
                ' built once before the tests instead of inside each branch.
                For i = ch To ck
                    ' The column letters match the protected path: G:K and M are zeroed, and A:K
                    ' and M:P are unlocked.
                    othrange = "G" & i & ":" & "K" & i
                    tdsrange = "M" & i & ":" & "M" & i
                    range1 = "A" & i & ":" & "K" & i
                    range2 = "M" & i & ":" & "P" & i
                    ' The tests run in the same order as above: PAN in column D, party name in
                    ' column E, challan number in column L.
                    If (DeducteePan.Trim() <> "") And sheet.Cells(i - 1, 3).DisplayText.Trim() = DeducteePan And rdoPAN.Checked = True Then
                        sheet.Cells(i - 1, 21).SetValue("Modify")
                        sheet.Range(range1).Protection.Locked = False
                        sheet.Range(range1).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range2).Protection.Locked = False
                        sheet.Range(range2).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(othrange).SetValue("0.00")
                        sheet.Range(tdsrange).SetValue("0.00")
                        sheet.Range(othrange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                        sheet.Range(tdsrange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    ElseIf (DeducteeName.Trim() <> "") And sheet.Cells(i - 1, 4).DisplayText.Trim() = DeducteeName And rdoNameofParty.Checked = True Then
                        sheet.Cells(i - 1, 21).SetValue("Modify")
                        sheet.Range(range1).Protection.Locked = False
                        sheet.Range(range1).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range2).Protection.Locked = False
                        sheet.Range(range2).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(othrange).SetValue("0.00")
                        sheet.Range(tdsrange).SetValue("0.00")
                        sheet.Range(othrange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                        sheet.Range(tdsrange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    ElseIf Val(sheet.Cells(i - 1, 11).DisplayText.Trim()) = Val(cboChallanNo.Text) And rbochallanno.Checked = True Then
                        sheet.Cells(i - 1, 21).SetValue("Modify")
                        sheet.Range(range1).Protection.Locked = False
                        sheet.Range(range1).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range2).Protection.Locked = False
                        sheet.Range(range2).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(othrange).SetValue("0.00")
                        sheet.Range(tdsrange).SetValue("0.00")
                        sheet.Range(othrange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                        sheet.Range(tdsrange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    ElseIf MarkAllSelected Then
                        sheet.Cells(i - 1, 21).SetValue("Modify")
                        sheet.Range(range1).Protection.Locked = False
                        sheet.Range(range1).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range2).Protection.Locked = False
                        sheet.Range(range2).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(othrange).SetValue("0.00")
                        sheet.Range(tdsrange).SetValue("0.00")
                        sheet.Range(othrange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                        sheet.Range(tdsrange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    End If
                Next
                ' The sheet ends up protected even though it was unprotected on entry, so the
                ' unlocked cells become the only editable ones.
                sheet.Protect("456webtel123", WorksheetProtectionPermissions.DefaultDesktop)
            End If

            ' Ends the batch opened by BeginUpdate; both the protected and the unprotected paths
            ' reach this line.
            workbook.EndUpdate()

        ElseIf FormName = "26Q" Or FormName = "27Q" Then
            ' For 26Q and 27Q, the columns to clear depend on both the form and the year. The
            ' status column is 27 plus NewSectionColno: AB on old sheets and AD on new ones.
            workbook.BeginUpdate()
            If sheet.IsProtected Then
                sheet.Unprotect("456webtel123")
                ' Each pass first chooses the addresses for row i, then applies one of the four
                ' branches, then right-aligns the cleared ranges.
                For i = ch To ck
                    GetZeroRanges(i, IT_Deducatbleis, othrange, tdsrange, AmtPaidCredRange, IT_Depositedis, range1, range2, DateRange)
                    ' Here the PAN and name tests read indexes 2 and 4 plus NewSectionColno, and
                    ' the challan test reads index 18 plus NewSectionColno: S on old sheets, U
                    ' on new ones.
                    If (DeducteePan.Trim() <> "") And sheet.Cells(i - 1, 2 + NewSectionColno).DisplayText.Trim() = DeducteePan And rdoPAN.Checked = True Then

                        ' "Modify" goes to index 27 plus the offset; with NewSectionColno 2 that
                        ' is index 29, column AD.
                        sheet.Cells(i - 1, 27 + NewSectionColno).SetValue("Modify")
                        sheet.Range(range1).Protection.Locked = False
                        sheet.Range(range1).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range2).Protection.Locked = False
                        sheet.Range(range2).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(DateRange).Protection.Locked = False
                        sheet.Range(DateRange).FillColor = System.Drawing.Color.Yellow
                        ' Each SetValue writes 0.00 into every cell of its range, so a
                        ' multi-column range such as K:M clears three cells in the row.
                        sheet.Range(IT_Deducatbleis).SetValue("0.00")
                        sheet.Range(othrange).SetValue("0.00")
                        sheet.Range(tdsrange).SetValue("0.00")
                        sheet.Range(AmtPaidCredRange).SetValue("0.00")
                        sheet.Range(IT_Depositedis).SetValue("0.00")
                    ElseIf (DeducteeName.Trim() <> "") And sheet.Cells(i - 1, 4 + NewSectionColno).DisplayText.Trim() = DeducteeName And rdoNameofParty.Checked = True Then
                        sheet.Cells(i - 1, 27 + NewSectionColno).SetValue("Modify")
                        sheet.Range(range1).Protection.Locked = False
                        sheet.Range(range1).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range2).Protection.Locked = False
                        sheet.Range(range2).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(DateRange).Protection.Locked = False
                        sheet.Range(DateRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(IT_Deducatbleis).SetValue("0.00")
                        sheet.Range(othrange).SetValue("0.00")
                        sheet.Range(tdsrange).SetValue("0.00")
                        sheet.Range(AmtPaidCredRange).SetValue("0.00")
                        sheet.Range(IT_Depositedis).SetValue("0.00")
                    ElseIf Val(sheet.Cells(i - 1, 18 + NewSectionColno).DisplayText.Trim()) = Val(cboChallanNo.Text) And rbochallanno.Checked = True Then
                        sheet.Cells(i - 1, 27 + NewSectionColno).SetValue("Modify")
                        sheet.Range(range1).Protection.Locked = False
                        sheet.Range(range1).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range2).Protection.Locked = False
                        sheet.Range(range2).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(DateRange).Protection.Locked = False
                        sheet.Range(DateRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(IT_Deducatbleis).SetValue("0.00")
                        sheet.Range(othrange).SetValue("0.00")
                        sheet.Range(tdsrange).SetValue("0.00")
                        sheet.Range(AmtPaidCredRange).SetValue("0.00")
                        sheet.Range(IT_Depositedis).SetValue("0.00")
                    ElseIf MarkAllSelected Then
                        sheet.Cells(i - 1, 27 + NewSectionColno).SetValue("Modify")
                        sheet.Range(range1).Protection.Locked = False
                        sheet.Range(range1).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(DateRange).Protection.Locked = False
                        sheet.Range(DateRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(IT_Deducatbleis).SetValue("0.00")
                        sheet.Range(othrange).SetValue("0.00")
                        sheet.Range(tdsrange).SetValue("0.00")
                        sheet.Range(AmtPaidCredRange).SetValue("0.00")
                        ' Unlocking happens after the value is written; both steps run on the
                        ' unprotected sheet, so neither is blocked.
                        sheet.Range(tdsrange).Protection.Locked = False
                        sheet.Range(tdsrange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(AmtPaidCredRange).Protection.Locked = False
                        sheet.Range(AmtPaidCredRange).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(IT_Depositedis).SetValue("0.00")
                    End If
                    ' Alignment runs after the branch for every row, so all cleared amount cells
                    ' are right-aligned whichever test matched.
                    sheet.Range(othrange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheet.Range(tdsrange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheet.Range(AmtPaidCredRange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheet.Range(IT_Depositedis).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheet.Range(IT_Deducatbleis).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                Next
                ' Restores protection with the same password and permissions as the 24Q branch.
                sheet.Protect("456webtel123", WorksheetProtectionPermissions.DefaultDesktop)
            Else
                ' This path clears the same addresses as the protected path for the same year.
                ' The lookup and status columns are shifted by NewSectionColno.
                For i = ch To ck
                    GetZeroRanges(i, IT_Deducatbleis, othrange, tdsrange, AmtPaidCredRange, IT_Depositedis, range1, range2, DateRange)
                    ' The PAN, name and challan tests read column indexes 2, 4 and 18, each plus
                    ' NewSectionColno, and the status column is 27 plus the same offset.
                    If (DeducteePan.Trim() <> "") And sheet.Cells(i - 1, 2 + NewSectionColno).DisplayText.Trim() = DeducteePan And rdoPAN.Checked = True Then
                        sheet.Cells(i - 1, 27 + NewSectionColno).SetValue("Modify")
                        sheet.Range(IT_Deducatbleis).SetValue("0.00")
                        sheet.Range(othrange).SetValue("0.00")
                        sheet.Range(tdsrange).SetValue("0.00")
                        sheet.Range(AmtPaidCredRange).SetValue("0.00")
                        sheet.Range(IT_Depositedis).SetValue("0.00")
                        sheet.Range(range1).Protection.Locked = False
                        sheet.Range(range1).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range2).Protection.Locked = False
                        sheet.Range(range2).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(DateRange).Protection.Locked = False
                        sheet.Range(DateRange).FillColor = System.Drawing.Color.Yellow
                    ElseIf (DeducteeName.Trim() <> "") And sheet.Cells(i - 1, 4 + NewSectionColno).DisplayText.Trim() = DeducteeName And rdoNameofParty.Checked = True Then
                        sheet.Cells(i - 1, 27 + NewSectionColno).SetValue("Modify")
                        sheet.Range(IT_Deducatbleis).SetValue("0.00")
                        sheet.Range(othrange).SetValue("0.00")
                        sheet.Range(tdsrange).SetValue("0.00")
                        sheet.Range(AmtPaidCredRange).SetValue("0.00")
                        sheet.Range(IT_Depositedis).SetValue("0.00")
                        sheet.Range(range1).Protection.Locked = False
                        sheet.Range(range1).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range2).Protection.Locked = False
                        sheet.Range(range2).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(DateRange).Protection.Locked = False
                        sheet.Range(DateRange).FillColor = System.Drawing.Color.Yellow
                    ElseIf Val(sheet.Cells(i - 1, 18 + NewSectionColno).DisplayText.Trim()) = Val(cboChallanNo.Text) And rbochallanno.Checked = True Then
                        sheet.Cells(i - 1, 27 + NewSectionColno).SetValue("Modify")
                        sheet.Range(IT_Deducatbleis).SetValue("0.00")
                        sheet.Range(othrange).SetValue("0.00")
                        sheet.Range(tdsrange).SetValue("0.00")
                        sheet.Range(AmtPaidCredRange).SetValue("0.00")
                        sheet.Range(IT_Depositedis).SetValue("0.00")
                        sheet.Range(range1).Protection.Locked = False
                        sheet.Range(range1).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range2).Protection.Locked = False
                        sheet.Range(range2).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(DateRange).Protection.Locked = False
                        sheet.Range(DateRange).FillColor = System.Drawing.Color.Yellow
                    ElseIf MarkAllSelected Then
                        ' With no PAN, challan or deductee name to match, the fall-through branch
                        ' makes the same edits, so every selected row is marked, cleared and unlocked.
                        sheet.Cells(i - 1, 27 + NewSectionColno).SetValue("Modify")
                        sheet.Range(IT_Deducatbleis).SetValue("0.00")
                        sheet.Range(othrange).SetValue("0.00")
                        sheet.Range(tdsrange).SetValue("0.00")
                        sheet.Range(AmtPaidCredRange).SetValue("0.00")
                        sheet.Range(IT_Depositedis).SetValue("0.00")
                        sheet.Range(range1).Protection.Locked = False
                        sheet.Range(range1).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range2).Protection.Locked = False
                        sheet.Range(range2).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(DateRange).Protection.Locked = False
                        sheet.Range(DateRange).FillColor = System.Drawing.Color.Yellow
                    End If
                    sheet.Range(othrange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheet.Range(tdsrange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheet.Range(AmtPaidCredRange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheet.Range(IT_Depositedis).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheet.Range(IT_Deducatbleis).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                Next
                ' The sheet is protected here even though this path began with it unprotected, as
                ' in the 24Q branch.
                sheet.Protect("456webtel123", WorksheetProtectionPermissions.DefaultDesktop)
            End If

            ' Ends the batch opened for the 26Q/27Q branch.
            workbook.EndUpdate()
        ElseIf FormName = "27EQ" Then
            ' 27EQ works on collectee sheets. Its status column is index 28 plus the offset (AC on
            ' the old sheet, AE on the new one), and its challan column is 19 plus the offset (T
            ' or V).
            workbook.BeginUpdate()
            If sheet.IsProtected Then
                sheet.Unprotect("456webtel123")
                For i = ch To ck
                    ' In the new layout (year 2026 or later), H:I, L, N and S are cleared, and
                    ' A:S, W, AJ:AM and AS:AV are unlocked.
                    If Val(AccYear) >= 2026 Then
                        tdsrange = "H" & i & ":" & "I" & i
                        othrange = "L" & i & ":" & "L" & i
                        AmtPaidCredRange = "N" & i & ":" & "N" & i
                        IT_Depositedis = "S" & i & ":" & "S" & i
                        range1 = "A" & i & ":" & "S" & i
                        range2 = "W" & i & ":" & "W" & i
                        range3 = "AJ" & i & ":" & "AM" & i
                        range4 = "AS" & i & ":" & "AV" & i
                    Else
                        ' In the old layout, F:G, J:O and Q are cleared, and A:Q, U and AI:AK are
                        ' unlocked. IT_Depositedis and range4 get no address on this path.
                        othrange = "J" & i & ":" & "O" & i
                        tdsrange = "F" & i & ":" & "G" & i
                        AmtPaidCredRange = "Q" & i & ":" & "Q" & i
                        range1 = "A" & i & ":" & "Q" & i
                        range2 = "U" & i & ":" & "U" & i
                        range3 = "AI" & i & ":" & "AK" & i
                    End If
                    ' The PAN test reads index 2 plus the offset (C on the old sheet, E on the new
                    ' one), and the name test reads index 4 plus the offset (E or G).
                    If (DeducteePan.Trim() <> "") And sheet.Cells(i - 1, 2 + NewSectionColno).DisplayText.Trim() = DeducteePan And rdoPAN.Checked = True Then
                        sheet.Cells(i - 1, 28 + NewSectionColno).SetValue("Modify")
                        sheet.Range(range1).Protection.Locked = False
                        sheet.Range(range1).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range2).Protection.Locked = False
                        sheet.Range(range2).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range3).Protection.Locked = False
                        sheet.Range(range3).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(othrange).SetValue("0.00")
                        sheet.Range(tdsrange).SetValue("0.00")
                        sheet.Range(AmtPaidCredRange).SetValue("0.00")
                        ' This inner year test guards IT_Depositedis and range4. They are assigned
                        ' only in the new layout, and since AccYear is fixed during the loop, they
                        ' are never passed to sheet.Range on old-layout rows.
                        If Val(AccYear) >= 2026 Then
                            sheet.Range(IT_Depositedis).SetValue("0.00")
                            sheet.Range(range4).Protection.Locked = False
                            sheet.Range(range4).FillColor = System.Drawing.Color.Yellow
                        End If
                    ElseIf (DeducteeName.Trim() <> "") And sheet.Cells(i - 1, 4 + NewSectionColno).DisplayText.Trim() = DeducteeName And rdoNameofParty.Checked = True Then
                        sheet.Cells(i - 1, 28 + NewSectionColno).SetValue("Modify")
                        sheet.Range(range1).Protection.Locked = False
                        sheet.Range(range1).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range2).Protection.Locked = False
                        sheet.Range(range2).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range3).Protection.Locked = False
                        sheet.Range(range3).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(othrange).SetValue("0.00")
                        sheet.Range(tdsrange).SetValue("0.00")
                        sheet.Range(AmtPaidCredRange).SetValue("0.00")
                        If Val(AccYear) >= 2026 Then
                            sheet.Range(IT_Depositedis).SetValue("0.00")
                            sheet.Range(range4).Protection.Locked = False
                            sheet.Range(range4).FillColor = System.Drawing.Color.Yellow
                        End If
                    ElseIf Val(sheet.Cells(i - 1, 19 + NewSectionColno).DisplayText.Trim()) = Val(cboChallanNo.Text) And rbochallanno.Checked = True Then
                        ' Same edits as the PAN and name branches; only the challan test, on
                        ' column T or V, differs.
                        sheet.Cells(i - 1, 28 + NewSectionColno).SetValue("Modify")
                        sheet.Range(range1).Protection.Locked = False
                        sheet.Range(range1).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range2).Protection.Locked = False
                        sheet.Range(range2).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range3).Protection.Locked = False
                        sheet.Range(range3).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(othrange).SetValue("0.00")
                        sheet.Range(tdsrange).SetValue("0.00")
                        sheet.Range(AmtPaidCredRange).SetValue("0.00")
                        If Val(AccYear) >= 2026 Then
                            sheet.Range(IT_Depositedis).SetValue("0.00")
                            sheet.Range(range4).Protection.Locked = False
                            sheet.Range(range4).FillColor = System.Drawing.Color.Yellow
                        End If
                    ElseIf MarkAllSelected Then
                        ' With no PAN, challan or deductee name to match, every row from ch to ck
                        ' gets the same edits here.
                        sheet.Cells(i - 1, 28 + NewSectionColno).SetValue("Modify")
                        sheet.Range(range1).Protection.Locked = False
                        sheet.Range(range1).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range2).Protection.Locked = False
                        sheet.Range(range2).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range3).Protection.Locked = False
                        sheet.Range(range3).FillColor = System.Drawing.Color.Yellow

                        sheet.Range(othrange).SetValue("0.00")
                        sheet.Range(tdsrange).SetValue("0.00")
                        sheet.Range(AmtPaidCredRange).SetValue("0.00")
                        If Val(AccYear) >= 2026 Then
                            sheet.Range(IT_Depositedis).SetValue("0.00")
                            sheet.Range(range4).Protection.Locked = False
                            sheet.Range(range4).FillColor = System.Drawing.Color.Yellow
                        End If
                    End If

                    ' Only the three ranges set in both layouts are right-aligned; IT_Depositedis
                    ' keeps whatever alignment it already had.
                    sheet.Range(othrange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheet.Range(tdsrange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheet.Range(AmtPaidCredRange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                Next
                ' Restores protection with the same password and permissions used in the other
                ' branches.
                sheet.Protect("456webtel123", WorksheetProtectionPermissions.DefaultDesktop)
            Else

                ' Chooses the same addresses as the protected path, so for a given year both paths
                ' clear and unlock the same cells.
                For i = ch To ck
                    If Val(AccYear) >= 2026 Then
                        tdsrange = "H" & i & ":" & "I" & i
                        othrange = "L" & i & ":" & "L" & i
                        AmtPaidCredRange = "N" & i & ":" & "N" & i
                        IT_Depositedis = "S" & i & ":" & "S" & i
                        range1 = "A" & i & ":" & "S" & i
                        range2 = "W" & i & ":" & "W" & i
                        range3 = "AJ" & i & ":" & "AM" & i
                        range4 = "AS" & i & ":" & "AV" & i
                    Else
                        othrange = "J" & i & ":" & "O" & i
                        tdsrange = "F" & i & ":" & "G" & i
                        AmtPaidCredRange = "Q" & i & ":" & "Q" & i
                        range1 = "A" & i & ":" & "Q" & i
                        range2 = "U" & i & ":" & "U" & i
                        range3 = "AI" & i & ":" & "AK" & i
                    End If
                    ' The tests, column offsets and status column are the same as in the protected
                    ' path.
                    If (DeducteePan.Trim() <> "") And sheet.Cells(i - 1, 2 + NewSectionColno).DisplayText.Trim() = DeducteePan And rdoPAN.Checked = True Then
                        sheet.Cells(i - 1, 28 + NewSectionColno).SetValue("Modify")
                        sheet.Range(range1).Protection.Locked = False
                        sheet.Range(range1).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range2).Protection.Locked = False
                        sheet.Range(range2).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range3).Protection.Locked = False
                        sheet.Range(range3).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(othrange).SetValue("0.00")
                        sheet.Range(tdsrange).SetValue("0.00")
                        sheet.Range(AmtPaidCredRange).SetValue("0.00")
                        If Val(AccYear) >= 2026 Then
                            sheet.Range(IT_Depositedis).SetValue("0.00")
                            sheet.Range(range4).Protection.Locked = False
                            sheet.Range(range4).FillColor = System.Drawing.Color.Yellow
                        End If
                    ElseIf (DeducteeName.Trim() <> "") And sheet.Cells(i - 1, 4 + NewSectionColno).DisplayText.Trim() = DeducteeName And rdoNameofParty.Checked = True Then
                        sheet.Cells(i - 1, 28 + NewSectionColno).SetValue("Modify")
                        sheet.Range(range1).Protection.Locked = False
                        sheet.Range(range1).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range2).Protection.Locked = False
                        sheet.Range(range2).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range3).Protection.Locked = False
                        sheet.Range(range3).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(othrange).SetValue("0.00")
                        sheet.Range(tdsrange).SetValue("0.00")
                        sheet.Range(AmtPaidCredRange).SetValue("0.00")
                        If Val(AccYear) >= 2026 Then
                            sheet.Range(IT_Depositedis).SetValue("0.00")
                            sheet.Range(range4).Protection.Locked = False
                            sheet.Range(range4).FillColor = System.Drawing.Color.Yellow
                        End If
                    ElseIf Val(sheet.Cells(i - 1, 19 + NewSectionColno).DisplayText.Trim()) = Val(cboChallanNo.Text) And rbochallanno.Checked = True Then
                        sheet.Cells(i - 1, 28 + NewSectionColno).SetValue("Modify")
                        sheet.Range(range1).Protection.Locked = False
                        sheet.Range(range1).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range2).Protection.Locked = False
                        sheet.Range(range2).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range3).Protection.Locked = False
                        sheet.Range(range3).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(othrange).SetValue("0.00")
                        sheet.Range(tdsrange).SetValue("0.00")
                        sheet.Range(AmtPaidCredRange).SetValue("0.00")
                        If Val(AccYear) >= 2026 Then
                            sheet.Range(IT_Depositedis).SetValue("0.00")
                            sheet.Range(range4).Protection.Locked = False
                            sheet.Range(range4).FillColor = System.Drawing.Color.Yellow
                        End If
                    ElseIf MarkAllSelected Then
                        sheet.Cells(i - 1, 28 + NewSectionColno).SetValue("Modify")
                        sheet.Range(range1).Protection.Locked = False
                        sheet.Range(range1).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range2).Protection.Locked = False
                        sheet.Range(range2).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(range3).Protection.Locked = False
                        sheet.Range(range3).FillColor = System.Drawing.Color.Yellow
                        sheet.Range(othrange).SetValue("0.00")
                        sheet.Range(tdsrange).SetValue("0.00")
                        sheet.Range(AmtPaidCredRange).SetValue("0.00")
                        If Val(AccYear) >= 2026 Then
                            sheet.Range(IT_Depositedis).SetValue("0.00")
                            sheet.Range(range4).Protection.Locked = False
                            sheet.Range(range4).FillColor = System.Drawing.Color.Yellow
                        End If
                    End If
                    sheet.Range(othrange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheet.Range(tdsrange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheet.Range(AmtPaidCredRange).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                Next
                ' The sheet leaves this path protected, as it does in every other branch.
                sheet.Protect("456webtel123", WorksheetProtectionPermissions.DefaultDesktop)
            End If

            ' Ends the 27EQ batch. Form names other than 24Q, 26Q, 27Q and 27EQ reach no branch,
            ' so for them the handler changes nothing after choosing the sheet.
            workbook.EndUpdate()


        End If
    End Sub

    ''' <summary>
    ''' The cells Mark Amount as Zero clears (IT_Deducatbleis, othrange, tdsrange, AmtPaidCredRange,
    ''' IT_Depositedis) and opens (range1, range2, DateRange) on row i of a 26Q or 27Q deductee sheet.
    ''' </summary>
    Private Sub GetZeroRanges(ByVal i As Integer, ByRef IT_Deducatbleis As String, ByRef othrange As String, ByRef tdsrange As String, ByRef AmtPaidCredRange As String, ByRef IT_Depositedis As String, ByRef range1 As String, ByRef range2 As String, ByRef DateRange As String)
        ' AccYear does not change between rows, so all rows in one call use the same layout.
        If Val(AccYear) >= 2026 Then
            ' In the new 26Q layout, H is cleared under both IT_Deducatbleis and
            ' IT_Depositedis, along with K:M and R. A:M, AF:AG and V:W are unlocked. M
            ' is also AmtPaidCredRange, so it is written twice.
            If FormName = "26Q" Then
                IT_Deducatbleis = "H" & i & ":" & "H" & i
                othrange = "K" & i & ":" & "M" & i
                tdsrange = "R" & i & ":" & "R" & i
                AmtPaidCredRange = "M" & i & ":" & "M" & i
                IT_Depositedis = "H" & i & ":" & "H" & i
                range1 = "A" & i & ":" & "M" & i
                range2 = "AF" & i & ":" & "AG" & i
                DateRange = "V" & i & ":" & "W" & i
            ElseIf FormName = "27Q" Then
                IT_Deducatbleis = "H" & i & ":" & "H" & i
                othrange = "K" & i & ":" & "K" & i
                tdsrange = "R" & i & ":" & "R" & i
                AmtPaidCredRange = "P" & i & ":" & "P" & i
                IT_Depositedis = "H" & i & ":" & "H" & i
                range1 = "A" & i & ":" & "K" & i
                range2 = "M" & i & ":" & "P" & i
                DateRange = "V" & i & ":" & "W" & i
            End If
        Else
            ' The old layout is shared by 26Q and 27Q. F is cleared under both names,
            ' along with I, K:N and P, while A:P, AD:AF and T:U are unlocked.
            IT_Deducatbleis = "F" & i & ":" & "F" & i
            othrange = "K" & i & ":" & "N" & i
            tdsrange = "I" & i & ":" & "I" & i
            AmtPaidCredRange = "P" & i & ":" & "P" & i
            IT_Depositedis = "F" & i & ":" & "F" & i
            range1 = "A" & i & ":" & "P" & i
            range2 = "AD" & i & ":" & "AF" & i
            DateRange = "T" & i & ":" & "U" & i
        End If
    End Sub
End Class
