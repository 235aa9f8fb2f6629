' Builds the text block of deductee lines for one challan. The loop walks DeducteeC3, and for each
' entry whose ChallanSerialNo equals ChallanNo it writes up to 47 delimited fields into DD, joins
' them into one line and appends that line to a StringBuilder. Field values depend on the entry's
' Identifier ("Add", "Modify" or "Delete") and on whether the numeric AccYear passes the 2012 and
' 2017 thresholds. The shared counter iLineCount goes up once per line and continues across calls,
' so callers must invoke this in output order. After the loop, the nil-deductee lines from
' CreateNilDeducteeDetail27Q may be added; if any step throws, a message box is shown and Nothing
' is returned.
Imports System.Text

Imports System.Web

Partial Public Class Frm_ExcelUtility
	Inherits System.Windows.Forms.Form

#Region "   PAYMENT DETAIL FUNCTION  "

    'DeducteeDetail27EQ function
    Private Function CreateDeducteeDetail27EQ_old(ByVal ChallanNo As Double, ByVal RecordNumber As Double, ByVal AccYear As String, ByVal TotalNoChallan As Double) As String
        ' Collects every finished line for this challan; each single line is built separately in
        ' datastr and then appended here.
        Dim Deducteestr As New System.Text.StringBuilder
        Dim datastr As String
        Dim i As Double = 0
        Dim r As Double
        Dim fs As Scripting.FileSystemObject
        fs = New Scripting.FileSystemObject
        Dim thisline As String
        Dim SerialNo As Integer
        ' Holds the serial written into the last line (0 if no deductee matched), which is later
        ' passed on for the nil-deductee lines.
        SerialNo = 0

        Try
            ' If DeducteeC3 is Nothing, UBound throws and control goes straight to the Catch
            ' block, which checks for Nothing for this reason.
            For i = 0 To UBound(DeducteeC3)
                If DeducteeC3(i).ChallanSerialNo = ChallanNo Then
                    datastr = ""
                    ' iLineCount is not reset here, so the first field keeps counting on from
                    ' earlier calls and identifies the failing line in the error message.
                    iLineCount = iLineCount + 1

                    DD.D1 = iLineCount
                    If iLineCount = 886 Then
                        DD.D1 = iLineCount

                    End If
                    datastr = datastr & DD.D1 & AddDelimiter()

                    DD.D2 = "DD"
                    datastr = datastr & DD.D2 & AddDelimiter()

                    DD.D3 = CountBatchNumber
                    datastr = datastr & DD.D3 & AddDelimiter()

                    ' The fourth field is the caller's RecordNumber, the same for every line this
                    ' call writes.
                    DD.D4 = RecordNumber
                    datastr = datastr & DD.D4 & AddDelimiter()

                    'DEN DKN LTA
                    If (DeducteeC3(i).ChallanSerialNo = 8 Or DeducteeC3(i).ChallanSerialNo = 9) Then
                        If DeducteeC3(i).Identifier = "Add" Then

                        End If

                    End If

                    ' New entries get their serial from getMaxDeducteeRecord for their challan;
                    ' modified and deleted entries keep their stored SerialNo.
                    If DeducteeC3(i).Identifier = "Add" Then
                        DD.D5 = getMaxDeducteeRecord(DeducteeC3(i).ChallanSerialNo)
                    Else
                        DD.D5 = DeducteeC3(i).SerialNo
                    End If
                    ' Val turns the written serial into a number, keeping the last one for the
                    ' nil-deductee call after the loop.
                    SerialNo = Val(DD.D5)

                    datastr = datastr & DD.D5 & AddDelimiter()

                    ' The action letter is U, D or A for Modify, Delete or Add; the test at the
                    ' reason-code step later relies on this value.
                    If DeducteeC3(i).Identifier = "Modify" Then
                        DD.D6 = "U"
                        datastr = datastr & DD.D6 & AddDelimiter()

                    ElseIf DeducteeC3(i).Identifier = "Delete" Then
                        DD.D6 = "D"
                        datastr = datastr & DD.D6 & AddDelimiter()


                    ElseIf DeducteeC3(i).Identifier = "Add" Then
                        DD.D6 = "A"
                        datastr = datastr & DD.D6 & AddDelimiter()
                    End If

                    DD.D7 = ""
                    datastr = datastr & DD.D7 & AddDelimiter()

                    ' Deleted entries leave the deductee code blank; the name, amounts paid, dates
                    ' and rate are blanked the same way further down.
                    If DeducteeC3(i).Identifier = "Delete" Then
                        DD.D8 = ""
                        datastr = datastr & DD.D8 & AddDelimiter()

                    Else
                        DD.D8 = DeducteeC3(i).deducteeCode
                        datastr = datastr & DD.D8 & AddDelimiter()

                    End If
                    If DeducteeC3(i).Identifier = "Add" Then
                        DD.D9 = ""
                        datastr = datastr & DD.D9 & AddDelimiter()
                    Else

                        ' For entries other than Add, the PAN is used when PANAvailableinC5
                        ' accepts it after SpaceReplace; otherwise LastPanOfEmployee is used.
                        If PANAvailableinC5(SpaceReplace(DeducteeC3(i).PermanentAccountNumber)) = True Then
                            DD.D9 = SpaceReplace(DeducteeC3(i).PermanentAccountNumber)

                        Else
                            DD.D9 = DeducteeC3(i).LastPanOfEmployee


                        End If


                        datastr = datastr & DD.D9 & AddDelimiter()

                    End If

                    If DeducteeC3(i).Identifier = "Add" Then
                        DD.D10 = SpaceReplace(DeducteeC3(i).PermanentAccountNumber)

                    Else
                        DD.D10 = SpaceReplace(DeducteeC3(i).PermanentAccountNumber)

                    End If

                    datastr = datastr & DD.D10 & AddDelimiter()

                    ' The previous PAN reference is left empty for Add and padded through AddZero
                    ' to 10 for all others.
                    If DeducteeC3(i).Identifier = "Add" Then
                        DD.D11 = ""
                    Else
                        DD.D11 = AddZero(DeducteeC3(i).LstPartyEmpPANRefNo, 10)
                    End If
                    datastr = datastr & DD.D11 & AddDelimiter()


                    ' Add and Modify take the current PanRefNo; Delete takes the previous
                    ' reference only when one exists. Any other Identifier uses PanRefNo only when
                    ' the previous reference is non-blank after Trim.
                    If DeducteeC3(i).Identifier = "Add" Or DeducteeC3(i).Identifier = "Modify" Then
                        DD.D12 = AddZero(DeducteeC3(i).PanRefNo, 10)

                    ElseIf DeducteeC3(i).Identifier = "Delete" Then
                        If Len(DeducteeC3(i).LstPartyEmpPANRefNo) > 0 Then
                            DD.D12 = AddZero(DeducteeC3(i).LstPartyEmpPANRefNo, 10)

                        Else
                            DD.D12 = ""
                        End If
                    Else
                        If Len(Trim(DeducteeC3(i).LstPartyEmpPANRefNo)) > 0 Then
                            DD.D12 = AddZero(DeducteeC3(i).PanRefNo, 10)

                        Else
                            DD.D12 = ""
                        End If

                    End If
                    datastr = datastr & DD.D12 & AddDelimiter()

                    If DeducteeC3(i).Identifier = "Delete" Then
                        DD.D13 = ""
                        datastr = datastr & DD.D13 & AddDelimiter()

                    Else
                        DD.D13 = ReplaceSplChr(DeducteeC3(i).NameOfDeductee)
                        datastr = datastr & DD.D13 & AddDelimiter()

                    End If

                    ' With digit grouping turned off and two decimals, Val("1500.5") becomes
                    ' "1500.50" with no comma. A value below one keeps its leading zero, for
                    ' example "0.50".
                    DD.D14 = FormatNumber(Val(DeducteeC3(i).TDS), 2, TriState.True, TriState.False, TriState.False)
                    datastr = datastr & DD.D14 & AddDelimiter()

                    DD.D15 = FormatNumber(Val(DeducteeC3(i).Surcharge), 2, TriState.True, TriState.False, TriState.False)
                    datastr = datastr & DD.D15 & AddDelimiter()

                    DD.D16 = FormatNumber(Val(DeducteeC3(i).EducationCess), 2, TriState.True, TriState.False, TriState.False)
                    datastr = datastr & DD.D16 & AddDelimiter()

                    DD.D17 = FormatNumber(Val(DeducteeC3(i).TotalAmountOfTaxDeducted), 2, TriState.True, TriState.False, TriState.False)
                    datastr = datastr & DD.D17 & AddDelimiter()


                    ' New entries have no earlier totals, so the last-deducted and last-deposited
                    ' fields stay empty for Add.
                    If DeducteeC3(i).Identifier = "Add" Then
                        DD.D18 = ""
                        datastr = datastr & DD.D18 & AddDelimiter()
                    Else
                        DD.D18 = FormatNumber(Val(DeducteeC3(i).LastTotalTaxDeducted), 2, TriState.True, TriState.False, TriState.False)
                        datastr = datastr & DD.D18 & AddDelimiter()
                    End If

                    If DeducteeC3(i).Identifier = "Add" Then
                        DD.D19 = FormatNumber(Val(DeducteeC3(i).TotalTaxDeposited), 2, TriState.True, TriState.False, TriState.False)
                        datastr = datastr & DD.D19 & AddDelimiter()
                    Else
                        DD.D19 = FormatNumber(DeducteeC3(i).TotalTaxDeposited, 2, TriState.True, TriState.False, TriState.False)
                        datastr = datastr & DD.D19 & AddDelimiter()
                    End If

                    If DeducteeC3(i).Identifier = "Add" Then
                        DD.D20 = ""
                        datastr = datastr & DD.D20 & AddDelimiter()
                    Else
                        DD.D20 = FormatNumber(DeducteeC3(i).LasttotalTaxDeposited, 2, TriState.True, TriState.False, TriState.False)
                        datastr = datastr & DD.D20 & AddDelimiter()
                    End If

                    If DeducteeC3(i).Identifier = "Delete" Then
                        DD.D21 = ""
                    Else
                        DD.D21 = FormatNumber(DeducteeC3(i).TotalValueofPurchases, 2, TriState.True, TriState.False, TriState.False)
                    End If
                    datastr = datastr & DD.D21 & AddDelimiter()

                    If DeducteeC3(i).Identifier = "Delete" Then
                        DD.D22 = ""
                        datastr = datastr & DD.D22 & AddDelimiter()
                    Else
                        DD.D22 = FormatNumber(DeducteeC3(i).AmountofPaymentCredit, 2, TriState.True, TriState.False, TriState.False)
                        datastr = datastr & DD.D22 & AddDelimiter()
                    End If
                    If DeducteeC3(i).Identifier = "Delete" Then
                        DD.D23 = ""
                        datastr = datastr & DD.D23 & AddDelimiter()
                    Else
                        ' CDate throws on text it cannot read as a date, which ends the whole call
                        ' through the Catch block and names this deductee.
                        DD.D23 = DateToText(CDate(DeducteeC3(i).DateOnWhichAmountPaid))
                        datastr = datastr & DD.D23 & AddDelimiter()
                    End If

                    If DeducteeC3(i).Identifier = "Delete" Then
                        DD.D24 = ""
                        datastr = datastr & DD.D24 & AddDelimiter()
                    Else
                        ' Val reads back the formatted total from the seventeenth field. "0.00"
                        ' gives 0, so the deduction date is left blank, while "1500.00" gives 1500
                        ' and the date is written. Because grouping is off, no comma stops Val
                        ' early.
                        If Val(DD.D17) > 0 Then
                            DD.D24 = DateToText(CDate(DeducteeC3(i).DateOnWhicheTaxDeducted))
                        Else
                            DD.D24 = ""
                        End If
                        datastr = datastr & DD.D24 & AddDelimiter()
                    End If

                    DD.D25 = ""
                    datastr = datastr & DD.D25 & AddDelimiter()

                    If DeducteeC3(i).Identifier = "Delete" Then
                        DD.D26 = ""
                        datastr = datastr & DD.D26 & AddDelimiter()
                    Else
                        ' The rate uses four decimals, so a rate of 10 is written as "10.0000".
                        DD.D26 = FormatNumber(DeducteeC3(i).RateAtWhichTaxDeducted, 4, TriState.True, TriState.False, TriState.False)
                        datastr = datastr & DD.D26 & AddDelimiter()
                    End If

                    DD.D27 = ""
                    datastr = datastr & DD.D27 & AddDelimiter()

                    ' CDbl throws if AccYear is not numeric. When it is, any year after 2012
                    ' blanks the cash/cheque field, and earlier years copy paidByCashCheque except
                    ' on Delete.
                    If (CDbl(AccYear) > 2012) Then
                        DD.D28 = ""
                        datastr = datastr & DD.D28 & AddDelimiter()

                    Else

                        If DeducteeC3(i).Identifier = "Delete" Then
                            DD.D28 = ""
                            datastr = datastr & DD.D28 & AddDelimiter()

                        Else
                            DD.D28 = DeducteeC3(i).paidByCashCheque
                            datastr = datastr & DD.D28 & AddDelimiter()
                        End If
                    End If


                    DD.D29 = ""
                    datastr = datastr & DD.D29 & AddDelimiter()

                    ' On Delete lines, reason codes A, B and Y are blanked regardless of letter
                    ' case, and any other code is passed through. Non-delete lines always copy the
                    ' code.
                    If DD.D6 = "D" Then

                        If UCase(DeducteeC3(i).ReasonForNonDeduction) = "A" Or UCase(DeducteeC3(i).ReasonForNonDeduction) = "B" Or UCase(DeducteeC3(i).ReasonForNonDeduction) = "Y" Then
                            DD.D30 = ""
                        Else
                            DD.D30 = DeducteeC3(i).ReasonForNonDeduction
                        End If

                    Else
                        DD.D30 = DeducteeC3(i).ReasonForNonDeduction
                    End If

                    datastr = datastr & DD.D30 & AddDelimiter()

                    'CollecteeNonResident
                    If CDbl(AccYear) >= 2017 Then

                        ' Only the three exact placeholder PAN values, compared without Trim or
                        ' case folding, fill the two non-resident fields, and only from year 2017.
                        ' Permanent_Establishment_India is written only when CollecteeNonResident
                        ' is "Y".
                        If DeducteeC3(i).PermanentAccountNumber = "PANAPPLIED" Or DeducteeC3(i).PermanentAccountNumber = "PANINVALID" Or DeducteeC3(i).PermanentAccountNumber = "PANNOTAVBL" Then

                            If Trim(DeducteeC3(i).CollecteeNonResident) = "Y" Then

                                DD.D31 = Trim(DeducteeC3(i).CollecteeNonResident)
                                DD.D32 = Trim(DeducteeC3(i).Permanent_Establishment_India)

                                datastr = datastr & DD.D31 & AddDelimiter()
                                datastr = datastr & DD.D32 & AddDelimiter()
                            Else

                                DD.D31 = Trim(DeducteeC3(i).CollecteeNonResident)
                                DD.D32 = ""
                                datastr = datastr & DD.D31 & AddDelimiter()
                                datastr = datastr & DD.D32 & AddDelimiter()
                            End If

                        Else
                            DD.D31 = ""
                            datastr = datastr & DD.D31 & AddDelimiter()

                            DD.D32 = ""
                            datastr = datastr & DD.D32 & AddDelimiter()

                        End If

                    Else
                        DD.D31 = ""
                        datastr = datastr & DD.D31 & AddDelimiter()

                        DD.D32 = ""
                        datastr = datastr & DD.D32 & AddDelimiter()
                    End If

                    'NEW USESECTION & CERTINO
                    If (CDbl(AccYear) > 2012) Then
                        If DeducteeC3(i).Identifier = "Delete" Then
                            DD.D33 = ""
                            DD.D34 = ""
                        Else
                            DD.D33 = Trim(DeducteeC3(i).section)
                            DD.D34 = DeducteeC3(i).CertificateNo
                        End If
                    Else
                        DD.D33 = ""
                        DD.D34 = ""
                    End If

                    datastr = datastr & DD.D33 & AddDelimiter()
                    datastr = datastr & DD.D34 & AddDelimiter()


                    'E1-1:Y, F24-F25:Y 
                    If Trim(sheet.Cells(r, 20).DisplayText).ToUpper = "F" Or Trim(sheet.Cells(r, 20).DisplayText).ToUpper = "G" Then
                        If Trim(sheet.Cells(r, 31).DisplayText).ToUpper = "YES" Then
                            DD.D35 = "Y"
                        Else
                            DD.D35 = "N"
                        End If
                    Else
                        DD.D35 = ""
                    End If

                    ' When column 34 reads "YES", column 35 is padded through PreAddZero to length
                    ' 5, and column 36 is parsed as a date, formatted as ddMMyyyy and stripped of
                    ' any slash, backslash or dash.
                    If Trim(sheet.Cells(r, 34).DisplayText).ToUpper = "YES" Then
                        DD.D36 = PreAddZero(Trim(sheet.Cells(r, 35).DisplayText), 5)

                        Dim datetotext As String = CDate(sheet.Cells(r, 36).DisplayText).ToString("ddMMyyyy")
                        DD.D37 = Replace(Replace(Replace(datetotext, "/", ""), "\", ""), "-", "")
                    Else
                        DD.D36 = ""
                        DD.D37 = ""
                    End If
                    DD.D38 = ""


                    datastr = datastr & DD.D35 & AddDelimiter()
                    datastr = datastr & DD.D36 & AddDelimiter()
                    datastr = datastr & DD.D37 & AddDelimiter()
                    datastr = datastr & DD.D38 & AddDelimiter()


                    ' The last nine fields are always empty but still get their delimiters, so
                    ' every line keeps the same field count.
                    DD.D39 = ""
                    DD.D40 = ""
                    DD.D41 = ""
                    DD.D42 = ""
                    DD.D43 = ""
                    DD.D44 = ""
                    DD.D45 = ""
                    DD.D46 = ""
                    DD.D47 = ""

                    datastr = datastr & DD.D39 & AddDelimiter()
                    datastr = datastr & DD.D40 & AddDelimiter()
                    datastr = datastr & DD.D41 & AddDelimiter()
                    datastr = datastr & DD.D42 & AddDelimiter()
                    datastr = datastr & DD.D43 & AddDelimiter()
                    datastr = datastr & DD.D44 & AddDelimiter()
                    datastr = datastr & DD.D45 & AddDelimiter()
                    datastr = datastr & DD.D46 & AddDelimiter()
                    ' xplaceHidetxt receives the whole line, including the final delimiter, before
                    ' the line break is added.
                    datastr = xplaceHidetxt(datastr & DD.D47 & AddDelimiter()) & Environment.NewLine
                    Deducteestr.Append(datastr)
                End If
            Next

            ' Nil-deductee lines are added only when the flag is set, the year is after 2012, and
            ' RecordNumber equals the SerialNo of the last element of ChallanC3.
            If isChallanWithNil = True And CDbl(AccYear) > 2012 And ChallanC3(UBound(ChallanC3)).SerialNo = RecordNumber Then
                ' When dlDeducteeNo is 0, dlDeducteeCount is set to 1 before the nil lines are
                ' built.
                If dlDeducteeNo = 0 Then
                    dlDeducteeCount = 1
                End If
                Deducteestr.Append(CreateNilDeducteeDetail27Q(ChallanNo, RecordNumber, AccYear, SerialNo))
            End If

            ' The function result is assigned only here, so any exception before this point leaves
            ' the return value as Nothing.
            CreateDeducteeDetail27EQ_old = Deducteestr.ToString

        Catch ex As Exception
            ' FinishWaiting is called before the modal message box, so it runs before the user
            ' sees the error.
            FinishWaiting()
            Dim errName As String = ""
            Dim errPan As String = ""
            ' After the loop finishes, i is UBound + 1, so a failure in the nil-deductee step
            ' would otherwise index past the array; this check keeps the name and PAN empty in
            ' that case.
            If DeducteeC3 IsNot Nothing AndAlso i <= UBound(DeducteeC3) Then
                errName = DeducteeC3(i).NameOfDeductee
                errPan = DeducteeC3(i).PermanentAccountNumber
            End If
            ' The message reports iLineCount, which by now has already been increased for the line
            ' that failed.
            MsgBox("Error in Collectee Details - Line No:" & iLineCount & ", Collectee name: " & errName & " , PAN No : " & errPan & "  , Error Type : " & ex.Message)
            Exit Function
        End Try

    End Function

#End Region
End Class
