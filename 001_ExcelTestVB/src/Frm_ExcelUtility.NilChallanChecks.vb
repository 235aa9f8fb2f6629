' Per-row validation routines for a DevExpress spreadsheet, used during Excel import. They branch
' on FormName and read cells at fixed column offsets shifted by NewSectionColno. Each routine
' takes a row r and a column c, reads the cell's DisplayText, and then either clears a cell,
' writes "0", or paints the cell red. CheckRateAmountNill also records each problem through
' AddErrorInList. The routines share the class fields sheet, FormName, NewSectionColno, CurrentVal
' and strSheetname, so sheet must point at the worksheet being checked before any of them is
' called.
Imports BrasatiaDownload
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Forms
Imports DevExpress.Utils
Imports System.Windows.Forms
Imports DevExpress.XtraSpreadsheet.API


Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Stores the trimmed-free, upper-cased display text of the cell in the shared CurrentVal
    ''' field, so a later reader of that field sees this cell's value.
    ''' </summary>
    Private Sub checkForNonDeduction(ByVal r As Double, ByVal c As Double)

        '* It checks for Non Deduction code.

        On Error Resume Next
        CurrentVal = UCase(UtilityFunction.DBNullToStr(sheet.Cells(r, c).DisplayText))

        If CurrentVal = "" Or UCase(Trim(CurrentVal)) = "A" Or UCase(Trim(CurrentVal)) = "B" Then

        End If
    End Sub

    ''' <summary>
    ''' Clears cell c on a row whose amount column is positive while its tax column is zero or less.
    ''' For example, if the amount shows 5000, the tax shows 0 and the cell shows "ABC", the cell is
    ''' emptied; a cell that shows "0" is left as it is.
    ''' </summary>
    Private Sub SetZeroForNillChallan(ByVal r As Double, ByVal c As Double)

        If FormName = "27EQ" Then

            ' For 27EQ the amount and tax columns are at offsets 6 and 14.
            If (UtilityFunction.DBNullTodouble(sheet.Cells(r, 6 + NewSectionColno).DisplayText) > 0) AndAlso _
                (UtilityFunction.DBNullTodouble(sheet.Cells(r, 14 + NewSectionColno).DisplayText) <= 0) Then
                ' Only content other than "0" or blank is cleared, so cells already holding those
                ' values are not rewritten.
                If UtilityFunction.DBNullToStr(sheet.Cells(r, c).DisplayText) <> "0" AndAlso _
                    UtilityFunction.DBNullToStr(sheet.Cells(r, c).DisplayText) <> "" Then
                    sheet.Cells(r, c).SetValue("")
                End If
            End If
        Else

            ' For other forms the amount and tax columns are at offsets 5 and 13, and the rule
            ' also requires the offset-14 cell to be blank.
            If UtilityFunction.DBNullTodouble(sheet.Cells(r, 5 + NewSectionColno).DisplayText) > 0 AndAlso _
                                            UtilityFunction.DBNullTodouble(sheet.Cells(r, 13 + NewSectionColno).DisplayText) <= 0 AndAlso _
                                            Trim(sheet.Cells(r, 14 + NewSectionColno).DisplayText.ToString) = "" Then
                If UtilityFunction.DBNullToStr(sheet.Cells(r, c).DisplayText) <> "0" AndAlso _
                        UtilityFunction.DBNullToStr(sheet.Cells(r, c).DisplayText) <> "" Then
                    sheet.Cells(r, c).SetValue("")
                End If
            End If

        End If
    End Sub

    Private Sub checkBankCode(ByVal r As Double, ByVal c As Double)

        ''* It flags a Bank Code longer than 7 characters.

        CurrentVal = UCase(UtilityFunction.DBNullToStr(sheet.Cells(r, c).DisplayText))
        ' Length is counted after upper-casing. An eight-character code turns red, while a
        ' seven-character code passes.
        If Len(CurrentVal) > 7 Then
            sheet.Cells(r, c).FillColor = Color.Red
        End If
    End Sub

    Private Sub checkDepositAmtValidation(ByVal r As Double, ByVal c As Double)

        ' Errors from reading or colouring cells skip to the next statement instead of stopping
        ' the check.
        On Error Resume Next

        ' Red from an earlier run is reset to white first, so a value corrected since then no
        ' longer stays marked. ToKnownColor only names colours that match a known colour exactly.
        If sheet.Cells(r, c).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
            sheet.Cells(r, c).FillColor = Color.White
        End If

        ' The deposit in c must equal the total column: offset 10 for 24Q, 14 for 27EQ and 13
        ' otherwise. A difference in either direction marks the cell red, so 1000 against 999.5 is
        ' flagged.
        If FormName = "24Q" Then
            If UtilityFunction.DBNullTodouble(sheet.Cells(r, c).DisplayText) > UtilityFunction.DBNullTodouble(sheet.Cells(r, 10 + NewSectionColno).DisplayText) Then
                sheet.Cells(r, c).FillColor = Color.Red
            ElseIf UtilityFunction.DBNullTodouble(sheet.Cells(r, c).DisplayText) < UtilityFunction.DBNullTodouble(sheet.Cells(r, 10 + NewSectionColno).DisplayText) Then
                sheet.Cells(r, c).FillColor = Color.Red
            End If
        ElseIf FormName = "27EQ" Then
            If UtilityFunction.DBNullTodouble(sheet.Cells(r, c).DisplayText) > UtilityFunction.DBNullTodouble(sheet.Cells(r, 14 + NewSectionColno).DisplayText) Then
                sheet.Cells(r, c).FillColor = Color.Red
            ElseIf UtilityFunction.DBNullTodouble(sheet.Cells(r, c).DisplayText) < UtilityFunction.DBNullTodouble(sheet.Cells(r, 14 + NewSectionColno).DisplayText) Then
                sheet.Cells(r, c).FillColor = Color.Red
            End If
        Else
            If UtilityFunction.DBNullTodouble(sheet.Cells(r, c).DisplayText) > UtilityFunction.DBNullTodouble(sheet.Cells(r, 13 + NewSectionColno).DisplayText) Then
                sheet.Cells(r, c).FillColor = Color.Red
            ElseIf UtilityFunction.DBNullTodouble(sheet.Cells(r, c).DisplayText) < UtilityFunction.DBNullTodouble(sheet.Cells(r, 13 + NewSectionColno).DisplayText) Then
                sheet.Cells(r, c).FillColor = Color.Red
            End If
        End If


    End Sub

    ''' <summary>
    ''' Cross-checks rate against tax on row r. Val turns blank or non-numeric text into 0, so an
    ''' empty cell counts as zero. A zero rate with a nonzero tax flags the tax cell, and a zero tax
    ''' with a nonzero rate flags the rate cell. The error row is r + 1 because sheet cell indexes
    ''' start at zero.
    ''' </summary>
    Public Sub CheckRateAmountNill(ByVal r As Double)
        Dim tdsAmt, rateVal As Double
        If FormName = "27Q" Then
            tdsAmt = Val(sheet.Cells(r, 13 + NewSectionColno).DisplayText.ToString)
            rateVal = Val(sheet.Cells(r, 8 + NewSectionColno).DisplayText.ToString)

            If rateVal = 0 Then
                If tdsAmt <> 0 Then
                    sheet.Cells(r, 13 + NewSectionColno).FillColor = Color.Red
                    AddErrorInList(strSheetname, r + 1, sheet.Cells(r, 13 + NewSectionColno).DisplayText.ToString, "Invalid TDS", sheet.Cells(r, 13 + NewSectionColno).GetReferenceA1.ToString, "0")
                End If
                ' For 27Q, offset 18 is set to "0" only when both offset-14 and offset-17 cells
                ' are blank.
                If sheet.Cells(r, 14 + NewSectionColno).DisplayText.ToString = "" And sheet.Cells(r, 17 + NewSectionColno).DisplayText.ToString = "" Then
                    sheet.Cells(r, 18 + NewSectionColno).SetValue("0")
                End If
            End If
            If tdsAmt = 0 Then
                If rateVal <> 0 Then
                    sheet.Cells(r, 8 + NewSectionColno).FillColor = Color.Red
                    AddErrorInList(strSheetname, r + 1, sheet.Cells(r, 8 + NewSectionColno).DisplayText.ToString, "Invalid RATE", sheet.Cells(r, 8 + NewSectionColno).GetReferenceA1.ToString, "0")
                End If
                If sheet.Cells(r, 14 + NewSectionColno).DisplayText.ToString = "" And sheet.Cells(r, 17 + NewSectionColno).DisplayText.ToString = "" Then
                    sheet.Cells(r, 18 + NewSectionColno).SetValue("0")
                    Return
                End If
            End If
        ElseIf FormName = "27EQ" Then
            ' For 27EQ the tax is at offset 14 and the rate at offset 9. Offset 18 is not written
            ' in this branch.
            tdsAmt = Val(sheet.Cells(r, 14 + NewSectionColno).DisplayText.ToString)
            rateVal = Val(sheet.Cells(r, 9 + NewSectionColno).DisplayText.ToString)

            If rateVal = 0 Then
                If tdsAmt <> 0 Then
                    sheet.Cells(r, 14 + NewSectionColno).FillColor = Color.Red
                    AddErrorInList(strSheetname, r + 1, sheet.Cells(r, 14 + NewSectionColno).DisplayText.ToString, "Invalid TDS", sheet.Cells(r, 11 + NewSectionColno).GetReferenceA1.ToString, "0")
                End If
            End If

            If tdsAmt = 0 Then
                If rateVal <> 0 Then
                    sheet.Cells(r, 9 + NewSectionColno).FillColor = Color.Red
                    AddErrorInList(strSheetname, r + 1, sheet.Cells(r, 9 + NewSectionColno).DisplayText.ToString, "Invalid RATE", sheet.Cells(r, 11 + NewSectionColno).GetReferenceA1.ToString, "0")
                    Return
                End If
            End If
        Else
            ' For other forms, offset 18 is set to "0" whenever either the rate or the tax is
            ' zero, with no test of other cells.
            tdsAmt = Val(sheet.Cells(r, 14 + NewSectionColno).DisplayText.ToString)
            rateVal = Val(sheet.Cells(r, 8 + NewSectionColno).DisplayText.ToString)

            If rateVal = 0 Then
                If tdsAmt <> 0 Then
                    sheet.Cells(r, 14 + NewSectionColno).FillColor = Color.Red
                    AddErrorInList(strSheetname, r + 1, sheet.Cells(r, 14 + NewSectionColno).DisplayText.ToString, "Invalid TDS", sheet.Cells(r, 11 + NewSectionColno).GetReferenceA1.ToString, "0")
                End If
                sheet.Cells(r, 18 + NewSectionColno).SetValue("0")
            End If

            If tdsAmt = 0 Then
                If rateVal <> 0 Then
                    sheet.Cells(r, 9 + NewSectionColno).FillColor = Color.Red
                    AddErrorInList(strSheetname, r + 1, sheet.Cells(r, 9 + NewSectionColno).DisplayText.ToString, "Invalid RATE", sheet.Cells(r, 11 + NewSectionColno).GetReferenceA1.ToString, "0")
                End If
                sheet.Cells(r, 18 + NewSectionColno).SetValue("0")
            End If
        End If
    End Sub
End Class
