' Builds the deductee-detail ("DD") records of a 26Q text return for one challan and streams them
' to the shared writer sw_txt. It first scans the whole DT_DeducteeDetails table for added or
' modified rows with zero TDS and no challan, and finds the highest ChallanSerialNo among changed
' rows. Then it walks this challan's rows in Identifier/SerialNo order and builds one delimited
' line per row, using one field layout for AccYear 2026 onward and another for earlier years.
' Lines collect in a StringBuilder that is written to sw_txt in blocks. After the last changed
' challan, nil-deductee lines are added. The shared counters iLineCount, dlDeducteeCount and the
' flag isChallanWithNil are updated along the way.
Imports System.Text
Partial Public Class Frm_ExcelUtility
    Inherits Form

    Private Function CreateDeducteeDetail26Q(ChallanNo As Double, RecordNumber As Double, AccYear As String, TotalNoChallan As Double) As String
        Dim sbDeductee As New StringBuilder, str As String = Nothing
        Dim fso As New Scripting.FileSystemObject
        sheet = workbook.Worksheets("Deductee Details") : sheet.GetDataRange()
        ' Reset on every call so that only the scan below decides whether nil-deductee lines are
        ' written for this challan.
        isChallanWithNil = False
        Dim DeducteeCounter As Integer = 0
        ' Rows appended since the last write to sw_txt. It stays between 0 and 50000 because it is
        ' reset before it is incremented past that.
        Dim cnt As Double
        DeducteeCounter = 0
        ' Declared outside the Try so the Catch block can name the deductee that was being
        ' processed; the For Each below reuses this variable.
        Dim row As DataRow = Nothing
        'Write Deductee Details according to each challan quarter wise
        Try
            ' The query is deferred, so it runs only when the loop below enumerates it. Field(Of
            ' Integer) cannot read a null Identifier or SerialNo, and a null there ends up in the
            ' Catch block.
            Dim xRow As IEnumerable(Of DataRow) = From P In DT_DeducteeDetails
                                                  Where P.Item("ChallanSerialNo") = ChallanNo
                                                  Order By P.Field(Of Integer)("Identifier"), P.Field(Of Integer)("SerialNo")
                                                  Select P
            ' Scans every challan, not just this one. The filter keeps ADD or MODIFY rows with
            ' zero TDS, and the test inside also requires ChallanSerialNo 0, so the flag is set
            ' only when some changed row has no tax and no challan.
            For Each XD As DataRow In (From D In DT_DeducteeDetails Where (D.Field(Of String)("TypeofChange") = "MODIFY" Or D.Field(Of String)("TypeofChange") = "ADD") And D.Field(Of Decimal)("TDS") = 0 Select D)
                If XD("TDS") = 0 And XD("ChallanSerialNo") = 0 Then
                    isChallanWithNil = True : Exit For
                End If
            Next

            ' Highest challan serial among rows with any TypeofChange. Val turns the text into a
            ' number, and the comparison further down uses it to attach nil-deductee lines only
            ' while the last such challan is being processed.
            Dim MaxDeducteeRecord As Double = Val(NullCheckString(DT_DeducteeDetails.Compute("MAX(ChallanSerialNo)", "TypeofChange <> ''")))
            For Each row In xRow
                If row.Item("ChallanSerialNo") = ChallanNo Then

                    ' iLineCount is shared and never reset here, so D1 continues the numbering
                    ' from its value before the call. Each record adds one.
                    str = "" : iLineCount += 1
                    DD.D1 = iLineCount : str = str & DD.D1 & AddDelimiter()
                    DD.D2 = "DD" : str = str & DD.D2 & AddDelimiter()
                    DD.D3 = CountBatchNumber : str = str & DD.D3 & AddDelimiter()
                    ' AccYear is a String, so VB converts it to a number for this test; a
                    ' non-numeric year raises a conversion error that lands in the Catch block.
                    ' From 2026 the record has 45 fields (D1–D45), while earlier years use 53.
                    If AccYear >= 2026 Then
                        ' ADD rows take their serial from getMaxDeducteeRecord for the challan
                        ' instead of their own SerialNo. In this layout the deductee serial (D4)
                        ' comes before the challan record number (D5), the reverse of the older
                        ' layout.
                        If row.Item("TypeofChange") = "ADD" Then
                            DD.D4 = getMaxDeducteeRecord(row.Item("ChallanSerialNo"))
                        Else
                            DD.D4 = row.Item("SerialNo")
                        End If
                        str = str & DD.D4 & AddDelimiter()
                        DD.D5 = (RecordNumber) : str = str & DD.D5 & AddDelimiter()
                        ' MODIFY, Delete and ADD get U, D and A; any other type (e.g. PANMODIFY) gets an
                        ' empty code.
                        If row.Item("TypeofChange") = "MODIFY" Then
                            DD.D6 = "U" : str = str & DD.D6 & AddDelimiter()
                        ElseIf row.Item("TypeofChange") = "Delete" Then
                            DD.D6 = "D" : str = str & DD.D6 & AddDelimiter()
                        ElseIf row.Item("TypeofChange") = "ADD" Then
                            DD.D6 = "A" : str = str & DD.D6 & AddDelimiter()
                        Else
                            DD.D6 = "" : str = str & DD.D6 & AddDelimiter()
                        End If

                        ' An added row has no earlier PAN, so D7 is blank. For other rows
                        ' PANAvailableinC5 decides between the current PAN, which has its spaces
                        ' removed, and LastPanOfEmployee, which is only trimmed and keeps any
                        ' inner spaces.
                        If row.Item("TypeofChange") = "ADD" Then
                            DD.D7 = "" : str = str & DD.D7 & AddDelimiter()
                        Else
                            If PANAvailableinC5(row.Item("PermanentAccountNumber")) Then
                                DD.D7 = ReplaceSplChr(row.Item("PermanentAccountNumber")).Replace(" ", "").Trim.ToUpper
                            Else
                                DD.D7 = ReplaceSplChr(row.Item("LastPanOfEmployee")).Trim.ToUpper
                            End If

                            str = str & DD.D7 & AddDelimiter()
                        End If
                        ' D8 always carries the current PAN, deletions included.
                        DD.D8 = ReplaceSplChr(row.Item("PermanentAccountNumber")).Replace(" ", "").Trim.ToUpper : str = str & DD.D8 & AddDelimiter()
                        DD.D9 = ReplaceSplChr("" & row.Item("NameOfDeductee")) : str = str & DD.D9 & AddDelimiter()
                        DD.D10 = "" : str = str & DD.D10 & AddDelimiter()
                        DD.D11 = "" : str = str & DD.D11 & AddDelimiter()
                        DD.D12 = "" : str = str & DD.D12 & AddDelimiter()
                        DD.D13 = "" : str = str & DD.D13 & AddDelimiter()
                        DD.D14 = "" : str = str & DD.D14 & AddDelimiter()
                        ' For section 194C the code depends on the fourth PAN character. For
                        ' example, a PAN whose fourth letter is "P" or "H" gives 1023, and any
                        ' other letter, or a PAN shorter than four characters, gives 1024. Every
                        ' other section copies CodeNewITAct.
                        If row.Item("section").ToString.Trim = "194C" Then
                            If UCase$(Trim$(Mid$(row.Item("PermanentAccountNumber"), 4, 1))) = "P" Or UCase$(Trim$(Mid$(row.Item("PermanentAccountNumber"), 4, 1))) = "H" Then
                                DD.D15 = "1023"
                            Else
                                DD.D15 = "1024"
                            End If
                        Else
                            DD.D15 = ReplaceSplChr(Trim(row.Item("CodeNewITAct")))
                        End If
                        str = str & DD.D15 & AddDelimiter()
                        DD.D16 = "" : str = str & DD.D16 & AddDelimiter()
                        DD.D17 = "" : str = str & DD.D17 & AddDelimiter()
                        DD.D18 = "" & row.Item("WhetherTotalTaxDeposited") : str = str & DD.D18 & AddDelimiter()
                        If row.Item("TypeofChange") = "Delete" Then
                            DD.D19 = "" : str = str & DD.D19 & AddDelimiter()
                        Else
                            ' Deleted rows leave the payment date, amount and the cash-withdrawal
                            ' fields blank.
                            DD.D19 = DateToText("" & row.Item("DateOnWhichAmountPaid")) : str = str & DD.D19 & AddDelimiter()
                        End If
                        If row.Item("TypeofChange") = "Delete" Then
                            DD.D20 = "" : str = str & DD.D20 & AddDelimiter()
                        Else
                            ' Prefixing "" turns a null cell into empty text, which Val reads as
                            ' 0. Val stops at the first character it does not recognise, so
                            ' "1,234.50" reads as 1. FormatNumber then gives two decimals, a
                            ' leading zero, a minus sign rather than parentheses, and no group
                            ' separator; for example, 1234.5 becomes "1234.50".
                            DD.D20 = FormatNumber(Val("" & row.Item("AmountofPaymentCredit")), 2, TriState.True, TriState.False, TriState.False) : str = str & DD.D20 & AddDelimiter()
                        End If
                        DD.D21 = "" : str = str & DD.D21 & AddDelimiter()
                        ' D22 and D23 already hold their own delimiter, so the lines after them
                        ' append no extra one.
                        If row.Item("TypeofChange") = "Delete" Then
                            DD.D22 = "" & AddDelimiter()
                        Else
                            ' D22 matches the section text "194-N" with a hyphen, while D23 below
                            ' matches "194N" without one, so a row can fill at most one of the
                            ' two.
                            If row.Item("section").Trim = "194-N" Then
                                If Val(row.Item("AmountCash_Withdrawal")) > 0 Then
                                    If Val(row.Item("AmountCash_Withdrawal")) > 0 Then
                                        DD.D22 = FormatNumber(Val(row.Item("AmountCash_Withdrawal")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                                    Else
                                        DD.D22 = "" & AddDelimiter()
                                    End If
                                Else
                                    DD.D22 = "" & AddDelimiter()
                                End If
                            Else
                                DD.D22 = "" & AddDelimiter()
                            End If
                        End If
                        str = str & DD.D22
                        If row.Item("TypeofChange") = "Delete" Then
                            DD.D23 = "" & AddDelimiter()
                        Else
                            ' For 194N the 20-lakh withdrawal column is used when positive;
                            ' otherwise the code falls back to AmountCash_Withdrawal. Both blank
                            ' or zero leave D23 empty.
                            If row.Item("section").Trim = "194N" Then
                                If Val(row.Item("AmountCash_Withdrawal_20Lac")) > 0 Then
                                    If Val(row.Item("AmountCash_Withdrawal_20Lac")) > 0 Then
                                        DD.D23 = FormatNumber(Val(row.Item("AmountCash_Withdrawal_20Lac")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                                    Else
                                        DD.D23 = "" & AddDelimiter()
                                    End If
                                Else
                                    If Val(row.Item("AmountCash_Withdrawal")) > 0 Then
                                        DD.D23 = FormatNumber(Val(row.Item("AmountCash_Withdrawal")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                                    Else
                                        DD.D23 = "" & AddDelimiter()
                                    End If
                                End If
                            Else
                                DD.D23 = "" & AddDelimiter()
                            End If
                        End If
                        str = str & DD.D23
                        DD.D24 = FormatNumber(Val("" & row.Item("TotalAmountOfTaxDeducted")), 2, TriState.True, TriState.False, TriState.False) : str = str & DD.D24 & AddDelimiter()
                        DD.D25 = FormatNumber(Val("" & row.Item("TotalTaxDeposited")), 2, TriState.True, TriState.False, TriState.False) : str = str & DD.D25 & AddDelimiter()
                        ' The "Last..." figures come from the previously filed values, so added
                        ' rows leave them blank.
                        If row.Item("TypeofChange") = "ADD" Then
                            DD.D26 = ""
                            str = str & DD.D26 & AddDelimiter()
                        Else
                            DD.D26 = FormatNumber(Val("" & row.Item("LastTotalTaxDeducted")), 2, TriState.True, TriState.False, TriState.False)
                            str = str & DD.D26 & AddDelimiter()
                        End If
                        If row.Item("TypeofChange") = "Delete" Then
                            DD.D27 = "" : str = str & DD.D27 & AddDelimiter()
                        Else
                            ' Val reads back the text formatted just above; because FormatNumber
                            ' adds no group separator, "0.00" reads as 0. A zero deduction
                            ' therefore leaves the deduction date blank.
                            If Val(DD.D24) > 0 Then
                                DD.D27 = DateToText("" & row.Item("DateOnWhicheTaxDeducted"))
                            Else
                                DD.D27 = ""
                            End If
                            str = str & DD.D27 & AddDelimiter()
                        End If
                        If row.Item("TypeofChange") = "Delete" Then
                            DD.D28 = "" : str = str & DD.D28 & AddDelimiter()
                        Else
                            ' Unlike the amounts, the rate does not go through Val. An empty or
                            ' non-numeric RateAtWhichTaxDeducted therefore fails to convert and
                            ' ends in the Catch block. Four decimals are written, so 10 becomes
                            ' "10.0000".
                            DD.D28 = FormatNumber("" & row.Item("RateAtWhichTaxDeducted"), 4, TriState.True, TriState.False, TriState.False) : str = str & DD.D28 & AddDelimiter()
                        End If
                        DD.D29 = "" : str = str & DD.D29 & AddDelimiter()

                        DD.D30 = "" : str = str & DD.D30 & AddDelimiter()

                        If row.Item("Form121").trim <> "" Then
                            DD.D31 = "" & row.Item("Form121").trim
                        Else
                            DD.D31 = ""
                        End If
                        str = str & DD.D31 & AddDelimiter()
                        ' On deletions, a non-deduction reason of A, B or Y (in any case) is
                        ' blanked and other reasons pass through. For example, a Delete row with
                        ' reason "b" writes an empty field, while every non-delete row writes its
                        ' reason unchanged.
                        If DD.D6 = "D" Then
                            If UCase("" & row.Item("ReasonForNonDeduction")) = "A" Or UCase("" & row.Item("ReasonForNonDeduction")) = "B" Or UCase("" & row.Item("ReasonForNonDeduction")) = "Y" Then
                                DD.D32 = ""
                            Else
                                DD.D32 = "" & row.Item("ReasonForNonDeduction")
                            End If
                        Else
                            DD.D32 = "" & row.Item("ReasonForNonDeduction")
                        End If
                        str = str & DD.D32 & AddDelimiter()
                        If row.Item("TypeofChange") = "Delete" Then
                            DD.D33 = ""
                        Else
                            DD.D33 = row.Item("CertificateNo")
                        End If
                        str = str & DD.D33 & AddDelimiter()
                        DD.D34 = "" : str = str & DD.D34 & AddDelimiter()
                        DD.D35 = "" : str = str & DD.D35 & AddDelimiter()
                        DD.D36 = "" : str = str & DD.D36 & AddDelimiter()
                        DD.D37 = "" : str = str & DD.D37 & AddDelimiter()
                        DD.D38 = "" : str = str & DD.D38 & AddDelimiter()
                        DD.D39 = "" : str = str & DD.D39 & AddDelimiter()
                        DD.D40 = "" : str = str & DD.D40 & AddDelimiter()
                        DD.D41 = "" : str = str & DD.D41 & AddDelimiter()
                        If row.Item("TypeofChange") = "ADD" Then
                            DD.D42 = "" : str = str & DD.D42 & AddDelimiter()
                        Else
                            DD.D42 = FormatNumber(Val("" & row.Item("LasttotalTaxDeposited")), 2, TriState.True, TriState.False, TriState.False) : str = str & DD.D42 & AddDelimiter()
                        End If
                        DD.D43 = "" : str = str & DD.D43 & AddDelimiter()
                        DD.D44 = "" : str = str & DD.D44 & AddDelimiter()
                        ' The whole line goes through xplaceHidetxt before the newline is added.
                        ' The last field here has no trailing delimiter, unlike the older layout,
                        ' which ends with one.
                        DD.D45 = "" : str = xplaceHidetxt(str & DD.D45) & Environment.NewLine
                    Else
                        ' Older layout: the challan record number comes first, then the deductee
                        ' serial.
                        DD.D4 = (RecordNumber) : str = str & DD.D4 & AddDelimiter()
                        If row.Item("TypeofChange") = "ADD" Then
                            DD.D5 = getMaxDeducteeRecord(row.Item("ChallanSerialNo"))
                        Else
                            DD.D5 = row.Item("SerialNo")
                        End If
                        ' Keeps the serial of the last row written, which is later passed to
                        ' CreateNilDeducteeDetail26Q. Only this layout sets it, so under the 2026
                        ' layout it stays 0.
                        DeducteeCounter = Val(DD.D5)
                        str = str & DD.D5 & AddDelimiter()

                        If row.Item("TypeofChange") = "MODIFY" Then
                            DD.D6 = "U" : str = str & DD.D6 & AddDelimiter()
                        ElseIf row.Item("TypeofChange") = "Delete" Then
                            DD.D6 = "D" : str = str & DD.D6 & AddDelimiter()
                        ElseIf row.Item("TypeofChange") = "ADD" Then
                            DD.D6 = "A" : str = str & DD.D6 & AddDelimiter()
                        Else
                            DD.D6 = "" : str = str & DD.D6 & AddDelimiter()
                        End If

                        DD.D7 = "" : str = str & DD.D7 & AddDelimiter()


                        If row.Item("TypeofChange") = "Delete" Then
                            DD.D8 = "" : str = str & DD.D8 & AddDelimiter()
                        Else
                            DD.D8 = Trim("" & row.Item("DeducteeCode")) : str = str & DD.D8 & AddDelimiter()
                        End If
                        If row.Item("TypeofChange") = "ADD" Then
                            DD.D9 = "" : str = str & DD.D9 & AddDelimiter()
                        Else
                            If PANAvailableinC5(row.Item("PermanentAccountNumber")) Then
                                DD.D9 = ReplaceSplChr(row.Item("PermanentAccountNumber")).Replace(" ", "").Trim.ToUpper
                            Else
                                DD.D9 = ReplaceSplChr(row.Item("LastPanOfEmployee")).Trim.ToUpper
                            End If

                            str = str & DD.D9 & AddDelimiter()
                        End If

                        If row.Item("TypeofChange") = "ADD" Then
                            DD.D10 = ReplaceSplChr(row.Item("PermanentAccountNumber")).Replace(" ", "").Trim.ToUpper
                        Else
                            DD.D10 = ReplaceSplChr(row.Item("PermanentAccountNumber")).Replace(" ", "").Trim.ToUpper
                        End If
                        str = str & DD.D10 & AddDelimiter()


                        If row.Item("TypeofChange") = "ADD" Then
                            DD.D11 = ""
                        Else
                            DD.D11 = AddZero(row.Item("LstPartyEmpPANRefNo"), 10)
                        End If
                        str = str & DD.D11 & AddDelimiter()

                        ' ADD and MODIFY always write PanRefNo. Delete writes the last reference
                        ' only if it is non-empty, and that test does not trim, so a value of
                        ' spaces counts as present. Any other change type writes PanRefNo only
                        ' when the trimmed last reference is non-empty.
                        If row.Item("TypeofChange") = "ADD" Or row.Item("TypeofChange") = "MODIFY" Then
                            DD.D12 = AddZero(row.Item("PanRefNo"), 10)
                        ElseIf row.Item("TypeofChange") = "Delete" Then
                            If Len("" & row.Item("LstPartyEmpPANRefNo")) > 0 Then
                                DD.D12 = AddZero(row.Item("LstPartyEmpPANRefNo"), 10)
                            Else
                                DD.D12 = ""
                            End If
                        Else
                            If Len(Trim("" & row.Item("LstPartyEmpPANRefNo"))) > 0 Then
                                DD.D12 = AddZero(row.Item("PanRefNo"), 10)
                            Else
                                DD.D12 = ""
                            End If
                        End If
                        str = str & DD.D12 & AddDelimiter()

                        If row.Item("TypeofChange") = "Delete" Then
                            DD.D13 = "" : str = str & DD.D13 & AddDelimiter()
                        Else
                            DD.D13 = ReplaceSplChr("" & row.Item("NameOfDeductee")) : str = str & DD.D13 & AddDelimiter()
                        End If

                        DD.D14 = FormatNumber(Val("" & row.Item("TDS")), 2, TriState.True, TriState.False, TriState.False) : str = str & DD.D14 & AddDelimiter()
                        DD.D15 = FormatNumber(Val("" & row.Item("Surcharge")), 2, TriState.True, TriState.False, TriState.False) : str = str & DD.D15 & AddDelimiter()
                        DD.D16 = FormatNumber(Val("" & row.Item("EducationCess")), 2, TriState.True, TriState.False, TriState.False) : str = str & DD.D16 & AddDelimiter()
                        DD.D17 = FormatNumber(Val("" & row.Item("TotalAmountOfTaxDeducted")), 2, TriState.True, TriState.False, TriState.False) : str = str & DD.D17 & AddDelimiter()

                        If row.Item("TypeofChange") = "ADD" Then
                            DD.D18 = "" : str = str & DD.D18 & AddDelimiter()
                        Else
                            DD.D18 = FormatNumber(Val("" & row.Item("LastTotalTaxDeducted")), 2, TriState.True, TriState.False, TriState.False) : str = str & DD.D18 & AddDelimiter()
                        End If

                        If row.Item("TypeofChange") = "ADD" Then
                            DD.D19 = FormatNumber(Val("" & row.Item("TotalTaxDeposited")), 2, TriState.True, TriState.False, TriState.False) : str = str & DD.D19 & AddDelimiter()
                        Else
                            DD.D19 = FormatNumber(Val("" & row.Item("TotalTaxDeposited")), 2, TriState.True, TriState.False, TriState.False) : str = str & DD.D19 & AddDelimiter()
                        End If

                        If row.Item("TypeofChange") = "ADD" Then
                            DD.D20 = "" : str = str & DD.D20 & AddDelimiter()
                        Else
                            DD.D20 = FormatNumber(Val("" & row.Item("LasttotalTaxDeposited")), 2, TriState.True, TriState.False, TriState.False) : str = str & DD.D20 & AddDelimiter()
                        End If


                        DD.D21 = "" : str = str & DD.D21 & AddDelimiter()

                        If row.Item("TypeofChange") = "Delete" Then
                            DD.D22 = "" : str = str & DD.D22 & AddDelimiter()
                        Else
                            DD.D22 = FormatNumber(Val("" & row.Item("AmountofPaymentCredit")), 2, TriState.True, TriState.False, TriState.False) : str = str & DD.D22 & AddDelimiter()
                        End If

                        If row.Item("TypeofChange") = "Delete" Then
                            DD.D23 = "" : str = str & DD.D23 & AddDelimiter()
                        Else
                            DD.D23 = DateToText("" & row.Item("DateOnWhichAmountPaid")) : str = str & DD.D23 & AddDelimiter()
                        End If
                        If row.Item("TypeofChange") = "Delete" Then
                            DD.D24 = "" : str = str & DD.D24 & AddDelimiter()
                        Else
                            ' Same zero-deduction rule as the 2026 layout, here tested against the
                            ' total in D17.
                            If Val(DD.D17) > 0 Then
                                DD.D24 = DateToText("" & row.Item("DateOnWhicheTaxDeducted"))
                            Else
                                DD.D24 = ""
                            End If

                            str = str & DD.D24 & AddDelimiter()
                        End If

                        DD.D25 = "" : str = str & DD.D25 & AddDelimiter()

                        If row.Item("TypeofChange") = "Delete" Then
                            DD.D26 = "" : str = str & DD.D26 & AddDelimiter()
                        Else
                            DD.D26 = FormatNumber("" & row.Item("RateAtWhichTaxDeducted"), 4, TriState.True, TriState.False, TriState.False) : str = str & DD.D26 & AddDelimiter()
                        End If

                        DD.D27 = "" : str = str & DD.D27 & AddDelimiter()

                        ' Years after 2012 leave the cash/cheque field blank; earlier years copy
                        ' paidByCashCheque unless the row is a deletion.
                        If AccYear > 2012 Then ' ADDED FOR NEW FORMAT
                            DD.D28 = "" : str = str & DD.D28 & AddDelimiter()
                        Else
                            If row.Item("TypeofChange") = "Delete" Then
                                DD.D28 = "" : str = str & DD.D28 & AddDelimiter()
                            Else
                                DD.D28 = "" & row.Item("paidByCashCheque") : str = str & DD.D28 & AddDelimiter()
                            End If
                        End If

                        DD.D29 = "" : str = str & DD.D29 & AddDelimiter()

                        If DD.D6 = "D" Then
                            If UCase("" & row.Item("ReasonForNonDeduction")) = "A" Or UCase("" & row.Item("ReasonForNonDeduction")) = "B" Or UCase("" & row.Item("ReasonForNonDeduction")) = "Y" Then
                                DD.D30 = ""
                            Else
                                DD.D30 = "" & row.Item("ReasonForNonDeduction")
                            End If
                        Else
                            DD.D30 = "" & row.Item("ReasonForNonDeduction")
                        End If
                        str = str & DD.D30 & AddDelimiter()

                        DD.D31 = "" : str = str & DD.D31 & AddDelimiter()

                        DD.D32 = "" : str = str & DD.D32 & AddDelimiter()

                        ' Only years after 2012 fill the section code (through getSection) and the
                        ' certificate number, and deletions blank both.
                        If AccYear > 2012 Then ' ADDED FOR NEW FORMAT
                            If row.Item("TypeofChange") = "Delete" Then
                                DD.D33 = "" : DD.D34 = ""
                            Else
                                DD.D33 = getSection(Trim(row.Item("section"))) : DD.D34 = row.Item("CertificateNo")
                            End If
                        Else
                            DD.D33 = "" : DD.D34 = ""
                        End If
                        str = str & DD.D33 & AddDelimiter()
                        str = str & DD.D34 & AddDelimiter()

                        ' D38 is cleared here but written only at the start of the next block, so
                        ' the fields still come out in numeric order.
                        DD.D35 = "" : DD.D36 = "" : DD.D37 = "" : DD.D38 = "" : str = str & DD.D35 & AddDelimiter() : str = str & DD.D36 & AddDelimiter() : str = str & DD.D37 & AddDelimiter()

                        DD.D39 = "" : DD.D40 = "" : DD.D41 = "" : DD.D42 = ""


                        ' Unlike the 2026 layout, the section is compared here without Trim, so a
                        ' padded " 194N " does not match. A 194N row with no positive withdrawal
                        ' writes "0.00" rather than blank.
                        If row.Item("section") = "194N" Then
                            If Val(row.Item("AmountCash_Withdrawal")) > 0 Then
                                DD.D43 = FormatNumber(Val("" & row.Item("AmountCash_Withdrawal")), 2, TriState.True, TriState.False, TriState.False)
                            Else
                                DD.D43 = "0.00"
                            End If
                        Else
                            DD.D43 = ""
                        End If

                        DD.D44 = "" : DD.D45 = "" : DD.D46 = "" : DD.D47 = "" : DD.D48 = ""
                        DD.D49 = "" : DD.D50 = "" : DD.D51 = "" : DD.D52 = "" : DD.D53 = ""

                        str = str & DD.D38 & AddDelimiter() : str = str & DD.D39 & AddDelimiter() : str = str & DD.D40 & AddDelimiter() : str = str & DD.D41 & AddDelimiter()
                        str = str & DD.D42 & AddDelimiter() : str = str & DD.D43 & AddDelimiter() : str = str & DD.D44 & AddDelimiter() : str = str & DD.D45 & AddDelimiter()
                        str = str & DD.D46 & AddDelimiter() : str = str & DD.D47 & AddDelimiter() : str = str & DD.D48 & AddDelimiter() : str = str & DD.D49 & AddDelimiter()
                        str = str & DD.D50 & AddDelimiter() : str = str & DD.D51 & AddDelimiter() : str = str & DD.D52 & AddDelimiter()
                        str = xplaceHidetxt(str & DD.D53 & AddDelimiter()) & Environment.NewLine
                    End If
                    sbDeductee.Append(str)




                    ' The test comes before the increment, so the first write happens when row
                    ' 50,001 is appended and carries 50,001 rows. Each later write carries 50,000.
                    If cnt = 50000 Then
                        cnt = 0
                        sw_txt.Write(sbDeductee)
                        sbDeductee.Clear()
                    End If
                    cnt = cnt + 1

                End If
            Next
            ' Nil-deductee lines are added only once per run: when a nil row was found, the year
            ' is after 2012, and this challan's RecordNumber equals the highest serial found
            ' earlier. For example, with changed rows on challans 1–3, only the call for record 3
            ' adds them.
            If isChallanWithNil = True And AccYear > 2012 And MaxDeducteeRecord = (RecordNumber) Then
                ' dlDeducteeCount is shared state; it is set to 1 only when dlDeducteeNo is still
                ' 0.
                If dlDeducteeNo = 0 Then
                    dlDeducteeCount = 1
                End If
                ' cnt never exceeds 50000, so this always writes the pending rows first; the
                ' nil-deductee lines then follow this challan's rows in the file.
                If cnt <= 50000 Then
                    cnt = 0
                    sw_txt.Write(sbDeductee)
                    sbDeductee.Clear()
                End If
                ' The nil lines are only appended to the buffer here; the final block below writes
                ' them.
                sbDeductee.Append(CreateNilDeducteeDetail26Q(ChallanNo, RecordNumber, AccYear, DeducteeCounter))
            End If

            ' This condition is always true, so any remaining buffered rows are written out before
            ' returning.
            If cnt <= 50000 Then
                cnt = 0
                If sbDeductee.Length > 0 Then
                    sw_txt.Write(sbDeductee)
                    sbDeductee.Clear()
                End If
            End If


            ' By this point the buffer has gone to sw_txt, so the result is empty.
            CreateDeducteeDetail26Q = sbDeductee.ToString
        Catch ex As Exception
            ' Rows already written to sw_txt stay in the file, and the unwritten buffer is lost.
            ' The function then returns Nothing, because its result is never assigned on this
            ' path.
            FinishWaiting()
            ' The line count and deductee shown are those of the record being built when the error
            ' occurred.
            MsgBox("Error in Deductee Details - Line No:" & iLineCount & ", Deductee name: " & row.Item("NameOfDeductee") & " , PAN No : " & row.Item("PermanentAccountNumber") & "  , Error Type : " & ex.Message, MsgBoxStyle.OkOnly)
            CreateLog(ex.Message.ToString, "Excel " & FormName, "CreateDeducteeDetail26Q")
        End Try
    End Function

End Class
