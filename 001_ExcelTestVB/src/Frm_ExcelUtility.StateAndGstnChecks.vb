' Checks and edits return data held in the form's DevExpress spreadsheet. The checks (book-entry
' flags on "Challan Details", a 15-character GSTN against a reference value on the deductor sheet,
' and state names) work on zero-based row and column indexes. Failures are shown by painting cells
' red, and the GSTN check also adds an entry through AddErrorInList. The challan menu handler
' opens the form-specific details sheet under BeginUpdate, filters it to one challan serial number
' and zeroes the amounts of matching rows, marking them "Modify". GetStateName and CheckStateName
' share the same state name spellings.
Imports Microsoft.Win32
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraSpreadsheet.Functions
Imports System.Security
Imports Newtonsoft.Json
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Data.OleDb
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Net.Mail
Imports Ionic.Zip
Imports Microsoft.Office.Interop
Imports MySql.Data.MySqlClient
Imports WatiN.Core
Imports System.Text.RegularExpressions.Regex
Imports System.Runtime.InteropServices
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns False as soon as a data row holds "N" in column c, and True otherwise, including
    ''' when there are no data rows. Because of On Error Resume Next, a failing line is skipped and
    ''' the function keeps the last value it set.
    ''' </summary>
    Public Function CheckBookEntryForAIN(c As Integer) As Boolean
        On Error Resume Next
        Dim Workbooks As DevExpress.Spreadsheet.IWorkbook = SpreadsheetControl1.Document
        Dim worksheet As DevExpress.Spreadsheet.Worksheet
        worksheet = Workbooks.Worksheets("Challan Details")
        Dim rng As DevExpress.Spreadsheet.Range = worksheet.GetDataRange
        Dim lastrow As Integer = rng.BottomRowIndex

        Dim r As Double
        Dim BookEntry As String
        ' Set the default first so that an empty table, or a run that stops at a blank key cell,
        ' passes.
        CheckBookEntryForAIN = True
        ' Indexes are zero-based, so 4 is the fifth visible row. Rows above it are not checked.
        For r = 4 To lastrow
            ' A blank column B marks the end of the table, so rows below it are ignored even when
            ' they fall inside the data range.
            If UCase(Trim(worksheet.Cells(r, 1).Value.ToString())) = "" Then
                Exit Function
            End If
            ' Trim and UCase make the test accept " n " as well as "N".
            BookEntry = UCase(Trim(worksheet.Cells(r, c).Value.ToString()))
            If BookEntry = "N" Then
                CheckBookEntryForAIN = False
                Exit Function
            End If
        Next
    End Function

    ''' <summary>
    ''' Compares the ten characters after the two-character prefix of a 15-character value with a
    ''' reference value and marks a mismatch. Any exception is caught and dropped, so nothing is
    ''' reported then.
    ''' </summary>
    Private Sub Check15DigitGSTN(r As Double, c As Double)
        Try
            Dim PanNo As String
            Dim temppan As String
            Dim PanType As String
            ' The reference comes from zero-based cell (1,1), which is B2 of the deductor sheet.
            ' The checked value always comes from column C of row r, whatever c is.
            temppan = Trim(sheetDeductor.Cells(1, 1).Value.ToString())
            PanNo = Trim(sheetDeductor.Cells(r, 2).Value.ToString())
            If Len(PanNo) = 15 Then
                ' For example, "22AAAAA0000A1Z5" gives Mid(…, 3, 10) = "AAAAA0000A", which must
                ' equal the text in B2.
                PanType = Mid(PanNo, 3, 10)
                Strings.Right(PanNo, 3)
                If PanType <> temppan Then
                    sheetDeductor.Cells(r, c).FillColor = Color.Red
                    ' The red fill goes on the deductor sheet. The error text and A1 reference are
                    ' read from the same cell of `sheet`, and the row is reported one-based as r +
                    ' 1.
                    AddErrorInList("Deductor Detail", r + 1, sheet.Cells(r, c).Value.ToString(), "Invalid GSTN.", sheet.Cells(r, c).GetReferenceA1().ToString(), "0")
                End If
            Else
                ' Any length other than 15, including an empty cell, fails without the comparison.
                sheetDeductor.Cells(r, c).FillColor = Color.Red
                AddErrorInList("Deductor Detail", r + 1, sheet.Cells(r, c).Value.ToString(), "Invalid GSTN.", sheet.Cells(r, c).GetReferenceA1().ToString(), "0")
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Maps a numeric code "1" to "36" to an upper-case state name, and maps the two catch-all
    ''' names back to "99". Any other input returns "".
    ''' </summary>
    Public Function GetStateName(ByVal StateCode As String) As String
        ' This writes the class-level CurrentVal as a side effect. A Nothing argument throws here.
        CurrentVal = StateCode.Trim
        ' Matching is on exact text, so "01" or "1.0" falls through to "". Only surrounding spaces
        ' are forgiven.
        If CurrentVal = "1" Then
            GetStateName = "ANDAMAN AND NICOBAR ISLANDS"
        ElseIf CurrentVal = "2" Then
            GetStateName = "ANDHRA PRADESH"
        ElseIf CurrentVal = "3" Then
            GetStateName = "ARUNACHAL PRADESH"
        ElseIf CurrentVal = "4" Then
            GetStateName = "ASSAM"
        ElseIf CurrentVal = "5" Then
            GetStateName = "BIHAR"
        ElseIf CurrentVal = "6" Then
            GetStateName = "CHANDIGARH"
        ElseIf CurrentVal = "7" Then
            GetStateName = "DADRA & NAGAR HAVELI"
        ElseIf CurrentVal = "8" Then
            GetStateName = "DAMAN & DIU"
        ElseIf CurrentVal = "9" Then
            GetStateName = "DELHI"
        ElseIf CurrentVal = "10" Then
            GetStateName = "GOA"
        ElseIf CurrentVal = "11" Then
            GetStateName = "GUJARAT"
        ElseIf CurrentVal = "12" Then
            GetStateName = "HARYANA"
        ElseIf CurrentVal = "13" Then
            GetStateName = "HIMACHAL PRADESH"
        ElseIf CurrentVal = "14" Then
            GetStateName = "JAMMU & KASHMIR"
        ElseIf CurrentVal = "15" Then
            GetStateName = "KARNATAKA"
        ElseIf CurrentVal = "16" Then
            GetStateName = "KERALA"
        ElseIf CurrentVal = "17" Then
            GetStateName = "LAKHSWADEEP"
        ElseIf CurrentVal = "18" Then
            GetStateName = "MADHYA PRADESH"
        ElseIf CurrentVal = "19" Then
            GetStateName = "MAHARASHTRA"
        ElseIf CurrentVal = "20" Then
            GetStateName = "MANPUR"
        ElseIf CurrentVal = "21" Then
            GetStateName = "MEGHALAYA"
        ElseIf CurrentVal = "22" Then
            GetStateName = "MIZORAM"
        ElseIf CurrentVal = "23" Then
            GetStateName = "NAGALAND"
        ElseIf CurrentVal = "24" Then
            GetStateName = "ODISHA"
        ElseIf CurrentVal = "25" Then
            GetStateName = "PONDICHERRY"
        ElseIf CurrentVal = "26" Then
            GetStateName = "PUNJAB"
        ElseIf CurrentVal = "27" Then
            GetStateName = "RAJASTHAN"
        ElseIf CurrentVal = "28" Then
            GetStateName = "SIKKIM"
        ElseIf CurrentVal = "29" Then
            GetStateName = "TAMILNADU"
        ElseIf CurrentVal = "30" Then
            GetStateName = "TRIPURA"
        ElseIf CurrentVal = "31" Then
            GetStateName = "UTTAR PRADESH"
        ElseIf CurrentVal = "32" Then
            GetStateName = "WEST BENGAL"
        ElseIf CurrentVal = "33" Then
            GetStateName = "CHHATISHGARH"
        ElseIf CurrentVal = "34" Then
            GetStateName = "UTTARAKHAND"
        ElseIf CurrentVal = "35" Then
            GetStateName = "JHARKHAND"
        ElseIf CurrentVal = "36" Then
            GetStateName = "TELANGANA"
        ElseIf CurrentVal = "ANY FOREIGN STATE" Or CurrentVal = "ANY OTHER STATE" Then
            GetStateName = "99"
        Else
            GetStateName = ""
        End If

    End Function

    '26Q Delete entry of deductee for specific challan serial no
    Private Sub DeleteAllWithinChallanMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteAllWithinChallanMenu.Click
        ' The InputBox returns "" on Cancel. Val("") is 0, so the search below then looks for "0".
        Dim CellStartRefValue As String
        Dim ChallanSerialNo As String
        ' This records whether a BeginUpdate is still open, so the Catch calls EndUpdate only when
        ' one is pending.
        Dim UpdateLocked As Boolean = False
        ChallanSerialNo = InputBox("Please enter challan serial number", "Delete multiple deductee", "")
        Try
            If FormName = "26Q" Then

                sheet = workbook.Worksheets("Deductee Details")
                workbook.Worksheets.ActiveWorksheet = workbook.Worksheets("Deductee Details")
                ' Any existing filter is removed before a new one is applied over the header row
                ' A2:U2.
                sheet.AutoFilter.Disable()
                Dim range As Range = sheet.Range("A2:U2")

                ' Lock the spreadsheet.
                workbook.BeginUpdate()
                UpdateLocked = True
                ' One hundred rows beyond the data are included, so the number format also covers
                ' rows added soon after.
                Dim LastRowNum As Integer = sheet.GetDataRange().BottomRowIndex + 100

                ' Use the AutoFilter.Apply(Range) method to enable the AutoFilter for the specified range.
                sheet.AutoFilter.Apply(range)

                If workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Then
                    CellStartRefValue = "S2"
                    ' The "#####" format shows whole numbers, so a cell holding 3 displays "3".
                    ' That is what the DisplayText comparison below expects.
                    sheet.Range("S2:S" & LastRowNum + 1).NumberFormat = "#####"
                    ' The column index counts from the start of the filter range at A, so 18 is
                    ' column S. With False (Or), rows equal to the serial or blank stay visible.
                    sheet.AutoFilter.Columns.Item(18).ApplyCustomFilter(Val(ChallanSerialNo), FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal, False)
                    Me.SpreadsheetControl1.ActiveWorksheet.FreezeRows(0)
                    SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(CellStartRefValue)
                    SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)

                    ' Val skips leading spaces and stops at the first non-digit, so " 12" and
                    ' "12a" both search for "12".
                    Dim searchText As String = Val(ChallanSerialNo).ToString
                    Dim searchOptions As SearchOptions = New SearchOptions()
                    searchOptions.SearchBy = SearchBy.Columns
                    searchOptions.SearchIn = SearchIn.ValuesAndFormulas
                    searchOptions.MatchEntireCellContents = True

                    Dim Rno As Integer
                    Rno = 0
                    ' The search covers every column, so hits in other columns are possible. The
                    ' column S check below discards them. A row hit in several cells is rewritten
                    ' each time with the same result.
                    For Each cell As DevExpress.Spreadsheet.Cell In sheet.Search(searchText, searchOptions)
                        Rno = cell.RowIndex
                        Dim challno As String = sheet.Cells(Rno, 18).DisplayText.Trim().ToUpper()
                        If challno = Val(ChallanSerialNo).ToString Then
                            ' The amounts are written as the text "0.00" into zero-based columns
                            ' F, I, K, L, M, N and P.
                            sheet.Cells(Rno, 5).SetValue("0.00")
                            sheet.Cells(Rno, 8).SetValue("0.00")
                            sheet.Cells(Rno, 10).SetValue("0.00")
                            sheet.Cells(Rno, 11).SetValue("0.00")
                            sheet.Cells(Rno, 12).SetValue("0.00")
                            sheet.Cells(Rno, 13).SetValue("0.00")
                            sheet.Cells(Rno, 15).SetValue("0.00")
                            ' Rno + 1 turns the zero-based index into an A1 row number, so Rno 5
                            ' gives A6:P6.
                            sheet.Range("A" & Rno + 1 & ":P" & Rno + 1).FillColor = Color.Yellow
                            ' Column AB flags the row as changed.
                            sheet.Cells(Rno, 27).SetValue("Modify")
                        End If
                    Next
                    ' Unlock the spreadsheet.
                    workbook.EndUpdate()
                    UpdateLocked = False
                End If

            ElseIf FormName = "27EQ" Then

                ' This branch uses whatever `sheet` already refers to and does not switch sheets.
                ' The filter reset and column T formatting run before the name check.
                sheet.AutoFilter.Disable()
                Dim range As Range = sheet.Range("A2:U2")

                ' Lock the spreadsheet.
                workbook.BeginUpdate()
                UpdateLocked = True
                Dim LastRowNum As Integer = sheet.GetDataRange().BottomRowIndex + 100
                sheet.Range("T2:T" & LastRowNum + 1).NumberFormat = "#####"

                ' Use the AutoFilter.Apply(Range) method to enable the AutoFilter for the specified range.
                sheet.AutoFilter.Apply(range)

                ' If the active sheet is not "Collectee Details", nothing is changed, but
                ' EndUpdate and the success message still run.
                If workbook.Worksheets.ActiveWorksheet.Name = "Collectee Details" Then
                    CellStartRefValue = "T2"
                    ' Index 19 from column A is column T, the serial number column for this form.
                    sheet.AutoFilter.Columns.Item(19).ApplyCustomFilter(Val(ChallanSerialNo), FilterComparisonOperator.Equal, FilterValue.FilterByBlank, FilterComparisonOperator.Equal, False)
                    Me.SpreadsheetControl1.ActiveWorksheet.FreezeRows(0)
                    SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(CellStartRefValue)
                    SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)

                    Dim searchText As String = Val(ChallanSerialNo).ToString
                    Dim searchOptions As SearchOptions = New SearchOptions()
                    searchOptions.SearchBy = SearchBy.Columns
                    searchOptions.SearchIn = SearchIn.ValuesAndFormulas
                    searchOptions.MatchEntireCellContents = True

                    Dim Rno As Integer
                    Rno = 0
                    For Each cell As DevExpress.Spreadsheet.Cell In sheet.Search(searchText, searchOptions)
                        Rno = cell.RowIndex
                        Dim challno As String = sheet.Cells(Rno, 19).DisplayText.Trim().ToUpper()
                        If challno = Val(ChallanSerialNo).ToString Then
                        ' The zeroed columns are F, G, J, L, M, N, O and Q.
                        sheet.Cells(Rno, 5).SetValue("0.00")
                        sheet.Cells(Rno, 6).SetValue("0.00")
                        sheet.Cells(Rno, 9).SetValue("0.00")
                        sheet.Cells(Rno, 11).SetValue("0.00")
                        sheet.Cells(Rno, 12).SetValue("0.00")
                        sheet.Cells(Rno, 13).SetValue("0.00")
                        sheet.Cells(Rno, 14).SetValue("0.00")
                        sheet.Cells(Rno, 16).SetValue("0.00")
                        sheet.Range("A" & Rno + 1 & ":U" & Rno + 1).FillColor = Color.Yellow
                        ' A second block, AI:AS, is highlighted as well as A:U.
                        sheet.Range("AI" & Rno + 1 & ":AS" & Rno + 1).FillColor = Color.Yellow
                        ' Column AC flags the row as changed.
                        sheet.Cells(Rno, 28).SetValue("Modify")
                        End If
                    Next
                End If
                ' Unlock the spreadsheet.
                workbook.EndUpdate()
                UpdateLocked = False
                ' Only this branch reports success. The 26Q branch finishes silently.
                MsgBox("Successfully Modifed")
            End If

        Catch ex As Exception
            ' This closes the pending BeginUpdate before the message, so the control is not left
            ' locked.
            If UpdateLocked Then workbook.EndUpdate()
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Other form names ignore the menu item.
    ''' </summary>
    Private Sub AddmultipleRowMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddmultipleRowMenu.Click
        If FormName = "26Q" Or FormName = "27EQ" Then
            ImportDeducteeTemplate()
        End If

    End Sub

    ''' <summary>
    ''' Paints the cell at (r, c) on the deductor sheet red when its text is not one of the accepted
    ''' state names.
    ''' </summary>
    Private Sub CheckStateName(r As Double, c As Double)
        Dim PanType As String
        ' The value is not trimmed or upper-cased, so "Maharashtra" or "GOA " fail.
        PanType = sheetDeductor.Cells(r, c).Value.ToString()

        ' The names match GetStateName's list, except that "ANY OTHER STATE" is absent here, so
        ' that value is painted red.
        If PanType <> "ANDAMAN AND NICOBAR ISLANDS" _
            AndAlso PanType <> "ANDHRA PRADESH" _
            AndAlso PanType <> "ARUNACHAL PRADESH" _
            AndAlso PanType <> "ASSAM" _
            AndAlso PanType <> "BIHAR" _
            AndAlso PanType <> "CHANDIGARH" _
            AndAlso PanType <> "DADRA & NAGAR HAVELI" _
            AndAlso PanType <> "DAMAN & DIU" _
            AndAlso PanType <> "DELHI" _
            AndAlso PanType <> "GOA" _
            AndAlso PanType <> "GUJARAT" _
            AndAlso PanType <> "HARYANA" _
            AndAlso PanType <> "HIMACHAL PRADESH" _
            AndAlso PanType <> "JAMMU & KASHMIR" _
            AndAlso PanType <> "KARNATAKA" _
            AndAlso PanType <> "KERALA" _
            AndAlso PanType <> "LAKHSWADEEP" _
            AndAlso PanType <> "MADHYA PRADESH" _
            AndAlso PanType <> "MAHARASHTRA" _
            AndAlso PanType <> "MANPUR" _
            AndAlso PanType <> "MEGHALAYA" _
            AndAlso PanType <> "MIZORAM" _
            AndAlso PanType <> "NAGALAND" _
            AndAlso PanType <> "ODISHA" _
            AndAlso PanType <> "PONDICHERRY" _
            AndAlso PanType <> "PUNJAB" _
            AndAlso PanType <> "RAJASTHAN" _
            AndAlso PanType <> "SIKKIM" _
            AndAlso PanType <> "TAMILNADU" _
            AndAlso PanType <> "TRIPURA" _
            AndAlso PanType <> "UTTAR PRADESH" _
            AndAlso PanType <> "WEST BENGAL" _
            AndAlso PanType <> "CHHATISHGARH" _
            AndAlso PanType <> "UTTARAKHAND" _
            AndAlso PanType <> "JHARKHAND" _
            AndAlso PanType <> "TELANGANA" _
            AndAlso PanType <> "ANY FOREIGN STATE" Then
            ' Only the colour marks the failure. No AddErrorInList entry is made, unlike the GSTN
            ' check.
            sheetDeductor.Cells(r, c).FillColor = Color.Red
        End If
    End Sub

End Class
