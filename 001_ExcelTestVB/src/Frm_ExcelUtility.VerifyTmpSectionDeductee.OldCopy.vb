' Validates the section or collection code in one cell of the shared Tmpsheet grid, using the
' rules for the form type held in FormName (26Q, 27Q or 27EQ). The single function reads the
' cell's display text upper-cased, picks the rule for that code, and compares either a date cell
' in the same row or the AccYear value against that code's cutoff. A failing cell is filled red
' and the function returns False. A few branches instead fill the cell white or write a default
' code into it. Callers pass the row and column of the code cell, and the date is read from a
' fixed column of that row.
Imports Microsoft.VisualBasic.Compatibility
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet.Commands.Internal
Imports DevExpress.XtraSpreadsheet.Import
Imports DevExpress.XtraSpreadsheet.Services
Imports DevExpress.XtraSpreadsheet.Layout.Engine
Imports DevExpress.XtraSpreadsheet.Layout
Imports DevExpress.XtraSpreadsheet.Model
Imports ExcelTestVB.Express
Imports ExcelTestVB.ExtExpress
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    '-------------26Q &27EQ

    Private Function VerifytmpSectionDeductee(r As Double, c As Double) As Boolean
        ' The result starts as True and only a failed rule sets it to False. A FormName other than
        ' the three handled leaves the cell untouched and returns True.
        VerifytmpSectionDeductee = True
        If FormName = "26Q" Then
            ' Codes are upper-cased but not trimmed here, so spaces around the code stop it from
            ' matching any named branch below.
            Dim TmpStr = UCase(DBNullToStr(Tmpsheet.Cells(r, c).DisplayText))
            If TmpStr = "194NF" Or TmpStr = "194N-F" Then
                ' Both the cell text and the cutoff literal go through CDate, so they are read
                ' under the current culture's date order. Read day-first, a 194NF row dated
                ' 30/06/2020 fails and one dated 01/07/2020 passes. Empty or unreadable date text
                ' skips the rule; the date column's own check refuses it.
                If IsDate(Trim(Tmpsheet.Cells(r, 6).DisplayText.ToString)) AndAlso CDate(Trim(Tmpsheet.Cells(r, 6).DisplayText.ToString)) < CDate("01/07/2020") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf TmpStr = "194Q" Then
                ' Date-gated codes share one pattern: column 6 of the same row holds the date, and
                ' the code fails when that date is before the code's start date. For example, a
                ' 194Q row whose date reads as 30 June 2021 fails, and one reading as 1 July 2021
                ' passes. No IsDate guard is used here, so text that CDate cannot read raises an
                ' exception instead of returning False.
                If CDate(Trim(Tmpsheet.Cells(r, 6).DisplayText.ToString)) < CDate("01/07/2021") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf TmpStr = "194O" Then
                If CDate(Trim(Tmpsheet.Cells(r, 6).DisplayText.ToString)) < CDate("01/10/2020") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf TmpStr = "194LBA(A)" Or TmpStr = "194LBA(B)" Or TmpStr = "194LBA-A" Or TmpStr = "194LBA-B" Then
                ' Year-gated codes use AccYear instead of a row date. Val takes its leading
                ' number, so with AccYear 2019 a 194LBA(A) code fails because 2019 < 2020.
                If Val(AccYear) < 2020 Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf TmpStr = "194-IA" Or TmpStr = "194-IB" Or TmpStr = "194IA" Or TmpStr = "194IB" Then
                If Val(AccYear) < 2013 Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf TmpStr = "194IC" Then
                If Val(AccYear) < 2017 Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf TmpStr = "194K" Then
                If Val(AccYear) < 2020 Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf TmpStr = "194LBA" Or TmpStr = "194DA" Then
                If CDate(Trim(Tmpsheet.Cells(r, 6).DisplayText.ToString)) < CDate("01/10/2014") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf TmpStr = "194LBC" Then
                If CDate(Trim(Tmpsheet.Cells(r, 6).DisplayText.ToString)) < CDate("01/06/2016") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf TmpStr = "194N" Then
                If CDate(Trim(Tmpsheet.Cells(r, 6).DisplayText.ToString)) < CDate("01/09/2019") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If

            ElseIf TmpStr = "192A" Or TmpStr = "194LBB" Then
                If CDate(Trim(Tmpsheet.Cells(r, 6).DisplayText.ToString)) < CDate("01/06/2015") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            Else
                ' Only codes matched by none of the branches above reach this point. From AccYear
                ' 2020 on, plain 194J is refused while 194JA and 194JB are accepted; before 2020,
                ' 194JA and 194JB are refused. Exit Function in these cases skips the list and
                ' 194I checks further down.
                If Val(AccYear) >= 2020 Then
                    If TmpStr = "194J" Then
                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                        VerifytmpSectionDeductee = False
                        Exit Function
                    ElseIf (TmpStr = "194JA" Or TmpStr = "194JB") Then
                        ' The white fill replaces any earlier red on this cell, and the result
                        ' stays True.
                        Tmpsheet.Cells(r, c).FillColor = Color.White
                        Exit Function
                    End If
                Else
                    If Val(AccYear) < 2020 Then
                        If TmpStr = "194JA" Or TmpStr = "194JB" Then
                            Tmpsheet.Cells(r, c).FillColor = Color.Red
                            VerifytmpSectionDeductee = False
                            Exit Function
                        End If
                    End If
                End If

                ' A code outside this list is painted red. For example, 194X or an unknown code
                ' typed with extra spaces turns red here.
                If Not (TmpStr = "194I" Or TmpStr = "194R" Or TmpStr = "194S" Or TmpStr = "194JA" Or TmpStr = "194JB" Or TmpStr = "193" Or TmpStr = "194" Or TmpStr = "194A" Or TmpStr = "194B" Or TmpStr = "194BB" Or
                        TmpStr = "194C" Or TmpStr = "194D" Or TmpStr = "194EE" Or TmpStr = "194F" Or TmpStr = "194G" Or TmpStr = "194H" Or TmpStr = "194J" Or TmpStr = "194K" Or TmpStr = "194IA" Or
                        TmpStr = "194IB" Or TmpStr = "194LA" Or TmpStr = "194N" Or TmpStr = "194K" And Not TmpStr = "") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                End If

                ' 194I is in the list above, but it is refused once AccYear is after 2012. For
                ' example, AccYear 2013 turns it red and returns False.
                If TmpStr = "194I" And Val(AccYear) > 2012 Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            End If
        ElseIf FormName = "27Q" Then
            ' For 27Q the code is upper-cased without trimming, and the dated branches read the
            ' row's date from column 6 against each code's cutoff.
            Dim TmpStr = UCase(DBNullToStr(Tmpsheet.Cells(r, c).DisplayText))
            If TmpStr = "194LBA" Then
                If CDate(UCase(DBNullToStr(Tmpsheet.Cells(r, 6).DisplayText))) < CDate("01/10/2014") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf TmpStr = "196D(1A)" Then
                If CDate(UCase(DBNullToStr(Tmpsheet.Cells(r, 6).DisplayText))) < CDate("01/11/2020") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf TmpStr = "194N" Then
                If CDate(Trim(Tmpsheet.Cells(r, 6).DisplayText.ToString)) < CDate("01/09/2019") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf TmpStr = "194NF" Or TmpStr = "194N-F" Then
                If CDate(Trim(Tmpsheet.Cells(r, 6).DisplayText.ToString)) < CDate("01/07/2020") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf TmpStr = "194LBB" Then
                If CDate(UCase(DBNullToStr(Tmpsheet.Cells(r, 6).DisplayText))) < CDate("01/06/2015") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf TmpStr = "194LBC" Then
                If CDate(UCase(DBNullToStr(Tmpsheet.Cells(r, 6).DisplayText))) < CDate("01/06/2016") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf TmpStr = "192A" Then
                If CDate(UCase(DBNullToStr(Tmpsheet.Cells(r, 6).DisplayText))) < CDate("01/06/2015") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            Else
                ' Codes without a date rule pass only if they appear in this list. An empty cell
                ' is not in it, so it fails.
                If Not (TmpStr = "194NF" Or TmpStr = "194LC" Or TmpStr = "194LD" Or TmpStr = "194N" Or TmpStr = "194LB" Or TmpStr = "194E" Or
                                            TmpStr = "195" Or TmpStr = "196A" Or TmpStr = "196B" Or TmpStr = "196C" Or TmpStr = "196D") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            End If
        ElseIf FormName = "27EQ" Then
            ' For 27EQ the code is trimmed, and dates are read from column 7 rather than column 6.
            ' The letters P, Q, O and R pass only when that date is not before the 01/10/2020
            ' cutoff.
            Dim TmpStr = UCase(DBNullToStr(Tmpsheet.Cells(r, c).DisplayText)).Trim()
            If TmpStr = "P" Or TmpStr = "Q" Or TmpStr = "O" Or TmpStr = "R" Then
                If CDate(Trim(Tmpsheet.Cells(r, 7).DisplayText.ToString)) < CDate("01/10/2020") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf UCase(DBNullToStr(Tmpsheet.Cells(r, c).DisplayText)) = "206C" Then
                ' 206C is accepted only while AccYear is 2012 or earlier. AccYear is compared
                ' directly here, not through Val.
                If AccYear > 2012 Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf (Len(Trim(DBNullToStr(Tmpsheet.Cells(r, c).DisplayText))) = 1) Then
                If AccYear > 2012 Then
                    ' CurrentVal is not declared in this function, so the letter stays in it for
                    ' other code after the call returns.
                    CurrentVal = UCase(DBNullToStr(Tmpsheet.Cells(r, c).DisplayText))
                    If Not (UCase(Trim(CurrentVal)) = "A" Or UCase(Trim(CurrentVal)) = "B" Or UCase(Trim(CurrentVal)) = "C" Or UCase(Trim(CurrentVal)) = "D" Or
                            UCase(Trim(CurrentVal)) = "E" Or UCase(Trim(CurrentVal)) = "F" Or UCase(Trim(CurrentVal)) = "G" Or UCase(Trim(CurrentVal)) = "H" Or
                            UCase(Trim(CurrentVal)) = "I" Or UCase(Trim(CurrentVal)) = "J" Or UCase(Trim(CurrentVal)) = "K" Or UCase(Trim(CurrentVal)) = "N" Or
                            UCase(Trim(CurrentVal)) = "M" Or UCase(Trim(CurrentVal)) = "L" Or UCase(Trim(CurrentVal)) = "P" Or UCase(Trim(CurrentVal)) = "O" Or
                            UCase(Trim(CurrentVal)) = "Q" Or UCase(Trim(CurrentVal)) = "R") Then
                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                        VerifytmpSectionDeductee = False
                    End If
                Else
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf UCase(DBNullToStr(Tmpsheet.Cells(r, c).DisplayText)) = "" Then
                ' An empty cell has the default code 206C written into it when AccYear is before
                ' 2013, and fails otherwise. The write changes the sheet's data during validation,
                ' not just its fill.
                If AccYear < 2013 Then
                    Tmpsheet.Cells(r, c).SetValue("206C")
                Else
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            Else
                ' Any other non-empty text, such as a multi-letter code other than 206C, is filled
                ' white and passes.
                Tmpsheet.Cells(r, c).FillColor = Color.White
            End If
        End If
    End Function
End Class
