' Validates and normalizes the "Deductor Details" worksheet in the spreadsheet control. The sheet
' has a fixed layout with one field per row in column B (index 1), and some rows carry a second
' value in column C. verify_Deductor walks rows 0 to 50 and first resets each row's column-B fill
' to white. It then applies that row's rule: a failing cell is filled red and an entry goes to
' AddErrorInList with a 1-based row number and its A1 reference, while some cells are rewritten
' upper-cased, defaulted or overwritten with totals. The PAN written back at row 1 is read again
' at row 19, so the row order of the loop matters, and AccYear switches several rules by year.
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ToolBar
Imports Controllarfrm.Interaction

Imports DevExpress.Office.Utils
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.API.Native.Implementation

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "    Verify All     "

    ''' <summary>
    ''' AccYear is compared with three thresholds: below 2026 makes Branch/Division required, above
    ''' 2009 enables the telephone and email checks, and 2026 or later fills blank column-C cells
    ''' with defaults. Nothing is returned; all results are red fills, entries in the error list,
    ''' and values written back into the sheet.
    ''' </summary>
    Private Sub verify_Deductor(ByVal AccYear As String)
        ' Stored in the form-level field rather than a local, since CheckStateName and
        ' Check15DigitGSTN are called below with only row and column indexes, not with the sheet.
        sheetDeductor = SpreadsheetControl1.Document.Worksheets.Item("Deductor Details")
        Dim DlastRow = sheetDeductor.GetDataRange.BottomRowIndex
        ' Declared outside the Try so the Catch can report the row that was being processed when
        ' an exception stopped the loop.
        Dim cnt As Integer = 0
        ' Zero-based column index 1 is column B, which holds the field values; index 2 (column C)
        ' is addressed directly where a row has a second value.
        Dim cntcol As Integer = 1
        ' The matching "End" log line is written only when all rows finish; an exception skips it
        ' and goes straight to the Catch.
        CreateLog("verify_Deductor Checking.. start", "Excel 26Q", "verify_Deductor")
        Try
            ' The bounds are inclusive, so 51 rows are visited, which are A1 rows 1 to 51.
            For cnt = 0 To 50
                ' Clearing every iteration lets a rerun remove old red marks once a value is
                ' corrected. Rows with no rule of their own (8, 11 to 13, 25, 28, 30, 31) only get
                ' this reset, although rows 11 and 13 can be flagged again later from cases 26 and
                ' 27.
                sheetDeductor.Cells(cnt, cntcol).FillColor = System.Drawing.Color.White
                Select Case cnt
                    Case 0
                        ' Column B of row 0 holds the TAN; the format rule itself is inside
                        ' IsValidTAN.
                        If IsValidTAN(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString()) = False Then
                            sheetDeductor.Cells(cnt, cntcol).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Deductor Detail", (cnt + 1), sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString(), "Invalid TAN.", sheetDeductor.Cells(cnt, cntcol).GetReferenceA1.ToString, "0")
                        End If

                        ' Global_TAN is set even when the TAN failed validation, and the cell is
                        ' rewritten upper-cased so the sheet and the shared value agree.
                        Global_TAN = sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString.ToUpper
                        sheetDeductor.Cells(cnt, cntcol).SetValue(Global_TAN)
                    Case 1
                        'check valid pan/PANNOTREQD format
                        If UCase(Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString())) = "" Or UCase(Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString())) = "PANNOTREQD" Then
                            'pass
                        Else
                            If Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString()) <> "" Then
                                If IsValidPAN(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString()) = False Then
                                    sheetDeductor.Cells(cnt, cntcol).FillColor = System.Drawing.Color.Red
                                    AddErrorInList("Deductor Detail", (cnt + 1), sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString(), "Invalid PAN.", sheetDeductor.Cells(cnt, cntcol).GetReferenceA1.ToString, "0")
                                End If
                            End If
                        End If
                        ' This write-back runs for every value, including blank and PANNOTREQD.
                        ' Row 19 later reads this cell and compares it with upper-case
                        ' placeholders, so " pannotreqd " entered here is matched there as
                        ' "PANNOTREQD".
                        sheetDeductor.Cells(cnt, cntcol).SetValue(Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString()).ToUpper)
                    Case 2
                        ' The trimmed length must be 1 to 75: whitespace only gives 0 and is
                        ' flagged, and a 76-character name is also flagged.
                        If Len(Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString())) <= 0 Or Len(Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString())) > 75 Then
                            sheetDeductor.Cells(cnt, cntcol).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Deductor Detail", (cnt + 1), sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString(), "Invalid Name of Deductor", sheetDeductor.Cells(cnt, cntcol).GetReferenceA1.ToString, "0")
                        End If
                    Case 3
                        ' AccYear is a String compared with a number. Non-numeric text throws
                        ' here, the outer Catch records it, and rows from 3 on stay unchecked.
                        ' Branch/Division is required only before 2026.
                        If AccYear < 2026 Then
                            If Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString()) = "" Then
                                sheetDeductor.Cells(cnt, cntcol).FillColor = System.Drawing.Color.Red
                                AddErrorInList("Deductor Detail", (cnt + 1), sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString(), "Invalid Branch/ Division", sheetDeductor.Cells(cnt, cntcol).GetReferenceA1.ToString, "0")
                            End If
                        End If

                    Case 4
                        ' Required, with a trimmed length of 1 to 25; unlike rows 5 to 7, a blank
                        ' value fails here.
                        If Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString()) = "" Or Len(Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString())) > 25 Then
                            sheetDeductor.Cells(cnt, cntcol).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Deductor Detail", (cnt + 1), sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString(), "Invalid Flat / Door/ Block No.", sheetDeductor.Cells(cnt, cntcol).GetReferenceA1.ToString, "0")
                        End If
                    Case 5
                        ' Optional: a blank value passes, and only more than 25 trimmed characters
                        ' is flagged, so 26 characters fails.
                        If Len(Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString())) > 25 Then
                            sheetDeductor.Cells(cnt, cntcol).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Deductor Detail", (cnt + 1), sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString(), "Invalid Name of Premises / Building", sheetDeductor.Cells(cnt, cntcol).GetReferenceA1.ToString, "0")
                        End If
                    Case 6
                        If Len(Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString())) > 25 Then
                            sheetDeductor.Cells(cnt, cntcol).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Deductor Detail", (cnt + 1), sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString(), "Invalid Road / Street / Lane", sheetDeductor.Cells(cnt, cntcol).GetReferenceA1.ToString, "0")
                        End If
                    Case 7
                        If Len(Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString())) > 25 Then
                            sheetDeductor.Cells(cnt, cntcol).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Deductor Detail", (cnt + 1), sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString(), "Invalid Area / Locality", sheetDeductor.Cells(cnt, cntcol).GetReferenceA1.ToString, "0")
                        End If
                    ' A blank state is reported here; a non-blank one is passed to CheckStateName
                    ' to check the name.
                    Case 9 'state
                        If Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString()) = "" Then
                            sheetDeductor.Cells(cnt, cntcol).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Deductor Detail", (cnt + 1), sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString(), "Invalid STATE", sheetDeductor.Cells(cnt, cntcol).GetReferenceA1.ToString, "0")
                        Else
                            CheckStateName(cnt, cntcol)
                        End If
                    ' Only presence is checked; the PIN's length and digits are not tested in this
                    ' method.
                    Case 10
                        If Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString()) = "" Then
                            sheetDeductor.Cells(cnt, cntcol).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Deductor Detail", (cnt + 1), sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString(), "Invalid PIN", sheetDeductor.Cells(cnt, cntcol).GetReferenceA1.ToString, "0")
                        End If
                    Case 14
                        If Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString()) = "" Then
                            sheetDeductor.Cells(cnt, cntcol).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Deductor Detail", (cnt + 1), sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString(), "Invalid Change of Address of Deductor ", sheetDeductor.Cells(cnt, cntcol).GetReferenceA1.ToString, "0")
                        End If
                    ' Deductor status is required. A value of "O" in any case is rewritten as "K",
                    ' and "C" is rejected.
                    Case 15


                        sheetDeductor.Cells(cnt, cntcol).FillColor = System.Drawing.Color.White
                        If Len(Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString())) <= 0 Then
                            sheetDeductor.Cells(cnt, cntcol).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Deductor Detail", (cnt + 1), sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString(), "Invalid Status of Deductor.", sheetDeductor.Cells(cnt, cntcol).GetReferenceA1.ToString, "0")
                        End If
                        ' The rewrite happens before the "C" test below, which reads the cell
                        ' again; for example " o " becomes "K" and passes, while " c " is flagged.
                        If Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString().ToUpper) = "O" Then
                            sheetDeductor.Cells(cnt, cntcol).SetValue("K")
                        End If
                        If Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString.ToUpper) = "C" Then
                            sheetDeductor.Cells(cnt, cntcol).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Deductor Detail", (cnt + 1), sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString(), "Invalid Status of Deductor.", sheetDeductor.Cells(cnt, cntcol).GetReferenceA1.ToString, "0")
                        End If

                    Case 16


                        sheetDeductor.Cells(cnt, cntcol).FillColor = System.Drawing.Color.White
                        ' Column C of this row is also cleared of any earlier red fill; no rule
                        ' for it follows in this case.
                        sheetDeductor.Cells(cnt, 2).FillColor = System.Drawing.Color.White

                        If Len(Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString())) <= 0 Then
                            sheetDeductor.Cells(cnt, cntcol).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Deductor Detail", (cnt + 1), sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString(), "Invalid Name of the Person Responsible for Deduction.", sheetDeductor.Cells(cnt, cntcol).GetReferenceA1.ToString, "0")
                        End If

                    Case 17
                        If Len(Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString())) <= 0 Then
                            sheetDeductor.Cells(cnt, cntcol).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Deductor Detail", (cnt + 1), sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString(), "Invalid Designation of the Person Responsible.", sheetDeductor.Cells(cnt, cntcol).GetReferenceA1.ToString, "0")
                        End If
                        ' Column C of row 17 must hold a valid PAN, and the value is stored
                        ' trimmed and upper-cased in the next line even when it fails.
                        If IsValidPAN(sheetDeductor.Cells(cnt, 2).DisplayText.ToString()) = False Then
                            sheetDeductor.Cells(cnt, 2).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Deductor Detail", (cnt + 1), sheetDeductor.Cells(cnt, 2).DisplayText.ToString(), "Invalid PAN of Responsible Person.", sheetDeductor.Cells(cnt, 2).GetReferenceA1.ToString, "0")
                        End If
                        sheetDeductor.Cells(cnt, 2).SetValue(Trim(sheetDeductor.Cells(cnt, 2).DisplayText.ToString()).ToUpper)
                    Case 18
                        sheetDeductor.Cells(cnt, cntcol).FillColor = System.Drawing.Color.White
                        If Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString()) = "" Then
                            sheetDeductor.Cells(cnt, cntcol).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Deductor Detail", (cnt + 1), sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString(), "Invalid Address of Responsible Person.", sheetDeductor.Cells(cnt, cntcol).GetReferenceA1.ToString, "0")
                        End If
                    Case 19
                        Dim STD As String = Len(Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString()))
                        ' Reads the PAN cell from row 1, which was already trimmed and upper-cased
                        ' earlier in this loop, so the plain equality tests below match the
                        ' placeholder words.
                        Dim tanpan As String = Trim(sheetDeductor.Cells(1, 1).DisplayText.ToString)
                        ' The branches are tried in order on the column-C value. A blank value is
                        ' accepted as is. A non-blank value is marked red when the PAN is blank or
                        ' a placeholder such as PANNOTAVBL. Any other PAN sends the value to
                        ' Check15DigitGSTN.
                        If Trim(sheetDeductor.Cells(cnt, 2).DisplayText.ToString()) = "" Then

                        ElseIf ((Trim(sheetDeductor.Cells(cnt, 2).DisplayText.ToString()) <> "") And tanpan = "") Then
                            ' These two branches only colour the cell; unlike the other rows, they
                            ' add no entry to the error list.
                            sheetDeductor.Cells(cnt, 2).FillColor = System.Drawing.Color.Red
                        ElseIf ((Trim(sheetDeductor.Cells(cnt, 2).DisplayText.ToString()) <> "") And (tanpan = "PANNOTREQD" Or tanpan = "PANNOTAVBL" Or tanpan = "PANINVALID" Or tanpan = "PANAPPLIED")) Then
                            sheetDeductor.Cells(cnt, 2).FillColor = System.Drawing.Color.Red
                        ElseIf ((Trim(sheetDeductor.Cells(cnt, 2).DisplayText.ToString()) <> "") And tanpan <> "") Then
                            ' Reached only when both the column-C value and the row-1 PAN are
                            ' non-blank and the PAN is not one of the four placeholders.
                            Check15DigitGSTN(cnt, 2)
                        End If

                        ' The column-C value is stored trimmed and upper-cased whichever branch
                        ' was taken.
                        sheetDeductor.Cells(cnt, 2).SetValue(Trim(sheetDeductor.Cells(cnt, 2).DisplayText.ToString()).ToUpper)
                    Case 20
                        If Len(Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString())) > 25 Then
                        End If
                    Case 21
                        Dim STD As String = Len(Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString()))
                        ' From 2026 a blank column C on this row is given the default "91"; an
                        ' existing value is left unchanged.
                        If AccYear >= 2026 Then
                            If Trim(sheetDeductor.Cells(cnt, cntcol + 1).DisplayText.ToString.ToUpper) = "" Then
                                sheetDeductor.Cells(cnt, cntcol + 1).SetValue("91")
                            End If
                        End If
                    Case 22
                        If Len(Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString())) > 25 Then

                        End If
                    Case 23

                        ' Same check as row 9: blank is reported here, and a non-blank value goes
                        ' to CheckStateName.
                        If Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString()) = "" Then
                            sheetDeductor.Cells(cnt, cntcol).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Deductor Detail", (cnt + 1), sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString(), "Invalid State.", sheetDeductor.Cells(cnt, cntcol).GetReferenceA1.ToString, "0")
                        Else
                            CheckStateName(cnt, cntcol)
                        End If
                        If AccYear >= 2026 Then
                            If Trim(sheetDeductor.Cells(cnt, cntcol + 1).DisplayText.ToString.ToUpper) = "" Then
                                ' From 2026 a blank column C on this row defaults to "INDIA".
                                sheetDeductor.Cells(cnt, cntcol + 1).SetValue("INDIA")
                            End If
                        End If
                    Case 24

                        ' As with row 10, only presence is checked.
                        If Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString()) = "" Then
                            sheetDeductor.Cells(cnt, cntcol).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Deductor Detail", (cnt + 1), sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString(), "Invalid PIN.", sheetDeductor.Cells(cnt, cntcol).GetReferenceA1.ToString, "0")
                        End If
                    Case 26  'telephone
                        sheetDeductor.Cells(cnt, cntcol).FillColor = System.Drawing.Color.White
                        ' Row 11 is the STD cell that this case may flag below, so its fill is
                        ' cleared here as well.
                        sheetDeductor.Cells(11, cntcol).FillColor = System.Drawing.Color.White
                        If AccYear > 2009 Then
                            ' Either row 26 or row 12 must hold a number; for example, row 26
                            ' blank with row 12 filled passes this test.
                            If Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString()) = "" And Trim(sheetDeductor.Cells(12, cntcol).DisplayText.ToString()) = "" Then
                                sheetDeductor.Cells(cnt, cntcol).FillColor = System.Drawing.Color.Red
                                AddErrorInList("Deductor Detail", (cnt + 1), sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString(), "Invalid Telephone No.", sheetDeductor.Cells(cnt, cntcol).GetReferenceA1.ToString, "0")
                            End If

                            ' When row 12 has a number, the STD cell in row 11 must also be
                            ' filled.
                            If Trim(sheetDeductor.Cells(12, cntcol).DisplayText.ToString()) <> "" Then
                                If Trim(sheetDeductor.Cells(11, cntcol).DisplayText.ToString()) = "" Then 'STD
                                    sheetDeductor.Cells(11, cntcol).FillColor = System.Drawing.Color.Red
                                    ' The literal 12 is the 1-based row number of index 11,
                                    ' because cnt here is 26 and cannot be used.
                                    AddErrorInList("Deductor Detail", 12, sheetDeductor.Cells(11, cntcol).DisplayText.ToString(), "Invalid STD No.", sheetDeductor.Cells(11, cntcol).GetReferenceA1.ToString, "0")
                                End If
                            End If
                        End If
                    Case 27  'email
                        sheetDeductor.Cells(cnt, cntcol).FillColor = System.Drawing.Color.White
                        ' From 2026 a blank column C on this row defaults to "91".
                        If AccYear >= 2026 Then
                            If Trim(sheetDeductor.Cells(cnt, cntcol + 1).DisplayText.ToString.ToUpper) = "" Then
                                sheetDeductor.Cells(cnt, cntcol + 1).SetValue("91")
                            End If
                        End If
                        If AccYear > 2009 Then
                            ' Either row 27 or row 13 must hold an email address; both blank is
                            ' reported against row 27.
                            If Trim(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString()) = "" And Trim(sheetDeductor.Cells(13, cntcol).DisplayText.ToString()) = "" Then
                                sheetDeductor.Cells(cnt, cntcol).FillColor = System.Drawing.Color.Red
                                AddErrorInList("Deductor Detail", (cnt + 1), sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString(), "Invalid EMAIL", sheetDeductor.Cells(cnt, cntcol).GetReferenceA1.ToString, "0")
                            End If

                            ' Row 13 is always run through IsValidEmail in years after 2009, and
                            ' failures are reported with the literal 14, its 1-based row number.
                            If IsValidEmail(sheetDeductor.Cells(13, cntcol).DisplayText.ToString()) = False Then
                                sheetDeductor.Cells(13, cntcol).FillColor = System.Drawing.Color.Red
                                AddErrorInList("Deductor Detail", 14, sheetDeductor.Cells(13, cntcol).DisplayText.ToString(), "Invalid EMAIL", sheetDeductor.Cells(13, cntcol).GetReferenceA1.ToString, "0")
                            End If
                        End If

                    Case 29  'country
                        ' From 2026 a blank column C on this row defaults to "INDIA".
                        If AccYear >= 2026 Then
                            If Trim(sheetDeductor.Cells(cnt, cntcol + 1).DisplayText.ToString.ToUpper) = "" Then
                                sheetDeductor.Cells(cnt, cntcol + 1).SetValue("INDIA")
                            End If
                        End If
                    Case 32
                        ' The zero written for a non-positive cell is replaced at once by the
                        ' total on the next line, so the cell always ends up holding the value of
                        ' dlDeducteeTotal at the time of the call.
                        If Val(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString) <= 0 Then
                            sheetDeductor.Cells(cnt, cntcol).Value = 0
                        End If
                        sheetDeductor.Cells(cnt, cntcol).Value = Val(dlDeducteeTotal)
                    Case 33
                        If Val(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString) <= 0 Then
                            sheetDeductor.Cells(cnt, cntcol).Value = 0
                        End If
                        ' Rows 33 and 34 follow the same pattern: the cell ends up holding the
                        ' payment total or the challan total, whatever it showed before.
                        sheetDeductor.Cells(cnt, cntcol).SetValue(Val(dlTotalAmountofPayment))
                    Case 34
                        If Val(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString) <= 0 Then
                            sheetDeductor.Cells(cnt, cntcol).Value = 0
                        End If
                        sheetDeductor.Cells(cnt, cntcol).SetValue(Val(dlChallanTotal))
                    Case 35
                        If Val(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString) <= 0 Then
                            sheetDeductor.Cells(cnt, cntcol).Value = 0
                        End If
                        ' One is added to the count before Val converts it; if dlTotalNoChallan
                        ' holds 2, the cell receives 3.
                        sheetDeductor.Cells(cnt, cntcol).SetValue(Val(dlTotalNoChallan + 1))
                    Case 36
                        If Val(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString) <= 0 Then
                            sheetDeductor.Cells(cnt, cntcol).Value = 0
                        End If
                        If Val(sheetDeductor.Cells(cnt, cntcol).DisplayText.ToString) <> Val(dlTotalNoDeductee + 1) Then
                            ' Only rewritten when the cell differs from one more than
                            ' dlTotalNoDeductee, and then set to that value. With dlTotalNoDeductee
                            ' = 4, a cell showing 5 stays 5, while a cell showing 3 or 4 becomes 5.
                            sheetDeductor.Cells(cnt, cntcol).SetValue(Val(dlTotalNoDeductee + 1))
                        End If

                    ' Rows 37 to 50 have no rule, so like the unlisted rows they only get the
                    ' white fill reset at the top of the loop.
                    Case 37
                    Case 38
                    Case 39
                    Case 40
                    Case 41
                    Case 42
                    Case 43
                    Case 44
                    Case 45
                    Case 46
                    Case 47
                    Case 48
                    Case 49
                    Case 50
                    Case 51

                End Select


            Next
            ' Reached only when every row from 0 to 50 was processed without an exception.
            CreateLog("verify_Deductor Checking.. End", "Excel 26Q", "verify_Deductor")
        Catch ex As Exception
            ' Any exception stops the loop at the current row, and the remaining rows keep their
            ' previous fills and values. The message is recorded against that row's 1-based number
            ' and column-B reference, with a blank value.
            AddErrorInList("Deductor Detail", (cnt + 1), "", ex.Message, sheetDeductor.Cells(cnt, cntcol).GetReferenceA1.ToString, "0")
        End Try
    End Sub


#End Region

End Class
