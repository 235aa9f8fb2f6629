' Builds one delimited "DD" text line for each deductee row in DT_DeducteeDetails that is marked
' ADD or MODIFY, has ChallanSerialNo 0 and carries no positive TDS, and streams the lines to
' sw_txt. Each field is first stored in the shared DD structure and then appended to the line in
' order D1 to D53, each followed by AddDelimiter. Some fields depend on AccYear, with thresholds
' above 2009 and above 2012. The method also advances the shared iLineCount counter, and reads
' CountBatchNumber and the caller's RecordNumber and DepositDate.
Imports ExcelTestVB.mdlData
Imports System.Text


Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Numbering starts after DeducteeSRNo, so with DeducteeSRNo = 5 the rows get 6, 7 and so on.
    ''' The running serial is kept only in a local variable, so the caller does not get the last
    ''' number back. AccYear is a String but is compared with numbers below, so VB converts it, and
    ''' a non-numeric year raises InvalidCastException.
    ''' </summary>
    Private Function CreateNilDeducteeDetail_24Q(ByVal ChallanNo As Double, ByVal RecordNumber As Double, ByVal DepositDate As String, ByVal AccYear As String, ByVal DeducteeSRNo As Double) As String
        Dim strRecord As String
        Dim DeducteeDetailString As New StringBuilder
        ' Counts rows in the current StringBuilder chunk and controls when the chunk is flushed to
        ' sw_txt.
        Dim ia1 As Double
        Dim FSO As New Scripting.FileSystemObject
        Dim DeducteeSerialNumber As Double = DeducteeSRNo

        ' The query compares TypeofChange case-sensitively, so only the exact uppercase values
        ' "MODIFY" and "ADD" are selected.
        For Each DRow As DataRow In (From P In DT_DeducteeDetails
                                     Where (P.Field(Of String)("TypeofChange") = "MODIFY" Or P.Field(Of String)("TypeofChange") = "ADD") And
                                     P.Field(Of Decimal)("ChallanSerialNo") = 0
                                     Select P)

            ' Val reads an empty or non-numeric TDS as 0, so those rows are kept and only rows
            ' with a positive TDS are skipped.
            If Val("" & DRow("TDS")) > 0 Then Continue For

            strRecord = ""
            ' iLineCount is not local and keeps growing across calls, so D1 continues the line
            ' numbering of whatever was written earlier.
            iLineCount = iLineCount + 1
            DD.D1 = CStr(iLineCount)
            strRecord = strRecord & DD.D1 & AddDelimiter()

            DD.D2 = "DD"
            strRecord = strRecord & DD.D2 & AddDelimiter()

            DD.D3 = CStr(CountBatchNumber)
            strRecord = strRecord & DD.D3 & AddDelimiter()

            DD.D4 = CStr(RecordNumber)
            strRecord = strRecord & DD.D4 & AddDelimiter()

            ' The serial is incremented before use, so every record gets a distinct number above
            ' DeducteeSRNo.
            DeducteeSerialNumber = DeducteeSerialNumber + 1
            DD.D5 = CStr(DeducteeSerialNumber)
            strRecord = strRecord & DD.D5 & AddDelimiter()

            If DRow("TypeofChange").ToString.ToUpper = "MODIFY" Then
                DD.D6 = "U"
                strRecord = strRecord & DD.D6 & AddDelimiter()
            ElseIf DRow("TypeofChange").ToString.ToUpper = "DELETE" Then
                DD.D6 = "D"
                strRecord = strRecord & DD.D6 & AddDelimiter()
            ElseIf DRow("TypeofChange").ToString.ToUpper = "ADD" Then
                DD.D6 = "A"
                strRecord = strRecord & DD.D6 & AddDelimiter()
            End If

            ' For years after 2009, D7 is filled whenever the PAN holds one of the three
            ' placeholder texts or a PanRefNo exists. Both branches pass PanRefNo through AddZero
            ' with length 9, so the result is the same either way.
            If AccYear > 2009 Then
                If Trim(UCase("" & DRow("PermanentAccountNumber"))) = "PANNOTAVBL" Or Trim(UCase("" & DRow("PermanentAccountNumber"))) = "PANINVALID" Or Trim(UCase("" & DRow("PermanentAccountNumber"))) = "PANAPPLIED" Then
                    DD.D7 = AddZero("" & DRow("PanRefNo"), 9)
                ElseIf Len(Trim("" & DRow("PanRefNo"))) > 0 Then
                    DD.D7 = AddZero("" & DRow("PanRefNo"), 9)
                Else
                    DD.D7 = ""
                End If
            Else
                ' For 2009 and earlier, D7 is assigned only for ADD and MODIFY rows. For any other
                ' row the value left in DD.D7 by the previous record would be reused.
                If DRow("TypeofChange").ToString.ToUpper = "ADD" Or DRow("TypeofChange").ToString.ToUpper = "MODIFY" Then

                    If Trim(UCase("" & DRow("PermanentAccountNumber"))) = "PANNOTAVBL" Or Trim(UCase("" & DRow("PermanentAccountNumber"))) = "PANINVALID" Or Trim(UCase("" & DRow("PermanentAccountNumber"))) = "PANAPPLIED" Then

                        DD.D7 = AddZero("" & DRow("PanRefNo"), 9)
                    ElseIf Len(Trim("" & DRow("PanRefNo"))) > 0 Then

                        DD.D7 = AddZero("" & DRow("PanRefNo"), 9)
                    Else
                        DD.D7 = ""
                    End If
                End If
            End If

            strRecord = strRecord & DD.D7 & AddDelimiter()
            'you can find the chunk of code from if to else if for finding the PAN field


            If DRow("TypeofChange").ToString.ToUpper = "DELETE" Then
                DD.D8 = ""
                strRecord = strRecord & DD.D8 & AddDelimiter()
            Else
                DD.D8 = "" & DRow("DeducteeCode")
                strRecord = strRecord & DD.D8 & AddDelimiter()
            End If

            If DRow("TypeofChange").ToString.ToUpper = "ADD" Then
                DD.D9 = ""
                strRecord = strRecord & DD.D9 & AddDelimiter()
            Else
                ' For non-ADD rows, D9 holds the PAN from the row when PANAvailableinC5 returns
                ' True for it. Otherwise it falls back to LastPanOfEmployee.
                Dim flg_IsPANAvailableinC5 As Boolean = False
                flg_IsPANAvailableinC5 = PANAvailableinC5("" & DRow("PermanentAccountNumber"))
                If flg_IsPANAvailableinC5 = True Then
                    DD.D9 = "" & DRow("PermanentAccountNumber")
                Else
                    DD.D9 = "" & DRow("LastPanOfEmployee")
                End If
                strRecord = strRecord & DD.D9 & AddDelimiter()
            End If

            If DRow("TypeofChange").ToString.ToUpper = "ADD" Then
                DD.D10 = "" & DRow("PermanentAccountNumber")
            Else
                DD.D10 = "" & DRow("PermanentAccountNumber")
            End If
            strRecord = strRecord & DD.D10 & AddDelimiter()



            If DRow("TypeofChange").ToString.ToUpper = "ADD" Then
                DD.D11 = ""
            Else
                DD.D11 = ""
            End If
            strRecord = strRecord & DD.D11 & AddDelimiter()

            ' After 2009, ADD and MODIFY rows use PanRefNo and DELETE rows use
            ' LstPartyEmpPANRefNo, each passed through AddZero with length 10. Before that, only
            ' DELETE rows fill D12.
            If AccYear > 2009 Then
                If DRow("TypeofChange").ToString.ToUpper = "ADD" Or DRow("TypeofChange").ToString.ToUpper = "MODIFY" Then
                    DD.D12 = AddZero("" & DRow("PanRefNo"), 10)
                ElseIf DRow("TypeofChange").ToString.ToUpper = "DELETE" Then
                    If Len("" & DRow("LstPartyEmpPANRefNo")) > 0 Then
                        DD.D12 = AddZero("" & DRow("LstPartyEmpPANRefNo"), 10)
                    Else
                        DD.D12 = ""
                    End If
                ElseIf Len(Trim("" & DRow("LstPartyEmpPANRefNo"))) > 0 Then
                    DD.D12 = AddZero("" & DRow("PanRefNo"), 10)
                Else
                    DD.D12 = ""
                End If
            Else
                If DRow("TypeofChange").ToString.ToUpper = "DELETE" Then
                    If Len("" & DRow("LstPartyEmpPANRefNo")) > 0 Then
                        DD.D12 = AddZero("" & DRow("LstPartyEmpPANRefNo"), 10)
                    Else
                        DD.D12 = ""
                    End If
                Else
                    DD.D12 = ""
                End If
            End If
            strRecord = strRecord & DD.D12 & AddDelimiter()

            If DRow("TypeofChange").ToString.ToUpper = "DELETE" Then
                DD.D13 = ""
                strRecord = strRecord & DD.D13 & AddDelimiter()
            Else

                DD.D13 = ReplaceSplChr("" & DRow("NameOfDeductee"))
                strRecord = strRecord & DD.D13 & AddDelimiter()
            End If

            ' FormatNumber uses 2 decimals, a leading zero, no parentheses and no grouping, so
            ' 1234.5 becomes "1234.50" and 0.5 becomes "0.50". Without grouping there are no
            ' commas, which lets Val(DD.D17) below read the whole amount.
            DD.D14 = FormatNumber(Val("" & DRow("TDS")), 2, TriState.True, TriState.False, TriState.False)
            strRecord = strRecord & DD.D14 & AddDelimiter()

            DD.D15 = FormatNumber(Val("" & DRow("Surcharge")), 2, TriState.True, TriState.False, TriState.False)
            strRecord = strRecord & DD.D15 & AddDelimiter()

            DD.D16 = FormatNumber(Val("" & DRow("EducationCess")), 2, TriState.True, TriState.False, TriState.False)
            strRecord = strRecord & DD.D16 & AddDelimiter()

            DD.D17 = FormatNumber(Val("" & DRow("TotalAmountOfTaxDeducted")), 2, TriState.True, TriState.False, TriState.False)
            strRecord = strRecord & DD.D17 & AddDelimiter()


            If DRow("TypeofChange").ToString.ToUpper = "ADD" Then
                DD.D18 = ""
                strRecord = strRecord & DD.D18 & AddDelimiter()
            Else
                DD.D18 = FormatNumber(Val("" & DRow("LastTotalTaxDeducted")), 2, TriState.True, TriState.False, TriState.False)
                strRecord = strRecord & DD.D18 & AddDelimiter()
            End If


            ' ADD rows go through Val, so an empty amount gives "0.00". MODIFY rows pass the raw
            ' text to FormatNumber, so their TotalTaxDeposited must convert to a number or the
            ' call raises an exception.
            If DRow("TypeofChange").ToString.ToUpper = "ADD" Then
                DD.D19 = FormatNumber(Val("" & DRow("TotalTaxDeposited")), 2, TriState.True, TriState.False, TriState.False)
                strRecord = strRecord & DD.D19 & AddDelimiter()
            Else
                DD.D19 = FormatNumber("" & DRow("TotalTaxDeposited"), 2, TriState.True, TriState.False, TriState.False)
                strRecord = strRecord & DD.D19 & AddDelimiter()
            End If


            If DRow("TypeofChange").ToString.ToUpper = "ADD" Then
                DD.D20 = ""
                strRecord = strRecord & DD.D20 & AddDelimiter()
            Else
                ' The raw text is converted directly, so LasttotalTaxDeposited must hold a number
                ' for non-ADD rows.
                DD.D20 = FormatNumber("" & DRow("LasttotalTaxDeposited"), 2, TriState.True, TriState.False, TriState.False)
                strRecord = strRecord & DD.D20 & AddDelimiter()
            End If

            DD.D21 = ""
            strRecord = strRecord & DD.D21 & AddDelimiter()

            If DRow("TypeofChange").ToString.ToUpper = "DELETE" Then
                DD.D22 = ""
                strRecord = strRecord & DD.D22 & AddDelimiter()
            Else
                DD.D22 = FormatNumber("" & DRow("AmountofPaymentCredit"), 2, TriState.True, TriState.False, TriState.False)
                strRecord = strRecord & DD.D22 & AddDelimiter()
            End If


            If DRow("TypeofChange").ToString.ToUpper = "DELETE" Then
                DD.D23 = ""
                strRecord = strRecord & DD.D23 & AddDelimiter()
            Else
                ' CDate raises an exception if DateOnWhichAmountPaid is empty or not a date, and
                ' that stops the whole export.
                DD.D23 = DateToText(CDate("" & DRow("DateOnWhichAmountPaid")))
                strRecord = strRecord & DD.D23 & AddDelimiter()
            End If


            If DRow("TypeofChange").ToString.ToUpper = "DELETE" Then
                DD.D24 = ""
                strRecord = strRecord & DD.D24 & AddDelimiter()
            Else
                ' The deduction date is written only when the formatted total is positive. For
                ' example, "0.00" gives Val 0 and leaves D24 empty, while "150.00" writes the
                ' date.
                If Val(DD.D17) > 0 Then
                    DD.D24 = DateToText(CDate("" & DRow("DateOnWhicheTaxDeducted")))
                Else
                    DD.D24 = ""
                End If
                strRecord = strRecord & DD.D24 & AddDelimiter()
            End If

            If DRow("TypeofChange").ToString.ToUpper = "DELETE" Then
                DD.D25 = ""
                strRecord = strRecord & DD.D25 & AddDelimiter()
            Else

                ' DepositDate comes from the caller and is shared by every row in this call. An
                ' empty string leaves D25 blank instead of failing in CDate.
                If Len(DepositDate) > 0 Then
                    DD.D25 = DateToText(CDate(DepositDate))
                Else
                    DD.D25 = ""
                End If
                strRecord = strRecord & DD.D25 & AddDelimiter()
            End If

            If DRow("TypeofChange").ToString.ToUpper = "DELETE" Then
                DD.D26 = ""
                strRecord = strRecord & DD.D26 & AddDelimiter()
            Else

                DD.D26 = ""
                strRecord = strRecord & DD.D26 & AddDelimiter()
            End If

            DD.D27 = ""
            strRecord = strRecord & DD.D27 & AddDelimiter()

            If DRow("TypeofChange").ToString.ToUpper = "DELETE" Then
                DD.D28 = ""
                strRecord = strRecord & DD.D28 & AddDelimiter()
            Else
                ' From 2013 onwards the cash/cheque flag no longer goes into D28 and is used to
                ' choose D33 instead.
                If AccYear > 2012 Then
                    DD.D28 = ""
                Else
                    DD.D28 = "" & DRow("paidByCashCheque")
                End If
                strRecord = strRecord & DD.D28 & AddDelimiter()
            End If




            DD.D29 = ""
            strRecord = strRecord & DD.D29 & AddDelimiter()

            ' For 2009 and earlier, a reason of "C" (after trimming, in any case) is written as
            ' blank. Later years copy the reason unchanged.
            If AccYear > 2009 Then
                DD.D30 = "" & DRow("ReasonForNonDeduction")
            Else
                If UCase(Trim("" & DRow("ReasonForNonDeduction"))) = "C" Then
                    DD.D30 = ""
                Else
                    DD.D30 = "" & DRow("ReasonForNonDeduction")
                End If
            End If

            strRecord = strRecord & DD.D30 & AddDelimiter()

            DD.D31 = ""
            strRecord = strRecord & DD.D31 & AddDelimiter()

            DD.D32 = ""
            strRecord = strRecord & DD.D32 & AddDelimiter()

            If AccYear > 2012 Then
                If DRow("TypeofChange").ToString.ToUpper = "DELETE" Then
                    DD.D33 = ""
                    DD.D34 = ""
                Else
                    ' Only an exact "Y" after trimming selects "92A". Any other value, including
                    ' an empty one, gives "92B".
                    If Trim("" & DRow("paidByCashCheque")) = "Y" Then
                        DD.D33 = Trim("92A")
                    Else
                        DD.D33 = Trim("92B")

                    End If

                    DD.D34 = "" & DRow("CertificateNo")
                End If
            Else
                DD.D33 = ""
                DD.D34 = ""
            End If

            strRecord = strRecord & DD.D33 & AddDelimiter()
            strRecord = strRecord & DD.D34 & AddDelimiter()

            ' D35 to D53 are always blank, but each is still appended with its delimiter so the
            ' line keeps its full column count.
            DD.D35 = ""
            DD.D36 = ""
            DD.D37 = ""
            DD.D38 = ""

            strRecord = strRecord & DD.D35 & AddDelimiter()
            strRecord = strRecord & DD.D36 & AddDelimiter()
            strRecord = strRecord & DD.D37 & AddDelimiter()

            DD.D39 = ""
            DD.D40 = ""
            DD.D41 = ""
            DD.D42 = ""
            DD.D43 = ""
            DD.D44 = ""
            DD.D45 = ""
            DD.D46 = ""
            DD.D47 = ""
            DD.D48 = ""
            DD.D49 = ""
            DD.D50 = ""
            DD.D51 = ""
            DD.D52 = ""
            DD.D53 = ""

            strRecord = strRecord & DD.D38 & AddDelimiter()
            strRecord = strRecord & DD.D39 & AddDelimiter()
            strRecord = strRecord & DD.D40 & AddDelimiter()

            strRecord = strRecord & DD.D41 & AddDelimiter()
            strRecord = strRecord & DD.D42 & AddDelimiter()
            strRecord = strRecord & DD.D43 & AddDelimiter()

            strRecord = strRecord & DD.D44 & AddDelimiter()
            strRecord = strRecord & DD.D45 & AddDelimiter()
            strRecord = strRecord & DD.D46 & AddDelimiter()

            strRecord = strRecord & DD.D47 & AddDelimiter()
            strRecord = strRecord & DD.D48 & AddDelimiter()
            strRecord = strRecord & DD.D49 & AddDelimiter()

            strRecord = strRecord & DD.D50 & AddDelimiter()
            strRecord = strRecord & DD.D51 & AddDelimiter()
            strRecord = strRecord & DD.D52 & AddDelimiter()
            ' xplaceHidetxt is applied to the whole assembled line, including its last delimiter,
            ' before the newline is added.
            strRecord = xplaceHidetxt(strRecord & DD.D53 & AddDelimiter()) & Environment.NewLine 'end line

            DeducteeDetailString.Append(strRecord)
            ' The first flush happens when the 10001st record is appended, because the counter is
            ' checked before it is incremented. After that, each flush carries 10000 records.
            If ia1 = 10000 Then
                ia1 = 0
                sw_txt.Write(DeducteeDetailString)
                DeducteeDetailString.Clear()
            End If
            ' After a flush the counter restarts at 1, so its value after the loop always stays
            ' between 0 and 10000.
            ia1 = ia1 + 1

        Next

        ' After the loop the counter is 0 only when no rows matched. Otherwise a count of at most
        ' 10000 writes the remaining buffer and clears it.
        If ia1 <= 10000 Then
            ia1 = 0
            sw_txt.Write(DeducteeDetailString)
            DeducteeDetailString.Clear()
        End If


        ' The buffer has just been written and cleared, so the returned string is empty and the
        ' records reach the caller only through sw_txt.
        Return DeducteeDetailString.ToString
    End Function

End Class
