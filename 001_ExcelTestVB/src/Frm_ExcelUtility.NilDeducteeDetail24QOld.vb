' Builds the text of nil-deduction deductee detail ("DD") lines for a 24Q return file by walking
' the form's shared Deductee array and keeping only rows with no tax deducted and no challan
' serial number. For each kept row, fields D1 to D47 are staged in the shared DD structure and
' appended in order with AddDelimiter between them, so a field is identified only by its position
' in the line. The shared counters iLineCount and CountBatchNumber are read from the form, so line
' numbers carry on from whatever earlier code left in iLineCount. The Identifier value (Add,
' Modify or Delete) and the AccYear thresholds 2009 and 2012 decide which fields are filled and
' which are left blank. The result is every line joined with a trailing newline, or an empty
' string when no row qualifies.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Text
Imports VB = Microsoft.VisualBasic
Imports ExcelTestVB.mdlData
Imports ExcelTestVB.UtilityFunction
Imports ExcelTestVB.ExcelUtil
Imports ExcelTestVB.ReturnUtility
Imports System.Runtime.InteropServices
Imports Newtonsoft.Json

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Function CreateNilDeducteeDetail_24Q_old(ByVal ChallanNo As Double, ByVal RecordNumber As Double, ByVal DepositDate As String, _
                                                ByVal AccYear As String, ByVal DeducteeSRNo As Double) As String


        Dim strDDData As String
        ' Collects one finished line per qualifying deductee; its contents are returned as the
        ' whole result.
        Dim SB As New System.Text.StringBuilder()
        Dim FSO As New Scripting.FileSystemObject
        Dim I, SrNo As Double
        Dim dTotTax As Double

        Dim strTempDDData As String

        ' The serial number is incremented before it is written, so the first line gets
        ' DeducteeSRNo + 1. For example, if the caller passes 5, the first line's D5 is 6, the
        ' next is 7, and so on.
        SrNo = DeducteeSRNo
        For I = 0 To UBound(Deductee) - 1
            ' Selects nil rows only: Val yields 0 for blank or non-numeric text, so a row with TDS
            ' "" and ChallanSerialNo "" qualifies, but a row with TDS "10" does not.
            If Val(Deductee(I).TDS) <= 0 And Val(Deductee(I).ChallanSerialNo) = 0 Then

                strDDData = ""

                ' iLineCount is form-level state and is bumped once per emitted line, so D1
                ' numbers lines across the whole file rather than restarting at 1 in this method.
                iLineCount = iLineCount + 1
                ' DD is a shared structure reused for every row. Any field not assigned on a given
                ' path keeps the value it held for the previous row.
                With DD
                    .D1 = iLineCount
                    strDDData = strDDData + .D1 + AddDelimiter()
                    .D2 = "DD"
                    strDDData = strDDData + .D2 + AddDelimiter()
                    .D3 = CountBatchNumber
                    strDDData = strDDData + .D3 + AddDelimiter()
                    .D4 = RecordNumber
                    strDDData = strDDData + .D4 + AddDelimiter()
                    SrNo += 1
                    .D5 = SrNo
                    strDDData = strDDData + .D5 + AddDelimiter()
                    ' Maps the row's Identifier to a one-letter action code. An Identifier outside
                    ' these three values appends neither a D6 value nor its delimiter, so that
                    ' line has one field fewer.
                    If Deductee(I).Identifier = "Modify" Then
                        .D6 = "U"
                        strDDData = strDDData + .D6 + AddDelimiter()
                    ElseIf Deductee(I).Identifier = "Delete" Then
                        .D6 = "D"
                        strDDData = strDDData + .D6 + AddDelimiter()
                    ElseIf Deductee(I).Identifier = "Add" Then
                        .D6 = "A"
                        strDDData = strDDData + .D6 + AddDelimiter()
                    End If

                    ' With Option Strict Off, the AccYear string is converted to a number for this
                    ' comparison, so "2010" counts as later than 2009 and "2009" does not.
                    If AccYear > 2009 Then
                        ' When the PAN is one of the three placeholder values, or a reference
                        ' number exists, the reference number is left-padded to 9 digits by
                        ' AddZero. Otherwise the field is blank.
                        If Trim(UCase(Deductee(I).PermanentAccountNumber)) = "PANNOTAVBL" Or Trim(UCase(Deductee(I).PermanentAccountNumber)) = "PANINVALID" Or Trim(UCase(Deductee(I).PermanentAccountNumber)) = "PANAPPLIED" Then
                            .D7 = (AddZero(Deductee(I).PanRefNo, 9))
                        ElseIf Len(Trim(Deductee(I).PanRefNo)) > 0 Then
                            .D7 = (AddZero(Deductee(I).PanRefNo, 9))
                        Else
                            .D7 = ""
                        End If
                    Else
                        ' For AccYear 2009 or earlier, only Add and Modify rows set D7. A Delete
                        ' row leaves D7 unassigned, so the value from the previous row is written.
                        If Deductee(I).Identifier = "Add" Or Deductee(I).Identifier = "Modify" Then
                            If Trim(UCase(Deductee(I).PermanentAccountNumber)) = "PANNOTAVBL" Or Trim(UCase(Deductee(I).PermanentAccountNumber)) = "PANINVALID" Or Trim(UCase(Deductee(I).PermanentAccountNumber)) = "PANAPPLIED" Then
                                .D7 = (AddZero(Deductee(I).PanRefNo, 9))
                            ElseIf Len(Trim(Deductee(I).PanRefNo)) > 0 Then
                                .D7 = (AddZero(Deductee(I).PanRefNo, 9))
                            Else
                                .D7 = ""
                            End If
                        End If
                    End If
                    strDDData = strDDData + .D7 + AddDelimiter()


                    If Deductee(I).Identifier = "Delete" Then
                        .D8 = ""
                        strDDData = strDDData + .D8 + AddDelimiter()
                    Else
                        .D8 = Deductee(I).deducteeCode
                        strDDData = strDDData + .D8 + AddDelimiter()
                    End If

                    If Deductee(I).Identifier = "Add" Then
                        .D9 = ""
                        strDDData = strDDData + .D9 + AddDelimiter()
                    Else
                        ' For non-Add rows, D9 uses the current PAN when PANAvailableinC5 accepts
                        ' it, and otherwise falls back to the employee's last PAN.
                        If PANAvailableinC5(Deductee(I).PermanentAccountNumber) = True Then
                            .D9 = Deductee(I).PermanentAccountNumber
                        Else
                            .D9 = Deductee(I).LastPanOfEmployee
                        End If
                        strDDData = strDDData + .D9 + AddDelimiter()
                    End If

                    If Deductee(I).Identifier = "Add" Then
                        .D10 = (Deductee(I).PermanentAccountNumber)   'Replaces ceta5ii.pan - pan of deductee
                    Else
                        .D10 = (Deductee(I).PermanentAccountNumber)   'Replaces ceta5ii.pan - pan of deductee
                    End If
                    strDDData = strDDData + .D10 + AddDelimiter()

                    If Deductee(I).Identifier = "Add" Then
                        .D11 = ("")
                    Else
                        .D11 = ("")
                    End If
                    strDDData = strDDData + .D11 + AddDelimiter()


                    ' D12 carries a reference number padded to 10 digits. For AccYear after 2009,
                    ' Add and Modify rows use the current PanRefNo, while Delete rows use the last
                    ' party reference only when one is present.
                    If AccYear > 2009 Then
                        If Deductee(I).Identifier = "Add" Or Deductee(I).Identifier = "Modify" Then
                            .D12 = (AddZero(Deductee(I).PanRefNo, 10))
                        ElseIf Deductee(I).Identifier = "Delete" Then
                            If Len(Deductee(I).LstPartyEmpPANRefNo) > 0 Then
                                .D12 = (AddZero(Deductee(I).LstPartyEmpPANRefNo, 10))
                            Else
                                .D12 = ("")
                            End If
                        Else
                            If Len(Trim(Deductee(I).LstPartyEmpPANRefNo)) > 0 Then
                                .D12 = (AddZero(Deductee(I).PanRefNo, 10))
                            Else
                                .D12 = ("")
                            End If
                        End If
                    Else
                        ' For AccYear 2009 or earlier, only Delete rows can carry a reference
                        ' number here; every other row is blank.
                        If Deductee(I).Identifier = "Delete" Then
                            If Len(Deductee(I).LstPartyEmpPANRefNo) > 0 Then
                                .D12 = (AddZero(Deductee(I).LstPartyEmpPANRefNo, 10))
                            Else
                                .D12 = ("")
                            End If
                        Else
                            .D12 = ("")
                        End If
                    End If
                    strDDData = strDDData + .D12 + AddDelimiter()

                    If Deductee(I).Identifier = "Delete" Then
                        .D13 = ("")
                        strDDData = strDDData + .D13 + AddDelimiter()
                    Else
                        ' The name passes through ReplaceSplChr before it is written, and is blank
                        ' for Delete rows.
                        .D13 = ReplaceSplChr(Deductee(I).NameOfDeductee)
                        strDDData = strDDData + .D13 + AddDelimiter()
                    End If

                    ' FormatNumber with 2 decimals, a leading digit and no grouping turns "1234.5"
                    ' into "1234.50" and ".5" into "0.50"; non-numeric text becomes "0.00" through
                    ' Val.
                    .D14 = (FormatNumber(Val(Deductee(I).TDS), 2, True, False, False))
                    strDDData = strDDData + .D14 + AddDelimiter()

                    .D15 = (FormatNumber(Val(Deductee(I).Surcharge), 2, True, False, False))
                    strDDData = strDDData + .D15 + AddDelimiter()

                    .D16 = (FormatNumber(Val(Deductee(I).EducationCess), 2, True, False, False))
                    strDDData = strDDData + .D16 + AddDelimiter()

                    .D17 = (FormatNumber(Val(Deductee(I).TotalAmountOfTaxDeducted), 2, True, False, False))
                    strDDData = strDDData + .D17 + AddDelimiter()

                    If Deductee(I).Identifier = "Add" Then
                        .D18 = ("")
                        strDDData = strDDData + .D18 + AddDelimiter()
                    Else
                        .D18 = (FormatNumber(Val(Deductee(I).LastTotalTaxDeducted), 2, True, False, False))
                        strDDData = strDDData + .D18 + AddDelimiter()
                    End If

                    If Deductee(I).Identifier = "Add" Then
                        .D19 = (FormatNumber(Val(Deductee(I).TotalTaxDeposited), 2, True, False, False))
                        strDDData = strDDData + .D19 + AddDelimiter()
                    Else
                        ' Non-Add rows pass TotalTaxDeposited to FormatNumber directly, without
                        ' Val, so the field's own value is converted rather than parsed.
                        .D19 = (FormatNumber(Deductee(I).TotalTaxDeposited, 2, True, False, False))
                        strDDData = strDDData + .D19 + AddDelimiter()
                    End If

                    If Deductee(I).Identifier = "Add" Then
                        .D20 = ("")
                        strDDData = strDDData + .D20 + AddDelimiter()
                    Else
                        .D20 = (FormatNumber(Deductee(I).LasttotalTaxDeposited, 2, True, False, False))
                        strDDData = strDDData + .D20 + AddDelimiter()
                    End If


                    .D21 = ("")
                    strDDData = strDDData + .D21 + AddDelimiter()

                    If Deductee(I).Identifier = "Delete" Then
                        .D22 = ("")
                        strDDData = strDDData + .D22 + AddDelimiter()
                    Else
                        .D22 = (FormatNumber(Deductee(I).AmountofPaymentCredit, 2, True, False, False))
                        strDDData = strDDData + .D22 + AddDelimiter()
                    End If

                    If Deductee(I).Identifier = "Delete" Then
                        .D23 = ("")
                        strDDData = strDDData + .D23 + AddDelimiter()
                    Else
                        .D23 = (DateToText(Deductee(I).DateOnWhichAmountPaid))
                        strDDData = strDDData + .D23 + AddDelimiter()
                    End If

                    If Deductee(I).Identifier = "Delete" Then
                        .D24 = ("")
                        strDDData = strDDData + .D24 + AddDelimiter()
                    Else
                        ' The test reads back the formatted total from D17, so "0.00" gives 0 and
                        ' leaves the deduction date blank, while "12.00" writes the date.
                        If Val(.D17) > 0 Then
                            .D24 = (DateToText(Deductee(I).DateOnWhicheTaxDeducted))
                        Else
                            .D24 = ("")
                        End If
                        strDDData = strDDData + .D24 + AddDelimiter()
                    End If

                    If Deductee(I).Identifier = "Delete" Then
                        .D25 = ("")
                        strDDData = strDDData + .D25 + AddDelimiter()
                    Else
                        ' The deposit date comes from the caller and is the same for every line in
                        ' this call. An empty argument leaves the field blank.
                        If Len(DepositDate) > 0 Then
                            .D25 = (DateToText(DepositDate)) 'formating date to DDMMYYY
                        Else
                            .D25 = ("")
                        End If
                        strDDData = strDDData + .D25 + AddDelimiter()
                    End If

                    If Deductee(I).Identifier = "Delete" Then
                        .D26 = ("")
                        strDDData = strDDData + .D26 + AddDelimiter()
                    Else
                        .D26 = ("")
                        strDDData = strDDData + .D26 + AddDelimiter()
                    End If
                    .D27 = ("")
                    strDDData = strDDData + .D27 + AddDelimiter()

                    If Deductee(I).Identifier = "Delete" Then
                        .D28 = ("")
                        strDDData = strDDData + .D28 + AddDelimiter()
                    Else
                        ' The cash or cheque flag is written in D28 only for AccYear 2012 or
                        ' earlier; later years move it into the D33 code below.
                        If AccYear > 2012 Then
                            .D28 = ("")
                        Else
                            .D28 = (Deductee(I).paidByCashCheque)
                        End If
                        strDDData = strDDData + .D28 + AddDelimiter()
                    End If

                    .D29 = ("")
                    strDDData = strDDData + .D29 + AddDelimiter()

                    If AccYear > 2009 Then
                        .D30 = (Deductee(I).ReasonForNonDeduction)
                    Else
                        ' For AccYear 2009 or earlier, a reason of "C" (compared
                        ' case-insensitively after trimming) is written as blank; other reasons
                        ' pass through unchanged.
                        If Trim(UCase(Deductee(I).ReasonForNonDeduction)) = "C" Then
                            .D30 = ("")
                        Else
                            .D30 = Deductee(I).ReasonForNonDeduction
                        End If
                    End If
                    strDDData = strDDData + .D30 + AddDelimiter()

                    .D31 = ("")
                    strDDData = strDDData + .D31 + AddDelimiter()

                    .D32 = ("")
                    strDDData = strDDData + .D32 + AddDelimiter()

                    ' For AccYear after 2012 and non-Delete rows, a flag of exactly "Y" after
                    ' trimming gives "92A" and anything else gives "92B". D34 then carries the
                    ' certificate number.
                    If AccYear > 2012 Then
                        If Deductee(I).Identifier = "Delete" Then
                            .D33 = ("")
                            .D34 = ("")
                        Else
                            If Trim(Deductee(I).paidByCashCheque) = "Y" Then
                                .D33 = Trim("92A")
                            Else
                                .D33 = Trim("92B")
                            End If
                            .D34 = Deductee(I).CertificateNo
                        End If
                    Else
                        .D33 = ("")
                        .D34 = ("")
                    End If
                    strDDData = strDDData + .D33 + AddDelimiter()
                    strDDData = strDDData + .D34 + AddDelimiter()

                    .D35 = ("")
                    .D36 = ("")
                    .D37 = ("")
                    .D38 = ("")
                    ' The output order is fixed by these append lines, not by the order of the
                    ' assignments above. D35 to D37 go out before D38, even though D38 is assigned
                    ' earlier.
                    strDDData = strDDData + .D35 + AddDelimiter()
                    strDDData = strDDData + .D36 + AddDelimiter()
                    strDDData = strDDData + .D37 + AddDelimiter()
                    .D39 = ("")
                    .D40 = ("")
                    .D41 = ("")
                    .D42 = ("")
                    .D43 = ("")
                    .D44 = ("")
                    .D45 = ("")
                    .D46 = ("")
                    .D47 = ("")
                    strDDData = strDDData + .D38 + AddDelimiter()
                    strDDData = strDDData + .D39 + AddDelimiter()
                    strDDData = strDDData + .D40 + AddDelimiter()
                    strDDData = strDDData + .D41 + AddDelimiter()
                    strDDData = strDDData + .D42 + AddDelimiter()
                    strDDData = strDDData + .D43 + AddDelimiter()
                    strDDData = strDDData + .D44 + AddDelimiter()
                    strDDData = strDDData + .D45 + AddDelimiter()
                    strDDData = strDDData + .D46 + AddDelimiter()
                    ' xplaceHidetxt is applied to the whole assembled line, including the
                    ' delimiter after D47, before the newline is added.
                    strDDData = xplaceHidetxt(strDDData + .D47 + AddDelimiter()) + Environment.NewLine

                    SB.Append(strDDData)

                End With
            End If
        Next I

        ' Lines are returned in Deductee array order; a call with no qualifying rows returns an
        ' empty string.
        Return SB.ToString

    End Function

End Class
