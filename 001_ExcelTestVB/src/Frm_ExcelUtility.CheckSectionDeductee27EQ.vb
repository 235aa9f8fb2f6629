' Checks the section code in one deductee cell against the accounting year and the row's date.
' Valid codes are left as they are, except that a blank cell in an early year is filled with
' "206C". Invalid codes turn the cell red and add an entry through AddErrorInList. The method
' reads the shared fields sheet, strSheetname, AccYear and NewSectionColno, and writes CurrentVal.
Imports ExcelTestVB.RegistrationValidation
Imports System.Data.SqlClient
Imports ExcelTestVB.WebControlCS
Imports System.Windows.Forms
Imports System.Net.Http
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports System.Math
Imports DevExpress.Utils.OpenXmlFormats
Imports System.Web.UI.WebControls
Imports DevExpress.LookAndFeel
Imports DevExpress.Spreadsheet.Charts
Imports DevExpress.Spreadsheet.Heplers

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' r and c are zero-based cell indexes, so errors report r + 1 as the sheet row; for example, r
    ''' = 4 is reported as row 5.
    ''' </summary>
    Private Sub CheckSectionDeductee27EQ(r As Double, c As Double)
        ' Any runtime error, such as a date that cannot be converted, is skipped, and execution
        ' continues with the next statement.
        On Error Resume Next
        Dim RetCode As String
        ' The code is trimmed and uppercased before the comparisons below, so " ma " matches "MA".
        RetCode = UCase(DBNullToStr(sheet.Cells(r, c).DisplayText)).Trim()
        If RetCode = "MA" Or RetCode = "MB" Or RetCode = "MC" Or RetCode = "MD" Or RetCode = "ME" Or RetCode = "MF" Or RetCode = "MG" Or RetCode = "MH" Or RetCode = "MI" Or RetCode = "MJ" Then
            ' The transaction date is read from column 7 + NewSectionColno of the same row.
            ' Sections MA to MJ are flagged when that date is before 22/04/2025.
            If CDate(Trim(sheet.Cells(r, 7 + NewSectionColno).DisplayText.ToString)) < "22/04/2025" Then
                sheet.Cells(r, c).FillColor = Color.Red
                AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Section, Applicable w.e.f - 22/04/2025 Onward", sheet.Cells(r, c).GetReferenceA1().ToString, "0")
            Else
            End If
        ElseIf RetCode = "P" Or RetCode = "Q" Or RetCode = "O" Or RetCode = "R" Then
            ' Sections P, Q, O and R have an earlier cutoff, and T has its own cutoff below.
            If CDate(Trim(sheet.Cells(r, 7 + NewSectionColno).DisplayText.ToString)) < "01/10/2020" Then
                sheet.Cells(r, c).FillColor = Color.Red
                AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Section, Applicable w.e.f - 01/10/2020 Onward", sheet.Cells(r, c).GetReferenceA1().ToString, "0")
            Else
            End If
        ElseIf RetCode = "T" Then
            If CDate(Trim(sheet.Cells(r, 7 + NewSectionColno).DisplayText.ToString)) < "01/07/2023" Then
                sheet.Cells(r, c).FillColor = Color.Red
                AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Section, Applicable w.e.f - 01/07/2023 Onward", sheet.Cells(r, c).GetReferenceA1().ToString, "0")
            Else
            End If
        ElseIf UCase(DBNullToStr(sheet.Cells(r, c).DisplayText)) = "206C" Then
            ' From accounting year 2013 onward, "206C" is rejected.
            If AccYear > 2012 Then
                sheet.Cells(r, c).FillColor = Color.Red
                AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Section.", sheet.Cells(r, c).GetReferenceA1().ToString, "0")
            Else

            End If
        ElseIf Len(Trim(DBNullToStr(sheet.Cells(r, c).DisplayText))) = 1 Then
            ' Codes of one letter are valid only after 2012. P, O, Q, R and T never reach this
            ' branch because they matched earlier.
            If AccYear > 2012 Then
                CurrentVal = UCase(DBNullToStr(sheet.Cells(r, c).DisplayText))
                If UCase(Trim(CurrentVal)) = "A" Or UCase(Trim(CurrentVal)) = "B" Or UCase(Trim(CurrentVal)) = "C" Or UCase(Trim(CurrentVal)) = "D" Or UCase(Trim(CurrentVal)) = "E" Or UCase(Trim(CurrentVal)) = "F" Or UCase(Trim(CurrentVal)) = "G" Or UCase(Trim(CurrentVal)) = "H" Or UCase(Trim(CurrentVal)) = "I" Or UCase(Trim(CurrentVal)) = "J" Or UCase(Trim(CurrentVal)) = "K" Or UCase(Trim(CurrentVal)) = "N" Or UCase(Trim(CurrentVal)) = "M" Or UCase(Trim(CurrentVal)) = "L" Or UCase(Trim(CurrentVal)) = "P" Or UCase(Trim(CurrentVal)) = "O" Or UCase(Trim(CurrentVal)) = "Q" Or UCase(Trim(CurrentVal)) = "R" Then
                    ' Letters A to R are accepted, and the method returns without changing the
                    ' cell's colour.
                    Exit Sub
                Else
                    sheet.Cells(r, c).FillColor = Color.Red
                    AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Section.", sheet.Cells(r, c).GetReferenceA1().ToString, "0")
                End If
            Else
                ' In accounting year 2012 or earlier, every single-letter code is rejected.
                sheet.Cells(r, c).FillColor = Color.Red
                AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Section.", sheet.Cells(r, c).GetReferenceA1().ToString, "0")
            End If
        ElseIf UCase(DBNullToStr(sheet.Cells(r, c).DisplayText)) = "" Then
            ' Before 2013, a blank section defaults to "206C" and is not reported as an error.
            If AccYear < 2013 Then
                sheet.Cells(r, c).SetValue("206C")
            Else
                sheet.Cells(r, c).FillColor = Color.Red
                AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Section.", sheet.Cells(r, c).GetReferenceA1().ToString, "0")
            End If
        Else
            ' Any other value gets a white fill, which clears a red fill from an earlier check.
            sheet.Cells(r, c).FillColor = Color.White
        End If


    End Sub

End Class
