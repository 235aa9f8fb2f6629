' Checks the section code typed in one cell of the deductee sheet. When the code is rejected, it
' paints the cell red and records the row, cell text, message and A1 reference through
' AddErrorInList. When AccYear is 2026 or later, the code is only matched against one fixed list.
' For earlier years each code has its own rule: some are allowed only from a cut-off payment date
' read from column 6 + NewSectionColno of the same row, LC1 and LC2 depend on the year alone, and
' any other code must appear in a list of undated codes. The routine reads the shared sheet,
' strSheetname, NewSectionColno and AccYear fields, and changes only the cell's fill colour and
' the error list.
Imports DevExpress.Office.Utils
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils.AccessKeys
Imports DevExpress.XtraPrinting.BarCode
Imports DevExpress.XtraSpreadsheet.Commands
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports VB = Microsoft.VisualBasic

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' r and c address the checked cell directly. Each path adds at most one error entry, so a cell
    ''' is reported once even if several rules would fail.
    ''' </summary>
    Private Sub CheckSectionDeductee27Q(r As Double, c As Double)
        Dim D As String

        ' Codes accepted when AccYear is 2026 or later. The match is exact, which is why spellings
        ' such as 194N and 194-N each need their own entry.
        Dim Section As String() = {"192A", "194E", "194LB", "194LBA(A)", "194LBA(B)", "194LBA(C)", "194LBB", "194LBC", "194LC1", "194LC2", "194LC3", "LC1", "LC2", "LC3", "194N", "194-N", "194T", "195", "196B", "196C", "196D", "196D(1A)"}

        ' Upper-casing and trimming the shown text lets " 194t " match 194T. An empty cell gives
        ' an empty string, which matches no entry and so is flagged on either path.
        D = UCase(DBNullToStr(sheet.Cells(r, c).DisplayText)).Trim

        ' Val reads only the leading digits, so an AccYear of "2025-26" counts as 2025. An empty
        ' or non-numeric one counts as 0 and takes the older rules below.
        If Val(AccYear) >= 2026 Then

            If Section.Contains(D) = True Then
            Else
                sheet.Cells(r, c).FillColor = Color.Red
                AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Section.", sheet.Cells(r, c).GetReferenceA1.ToString, "0")
                Exit Sub
            End If

        Else


            ' A dated code needs the payment date; a blank or unreadable one is listed by the
            ' date column's own check in ValidateDeductee27Q, so the date rules are skipped.
            Dim DatedSection As String() = {"194LBA", "194LBA(A)", "194LBA(B)", "194LBA(C)", "194T", "LC3", "196D(1A)", "194N", "194NF", "194N-F", "194LBB", "194LBC", "192A"}
            If DatedSection.Contains(D) AndAlso Not IsDate(Trim(DBNullToStr(sheet.Cells(r, 6 + NewSectionColno).DisplayText))) Then Exit Sub

            ' A dated code whose payment date is on or after its cut-off falls through every
            ' branch and leaves the cell unchanged.
            If D = "194LBA" Then

                ' CDate parses both the cell text and the literal under the current culture. A
                ' dated code whose date is empty or not a date has left above, so the cell holds
                ' a date here.
                If CDate(UCase(DBNullToStr(sheet.Cells(r, 6 + NewSectionColno).DisplayText))) < "01/10/2014" Then
                    sheet.Cells(r, c).FillColor = Color.Red
                    AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Section.", sheet.Cells(r, c).GetReferenceA1.ToString, "0")
                    Exit Sub
                End If

            ElseIf D = "194LBA(A)" Or D = "194LBA(B)" Or D = "194LBA(C)" Then

                If CDate(UCase(DBNullToStr(sheet.Cells(r, 6 + NewSectionColno).DisplayText))) < "01/04/2024" Then
                    sheet.Cells(r, c).FillColor = Color.Red
                    AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Section.", sheet.Cells(r, c).GetReferenceA1.ToString, "0")
                    Exit Sub
                End If

            ElseIf D = "LC1" Or D = "LC2" Then

                ' LC1 and LC2 ignore the payment date and are rejected only when the numeric year
                ' is below 2023. They are not in the dated list, so a blank date does not skip
                ' this check.
                If Val(AccYear) < 2023 Then
                    sheet.Cells(r, c).FillColor = Color.Red
                    AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Section. This Section is Applicable from FY.2023-24 onward ", sheet.Cells(r, c).GetReferenceA1.ToString, "0")
                    Exit Sub
                End If

            ElseIf D = "194T" Then

                ' The test is strictly less than. Under a day-first culture, a 194T row dated
                ' 15/03/2025 falls before 01/04/2025 and is rejected, while one dated 01/04/2025
                ' passes.
                If CDate(Trim(sheet.Cells(r, 6 + NewSectionColno).DisplayText.ToString())) < "01/04/2025" Then
                    sheet.Cells(r, c).FillColor = Color.Red
                    AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Section. Applicable w.e.f - 01/04/2025 Onward", sheet.Cells(r, c).GetReferenceA1.ToString, "0")
                    Exit Sub
                End If

            ElseIf D = "LC3" Then

                If CDate(Trim(sheet.Cells(r, 6 + NewSectionColno).DisplayText.ToString())) < "01/07/2023" Then
                    sheet.Cells(r, c).FillColor = Color.Red
                    AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Section. Applicable w.e.f - 01/07/2023 Onward", sheet.Cells(r, c).GetReferenceA1.ToString, "0")
                    Exit Sub
                End If

            ElseIf D = "196D(1A)" Then

                If CDate(UCase(DBNullToStr(sheet.Cells(r, 6 + NewSectionColno).DisplayText))) < "01/11/2020" Then
                    sheet.Cells(r, c).FillColor = Color.Red
                    AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Section.", sheet.Cells(r, c).GetReferenceA1.ToString, "0")
                    Exit Sub
                End If

                'New Section added on Feb-2021
            ElseIf D = "194N" Then

                If CDate(Trim(sheet.Cells(r, 6 + NewSectionColno).DisplayText.ToString())) < "01/09/2019" Then
                    sheet.Cells(r, c).FillColor = Color.Red
                    AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Section. Applicable w.e.f - 01/09/2019 Onward", sheet.Cells(r, c).GetReferenceA1.ToString, "0")
                    Exit Sub
                End If

            ElseIf D = "194NF" Or D = "194N-F" Then

                If CDate(Trim(sheet.Cells(r, 6 + NewSectionColno).DisplayText.ToString())) < "01/07/2020" Then
                    sheet.Cells(r, c).FillColor = Color.Red
                    AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Section. Applicable w.e.f - 01/07/2020 Onward", sheet.Cells(r, c).GetReferenceA1.ToString, "0")
                    Exit Sub
                End If

            ElseIf D = "194LBB" Then

                If CDate(UCase(DBNullToStr(sheet.Cells(r, 6 + NewSectionColno).DisplayText))) < "01/06/2015" Then
                    sheet.Cells(r, c).FillColor = Color.Red
                    AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Section.", sheet.Cells(r, c).GetReferenceA1.ToString, "0")
                    Exit Sub
                End If

            ElseIf D = "194LBC" Then

                If CDate(UCase(DBNullToStr(sheet.Cells(r, 6 + NewSectionColno).DisplayText))) < "01/06/2016" Then
                    sheet.Cells(r, c).FillColor = Color.Red
                    AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Section.", sheet.Cells(r, c).GetReferenceA1.ToString, "0")
                    Exit Sub
                End If

                'New Section 192A Added On 20-feb-2018
            ElseIf D = "192A" Then

                If CDate(UCase(DBNullToStr(sheet.Cells(r, 6 + NewSectionColno).DisplayText))) < "01/06/2015" Then
                    sheet.Cells(r, c).FillColor = Color.Red
                    AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Section.", sheet.Cells(r, c).GetReferenceA1.ToString, "0")
                    Exit Sub
                End If

            Else
                ' Codes without a dated rule are accepted only if they appear in this list. A code
                ' such as 194LC1, which the 2026 list accepts, matches nothing here and is flagged
                ' for earlier years.
                If Not (D = "194NF" Or D = "194LC" Or D = "194LD" Or D = "194N" Or D = "194LB" Or D = "194E" Or D = "195" Or D = "196A" Or D = "196B" Or D = "196C" Or D = "196D") Then

                    sheet.Cells(r, c).FillColor = Color.Red
                    AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Section.", sheet.Cells(r, c).GetReferenceA1.ToString, "0")

                End If
            End If

        End If


        ' Every path that did not exit early arrives here, including accepted codes, whose cell
        ' colour stays as it was.
        Exit Sub

    End Sub

End Class
