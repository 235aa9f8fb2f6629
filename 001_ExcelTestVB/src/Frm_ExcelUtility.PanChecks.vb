' Validates identity-number and code cells in the form's spreadsheet sheets. A failing cell is
' coloured red and reported through AddErrorInList with a sheet label, a 1-based row (r + 1,
' because the cell indices are zero-based), the cell value, a message and the A1 address. Every
' check reads DisplayText, so it tests what the cell shows, not the stored value.
' CheckHigherRatePan writes a placeholder and a Y/N flag back into the salary sheet, and
' CheckPartyStatus maps a status number plus the PAN's fourth character to a two-digit code. The
' rest only mark and report, sharing form-level sheets and the CurrentVal field.
Imports MySql.Data.MySqlClient

Imports DevExpress.Spreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits Form

    Public Sub CheckPanRef(r As Double, c As Double)
        Dim PanVal As String = UCase(DBNullToStr(sheet.Cells(r, c).DisplayText))
        ' The status is always read from column 2 of the same row, whatever column c holds the
        ' reference.
        Dim NotadeducteeVal As String = UCase(DBNullToStr(sheet.Cells(r, 2).DisplayText))

        Try
            ' For a placeholder status in column 2, an empty reference is flagged, and so is one
            ' of more than 10 characters.
            If NotadeducteeVal = "PANNOTAVBL" Or NotadeducteeVal = "PANINVALID" Or NotadeducteeVal = "PANAPPLIED" Then
                If Trim(PanVal) = "" Then
                    sheet.Cells(r, c).FillColor = Color.Red

                    AddErrorInList("Deductee Details", r + 1, sheet.Cells(r, c).Value.ToString, "Invalid PAN Ref", sheet.Cells(r, c).GetReferenceA1.ToString, 0)


                ElseIf Len(UCase(Trim(PanVal))) > 10 Then
                    sheet.Cells(r, c).FillColor = Color.Red
                    AddErrorInList("Deductee Details", r + 1, sheet.Cells(r, c).Value.ToString, "Invalid PAN Ref", sheet.Cells(r, c).GetReferenceA1.ToString, 0)


                End If
            ElseIf PanVal = "" Then

            End If
        Catch ex As Exception

        End Try

    End Sub
    Public Sub CheckPanRefSalary(r As Double, c As Double)
        Dim PanVal As String = UCase(DBNullToStr(sheet.Cells(r, c).DisplayText))
        ' This is the salary layout: the status is read from column 3 instead of column 2.
        Dim NotadeducteeVal As String = UCase(DBNullToStr(sheet.Cells(r, 3).DisplayText))

        Try
            If NotadeducteeVal = "PANNOTAVBL" Or NotadeducteeVal = "PANINVALID" Or NotadeducteeVal = "PANAPPLIED" Then
                If Trim(PanVal) = "" Then
                    sheet.Cells(r, c).FillColor = Color.Red
                    AddErrorInList("Deductee Details", r + 1, sheet.Cells(r, c).Value.ToString, "Invalid PAN Ref", sheet.Cells(r, c).GetReferenceA1.ToString, 0)

                End If
                ' Unlike CheckPanRef, the length is taken without trimming. An empty value cannot
                ' also exceed 10 characters, so at most one of the two reports is added.
                If Len(PanVal) > 10 Then
                    sheet.Cells(r, c).FillColor = Color.Red
                    AddErrorInList("Deductee Details", r + 1, sheet.Cells(r, c).Value.ToString, "Invalid PAN Ref", sheet.Cells(r, c).GetReferenceA1.ToString, 0)

                End If
            Else
                ' When no placeholder status is set, any reference text is cleared from the cell.
                If PanVal <> "" Then
                    sheet.Cells(r, c).Value = ""
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub
    Public Sub CheckHigherRatePan(r As Double, c As Double)
        Dim PANNo As String = DBNullToStr(SheetSalary.Cells(r, c).DisplayText)
        ' Spaces and then hyphens are removed, then the result is uppercased. For example
        ' "abcde-1234 f" becomes "ABCDE1234F", length 10. Only CurrentVal holds the cleaned text;
        ' the sheet cell keeps its original text.
        CurrentVal = xplace(PANNo, " ", Trim(""))
        CurrentVal = xplace(Trim(CurrentVal), "-", Trim(""))
        CurrentVal = UCase(CurrentVal)
        If Len(CurrentVal) = 0 Then
            ' An empty number is replaced by the placeholder and flagged with "Y".
            SheetSalary.Cells(r, c).SetValue("PANNOTAVBL")
            ' The flag column depends on the year: column 62 from 2018 on, column 29 before.
            If AccYear >= 2018 Then
                SheetSalary.Cells(r, 62).SetValue("Y")
            Else
                SheetSalary.Cells(r, 29).SetValue("Y")
            End If

        ElseIf Len(CurrentVal) <> 10 Then
            AddErrorInList("SalaryDetailsNew", r + 1, SheetSalary.Cells(r, c).DisplayText.ToString, "Invalid PAN", SheetSalary.Cells(r, c).GetReferenceA1.ToString, 0)
            If AccYear >= 2018 Then
                SheetSalary.Cells(r, 62).SetValue("Y")
            Else
                SheetSalary.Cells(r, 29).SetValue("Y")
            End If

        ElseIf CurrentVal = "PANNOTAVBL" Or CurrentVal = "PANINVALID" Or CurrentVal = "PANAPPLIED" Then

            If AccYear >= 2018 Then
                SheetSalary.Cells(r, 62).SetValue("Y")
            Else
                SheetSalary.Cells(r, 29).SetValue("Y")
            End If

        Else
            ' A valid-length real number gets "N" only from 2018 on. Earlier years leave the
            ' column 29 flag untouched.
            If AccYear >= 2018 Then
                SheetSalary.Cells(r, 62).SetValue("N")
            End If
        End If

    End Sub
    Private Function CheckPartyStatus(ByVal r As Double, ByVal c As Double, ByVal PAN As String) As String
        ' statusID is the number shown in column c. Every test below keys on the fourth character
        ' of the trimmed PAN, e.g. "P" in "ABCPE1234F".
        Dim statusID As Double = DBNullTodouble(sheet.Cells(r, c).DisplayText), Flg As Boolean = False, StatusCode As String = ""
        ' First pass: the declared status counts only when the PAN's fourth character agrees with
        ' it. Branch order matters: status 4 with "A" gives "04" before the status 5 or 8 tests
        ' are reached.
        If statusID = 2 And Mid(Trim(PAN), 4, 1) = "P" Then
            StatusCode = "02" : Flg = True
        ElseIf statusID = 3 And Mid(Trim(PAN), 4, 1) = "H" Then
            StatusCode = "03" : Flg = True
        ElseIf statusID = 4 And (Mid(Trim(PAN), 4, 1) = "A" Or Mid(Trim(PAN), 4, 1) = "C" Or Mid(Trim(PAN), 4, 1) = "L" Or Mid(Trim(PAN), 4, 1) = "B" Or Mid(Trim(PAN), 4, 1) = "T") Then
            Flg = True : StatusCode = "04"
        ElseIf statusID = 5 And Mid(Trim(PAN), 4, 1) = "A" Then
            StatusCode = "05" : Flg = True
        ElseIf statusID = 6 And (Mid(Trim(PAN), 4, 1) = "C" Or Mid(Trim(PAN), 4, 1) = "L") Then
            StatusCode = "06" : Flg = True
        ElseIf statusID = 1 And Mid(Trim(PAN), 4, 1) = "C" Then
            StatusCode = "01" : Flg = True
        ElseIf statusID = 7 And Mid(Trim(PAN), 4, 1) = "F" Then
            StatusCode = "07" : Flg = True
        ElseIf statusID = 8 And (Mid(Trim(PAN), 4, 1) = "A" Or Mid(Trim(PAN), 4, 1) = "B") Then
            StatusCode = "08" : Flg = True
        ElseIf statusID = 9 And Mid(Trim(PAN), 4, 1) = "J" Then
            StatusCode = "09" : Flg = True
        ElseIf statusID = 10 And (Mid(Trim(PAN), 4, 1) = "G" Or Mid(Trim(PAN), 4, 1) = "T") Then
            StatusCode = "10" : Flg = True
        ElseIf statusID = 10 And (PAN = "PANNOTAVBL" Or PAN = "PANAPPLIED" Or PAN = "PANINVALID") Then
            StatusCode = "10" : Flg = True
        End If

        ' Fallback: when the declared status does not match, the code is derived from the
        ' character alone. For example, status 2 with fourth character "C" returns "01".
        If Flg = False Then
            If Mid(Trim(PAN), 4, 1) = "P" Then
                StatusCode = "02"
            ElseIf Mid(Trim(PAN), 4, 1) = "H" Then
                StatusCode = "03"
            ElseIf Mid(Trim(PAN), 4, 1) = "L" Then
                StatusCode = "06"
            ElseIf Mid(Trim(PAN), 4, 1) = "C" Then
                StatusCode = "01"
            ElseIf Mid(Trim(PAN), 4, 1) = "F" Then
                StatusCode = "07"
            ElseIf Mid(Trim(PAN), 4, 1) = "B" Then
                StatusCode = "08"
            ElseIf Mid(Trim(PAN), 4, 1) = "J" Then
                StatusCode = "09"
            ElseIf Mid(Trim(PAN), 4, 1) = "G" Or Mid(Trim(PAN), 4, 1) = "T" Then
                StatusCode = "10"
            ElseIf PAN = "PANNOTAVBL" Or PAN = "PANAPPLIED" Or PAN = "PANINVALID" Then
                StatusCode = "10"

            ElseIf Mid(Trim(PAN), 4, 1) = "A" Or Mid(Trim(PAN), 4, 1) = "C" Or Mid(Trim(PAN), 4, 1) = "L" Or Mid(Trim(PAN), 4, 1) = "B" Then

                StatusCode = "Invalid"
                If FormName = "27EQ" Then
                    sheet.Cells(r, c).FillColor = Color.Red
                    AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString, "Invalid Collectee Code,Please check Collectee Code-" & Environment.NewLine & "AOP consisting of only company - 04, " & Environment.NewLine & "AOP consisting of one company - 05", sheet.Cells(r, c).GetReferenceA1.ToString, 0)
                Else
                    sheet.Cells(r, c).FillColor = Color.Red
                    AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString, "Invalid Collectee Code,Please check Collectee Code-" & Environment.NewLine & "AOP consisting of only company - 04, " & Environment.NewLine & "AOP consisting of one company - 05", sheet.Cells(r, c).GetReferenceA1.ToString, 0)
                End If
            End If
        End If

        ' If no branch matched (for example, fourth character "X"), an empty string is returned
        ' and nothing is reported.
        Return StatusCode

    End Function
    Private Sub CheckDeducteeCode(ByVal r As Double, ByVal c As Double)
        ' Val reads a leading number from the text, and the Integer conversion rounds it. An empty
        ' cell yields 0, which is rejected.
        Dim CurrentVal1 As Integer = Val(DBNullToStr(sheet.Cells(r, c).DisplayText))

        ' Clears a red mark left by an earlier run, so a corrected value loses its highlight on
        ' re-validation.
        If sheet.Cells(r, c).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
            sheet.Cells(r, c).FillColor = Color.White
        End If

        If CurrentVal1 = 1 Or CurrentVal1 = 2 Then
        Else
            sheet.Cells(r, c).FillColor = Color.Red
            AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString, "Invalid Deductee Code.", sheet.Cells(r, c).GetReferenceA1.ToString, 0)

        End If
    End Sub
    Private Sub CheckCollectionCode(ByVal r As Double, ByVal c As Double)
        ' Any runtime error inside this routine is skipped and execution continues with the next
        ' statement.
        On Error Resume Next
        CurrentVal = UCase(DBNullToStr(sheetChallan.Cells(r, c).DisplayText))
        ' Accepts a single letter from A to N after trimming. For example, " b " passes, while "O"
        ' or "AB" is marked red and reported.
        If UCase(Trim(CurrentVal)) = "A" Or UCase(Trim(CurrentVal)) = "B" Or UCase(Trim(CurrentVal)) = "C" Or
            UCase(Trim(CurrentVal)) = "D" Or UCase(Trim(CurrentVal)) = "E" Or UCase(Trim(CurrentVal)) = "F" Or UCase(Trim(CurrentVal)) = "G" Or UCase(Trim(CurrentVal)) = "H" Or UCase(Trim(CurrentVal)) = "I" _
         Or UCase(Trim(CurrentVal)) = "J" Or UCase(Trim(CurrentVal)) = "K" Or UCase(Trim(CurrentVal)) = "N" Or UCase(Trim(CurrentVal)) = "M" Or UCase(Trim(CurrentVal)) = "L" Then
        Else
            sheetChallan.Cells(r, c).FillColor = Color.Red
            AddErrorInList("Challan Detail", r + 1, sheetChallan.Cells(r, c).DisplayText.ToString, "Invalid Section code.", sheetChallan.Cells(r, c).GetReferenceA1.ToString, 0)

        End If

    End Sub

End Class
