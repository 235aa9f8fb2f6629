' Builds one delimited "DD" text line for each deductee row of DT_DeducteeDetails that has zero
' TDS and no challan serial number, and writes those lines to sw_txt in blocks through a
' StringBuilder. CreateNilDeducteeDetail26Q selects the rows with LINQ queries and sets the form
' flag isChallanWithNil. It then fills the form's DD record field by field, joining the fields
' with AddDelimiter. AccYear picks one of two record layouts: 45 fields for 2026 or later, 53
' fields for earlier years. Line numbers come from the form counter iLineCount and continue from
' its value at entry, and every line carries CountBatchNumber and the RecordNumber argument.
Imports System.Text

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' RecordNumber is written into every line, in field 5 of the newer layout and field 4 of the
    ''' older one. DeducteeSRNo seeds the per-line serial that only the older layout writes. The
    ''' function's text ends up in sw_txt, not in the return value (see the end).
    ''' </summary>
    Private Function CreateNilDeducteeDetail26Q(ChallanNo As Double, RecordNumber As Double, AccYear As String, DeducteeSRNo As Double) As String
        Dim s As New StringBuilder
        ' Counts lines appended to s since the last write to sw_txt. It is a Double but only ever
        ' holds whole numbers from 0 to 10000.
        Dim I As Double
        Dim FSO As New Scripting.FileSystemObject

        ' The function name doubles as the per-line buffer. It is reset at the start of each row,
        ' so after the loop it holds only the last line built, and the final Return does not use
        ' it.
        CreateNilDeducteeDetail26Q = ""
        Dim lDeducteeSRNo As Double
        ' Only the older layout raises this copy, and it lowers it again for skipped rows. The
        ' first serial written is the value at entry plus one: DeducteeSRNo 4 gives 5.
        lDeducteeSRNo = DeducteeSRNo

        ' Only ADD or MODIFY rows with challan serial zero and TDS zero reach the main loop. A
        ' null TypeofChange comes back from Field(Of String) as Nothing, which matches neither
        ' value. The query is deferred and runs against the table when the main For Each starts.
        Dim Values = From P In DT_DeducteeDetails Where (P.Field(Of String)("TypeofChange") = "MODIFY" Or P.Field(Of String)("TypeofChange") = "ADD") And P.Field(Of Decimal)("ChallanSerialNo") = 0 And P.Field(Of Decimal)("TDS") = 0
        Dim DR1 = From P In Values Select P

        ' A separate selection from DR1: every row with zero TDS whose change type is anything but
        ' MODIFY (ADD, Delete or any other value), whatever its challan serial.
        Dim DR3 = From D In DT_DeducteeDetails Where D.Field(Of String)("TypeofChange") <> "MODIFY" And D.Field(Of Decimal)("TDS") = 0
        Dim DR4 = From D In DR3 Select D

        ' Each DR4 row already has TDS zero, so the flag turns True as soon as DR4 holds any row,
        ' and the loop stops at the first one. This method never sets the flag back to False.
        For Each DRow As DataRow In DR4
            If DRow.Item("TDS") = 0 Then

                isChallanWithNil = True

                Exit For
            End If
        Next

        ' Each selected row produces exactly one line, except in the older layout, where a row
        ' with neither PAN nor name is skipped.
        For Each DR As DataRow In DR1

            '------------------------

            '---  Added on 8 Jan
            If DR("TDS") = 0 And Val("" & DR("ChallanSerialNo")) = 0 Then
                ' Clearing the buffer per row keeps each line independent. Without it, the
                ' previous row's fields would be repeated at the start of the next line.
                CreateNilDeducteeDetail26Q = ""

                ' The form-wide line counter is raised before the layout branch. A row skipped in
                ' the older layout must therefore lower it again. Example: counter 7 on entry
                ' gives this line the number 8.
                iLineCount = iLineCount + 1
                DD.D1 = iLineCount

                CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D1 & AddDelimiter()

                'Sequence Record Identifier
                DD.D2 = "DD"
                CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D2 & AddDelimiter()

                ' Field 3 carries the same batch number on every line this method produces.
                DD.D3 = CountBatchNumber
                CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D3 & AddDelimiter()

                ' AccYear is a String compared with a number, so Visual Basic converts it to a
                ' number first. "2026" and later take the 45-field layout, and "2025" and earlier
                ' take the 53-field one. Text that isn't numeric fails the conversion with an
                ' InvalidCastException.
                If AccYear >= 2026 Then

                    '5) Deductee Record Number
                    If DR("TypeofChange") = "ADD" Then
                        ' For ADD rows, field 4 comes from getMaxDeducteeRecord for the row's
                        ' challan serial, which the row filter fixes at zero. Changed rows keep
                        ' their stored SerialNo.
                        DD.D4 = getMaxDeducteeRecord(DR("ChallanSerialNo"))
                    Else
                        DD.D4 = DR("SerialNo")

                    End If
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D4 & AddDelimiter()

                    ' RecordNumber sits in field 5 here. The older layout puts it in field 4 and a
                    ' running serial in field 5.
                    DD.D5 = RecordNumber
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D5 & AddDelimiter()

                    ' MODIFY maps to U, Delete to D and ADD to A. The code stored in D6 is read
                    ' again further down to decide whether the non-deduction reason is blanked.
                    If DR("TypeofChange") = "MODIFY" Then
                        DD.D6 = "U"
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D6 & AddDelimiter()
                    ElseIf DR("TypeofChange") = "Delete" Then
                        DD.D6 = "D"
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D6 & AddDelimiter()
                    ElseIf DR("TypeofChange") = "ADD" Then
                        DD.D6 = "A"
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D6 & AddDelimiter()
                    End If

                    ''code Given by employer
                    If DR("TypeofChange") = "ADD" Then
                        ' ADD rows leave field 7, the earlier PAN, empty.
                        DD.D7 = ""
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D7 & AddDelimiter()
                    Else
                        ' For changed rows, field 7 holds the current PAN when PANAvailableinC5
                        ' accepts it, and LastPanOfEmployee otherwise. Both go through
                        ' ReplaceSplChr, Trim and ToUpper. Only the current PAN also has its inner
                        ' spaces removed.
                        If PANAvailableinC5(DR("PermanentAccountNumber")) = True Then
                            DD.D7 = ReplaceSplChr(DR("PermanentAccountNumber")).Replace(" ", "").Trim.ToUpper
                        Else
                            DD.D7 = (ReplaceSplChr(DR("LastPanOfEmployee"))).Trim.ToUpper
                        End If
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D7 & AddDelimiter()
                    End If

                    'Permanent Account Number
                    DD.D8 = ReplaceSplChr(DR("PermanentAccountNumber")).Replace(" ", "").Trim.ToUpper
                    ' Field 8 always carries the current PAN cleaned the same way, ADD rows
                    ' included.
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D8 & AddDelimiter()

                    'Name of Deductee

                    DD.D9 = ReplaceSplChr("" & DR("NameOfDeductee"))

                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D9 & AddDelimiter()

                    'Flat No.
                    DD.D10 = ""
                    ' Fields 10 through 14 are written empty for every line in this layout.
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D10 & AddDelimiter()

                    '11) Premises Name / Builing / Village
                    DD.D11 = ""
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D11 & AddDelimiter()

                    '12) Road / Street / Postoffice
                    DD.D12 = ""
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D12 & AddDelimiter()

                    '13) Area / Location
                    DD.D13 = ""
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D13 & AddDelimiter()

                    '14) Town / City / District
                    DD.D14 = ""
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D14 & AddDelimiter()

                    'Section Code
                    If DR("section").ToString.Trim = "194C" Then
                        ' Section 194C (after Trim) takes its code from the PAN's fourth
                        ' character. "P" or "H", tested after Trim and UCase, gives 1023; anything
                        ' else gives 1024. That includes a PAN shorter than four characters, for
                        ' which Mid returns "". Every other section takes CodeNewITAct through
                        ' ReplaceSplChr.
                        If UCase(Trim(Mid(DR("PermanentAccountNumber"), 4, 1))) = "P" Or UCase(Trim(Mid(DR("PermanentAccountNumber"), 4, 1))) = "H" Then
                            DD.D15 = "1023"
                        Else
                            DD.D15 = "1024"
                        End If
                    Else
                        DD.D15 = ReplaceSplChr(Trim(DR("CodeNewITAct")))
                    End If
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D15 & AddDelimiter()

                    ''16) Soucheque Number
                    DD.D16 = ""
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D16 & AddDelimiter()

                    '17) Soucheque Date
                    DD.D17 = ""
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D17 & AddDelimiter()

                    '18) Transfer voucher
                    DD.D18 = "Y"
                    ' Field 18 is fixed at "Y" for every line in this layout.
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D18 & AddDelimiter()

                    '19) Date of deposit
                    If DR("TypeofChange") = "Delete" Then
                        DD.D19 = ""
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D19 & AddDelimiter()

                    Else
                        ' Deletions leave the payment date empty. Otherwise the column is turned
                        ' into a String with the "" & prefix and passed to DateToText.
                        DD.D19 = DateToText("" & DR("DateOnWhichAmountPaid"))
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D19 & AddDelimiter()
                    End If

                    '20) Amount paid credited
                    If DR("TypeofChange") = "Delete" Then
                        DD.D20 = ""
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D20 & AddDelimiter()

                    Else
                        ' FormatNumber is asked for two decimals, a leading zero, no parentheses
                        ' and no digit grouping. So 1234.5 gives "1234.50" and 0.5 gives "0.50".
                        ' Val turns empty or non-numeric text into 0, which prints as "0.00".
                        DD.D20 = FormatNumber(Val("" & DR("AmountofPaymentCredit")), 2, TriState.True, TriState.False, TriState.False)
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D20 & AddDelimiter()
                    End If

                    '21) Rate of TD
                    DD.D21 = ""
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D21 & AddDelimiter()

                    ''Added On 10 Jan
                    '22) aggregate amount
                    If DR("TypeofChange") = "Delete" Then
                        ' Fields 22 and 23 carry their delimiter inside the value, so the appends
                        ' that follow add none of their own. A delimiter before an empty value or
                        ' after a number gives the same single separator.
                        DD.D22 = AddDelimiter() & ""
                    ElseIf DR("section").Trim = "194-N" Then
                        ' Field 22 is filled only when the trimmed section equals "194-N" and
                        ' AmountCash_Withdrawal is positive: 250000 gives "250000.00". The inner
                        ' test repeats the outer one, so both Else branches give the same empty
                        ' field.
                        If Val(DR("AmountCash_Withdrawal")) > 0 Then
                            If Val(DR("AmountCash_Withdrawal")) > 0 Then
                                DD.D22 = FormatNumber(Val(DR("AmountCash_Withdrawal")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                            Else
                                DD.D22 = AddDelimiter() & ""
                            End If

                        Else
                            DD.D22 = AddDelimiter() & ""
                        End If

                    Else
                        DD.D22 = AddDelimiter() & ""
                    End If
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D22

                    '23) aggregate amount for increased slab in case of Section 194N
                    If DR("TypeofChange") = "Delete" Then
                        DD.D23 = AddDelimiter() & ""

                    ElseIf DR("section").Trim = "194N" Then
                        ' For section "194N" (trimmed), the 20Lac amount is used when positive.
                        ' Otherwise AmountCash_Withdrawal is used if positive, and the field is
                        ' empty if neither is. Example: 20Lac 0 and withdrawal 3000000 give
                        ' "3000000.00".
                        If Val(DR("AmountCash_Withdrawal_20Lac")) > 0 Then
                            If Val(DR("AmountCash_Withdrawal_20Lac")) > 0 Then
                                DD.D23 = FormatNumber(Val(DR("AmountCash_Withdrawal_20Lac")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                            Else
                                DD.D23 = AddDelimiter() & ""
                            End If
                        Else
                            If Val(DR("AmountCash_Withdrawal")) > 0 Then
                                DD.D23 = FormatNumber(Val(DR("AmountCash_Withdrawal")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                            Else
                                DD.D23 = AddDelimiter() & ""
                            End If
                        End If
                    Else
                        DD.D23 = AddDelimiter() & ""
                    End If
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D23

                    '24) Amount of Tax deducted
                    DD.D24 = FormatNumber(Val("" & DR("TotalAmountOfTaxDeducted")), 2, TriState.True, TriState.False, TriState.False)
                    ' Fields 24 and 25 are formatted like field 20 but are written for every
                    ' change type, deletions included.
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D24 & AddDelimiter()


                    '25) Amount of tax deposited
                    DD.D25 = FormatNumber(Val("" & DR("TotalTaxDeposited")), 2, TriState.True, TriState.False, TriState.False)
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D25 & AddDelimiter()

                    'Duplicate Previous entry
                    '26) ***of tax deducted,
                    If DR("TypeofChange") = "ADD" Then
                        ' ADD rows leave the previously deducted amount empty. Other rows carry
                        ' LastTotalTaxDeducted to two decimals.
                        DD.D26 = ""
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D26 & AddDelimiter()
                    Else
                        DD.D26 = FormatNumber(Val("" & DR("LastTotalTaxDeducted")), 2, TriState.True, TriState.False, TriState.False)
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D26 & AddDelimiter()
                    End If
                    '27) ***deposited 
                    If DR("TypeofChange") = "Delete" Then
                        DD.D27 = ""
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D27 & AddDelimiter()
                    Else
                        ' The deduction date is written only when field 24 reads back above zero.
                        ' Because grouping was turned off, Val reads "15000.00" as 15000 instead
                        ' of stopping at a comma. A zero amount ("0.00") leaves the field empty.
                        If Val(DD.D24) > 0.0 Then
                            DD.D27 = DateToText("" & DR("DateOnWhicheTaxDeducted"))
                        Else
                            DD.D27 = ""
                        End If
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D27 & AddDelimiter()
                    End If
                    '28) rate tax deducted
                    If DR("TypeofChange") = "Delete" Then
                        DD.D28 = ""
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D28 & AddDelimiter()
                    Else
                        ' The rate is shown to four decimals: 10 gives "10.0000" and 0.1 gives
                        ' "0.1000". In this layout the column text goes to FormatNumber directly,
                        ' without Val.
                        DD.D28 = FormatNumber("" & DR("RateAtWhichTaxDeducted"), 4, TriState.True, TriState.False, TriState.False)
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D28 & AddDelimiter()
                    End If

                    '29) Special rate

                    DD.D29 = ""
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D29 & AddDelimiter()

                    ''Added On 10 Jan
                    '30) If no tax deducted - reason
                    DD.D30 = ""
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D30 & AddDelimiter()

                    '31) if lower or no rate deducted - cert. no.
                    DD.D31 = ""
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D31 & AddDelimiter()
                    ''End add

                    If DD.D6 = "D" Then
                        ' For deletions, reason codes A, B and Y (in either case, because of
                        ' UCase) are blanked. Any other code, and every non-deletion, keeps
                        ' ReasonForNonDeduction as stored. D6 here is the code set earlier for the
                        ' same row.
                        If UCase("" & DR("ReasonForNonDeduction")) = "A" Or UCase("" & DR("ReasonForNonDeduction")) = "B" Or UCase("" & DR("ReasonForNonDeduction")) = "Y" Then
                            DD.D32 = ""
                        Else
                            DD.D32 = "" & DR("ReasonForNonDeduction")
                        End If
                    Else
                        DD.D32 = "" & DR("ReasonForNonDeduction")
                    End If
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D32 & AddDelimiter()

                    '33) Lower Cert. No. - reason
                    If DR("TypeofChange") = "Delete" Then
                        DD.D33 = ""
                    Else
                        ' The certificate number is written as stored for every non-deletion.
                        DD.D33 = DR("CertificateNo")
                    End If
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D33 & AddDelimiter()

                    '34) Nature of Payment
                    DD.D34 = ""
                    ' Fields 34 through 41 are always empty in this layout.
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D34 & AddDelimiter()

                    '35) Filler Nature  of Payment 2
                    DD.D35 = ""
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D35 & AddDelimiter()

                    '36) Filler Nature  of Payment 3
                    DD.D36 = ""
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D36 & AddDelimiter()

                    '37) Filler Nature  of Payment 4
                    DD.D37 = ""
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D37 & AddDelimiter()

                    '38) Filler Nature  of Payment 5
                    DD.D38 = ""
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D38 & AddDelimiter()

                    '39) mutual fund Nature  of Payment 1
                    DD.D39 = ""
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D39 & AddDelimiter()

                    '40) mutual fund
                    DD.D40 = ""
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D40 & AddDelimiter()

                    '41) mutual fund
                    DD.D41 = ""
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D41 & AddDelimiter()

                    ''Added on 10 Jan
                    ''42) Takl TDS/TCS (other than of current qtr)

                    If DR("TypeofChange") = "ADD" Then
                        ' Same ADD rule as field 26, applied to the previously deposited tax in
                        ' LasttotalTaxDeposited.
                        DD.D42 = ""
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D42 & AddDelimiter()

                    Else
                        DD.D42 = FormatNumber(Val("" & DR("LasttotalTaxDeposited")), 2, TriState.True, TriState.False, TriState.False)
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D42 & AddDelimiter()
                    End If

                    '43)PAN invalid
                    DD.D43 = ""
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D43 & AddDelimiter()

                    ''Added on 10 Jan
                    ''44) Takl TDS/TCS (Deductee PAN invalid)
                    DD.D44 = ""
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D44 & AddDelimiter()

                    '45) Address of Deductee                  
                    DD.D45 = ""
                    ' Field 45 is the last field and the only one in this layout with no delimiter
                    ' after it. It is empty, so appending it again in the next statement adds
                    ' nothing.
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D45

                    ' The finished line is passed through xplaceHidetxt before the line break is
                    ' added.
                    CreateNilDeducteeDetail26Q = xplaceHidetxt(CreateNilDeducteeDetail26Q & DD.D45) & Environment.NewLine

                Else
                    'Sequence Number
                    DD.D4 = RecordNumber
                    ' Older layout: fields 1 to 3 are already in the buffer, and RecordNumber goes
                    ' into field 4.
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D4 & AddDelimiter()

                    ' The serial is raised before the empty check and given back on a skip, so the
                    ' written serials have no gaps. Example: start 4, rows kept, skipped, kept
                    ' give 5 and then 6.
                    lDeducteeSRNo = lDeducteeSRNo + 1

                    DD.D5 = lDeducteeSRNo
                    ' A row with both PAN and name empty is skipped, and the line and serial
                    ' numbers it took are given back. Its partial text is dropped because s only
                    ' ever receives finished lines.
                    If DR("PermanentAccountNumber") = "" And DR("NameOfDeductee") = "" Then
                        ' Continue For also bypasses the append to s and the counter I, so a
                        ' skipped row is not counted toward the 10000-line flush.
                        iLineCount = iLineCount - 1
                        lDeducteeSRNo = lDeducteeSRNo - 1
                        Continue For
                    End If

                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D5 & AddDelimiter()

                    ''code Given by employer
                    If DR("TypeofChange") = "MODIFY" Then
                        ' Same U, D, A mapping as the newer layout. D6 is read again below for the
                        ' non-deduction reason rule.
                        DD.D6 = "U"
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D6 & AddDelimiter()

                    ElseIf DR("TypeofChange") = "Delete" Then
                        DD.D6 = "D"
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D6 & AddDelimiter()

                    ElseIf DR("TypeofChange") = "ADD" Then
                        DD.D6 = "A"
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D6 & AddDelimiter()

                    End If

                    'code Given by employer
                    DD.D7 = ""
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D7 & AddDelimiter()

                    'DeducteeCode
                    If DR("TypeofChange") = "Delete" Then
                        DD.D8 = ""
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D8 & AddDelimiter()

                    Else
                        ' DeducteeCode is written as stored, without ReplaceSplChr. Deletions
                        ' leave it empty.
                        DD.D8 = DR("DeducteeCode")
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D8 & AddDelimiter()
                    End If

                    'code Given by employer
                    If DR("TypeofChange") = "ADD" Then
                        DD.D9 = ""
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D9 & AddDelimiter()

                    Else
                        ' Unlike the newer layout, the earlier PAN is written as stored, with no
                        ' cleaning or uppercasing.
                        If PANAvailableinC5(DR("PermanentAccountNumber")) = True Then
                            DD.D9 = "" & DR("PermanentAccountNumber")
                        Else

                            DD.D9 = "" & DR("LastPanOfEmployee")
                        End If
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D9 & AddDelimiter()
                    End If


                    '7) Permanent Account Number
                    If DR("TypeofChange") = "ADD" Then
                        ' Both branches write the same raw PAN, so field 10 does not depend on the
                        ' change type.
                        DD.D10 = "" & DR("PermanentAccountNumber")
                    Else
                        DD.D10 = "" & DR("PermanentAccountNumber")

                    End If
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D10 & AddDelimiter()

                    '8) PAN Ref. No.
                    If DR("TypeofChange") = "ADD" Then
                        DD.D11 = ""
                    Else
                        ' ADD rows leave field 11 empty. Other rows pass LstPartyEmpPANRefNo and
                        ' 10 to AddZero.
                        DD.D11 = AddZero("" & DR("LstPartyEmpPANRefNo"), 10)
                    End If
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D11 & AddDelimiter()

                    '9) Ref. no. of original statement/previous year statement for deletion/correction
                    If DR("TypeofChange") = "ADD" Or DR("TypeofChange") = "MODIFY" Then
                        ' ADD and MODIFY use PanRefNo and Delete uses LstPartyEmpPANRefNo. Any
                        ' other change type gets PanRefNo when LstPartyEmpPANRefNo is non-blank
                        ' after Trim, and an empty field otherwise.
                        DD.D12 = AddZero("" & DR("PanRefNo"), 10)
                    ElseIf DR("TypeofChange") = "Delete" Then
                        DD.D12 = AddZero("" & DR("LstPartyEmpPANRefNo"), 10)
                    ElseIf Len(Trim("" & DR("LstPartyEmpPANRefNo"))) > 0 Then
                        DD.D12 = AddZero("" & DR("PanRefNo"), 10)
                    Else
                        DD.D12 = ""
                    End If

                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D12 & AddDelimiter()

                    '10) Name of Party 
                    If DR("TypeofChange") = "Delete" Then
                        DD.D13 = ""
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D13 & AddDelimiter()

                    Else
                        DD.D13 = ReplaceSplChr("" & DR("NameOfDeductee"))
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D13 & AddDelimiter()
                    End If

                    '11) Total Amount Paid / Credited
                    DD.D14 = FormatNumber(Val("" & DR("TDS")), 2, TriState.True, TriState.False, TriState.False) ''New Change
                    ' Field 14 takes the TDS column, which the row filter fixes at zero, so it
                    ' comes out as "0.00" on every line.
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D14 & AddDelimiter()

                    '12) Surcharge
                    DD.D15 = FormatNumber(Val("" & DR("Surcharge")), 2, TriState.True, TriState.False, TriState.False)
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D15 & AddDelimiter()

                    '13) Education Cess
                    DD.D16 = FormatNumber(Val("" & DR("EducationCess")), 2, TriState.True, TriState.False, TriState.False)
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D16 & AddDelimiter()

                    '14) Total TDS Deposited
                    DD.D17 = FormatNumber(Val("" & DR("TotalAmountOfTaxDeducted")), 2, TriState.True, TriState.False, TriState.False)
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D17 & AddDelimiter()


                    '15)TDS of Previous Statement
                    If DR("TypeofChange") = "ADD" Then
                        DD.D18 = ""
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D18 & AddDelimiter()

                    Else
                        DD.D18 = FormatNumber(Val("" & DR("LastTotalTaxDeducted")), 2, TriState.True, TriState.False, TriState.False)
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D18 & AddDelimiter()
                    End If

                    'Additional Tax-28
                    If DR("TypeofChange") = "ADD" Then
                        ' Both branches are identical, so TotalTaxDeposited is written for every
                        ' change type.
                        DD.D19 = FormatNumber(Val("" & DR("TotalTaxDeposited")), 2, TriState.True, TriState.False, TriState.False)
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D19 & AddDelimiter()
                    Else
                        DD.D19 = FormatNumber(Val("" & DR("TotalTaxDeposited")), 2, TriState.True, TriState.False, TriState.False)
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D19 & AddDelimiter()
                    End If

                    '-Tax-Deposited
                    If DR("TypeofChange") = "ADD" Then
                        DD.D20 = ""
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D20 & AddDelimiter()
                    Else
                        DD.D20 = FormatNumber(Val("" & DR("LasttotalTaxDeposited")), 2, TriState.True, TriState.False, TriState.False)
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D20 & AddDelimiter()

                    End If


                    'otalTax Deposited By Cheque

                    DD.D21 = ""
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D21 & AddDelimiter()

                    If DR("TypeofChange") = "Delete" Then
                        DD.D22 = ""
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D22 & AddDelimiter()

                    Else
                        DD.D22 = FormatNumber(Val("" & DR("AmountofPaymentCredit")), 2, TriState.True, TriState.False, TriState.False)
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D22 & AddDelimiter()
                    End If

                    If DR("TypeofChange") = "Delete" Then
                        DD.D23 = ""
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D23 & AddDelimiter()
                    Else
                        DD.D23 = DateToText("" & DR("DateOnWhichAmountPaid"))
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D23 & AddDelimiter()

                    End If

                    If DR("TypeofChange") = "Delete" Then
                        DD.D24 = ""
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D24 & AddDelimiter()

                    Else
                        ' The deduction date is written only when field 17
                        ' (TotalAmountOfTaxDeducted) reads back above zero, using the same Val
                        ' round trip as the newer layout.
                        If Val(DD.D17) > 0.0 Then
                            DD.D24 = DateToText("" & DR("DateOnWhicheTaxDeducted"))
                        Else
                            DD.D24 = ""
                        End If
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D24 & AddDelimiter()

                    End If
                    DD.D25 = ""
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D25 & AddDelimiter()

                    If DR("TypeofChange") = "Delete" Then
                        DD.D26 = ""
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D26 & AddDelimiter()

                    Else
                        ' Val runs first here, so an empty or non-numeric rate becomes "0.0000".
                        DD.D26 = FormatNumber(Val("" & DR("RateAtWhichTaxDeducted")), 4, TriState.True, TriState.False, TriState.False)
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D26 & AddDelimiter()
                    End If


                    DD.D27 = ""

                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D27 & AddDelimiter()


                    'reason of non deduction
                    If AccYear > 2012 Then
                        '' Modified on 9 Jan 2014
                        DD.D28 = ""
                        ' For years after 2012 (AccYear converted to a number, e.g. "2013"), field
                        ' 28 is always empty. Earlier years write paidByCashCheque unless the row
                        ' is a deletion.
                        CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D28 & AddDelimiter()
                    Else
                        If DR("TypeofChange") = "Delete" Then
                            DD.D28 = ""
                            CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D28 & AddDelimiter()
                        Else
                            DD.D28 = "" & DR("paidByCashCheque")
                            CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D28 & AddDelimiter()
                        End If
                    End If
                    DD.D29 = ""
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D29 & AddDelimiter()

                    ' Same A, B and Y blanking for deletions as in the newer layout, written to
                    ' field 30 here.
                    If DD.D6 = "D" Then 'Deleteted
                        If UCase("" & DR("ReasonForNonDeduction")) = "A" Or UCase("" & DR("ReasonForNonDeduction")) = "B" Or UCase("" & DR("ReasonForNonDeduction")) = "Y" Then
                            DD.D30 = ""
                        Else
                            DD.D30 = "" & DR("ReasonForNonDeduction")
                        End If
                    Else
                        DD.D30 = "" & DR("ReasonForNonDeduction")
                    End If
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D30 & AddDelimiter()


                    ' Added on 8 Nov 2013
                    DD.D31 = ""
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D31 & AddDelimiter()


                    DD.D32 = ""
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D32 & AddDelimiter()


                    ' The section code (getSection on the trimmed section) and the certificate
                    ' number are filled only for years after 2012 and non-deletions. Both fields
                    ' are still appended, empty, in every other case.
                    If AccYear > 2012 Then
                        If DR("TypeofChange") = "Delete" Then
                            DD.D33 = ""
                            DD.D34 = ""
                        Else
                            DD.D33 = getSection(Trim(DR("section")))
                            DD.D34 = DR("CertificateNo")
                        End If
                    Else
                        DD.D33 = ""
                        DD.D34 = ""
                    End If

                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D33 & AddDelimiter()
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D34 & AddDelimiter()

                    DD.D35 = ""
                    DD.D36 = ""
                    DD.D37 = ""
                    DD.D38 = ""

                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D35 & AddDelimiter()
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D36 & AddDelimiter()
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D37 & AddDelimiter()
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D38 & AddDelimiter()


                    DD.D39 = ""
                    DD.D40 = ""
                    DD.D41 = ""
                    DD.D42 = ""
                    ''New Added
                    'Added on 10 Jan
                    '43) aggregate amount
                    If DR("section") = "194N" Then
                        ' Field 43 is filled only when the untrimmed section is exactly "194N". A
                        ' positive withdrawal amount is formatted, and anything else gives "0.00".
                        ' Other sections leave the field empty.
                        If Val("" & DR("AmountCash_Withdrawal")) > 0 Then
                            DD.D43 = FormatNumber(Val("" & DR("AmountCash_Withdrawal")), 2, TriState.True, TriState.False, TriState.False)
                        Else
                            DD.D43 = "0.00"
                        End If
                    Else
                        DD.D43 = ""
                    End If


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
                    ' Fields 39 to 53 are appended in order, each followed by a delimiter. Field
                    ' 43 is the only one of them that can be non-empty.
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D39 & AddDelimiter()
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D40 & AddDelimiter()
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D41 & AddDelimiter()
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D42 & AddDelimiter()
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D43 & AddDelimiter()
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D44 & AddDelimiter()
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D45 & AddDelimiter()
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D46 & AddDelimiter()
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D47 & AddDelimiter()
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D48 & AddDelimiter()
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D49 & AddDelimiter()
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D50 & AddDelimiter()
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D51 & AddDelimiter()
                    CreateNilDeducteeDetail26Q = CreateNilDeducteeDetail26Q & DD.D52 & AddDelimiter()


                    ' This layout ends with a delimiter after field 53, unlike the newer one. The
                    ' whole line goes through xplaceHidetxt before the line break.
                    CreateNilDeducteeDetail26Q = xplaceHidetxt(CreateNilDeducteeDetail26Q & DD.D53 & AddDelimiter()) & Environment.NewLine

                End If
                ' Both layouts arrive here with exactly one finished line, ending in a line break.
                s.Append(CreateNilDeducteeDetail26Q)

                If I = 10000 Then
                    I = 0
                    sw_txt.Write(s)
                    s.Clear()
                End If
                I = I + 1
            End If


            '--------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Next DR
EXIT_ND:

        If I <= 10000 Then
            I = 0
            sw_txt.Write(s)
            s.Clear()
        End If


        ' s was just cleared, so the string returned is empty, and the generated lines exist only
        ' in what was written to sw_txt.
        Return s.ToString

    End Function

End Class
