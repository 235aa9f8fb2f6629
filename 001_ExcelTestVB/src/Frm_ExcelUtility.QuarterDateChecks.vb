' Validates single worksheet cells for the form named in FormName. Date cells must parse as dates,
' and depending on the form they must not lie after today and must fall inside the quarter named
' on the deductor sheet. A PAN reference cell must be present and at most 10 characters when its
' row's PAN status calls for one. Each check takes a zero-based row r and column c, paints a
' failing cell red and reports it through AddErrorInList with the one-based row r + 1 and the
' cell's A1 reference. The date checks read the form-level sheet, sheetDeductor, FormName, AccYear
' and strSheetname and overwrite CurrentVal, so those must be set before either date check runs.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Office
Imports DevExpress.XtraEditors
Imports WebtelPostActivity
Imports RegistrationCommn
Imports ExtExpress
Imports Microsoft.Office.Interop
Imports System.Data.Sql
Imports MySql.Data.MySqlClient
Imports WatiN.Core
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs up to three tests in order (parses as a date, not after today, inside the quarter),
    ''' stopping at the first failure so each cell gets at most one error entry.
    ''' </summary>
    Sub CheckQuarterDate(r As Double, c As Double)
        ' Any runtime error is ignored and execution continues at the next statement, so a failed
        ' cell read or list add does not abort the check.
        On Error Resume Next
        Dim date1 As DateTime
        Dim Date1S As String, Date2S As String
        ' Clears a red flag left by an earlier run so a corrected cell turns white again; any
        ' other fill colour is left as it is.
        If sheet.Cells(r, c).FillColor.ToKnownColor().ToString.ToUpper = "RED" Then
            sheet.Cells(r, c).FillColor = Color.White
        End If

        ' The formatted display text is what gets parsed, not the raw cell value.
        CurrentVal = UCase(Trim(sheet.Cells(r, c).DisplayText.ToString()))
        If (IsDate(CurrentVal) = False) Then
            sheet.Cells(r, c).FillColor = Color.Red

            ' Picks the error text by form: 24Q also reveals groupBox2, and other forms fall
            ' through to a message chosen by column.
            If FormName = "24Q" Then
                Me.groupBox2.Visible = True
                sheet.Cells(r, c).FillColor = Color.Red
                AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Date of Payment / credit", sheet.Cells(r, c).GetReferenceA1().ToString(), "0")
                Return
            ElseIf FormName = "27EQ" Then
                sheet.Cells(r, c).FillColor = Color.Red
                AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Date of Payment / credit", sheet.Cells(r, c).GetReferenceA1().ToString(), "0")
                Return
            End If
            sheet.Cells(r, c).FillColor = Color.Red
            ' Column index 6 is the seventh column, which gets the paid/credited wording; every
            ' other column gets the tax-deducted wording.
            If c = 6 Then
                AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Date on which amount paid / credited", sheet.Cells(r, c).GetReferenceA1().ToString(), "0")
                Return
            End If
            AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Date on which tax deducted", sheet.Cells(r, c).GetReferenceA1().ToString(), "0")
            Return
        End If
        ' A positive day count means the date is after today; today itself gives 0 and passes,
        ' tomorrow gives 1 and is flagged.
        If DateDiff("d", DateTime.Now, CurrentVal) > 0 Then
            sheet.Cells(r, c).FillColor = Color.Red
            If FormName = "24Q" Then
                Me.groupBox2.Visible = True
                sheet.Cells(r, c).FillColor = Color.Red
                AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Date of Payment / credit", sheet.Cells(r, c).GetReferenceA1().ToString(), "0")
                Return
            ElseIf FormName = "27EQ" Then
                sheet.Cells(r, c).FillColor = Color.Red
                ' For 27EQ a future date is reported under the fixed sheet name "Collectee
                ' Details" rather than strSheetname.
                AddErrorInList("Collectee Details", r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Date on which tax deducted", sheet.Cells(r, c).GetReferenceA1().ToString(), "0")
                Return
            End If
            sheet.Cells(r, c).FillColor = Color.Red
            If c = 6 Then
                AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Date on which amount paid / credited", sheet.Cells(r, c).GetReferenceA1().ToString(), "0")
                Return
            End If
            AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Date on which tax deducted", sheet.Cells(r, c).GetReferenceA1().ToString(), "0")
            Return
        End If
        ' The quarter code is read from zero-based cell (31, 1) of the deductor sheet, which is
        ' B32. Q1 to Q3 map to April–June, July–September and October–December of AccYear, and the
        ' bounds are day/month/year strings.
        If UCase(Trim(sheetDeductor.Cells(31, 1).DisplayText.ToString())) = "Q1" Then
            Date1S = "01/04/" & AccYear
            Date2S = "30/06/" & AccYear
        ElseIf UCase(Trim(sheetDeductor.Cells(31, 1).DisplayText.ToString())) = "Q2" Then
            Date1S = "01/07/" & AccYear
            Date2S = "30/09/" & AccYear
        ElseIf UCase(Trim(sheetDeductor.Cells(31, 1).DisplayText.ToString())) = "Q3" Then
            Date1S = "01/10/" & AccYear
            Date2S = "31/12/" & AccYear
        Else
            ' Any other text, including Q4 or a blank cell, selects January–March of the following
            ' year. Because + binds tighter than &, AccYear "2023" gives "01/01/2024" and
            ' "31/03/2024".
            Date1S = "01/01/" & Val(AccYear) + 1
            Date2S = "31/03/" & Val(AccYear) + 1
        End If
        ' 24Q dates are only checked for validity and against today, never against the quarter.
        If FormName <> "24Q" Then
            ' A negative day count from the quarter start means the date falls before the quarter.
            If DateDiff("d", Date1S, CurrentVal) < 0 Then
                sheet.Cells(r, c).FillColor = Color.Red
                If FormName = "24Q" Then
                    Me.groupBox2.Visible = True
                    sheet.Cells(r, c).FillColor = Color.Red
                    AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Date of Payment / credit", sheet.Cells(r, c).GetReferenceA1().ToString(), "0")
                    Exit Sub
                ElseIf FormName = "27EQ" Then
                    sheet.Cells(r, c).FillColor = Color.Red
                    AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Date on which tax deducted", sheet.Cells(r, c).GetReferenceA1().ToString(), "0")
                    Exit Sub
                End If
                sheet.Cells(r, c).FillColor = Color.Red
                If c = 6 Then
                    AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Date on which amount paid / credited", sheet.Cells(r, c).GetReferenceA1().ToString(), "0")
                    Exit Sub
                End If
                AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Date on which tax deducted", sheet.Cells(r, c).GetReferenceA1().ToString(), "0")
                Exit Sub
            ElseIf (DateDiff("d", Date1S, CurrentVal) >= 0) And (DateDiff("d", Date2S, CurrentVal) <= 0) Then
                Exit Sub
            Else
                sheet.Cells(r, c).FillColor = Color.Red
                ' A date after the quarter end gets the column 6 wording except on 27EQ, which
                ' always uses the tax-deducted wording.
                If c = 6 And FormName <> "27EQ" Then
                    AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Date on which amount paid / credited", sheet.Cells(r, c).GetReferenceA1().ToString(), "0")
                    Exit Sub
                End If
                AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Date on which tax deducted", sheet.Cells(r, c).GetReferenceA1().ToString(), "0")
                Exit Sub
            End If
        End If

    End Sub

    ''' <summary>
    ''' This is the deductee-sheet variant. Errors are listed under strSheetname and
    ''' there is no future-date check. For 24Q only date validity is checked. For other forms a date
    ''' before or after the quarter is flagged.
    ''' </summary>
    Sub CheckQTRDateDeductee(ByVal r As Double, ByVal c As Double)
        On Error Resume Next
        Dim date1 As DateTime
        Dim Date1S As String, Date2S As String
        If sheet.Cells(r, c).FillColor.ToKnownColor().ToString.ToUpper = "RED" Then
            sheet.Cells(r, c).FillColor = Color.White
        End If

        ' The trimmed, upper-cased display text is kept in the shared CurrentVal and parsed the
        ' same way as in CheckQuarterDate.
        CurrentVal = UCase(Trim(sheet.Cells(r, c).DisplayText.ToString()))
        If (IsDate(CurrentVal) = False) Then
            sheet.Cells(r, c).FillColor = Color.Red

            If FormName = "24Q" Then
                AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Date of Deduction", sheet.Cells(r, c).GetReferenceA1().ToString(), "0")
            Else
                AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Date on which tax deducted", sheet.Cells(r, c).GetReferenceA1().ToString(), "0")
            End If

            Exit Sub

        Else
            ' Derives the quarter bounds exactly as CheckQuarterDate does, from cell B32 of the
            ' deductor sheet and AccYear.
            If UCase(Trim(sheetDeductor.Cells(31, 1).DisplayText.ToString())) = "Q1" Then
                Date1S = "01/04/" & AccYear
                Date2S = "30/06/" & AccYear
            ElseIf UCase(Trim(sheetDeductor.Cells(31, 1).DisplayText.ToString())) = "Q2" Then
                Date1S = "01/07/" & AccYear
                Date2S = "30/09/" & AccYear
            ElseIf UCase(Trim(sheetDeductor.Cells(31, 1).DisplayText.ToString())) = "Q3" Then
                Date1S = "01/10/" & AccYear
                Date2S = "31/12/" & AccYear
            Else
                Date1S = "01/01/" & Val(AccYear) + 1
                Date2S = "31/03/" & Val(AccYear) + 1
            End If
            If FormName <> "24Q" Then
                ' With Q2 and AccYear 2023, "30/06/2023" is one day before "01/07/2023" and is
                ' flagged here.
                If DateDiff("d", Date1S, CurrentVal) < 0 Then
                    sheet.Cells(r, c).FillColor = Color.Red

                    If FormName = "24Q" Then
                        AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Date of Deduction", sheet.Cells(r, c).GetReferenceA1().ToString(), "0")
                    Else
                        AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Date on which tax deducted", sheet.Cells(r, c).GetReferenceA1().ToString(), "0")
                    End If

                    Exit Sub
                ElseIf (DateDiff("d", Date1S, CurrentVal) >= 0) And (DateDiff("d", Date2S, CurrentVal) <= 0) Then
                    Exit Sub
                Else
                    sheet.Cells(r, c).FillColor = Color.Red
                    If FormName = "24Q" Then
                        AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Date of Deduction", sheet.Cells(r, c).GetReferenceA1().ToString(), "0")
                    Else
                        AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Date on which tax deducted", sheet.Cells(r, c).GetReferenceA1().ToString(), "0")
                    End If

                    Exit Sub
                End If
            End If
            If FormName = "26Q" Then
                Dim diff1 As Long = DateDiff("d", Date1S, CurrentVal)
                Dim diff2 As Long = DateDiff("d", Date2S, CurrentVal)
                If diff1 >= 0 And diff2 <= 0 Then
                    Exit Sub
                Else
                    sheet.Cells(r, c).FillColor = Color.Red
                    If FormName = "24Q" Then
                        AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Date of Deduction", sheet.Cells(r, c).GetReferenceA1().ToString(), "0")
                    Else
                        AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), "Invalid Date on which tax deducted", sheet.Cells(r, c).GetReferenceA1().ToString(), "0")
                    End If

                    Exit Sub
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Checks a PAN reference cell on the sheet passed in, not the form-level sheet. The reference
    ''' is required only when the same row's PAN status cell in column index 2 says the PAN is
    ''' unavailable, invalid or applied for.
    ''' </summary>
    Sub ImportCheckPanRef(r As Double, c As Double, sheet2 As Worksheet)
        Dim s, s2 As String

        Dim oleSubConnection As OleDbConnection
        Dim oleSubAdapter As OleDbDataAdapter

        ' Both values are upper-cased after DBNullToStr, so the status comparison below is
        ' case-insensitive.
        s = UCase(DBNullToStr(sheet2.Cells(r, c).DisplayText))
        s2 = UCase(DBNullToStr(sheet2.Cells(r, 2).DisplayText))

        ' Any exception is caught and discarded, leaving the cell unflagged.
        Try
            If s2 = "PANNOTAVBL" Or s2 = "PANINVALID" Or s2 = "PANAPPLIED" Then
                ' A cell holding only spaces trims to an empty value and is treated as missing.
                If Trim(s) = "" Then
                    sheet2.Cells(r, c).FillColor = Color.Red
                    ' The error entry records the cell's raw Value rather than its display text.
                    AddErrorInList("Deductee Details", r + 1, sheet2.Cells(r, c).Value.ToString, "Invalid PAN Ref", sheet2.Cells(r, c).GetReferenceA1().ToString(), "0")
                ElseIf Len(UCase(Trim(s))) > 10 Then
                    sheet2.Cells(r, c).FillColor = Color.Red
                    AddErrorInList("Deductee Details", r + 1, sheet2.Cells(r, c).Value.ToString, "Invalid PAN Ref", sheet2.Cells(r, c).GetReferenceA1().ToString(), "0")
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub
End Class
