' Checks the deductor detail block of the open spreadsheet one fixed row at a time and records
' each problem it finds. Each row from 0 to 50 that the code recognises is read as text from
' column B, or column C for some fields. A bad cell is painted red and passed to AddErrorInList,
' while a re-checked cell is usually reset to white first. Some rows are also rewritten in place:
' they are upper-cased, a status code is replaced, or totals are copied from form-level values.
' Later rows depend on values that earlier rows have already rewritten, so the loop order matters.
' The shared workbook, sheetDeductor and Global_TAN fields are left set for other code on the
' form.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Spreadsheet
Imports DevExpress.Office.Utils
Imports WebControlCS

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' AccYear arrives as a String but is compared with numbers below, so VB converts it to a
    ''' number for each comparison. A value such as "2025" therefore takes the branches meant for
    ''' years before 2026, and a non-numeric value raises an exception that the Catch at the end
    ''' reports.
    ''' </summary>
    Private Sub verify_Deductor24Q(ByVal AccYear As String)
        ' These assignments run outside the Try, so a missing "Deductor Details" sheet raises an
        ' exception to the caller instead of adding an entry to the error list.
        workbook = SpreadsheetControl1.Document
        sheetDeductor = workbook.Worksheets("Deductor Details")
        Dim rngbottomD As Range
        rngbottomD = sheetDeductor.GetDataRange
        Dim bottomD As Integer
        bottomD = rngbottomD.BottomRowIndex
        ' i is the zero-based row and j = 1 is column B, so Cells(0, 1) is cell B1. Errors are
        ' reported with i + 1 so that the row number matches the 1-based label, and GetReferenceA1
        ' supplies the matching address.
        Dim i As Integer = 0
        Dim j As Integer = 1

        Dim str As String

        ' The start entry is always written, but the matching end entry is written only if every
        ' row is processed without an exception.
        CreateLog("verify_Deductor Checking.. start", "Excel 26Q", "verify_Deductor")

        Try

            ' Rows are addressed by fixed position rather than by reading their labels. Inserting
            ' or moving a row in the sheet therefore shifts every check below it, and rows with no
            ' Case are left untouched.
            For i = 0 To 50

                Select Case i
                    Case 0
                        ' Each check first clears the red from an earlier run, so re-verifying a
                        ' corrected sheet removes the highlight.
                        sheetDeductor.Cells(i, j).FillColor = Color.White
                        If IsValidTAN(sheetDeductor.Cells(i, j).DisplayText.ToString()) = False Then
                            sheetDeductor.Cells(i, j).FillColor = Color.Red
                            AddErrorInList("Deductor Detail", i + 1, sheetDeductor.Cells(i, j).DisplayText.ToString(), "Invalid TAN.", sheetDeductor.Cells(i, j).GetReferenceA1.ToString, "0")

                        End If

                        ' The TAN is stored upper-cased in the shared Global_TAN field even when
                        ' it failed validation. Row 43 assigns Global_TAN again later in the same
                        ' loop, so the value left after the loop comes from row 43.
                        Global_TAN = sheetDeductor.Cells(i, j).DisplayText.ToString().ToUpper()
                        sheetDeductor.Cells(i, j).SetValue(Global_TAN)

                    Case 1
                        sheetDeductor.Cells(i, j).FillColor = Color.White
                        ' A blank deductor PAN, or the literal PANNOTREQD in any letter case, is
                        ' accepted without calling IsValidPAN. Any other text must pass
                        ' IsValidPAN.
                        If (UCase(Trim(sheetDeductor.Cells(i, j).DisplayText.ToString())) = "" Or UCase(Trim(sheetDeductor.Cells(i, j).DisplayText.ToString())) = "PANNOTREQD") Then

                        ElseIf Trim(sheetDeductor.Cells(i, j).DisplayText.ToString()) = "" Then
                        ElseIf Not IsValidPAN(sheetDeductor.Cells(i, j).DisplayText.ToString()) Then

                            sheetDeductor.Cells(i, j).FillColor = Color.Red
                            AddErrorInList("Deductor Detail", i + 1, sheetDeductor.Cells(i, j).DisplayText.ToString(), "Invalid PAN.", sheetDeductor.Cells(i, j).GetReferenceA1.ToString, "0")
                        End If
                        ' The trimmed, upper-cased PAN is written back here. Row 19 reads this
                        ' cell later in the loop and compares it with upper-case literals, so this
                        ' rewrite has to happen first.
                        sheetDeductor.Cells(i, j).SetValue(Trim(sheetDeductor.Cells(i, j).DisplayText.ToString()).ToUpper)

                    Case 2
                        sheetDeductor.Cells(i, j).FillColor = Color.White
                        ' The name must be 1 to 75 characters after trimming. For example, a
                        ' 76-character name and a name made only of spaces both fail.
                        If Len(Trim(sheetDeductor.Cells(i, j).DisplayText.ToString())) <= 0 Or Len(Trim(sheetDeductor.Cells(i, j).DisplayText.ToString())) > 75 Then
                            sheetDeductor.Cells(i, j).FillColor = Color.Red
                            AddErrorInList("Deductor Detail", i + 1, sheetDeductor.Cells(i, j).DisplayText.ToString(), "Invalid Name of Deductor", sheetDeductor.Cells(i, j).GetReferenceA1.ToString, "0")
                        End If

                    Case 3
                        sheetDeductor.Cells(i, j).FillColor = Color.White
                        ' The branch or division is required only when AccYear is below 2026. From
                        ' 2026 onward the cell is whitened and never flagged.
                        If AccYear < 2026 Then
                            If Trim(sheetDeductor.Cells(i, j).DisplayText.ToString()) = "" Then

                                sheetDeductor.Cells(i, j).FillColor = Color.Red
                                AddErrorInList("Deductor Detail", i + 1, sheetDeductor.Cells(i, j).DisplayText.ToString(), "Invalid Branch/ Division", sheetDeductor.Cells(i, j).GetReferenceA1.ToString, "0")
                            End If
                        End If
                    Case 4
                        sheetDeductor.Cells(i, j).FillColor = Color.White
                        ' The flat or door number is mandatory and limited to 25 characters. Rows
                        ' 5 to 8 keep the same length limit but allow blanks.
                        If Trim(sheetDeductor.Cells(i, j).DisplayText.ToString()) = "" Or Len(Trim(sheetDeductor.Cells(i, j).DisplayText.ToString())) > 25 Then
                            sheetDeductor.Cells(i, j).FillColor = Color.Red
                            AddErrorInList("Deductor Detail", i + 1, sheetDeductor.Cells(i, j).DisplayText.ToString(), "Invalid Flat / Door/ Block No.", sheetDeductor.Cells(i, j).GetReferenceA1.ToString, "0")
                        End If
                    Case 5
                        sheetDeductor.Cells(i, j).FillColor = Color.White
                        ' A blank value passes here because only the length is tested. A
                        ' 26-character entry is flagged.
                        If Len(Trim(sheetDeductor.Cells(i, j).DisplayText.ToString())) > 25 Then
                            sheetDeductor.Cells(i, j).FillColor = Color.Red
                            AddErrorInList("Deductor Detail", i + 1, sheetDeductor.Cells(i, j).DisplayText.ToString(), "Invalid Name of Premises / Building", sheetDeductor.Cells(i, j).GetReferenceA1.ToString, "0")
                        End If
                    Case 6
                        sheetDeductor.Cells(i, j).FillColor = Color.White
                        If Len(Trim(sheetDeductor.Cells(i, j).DisplayText.ToString())) > 25 Then
                            sheetDeductor.Cells(i, j).FillColor = Color.Red
                            AddErrorInList("Deductor Detail", i + 1, sheetDeductor.Cells(i, j).DisplayText.ToString(), "Invalid Road / Street / Lane", sheetDeductor.Cells(i, j).GetReferenceA1.ToString, "0")
                        End If
                    Case 7
                        sheetDeductor.Cells(i, j).FillColor = Color.White
                        If Len(Trim(sheetDeductor.Cells(i, j).DisplayText.ToString())) > 25 Then
                            sheetDeductor.Cells(i, j).FillColor = Color.Red
                            AddErrorInList("Deductor Detail", i + 1, sheetDeductor.Cells(i, j).DisplayText.ToString(), "Invalid Area / Locality", sheetDeductor.Cells(i, j).GetReferenceA1.ToString, "0")
                        End If
                    Case 8
                        sheetDeductor.Cells(i, j).FillColor = Color.White
                        If Len(Trim(sheetDeductor.Cells(i, j).DisplayText.ToString())) > 25 Then
                            sheetDeductor.Cells(i, j).FillColor = Color.Red
                            AddErrorInList("Deductor Detail", i + 1, sheetDeductor.Cells(i, j).DisplayText.ToString(), "Town / District / City", sheetDeductor.Cells(i, j).GetReferenceA1.ToString, "0")
                        End If
                    Case 9 'State 
                        sheetDeductor.Cells(i, j).FillColor = Color.White
                        ' A blank state is reported here directly. A non-blank state is passed to
                        ' CheckStateName with the same row and column, and that method does any
                        ' further checking.
                        If (Trim(sheetDeductor.Cells(i, j).DisplayText.ToString()) = "") Then
                            sheetDeductor.Cells(i, j).FillColor = Color.Red
                            AddErrorInList("Deductor Detail", i + 1, sheetDeductor.Cells(i, j).DisplayText.ToString(), "Invalid STATE", sheetDeductor.Cells(i, j).GetReferenceA1.ToString, "0")
                        Else
                            CheckStateName(i, j)
                        End If
                    Case 10  ''pin
                        sheetDeductor.Cells(i, j).FillColor = Color.White
                        If Trim(sheetDeductor.Cells(i, j).DisplayText.ToString()) = "" Then
                            sheetDeductor.Cells(i, j).FillColor = Color.Red
                            AddErrorInList("Deductor Detail", i + 1, sheetDeductor.Cells(i, j).DisplayText.ToString(), "Invalid PIN", sheetDeductor.Cells(i, j).GetReferenceA1.ToString, "0")
                        End If
                    Case 14

                        sheetDeductor.Cells(i, j).FillColor = Color.White
                        If Trim(sheetDeductor.Cells(i, j).DisplayText.ToString()) = "" Then
                            sheetDeductor.Cells(i, j).FillColor = Color.Red
                            AddErrorInList("Deductor Detail", i + 1, sheetDeductor.Cells(i, j).DisplayText.ToString(), "Invalid Change of Address of Deductor ", sheetDeductor.Cells(i, j).GetReferenceA1.ToString, "0")
                        End If
                    Case 15
                        sheetDeductor.Cells(i, j).FillColor = Color.White
                        If Len(Trim(sheetDeductor.Cells(i, j).DisplayText.ToString())) <= 0 Then
                            sheetDeductor.Cells(i, j).FillColor = Color.Red
                            AddErrorInList("Deductor Detail", i + 1, sheetDeductor.Cells(i, j).DisplayText.ToString(), "Invalid Status of Deductor.", sheetDeductor.Cells(i, j).GetReferenceA1.ToString, "0")
                        End If

                        ' The comparison trims and upper-cases the text, so " o " also matches.
                        ' The status is then overwritten with "K", and row 49 later reads this
                        ' rewritten value.
                        If Trim(sheetDeductor.Cells(i, j).DisplayText.ToString().ToUpper) = "O" Then

                            sheetDeductor.Cells(i, j).SetValue("K")

                        End If
                    Case 16
                        sheetDeductor.Cells(i, j).FillColor = Color.White
                        If Len(Trim(sheetDeductor.Cells(i, j).DisplayText.ToString())) <= 0 Then
                            sheetDeductor.Cells(i, j).FillColor = Color.Red
                            AddErrorInList("Deductor Detail", i + 1, sheetDeductor.Cells(i, j).DisplayText.ToString(), "Invalid Name of the Person Responsible for Deduction.", sheetDeductor.Cells(i, j).GetReferenceA1.ToString, "0")
                        End If
                        ' This row validates the name in column B but upper-cases the cell in
                        ' column C of the same row.
                        sheetDeductor.Cells(i, 2).SetValue(Trim(sheetDeductor.Cells(i, 2).DisplayText.ToString).ToUpper)
                    Case 17

                        ' Unlike most rows, this one does not whiten the designation cell first,
                        ' so red set by an earlier run stays in place when the cell is now filled.
                        If Len(Trim(sheetDeductor.Cells(i, j).DisplayText.ToString())) <= 0 Then
                            sheetDeductor.Cells(i, j).FillColor = Color.Red
                            AddErrorInList("Deductor Detail", i + 1, sheetDeductor.Cells(i, j).DisplayText.ToString(), "Invalid Designation of the Person Responsible.", sheetDeductor.Cells(i, j).GetReferenceA1.ToString, "0")
                        End If

                        ' The responsible person's PAN sits in column C of this row. It is painted
                        ' white only when IsValidPAN accepts it, so the colour always reflects the
                        ' latest check.
                        If Not IsValidPAN(sheetDeductor.Cells(i, 2).DisplayText.ToString()) Then
                            sheetDeductor.Cells(i, 2).FillColor = Color.Red
                            AddErrorInList("Deductor Detail", i + 1, sheetDeductor.Cells(i, 2).DisplayText.ToString(), "Invalid PAN of Responsible Person.", sheetDeductor.Cells(i, 2).GetReferenceA1.ToString, "0")

                        Else
                            sheetDeductor.Cells(i, 2).FillColor = Color.White
                        End If
                    Case 18
                        sheetDeductor.Cells(i, j).FillColor = Color.White
                        If Trim(sheetDeductor.Cells(i, j).DisplayText.ToString()) = "" Then
                            sheetDeductor.Cells(i, j).FillColor = Color.Red
                            AddErrorInList("Deductor Detail", i + 1, sheetDeductor.Cells(i, j).DisplayText.ToString(), "Invalid Address of Responsible Person.", sheetDeductor.Cells(i, j).GetReferenceA1.ToString, "0")
                        End If

                    Case 19
                        If Len(Trim(sheetDeductor.Cells(i, j).DisplayText.ToString())) Then
                        End If
                        ' CITRV is the deductor PAN from row 1, which has already been trimmed and
                        ' upper-cased earlier in this loop.
                        Dim CITRV As String = Trim(sheetDeductor.Cells(1, 1).DisplayText.ToString())

                        ' Check15DigitGSTN is called on the column C value only when both that
                        ' value and the deductor PAN are non-blank.
                        If Trim(sheetDeductor.Cells(i, 2).DisplayText.ToString()) <> "" And CITRV <> "" Then
                            Check15DigitGSTN(i, 2)
                        End If

                        If Trim(sheetDeductor.Cells(i, 2).DisplayText.ToString()) <> "" Then

                            ' A filled column C value is painted red when the deductor PAN is
                            ' blank or is one of the four PAN placeholder literals. These cases
                            ' only change the colour and add nothing to the error list.
                            If Trim(sheetDeductor.Cells(i, 2).DisplayText.ToString()) <> "" And CITRV = "" Then
                                sheetDeductor.Cells(i, 2).FillColor = Color.Red
                            ElseIf Trim(sheetDeductor.Cells(i, 2).DisplayText.ToString()) <> "" And (CITRV = "PANNOTREQD" Or CITRV = "PANNOTAVBL" _
                                Or CITRV = "PANINVALID" Or CITRV = "PANAPPLIED") Then
                                sheetDeductor.Cells(i, 2).FillColor = Color.Red

                            ElseIf Trim(sheetDeductor.Cells(i, 2).DisplayText.ToString()) <> "" And CITRV = "" Then

                            End If

                        End If
                        ' The column C value is stored trimmed and upper-cased whether or not any
                        ' of the checks above flagged it.
                        sheetDeductor.Cells(i, 2).SetValue(Trim(sheetDeductor.Cells(i, 2).DisplayText.ToString).ToUpper)
                    Case 20
                        If Len(Trim(sheetDeductor.Cells(i, j).DisplayText.ToString())) > 25 Then
                        End If
                    Case 21
                        If Len(Trim(sheetDeductor.Cells(i, j).DisplayText.ToString())) > 25 Then
                        End If
                    Case 22
                        If Len(Trim(sheetDeductor.Cells(i, j).DisplayText.ToString())) > 25 Then
                        End If
                    Case 23  'State
                        ' This row has the same blank-or-CheckStateName rule as row 9, but without
                        ' whitening first.
                        If Trim(sheetDeductor.Cells(i, j).DisplayText.ToString()) = "" Then
                            sheetDeductor.Cells(i, j).FillColor = Color.Red
                            AddErrorInList("Deductor Detail", i + 1, sheetDeductor.Cells(i, j).DisplayText.ToString(), "Invalid State.", sheetDeductor.Cells(i, j).GetReferenceA1.ToString, "0")
                        Else
                            CheckStateName(i, j)
                        End If
                    Case 24
                        If Trim(sheetDeductor.Cells(i, j).DisplayText.ToString()) = "" Then
                            sheetDeductor.Cells(i, j).FillColor = Color.Red
                            AddErrorInList("Deductor Detail", i + 1, sheetDeductor.Cells(i, j).DisplayText.ToString(), "Invalid PIN.", sheetDeductor.Cells(i, j).GetReferenceA1.ToString, "0")
                        End If
                    Case 26
                        ' The telephone check spans three rows. Row 26 and row 12 cannot both be
                        ' blank, and a filled row 12 also needs row 11 filled. Row 11 is whitened
                        ' here because it has no Case of its own.
                        sheetDeductor.Cells(i, j).FillColor = Color.White
                        sheetDeductor.Cells(11, j).FillColor = Color.White
                        If AccYear > 2009 Then
                            ' For example, if row 26 and row 12 are both blank, cell B27 is
                            ' flagged. If row 12 holds a number but row 11 is blank, the STD error
                            ' is reported against row 12 (cell B12).
                            If Trim(sheetDeductor.Cells(i, j).DisplayText.ToString()) = "" And Trim(sheetDeductor.Cells(12, j).DisplayText.ToString()) = "" Then
                                sheetDeductor.Cells(i, j).FillColor = Color.Red
                                AddErrorInList("Deductor Detail", i + 1, sheetDeductor.Cells(i, j).DisplayText.ToString(), "Invalid Telephone No.", sheetDeductor.Cells(i, j).GetReferenceA1.ToString, "0")
                            End If
                            If Trim(sheetDeductor.Cells(12, j).DisplayText.ToString()) <> "" AndAlso Trim(sheetDeductor.Cells(11, j).DisplayText.ToString()) = "" Then
                                sheetDeductor.Cells(11, j).FillColor = Color.Red
                                AddErrorInList("Deductor Detail", 12, sheetDeductor.Cells(11, j).DisplayText.ToString(), "Invalid STD No.", sheetDeductor.Cells(11, j).GetReferenceA1.ToString, "0")
                            End If
                        End If
                    Case 27
                        sheetDeductor.Cells(i, j).FillColor = Color.White
                        If AccYear > 2009 Then
                            ' Row 27 and row 13 cannot both be blank. Separately, row 13 is always
                            ' passed to IsValidEmail while AccYear is after 2009, and a rejection
                            ' is reported as row 14.
                            If Trim(sheetDeductor.Cells(i, j).DisplayText.ToString()) = "" And Trim(sheetDeductor.Cells(13, j).DisplayText.ToString()) = "" Then
                                sheetDeductor.Cells(i, j).FillColor = Color.Red
                                AddErrorInList("Deductor Detail", i + 1, sheetDeductor.Cells(i, j).DisplayText.ToString(), "Invalid EMAIL", sheetDeductor.Cells(i, j).GetReferenceA1.ToString, "0")
                            End If
                            If Not IsValidEmail(sheetDeductor.Cells(13, j).DisplayText.ToString()) Then
                                sheetDeductor.Cells(13, j).FillColor = Color.Red
                                AddErrorInList("Deductor Detail", 14, sheetDeductor.Cells(13, j).DisplayText.ToString(), "Invalid EMAIL", sheetDeductor.Cells(13, j).GetReferenceA1.ToString, "0")
                            End If
                        End If

                    Case 32
                        ' Val reads only the leading numeric part of the text, so text such as
                        ' "abc" gives 0. Whatever zero is written here, the next line replaces the
                        ' cell with the form-level total.
                        If Val(sheetDeductor.Cells(i, j).DisplayText.ToString()) <= 0 Then
                            sheetDeductor.Cells(i, j).Value = 0
                        End If
                        ' Rows 32 to 36 are overwritten with totals held in form-level fields such
                        ' as dlDeducteeTotal, so these cells follow those values rather than what
                        ' the user typed.
                        sheetDeductor.Cells(i, j).Value = Val(dlDeducteeTotal)

                    Case 33
                        If Val(sheetDeductor.Cells(i, j).DisplayText.ToString()) <= 0 Then
                            sheetDeductor.Cells(i, j).Value = 0
                        End If
                        sheetDeductor.Cells(i, j).SetValue(Val(dlTotalAmountofPayment))
                    Case 34

                        If Val(sheetDeductor.Cells(i, j).DisplayText.ToString()) <= 0 Then
                            sheetDeductor.Cells(i, j).Value = 0
                        End If
                        sheetDeductor.Cells(i, j).SetValue(Val(dlChallanTotal))
                    Case 35

                        If Val(sheetDeductor.Cells(i, j).DisplayText.ToString()) <= 0 Then
                            sheetDeductor.Cells(i, j).Value = 0
                        End If
                        sheetDeductor.Cells(i, j).SetValue(Val(dlTotalNoChallan))
                    Case 36

                        If Val(sheetDeductor.Cells(i, j).DisplayText.ToString()) <= 0 Then
                            sheetDeductor.Cells(i, j).Value = 0
                        End If
                        ' Only this row compares the stored count with dlTotalNoDeductee before
                        ' writing, so the cell is rewritten only when the two numbers differ.
                        If Val(sheetDeductor.Cells(i, j).DisplayText.ToString()) <> Val(dlTotalNoDeductee) Then
                            sheetDeductor.Cells(i, j).SetValue(Val(dlTotalNoDeductee))
                        End If
                    Case 43
                        Global_TAN = sheetDeductor.Cells(i, j).DisplayText.ToString().ToUpper()
                        sheetDeductor.Cells(i, j).SetValue(Global_TAN)

                    Case 49
                        ' The AIN on row 49 is required only when GetCompTypeCode maps the row 15
                        ' status to "A" or "S" and CheckBookEntryForAIN(13) returns True. The
                        ' status is read after row 15 has turned any "O" into "K".
                        If GetCompTypeCode(Trim(sheetDeductor.Cells(15, j).DisplayText.ToString())) = "A" Or GetCompTypeCode(Trim(sheetDeductor.Cells(15, j).DisplayText.ToString())) = "S" Then
                            If CheckBookEntryForAIN(13) = True Then
                                If Trim(sheetDeductor.Cells(i, j).DisplayText.ToString()) = "" Then
                                    sheetDeductor.Cells(i, j).FillColor = Color.Red
                                    AddErrorInList("Deductor Detail", i + 1, sheetDeductor.Cells(i, j).DisplayText.ToString(), "Invalid AIN Number.", sheetDeductor.Cells(i, j).GetReferenceA1.ToString, "0")
                                End If
                            End If
                        End If

                End Select
            Next
            CreateLog("verify_Deductor Checking.. End", "Excel 26Q", "verify_Deductor")
        Catch ex As Exception
            ' Any exception stops the whole loop, and no later rows are checked. A single entry is
            ' added with the exception message, pointing at the row being processed when it
            ' failed.
            AddErrorInList("Deductor Detail", i + 1, "", ex.Message, sheetDeductor.Cells(i, j).GetReferenceA1.ToString, "0")
        End Try

    End Sub
End Class
