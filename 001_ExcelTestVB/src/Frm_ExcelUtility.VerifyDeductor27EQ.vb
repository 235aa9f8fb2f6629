' Checks and tidies the fixed-layout "Collector Details" sheet of a 27EQ workbook in one pass over
' rows 0 to 52 of column B, plus column C on a few rows. Each cell is first reset to white, and
' then a rule picked by row index is applied. A failing cell is painted red and, in most cases,
' reported through AddErrorInList with the sheet name, the 1-based row, the shown text, a message
' and the A1 reference. Some rows are rewritten in place, and the top-down order matters because
' later rows read cells that earlier rows have already normalized. Start and end are logged
' through CreateLog.
Imports DevExpress.Spreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' AccYear is compared with whole numbers below, so rules switch on the year: before 2026 the
    ''' branch is required, from 2026 defaults are filled in, and after 2009 the contact checks run.
    ''' </summary>
    Private Sub verify_Deductor27EQ(ByVal AccYear As String)
        ' The worksheet is stored in the class field sheetDeductor rather than a local variable,
        ' so it stays set after this method returns.
        sheetDeductor = SpreadsheetControl1.Document.Worksheets("Collector Details")
        Dim TotalRows As Integer = sheetDeductor.GetDataRange.BottomRowIndex

        ' _i is the zero-based row being checked and _j is fixed at 1, which is column B. Because
        ' _i is declared outside the loop, the Catch block can still report the row that failed.
        Dim _i As Integer = 0
        Dim _j As Integer = 1

        ' Writes a start entry to the log, and a matching end entry is written only if the loop
        ' finishes without an exception.
        CreateLog("verify_Deductor Checking.. start", "Excel 27EQ", "verify_Deductor")

        Try

            ' The loop covers a fixed 53 rows whatever the sheet's data range holds. Rows with no
            ' Case, such as 8, 11, 12, 13, 25 and 37 to 51, are only reset to white here, although
            ' some of them are read or painted by other cases.
            For _i = 0 To 52
                ' Clearing the fill before the checks means a second run removes old red marks
                ' from cells that now pass.
                sheetDeductor.Cells.Item(_i, _j).FillColor = System.Drawing.Color.White
                Select Case _i
                    Case 0
                        ' The TAN in B1 is tested first. Whether or not it passes, the upper-cased
                        ' text is kept in Global_TAN and written back to the cell.
                        If IsValidTAN(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString) = False Then
                            sheetDeductor.Cells.Item(_i, _j).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Collector Details", _i + 1, sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString, "Invalid TAN.", sheetDeductor.Cells.Item(_i, _j).GetReferenceA1.ToString, "0")
                        End If
                        Global_TAN = sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString.ToUpper
                        sheetDeductor.Cells.Item(_i, _j).SetValue(Global_TAN)

                    Case 1 'Pan

                        ' A blank PAN or the word PANNOTREQD is accepted in any letter case,
                        ' because both sides are trimmed and upper-cased before the compare. Any
                        ' other text must pass IsValidPAN.
                        If UCase(Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString)) = "" Or UCase(Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString)) = "PANNOTREQD" Then
                            'No Need any Action
                        Else
                            If Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString) <> "" Then
                                If IsValidPAN(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString) = False Then
                                    sheetDeductor.Cells.Item(_i, _j).FillColor = System.Drawing.Color.Red
                                    AddErrorInList("Collector Details", _i + 1, sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString, "Invalid PAN.", sheetDeductor.Cells.Item(_i, _j).GetReferenceA1.ToString, "0")
                                End If
                            End If
                        End If
                        ' The PAN is written back trimmed and upper-cased. Row 19 later reads this
                        ' cell as RegType, so an entry of " pannotavbl " arrives there as
                        ' "PANNOTAVBL" and matches the placeholder list.
                        sheetDeductor.Cells.Item(_i, _j).SetValue(Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString).ToUpper)

                    Case 2 ' Name of deductor

                        ' The deductor name must be 1 to 75 characters after trimming. A name of
                        ' 80 characters, or one made only of spaces (length 0), is flagged.
                        If Len(Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString)) <= 0 Or Len(Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString)) > 75 Then
                            sheetDeductor.Cells.Item(_i, _j).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Collector Details", _i + 1, sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString, "Invalid Name of Deductor", sheetDeductor.Cells.Item(_i, _j).GetReferenceA1.ToString, "0")
                        End If

                    Case 3 'Branch / Devision
                        ' The branch or division is required only for years before 2026. For 2026
                        ' and later, row 3 gets the white reset and nothing more.
                        If AccYear < 2026 Then
                            If Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString) = "" Then
                                sheetDeductor.Cells.Item(_i, _j).FillColor = System.Drawing.Color.Red
                                AddErrorInList("Collector Details", _i + 1, sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString, "Invalid Branch/ Division", sheetDeductor.Cells.Item(_i, _j).GetReferenceA1.ToString, "0")
                            End If
                        End If

                    Case 4 'Flat / Door/ Block No
                        ' Flat, door or block number is both required and limited to 25 trimmed
                        ' characters. Rows 5 to 7 below share the 25-character limit but may be
                        ' left blank.
                        If Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString) = "" Or Len(Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString)) > 25 Then
                            sheetDeductor.Cells.Item(_i, _j).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Collector Details", _i + 1, sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString, "Invalid Flat / Door/ Block No.", sheetDeductor.Cells.Item(_i, _j).GetReferenceA1.ToString, "0")
                        End If

                    Case 5 'Name of Premises/ Building/ Village
                        If Len(Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString)) > 25 Then
                            sheetDeductor.Cells.Item(_i, _j).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Collector Details", _i + 1, sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString, "Invalid Name of Premises / Building", sheetDeductor.Cells.Item(_i, _j).GetReferenceA1.ToString, "0")
                        End If
                    Case 6 'Road / Street / Lane
                        If Len(Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString)) > 25 Then
                            sheetDeductor.Cells.Item(_i, _j).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Collector Details", _i + 1, sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString, "Invalid Road / Street / Lane", sheetDeductor.Cells.Item(_i, _j).GetReferenceA1.ToString, "0")
                        End If

                    Case 7
                        If Len(Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString)) > 25 Then
                            sheetDeductor.Cells.Item(_i, _j).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Collector Details", _i + 1, sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString, "Invalid Area / Locality", sheetDeductor.Cells.Item(_i, _j).GetReferenceA1.ToString, "0")
                        End If


                    ' The state is first tested for blank. Only a non-blank value is passed by row
                    ' and column to CheckStateName, which works on the cell at that position.
                    Case 9 'STATE
                        If Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString) = "" Then
                            sheetDeductor.Cells.Item(_i, _j).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Collector Details", _i + 1, sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString, "Invalid STATE", sheetDeductor.Cells.Item(_i, _j).GetReferenceA1.ToString, "0")
                        Else
                            CheckStateName(_i, _j)
                        End If

                    Case 10 'PIN
                        ' The PIN is checked only for presence here. Its format is not tested in
                        ' this method.
                        If Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString) = "" Then
                            sheetDeductor.Cells.Item(_i, _j).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Collector Details", _i + 1, sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString, "Invalid PIN", sheetDeductor.Cells.Item(_i, _j).GetReferenceA1.ToString, "0")
                        End If


                    Case 14

                        ' Row 14 must not be blank, and its error message treats it as the
                        ' change-of-address entry.
                        If Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString) = "" Then
                            sheetDeductor.Cells.Item(_i, _j).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Collector Details", _i + 1, sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString, "Invalid Change of Address of Deductor ", sheetDeductor.Cells.Item(_i, _j).GetReferenceA1.ToString, "0")
                        End If

                    Case 15 ' Status of Deductor
                        sheetDeductor.Cells.Item(_i, _j).FillColor = System.Drawing.Color.White
                        ' The status of deductor must be non-blank. The fill is reset again here
                        ' even though the loop has already whitened it.
                        If Len(Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString)) <= 0 Then
                            sheetDeductor.Cells.Item(_i, _j).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Collector Details", _i + 1, sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString, "Invalid Status of Deductor.", sheetDeductor.Cells.Item(_i, _j).GetReferenceA1.ToString, "0")
                        End If

                        ' A status of "O", in any case and with surrounding spaces, is rewritten
                        ' as "K". Row 52 reads this cell later through GetCompTypeCode, so it sees
                        ' "K" rather than the original "O".
                        If Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString.ToUpper) = "O" Then
                            sheetDeductor.Cells.Item(_i, _j).SetValue("K")
                        End If

                    Case 16 ' Name of the Person Responsible
                        sheetDeductor.Cells.Item(_i, _j).FillColor = System.Drawing.Color.White

                        If Len(Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString)) <= 0 Then
                            sheetDeductor.Cells.Item(_i, _j).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Collector Details", _i + 1, sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString, "Invalid Name of the Person Responsible for Deduction.", sheetDeductor.Cells.Item(_i, _j).GetReferenceA1.ToString, "0")
                        End If
                    Case 17 ' Designation of the Person Responsible
                        If Len(Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString)) <= 0 Then
                            sheetDeductor.Cells.Item(_i, _j).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Collector Details", _i + 1, sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString, "Invalid Designation of the Person Responsible.", sheetDeductor.Cells.Item(_i, _j).GetReferenceA1.ToString, "0")
                        End If

                        'PRD PAN
                        sheetDeductor.Cells.Item(_i, 2).FillColor = System.Drawing.Color.White
                        ' Row 17 also checks column C of the same row, the responsible person's
                        ' PAN. Unlike the deductor PAN in row 1, a blank is not exempt: it goes
                        ' straight to IsValidPAN, and the value is then written back trimmed and
                        ' upper-cased.
                        If IsValidPAN(sheetDeductor.Cells.Item(_i, 2).DisplayText.ToString) = False Then
                            sheetDeductor.Cells.Item(_i, 2).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Collector Details", _i + 1, sheetDeductor.Cells.Item(_i, 2).DisplayText.ToString, "Invalid PAN of Responsible Person.", sheetDeductor.Cells.Item(_i, 2).GetReferenceA1.ToString, "0")
                        End If
                        sheetDeductor.Cells.Item(_i, 2).SetValue(Trim(sheetDeductor.Cells.Item(_i, 2).DisplayText.ToString).ToUpper)

                    Case 18 ' Address of the Person Responsible
                        sheetDeductor.Cells.Item(_i, _j).FillColor = System.Drawing.Color.White
                        If Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString) = "" Then
                            sheetDeductor.Cells.Item(_i, _j).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Collector Details", _i + 1, sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString, "Invalid Address of Responsible Person.", sheetDeductor.Cells.Item(_i, _j).GetReferenceA1.ToString, "0")
                        End If

                    Case 19 'GSTN
                        Dim PRD_GSTN As Integer = Len(Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString))
                        ' RegType is the deductor PAN from B2 as normalized by row 1. It decides
                        ' whether the GSTN in column C of this row is allowed at all.
                        Dim RegType As String = Trim(sheetDeductor.Cells.Item(1, 1).DisplayText.ToString)

                        ' A GSTN is examined only when column C is non-blank. When the deductor
                        ' PAN is blank or one of the four PAN placeholders, the GSTN cell is
                        ' painted red here without an entry in the error list. Otherwise
                        ' Check15DigitGSTN checks it.
                        If Trim(sheetDeductor.Cells.Item(_i, 2).DisplayText.ToString) <> "" Then
                            If Trim(sheetDeductor.Cells.Item(_i, 2).DisplayText.ToString) <> "" And RegType = "" Then
                                sheetDeductor.Cells.Item(_i, 2).FillColor = System.Drawing.Color.Red
                            ElseIf Trim(sheetDeductor.Cells.Item(_i, 2).DisplayText.ToString) <> "" And (RegType = "PANNOTREQD" Or RegType = "PANNOTAVBL" Or RegType = "PANINVALID" Or RegType = "PANAPPLIED") Then
                                sheetDeductor.Cells.Item(_i, 2).FillColor = System.Drawing.Color.Red
                            ElseIf Trim(sheetDeductor.Cells.Item(_i, 2).DisplayText.ToString) <> "" And RegType <> "" Then
                                Check15DigitGSTN(_i, 2)
                            End If
                        End If

                        ' Whether or not it was checked, the GSTN is written back trimmed and
                        ' upper-cased. A blank cell therefore stays blank.
                        sheetDeductor.Cells.Item(_i, 2).SetValue(Trim(sheetDeductor.Cells.Item(_i, 2).DisplayText.ToString).ToUpper)

                    Case 20

                        If Len(Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString)) > 25 Then
                        End If

                    Case 21
                        Dim STD_NO As Integer = Len(Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString))
                        ' From 2026, a blank column C beside row 21 is filled with "91". Row 27
                        ' does the same for its own column C.
                        If AccYear >= 2026 Then
                            If Trim(sheetDeductor.Cells.Item(_i, _j + 1).DisplayText.ToString.ToUpper) = "" Then
                                sheetDeductor.Cells.Item(_i, _j + 1).SetValue("91")
                            End If
                        End If

                    Case 22
                        If Len(Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString)) > 25 Then
                        End If

                    Case 23
                        ' Row 23 repeats the state check of row 9 for a second address block. Row
                        ' 24 below repeats the PIN presence check.
                        If Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString) = "" Then
                            sheetDeductor.Cells.Item(_i, _j).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Collector Details", _i + 1, sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString, "Invalid State.", sheetDeductor.Cells.Item(_i, _j).GetReferenceA1.ToString, "0")
                        Else
                            CheckStateName(_i, _j)
                        End If


                        ' From 2026, a blank column C beside row 23 is filled with "INDIA". Row 29
                        ' applies the same default.
                        If AccYear >= 2026 Then
                            If Trim(sheetDeductor.Cells.Item(_i, _j + 1).DisplayText.ToString.ToUpper) = "" Then
                                sheetDeductor.Cells.Item(_i, _j + 1).SetValue("INDIA")
                            End If
                        End If

                    Case 24
                        If Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString) = "" Then
                            sheetDeductor.Cells.Item(_i, _j).FillColor = System.Drawing.Color.Red
                            AddErrorInList("Collector Details", _i + 1, sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString, "Invalid PIN.", sheetDeductor.Cells.Item(_i, _j).GetReferenceA1.ToString, "0")
                        End If

                    Case 26
                        sheetDeductor.Cells.Item(_i, _j).FillColor = System.Drawing.Color.White
                        ' B12 is cleared here before it may be painted red again, because its
                        ' check depends on row 26 and B13 and not on the pass over row 11.
                        sheetDeductor.Cells.Item(11, _j).FillColor = System.Drawing.Color.White
                        If AccYear > 2009 Then
                            ' For years after 2009, row 26 is flagged only when both it and B13
                            ' are blank, so either one is enough. Any non-blank B13 then requires
                            ' B12. That error is reported as sheet row 12, the 1-based form of
                            ' index 11.
                            If Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString) = "" And Trim(sheetDeductor.Cells.Item(12, _j).DisplayText.ToString) = "" Then
                                sheetDeductor.Cells.Item(_i, _j).FillColor = System.Drawing.Color.Red
                                AddErrorInList("Collector Details", _i + 1, sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString, "Invalid Telephone No.", sheetDeductor.Cells.Item(_i, _j).GetReferenceA1.ToString, "0")
                            End If
                            If Trim(sheetDeductor.Cells.Item(12, _j).DisplayText.ToString) <> "" Then
                                If Trim(sheetDeductor.Cells.Item(11, _j).DisplayText.ToString) = "" Then
                                    sheetDeductor.Cells.Item(11, _j).FillColor = System.Drawing.Color.Red
                                    AddErrorInList("Collector Details", 12, sheetDeductor.Cells.Item(11, _j).DisplayText.ToString, "Invalid STD No.", sheetDeductor.Cells.Item(11, _j).GetReferenceA1.ToString, "0")
                                End If
                            End If
                        End If


                    Case 27
                        sheetDeductor.Cells.Item(_i, _j).FillColor = System.Drawing.Color.White
                        If AccYear > 2009 Then
                            ' Row 27 is flagged only when both it and B14 are blank. B14 is then
                            ' passed to IsValidEmail whatever row 27 holds, and any failure is
                            ' reported as sheet row 14.
                            If Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString) = "" And Trim(sheetDeductor.Cells.Item(13, _j).DisplayText.ToString) = "" Then
                                sheetDeductor.Cells.Item(_i, _j).FillColor = System.Drawing.Color.Red
                                AddErrorInList("Collector Details", _i + 1, sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString, "Invalid EMAIL", sheetDeductor.Cells.Item(_i, _j).GetReferenceA1.ToString, "0")
                            End If
                            If IsValidEmail(sheetDeductor.Cells.Item(13, _j).DisplayText.ToString) = False Then
                                sheetDeductor.Cells.Item(13, _j).FillColor = System.Drawing.Color.Red
                                AddErrorInList("Collector Details", 14, sheetDeductor.Cells.Item(13, _j).DisplayText.ToString, "Invalid EMAIL", sheetDeductor.Cells.Item(13, _j).GetReferenceA1.ToString, "0")
                            End If
                        End If
                        If AccYear >= 2026 Then
                            If Trim(sheetDeductor.Cells.Item(_i, _j + 1).DisplayText.ToString.ToUpper) = "" Then
                                sheetDeductor.Cells.Item(_i, _j + 1).SetValue("91")
                            End If
                        End If

                    Case 29
                        If AccYear >= 2026 Then
                            If Trim(sheetDeductor.Cells.Item(_i, _j + 1).DisplayText.ToString.ToUpper) = "" Then
                                sheetDeductor.Cells.Item(_i, _j + 1).SetValue("INDIA")
                            End If
                        End If

                    Case 32
                        ' Rows 32 to 36 end up holding form-level totals: whatever
                        ' dlDeducteeTotal, dlTotalAmountofPayment, dlChallanTotal,
                        ' dlTotalNoChallan and dlTotalNoDeductee hold when this runs. Val turns
                        ' non-numeric text into 0, and the zero written first is replaced by the
                        ' next assignment.
                        If Val(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString) <= 0 Then
                            sheetDeductor.Cells.Item(_i, _j).Value = 0
                        End If
                        sheetDeductor.Cells.Item(_i, _j).Value = Val(dlDeducteeTotal)

                    Case 33
                        If Val(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString) <= 0 Then
                            sheetDeductor.Cells.Item(_i, _j).Value = 0
                        End If
                        sheetDeductor.Cells.Item(_i, _j).Value = Val(dlTotalAmountofPayment)

                    Case 34
                        If Val(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString) <= 0 Then
                            sheetDeductor.Cells.Item(_i, _j).Value = 0
                        End If
                        sheetDeductor.Cells.Item(_i, _j).Value = Val(dlChallanTotal)

                    Case 35
                        If Val(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString) <= 0 Then
                            sheetDeductor.Cells.Item(_i, _j).Value = 0
                        End If
                        ' The challan count is stored one higher than the counter. If
                        ' dlTotalNoChallan holds 4, B36 becomes 5, and row 36 does the same with
                        ' the deductee counter.
                        sheetDeductor.Cells.Item(_i, _j).Value = Val(dlTotalNoChallan) + 1

                    Case 36
                        If Val(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString) <= 0 Then
                            sheetDeductor.Cells.Item(_i, _j).Value = 0
                        End If
                        sheetDeductor.Cells.Item(_i, _j).Value = Val(dlTotalNoDeductee) + 1

                    Case 52 'AIN
                        ' An AIN is required only when the status in B16, after any "O" to "K"
                        ' rewrite, maps to type code "A" or "S" and CheckBookEntryForAIN(13)
                        ' returns True.
                        If GetCompTypeCode(Trim(sheetDeductor.Cells.Item(15, _j).DisplayText.ToString)) = "A" Or GetCompTypeCode(Trim(sheetDeductor.Cells.Item(15, _j).DisplayText.ToString)) = "S" Then
                            If CheckBookEntryForAIN(13) Then
                                If Trim(sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString) = "" Then
                                    sheetDeductor.Cells.Item(_i, _j).FillColor = System.Drawing.Color.Red
                                    AddErrorInList("Collector Details", _i + 1, sheetDeductor.Cells.Item(_i, _j).DisplayText.ToString, "Invalid AIN Number.", sheetDeductor.Cells.Item(_i, _j).GetReferenceA1.ToString, "0")
                                End If
                            End If
                        End If
                End Select
            Next
            ' Reached only when no exception stopped the loop. The text passed as the second
            ' argument differs from the one used in the start entry.
            CreateLog("verify_Deductor Checking.. End", "Excel 26Q", "verify_Deductor")
        Catch ex As Exception
            ' Any exception ends the whole pass. Only one error entry is added, tied to the row
            ' being checked at that moment, and rows after it are neither reset nor validated.
            AddErrorInList("Collector Details", _i + 1, "", ex.Message, sheetDeductor.Cells.Item(_i, _j).GetReferenceA1.ToString, "0")
        End Try
    End Sub

End Class
