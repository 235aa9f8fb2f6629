' Turns deductee rows that have no challan serial and zero TDS into delimited "DD" text lines and
' streams them to sw_txt. Two LINQ queries run over DT_DeducteeDetails: one only raises the shared
' isChallanWithNil flag, and the other feeds the loop that builds one line per row. Each line is
' built up field by field in the DD fields, joined with AddDelimiter, passed through xplaceHidetxt
' and buffered in a StringBuilder that is written to sw_txt in blocks. Val(AccYear) of 2026 or
' more selects one field layout and any lower year the other, while thresholds at 2012, 2016 and
' 2023 switch single fields inside them. The shared counter iLineCount advances once per emitted
' line, so sw_txt must be open and iLineCount and CountBatchNumber set before the call.
Imports System.Text

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Make Text Nil Challan"

    ''' <summary>
    ''' Forms the deductee detail records for nil challans.
    ''' </summary>
    ''' <remarks>Forms the records for deducteedetailNilChallan</remarks>
    Private Function CreateNilDeducteeDetail27QNew(ByVal ChallanNo As Double, _
                                       ByVal RecordNumber As Double, ByVal AccYear As String, ByVal DeducteeSRNo As Double) As String


        Dim fso As Scripting.FileSystemObject
        fso = New Scripting.FileSystemObject

        ' OutWrite collects one output line at a time and is emptied at the start of each selected
        ' row before the first field is added.
        Dim OutWrite As String
        Dim RemittanceCd As String

        ' Counts rows appended to sb since the last write to sw_txt. It starts at 0 because a
        ' Double local defaults to zero.
        Dim i As Double
        Dim strCchln As String

        ' Holds the finished lines between writes so sw_txt receives them in large blocks rather
        ' than line by line.
        Dim sb As New StringBuilder()

        Dim row As DataRow
        ' Rows for the main loop: TypeofChange must be exactly MODIFY or ADD, and both
        ' ChallanSerialNo and TDS must be zero. The query is lazy and runs when the loop below
        ' walks it. Field(Of Decimal) raises InvalidCastException on a DBNull cell, so
        ' ChallanSerialNo and TDS must hold values in every row the query reaches.
        Dim sourceDeductee As IEnumerable(Of DataRow) = (From P In DT_DeducteeDetails.AsEnumerable _
                                                Where (P.Field(Of String)("TypeofChange") = "MODIFY" Or _
                                                        P.Field(Of String)("TypeofChange") = "ADD") _
                And (P.Field(Of Decimal)("ChallanSerialNo") = 0 _
                And P.Field(Of Decimal)("TDS") = 0) _
                                                Select P)
        ' A second, wider query: any row whose TypeofChange is not MODIFY and whose TDS is zero,
        ' whatever its challan serial. It only decides the isChallanWithNil flag below and does
        ' not feed the output.
        Dim SourceDeductee1 As IEnumerable(Of DataRow) = From D In DT_DeducteeDetails.AsEnumerable Where (D.Field(Of String)("TypeofChange") <> "MODIFY") _
                                            And D.Field(Of Decimal)("TDS") = 0 _
                                            Select D

        ' Sets the shared isChallanWithNil flag to True as soon as one such row exists. This
        ' method never sets it back to False, so a True left by an earlier call stays.
        For Each row In SourceDeductee1
            ' Every row of SourceDeductee1 already has TDS zero, so the first row found sets the
            ' flag and ends the loop.
            If row("TDS") = 0 Then
                isChallanWithNil = True
                Exit For
            End If
        Next

        ' One output line is built for each selected row, in the order DT_DeducteeDetails holds
        ' them.
        For Each row In sourceDeductee
            ' Skips a row whose TDS text evaluates above zero. The query has already required TDS
            ' to equal zero, so the rows it yields reach the body.
            If Val("" & row.Item("TDS")) <= 0 Then    ' ADD (IF) ON 15.09.2016, BECAUSE AMOUNT ALWAYS COMES POSITIVE.
                OutWrite = ""
                ' iLineCount is shared across calls and numbers every line in the output, so the
                ' first field of this line carries the next running number.
                iLineCount = iLineCount + 1
                DD.D1 = iLineCount
                OutWrite = OutWrite & DD.D1 & AddDelimiter()

                ' Record type tag written as the second field of every line from this method.
                DD.D2 = "DD"
                OutWrite = OutWrite & DD.D2 & AddDelimiter()

                ' Third field is the current batch number taken from the shared CountBatchNumber.
                DD.D3 = CountBatchNumber
                OutWrite = OutWrite & DD.D3 & AddDelimiter()

                ' Picks the layout from the numeric year: Val("2026") gives 2026 and takes this
                ' branch, while Val("2025") gives 2025 and takes the other. Text that does not
                ' start with a number gives 0 and falls to the older layout.
                If Val(AccYear) >= 2026 Then
                    If row.Item("TypeofChange") = "ADD" Then
                        ' For an added row the fourth field comes from getMaxDeducteeRecord,
                        ' called with the row's ChallanSerialNo, which the query has fixed at
                        ' zero. A modified row reuses its stored SerialNo.
                        DD.D4 = getMaxDeducteeRecord(row.Item("ChallanSerialNo"))
                    Else
                        DD.D4 = row.Item("SerialNo")
                    End If
                    OutWrite = OutWrite & DD.D4 & AddDelimiter()
                    ' In this layout RecordNumber is the fifth field, after the deductee number.
                    ' The older layout swaps these two positions.
                    DD.D5 = RecordNumber
                    OutWrite = OutWrite & DD.D5 & AddDelimiter()


                    ' Maps the change type to a one-letter flag. The query admits only MODIFY and
                    ' ADD, so those two branches are the ones these rows reach.
                    If row.Item("TypeofChange") = "MODIFY" Then
                        DD.D6 = "U"
                        OutWrite = OutWrite & DD.D6 & AddDelimiter()
                    ElseIf row.Item("TypeofChange") = "Delete" Then
                        DD.D6 = "D"
                        OutWrite = OutWrite & DD.D6 & AddDelimiter()
                    ElseIf row.Item("TypeofChange") = "ADD" Then
                        DD.D6 = "A"
                        OutWrite = OutWrite & DD.D6 & AddDelimiter()
                    End If

                    ' The seventh field is empty for an added row. Otherwise it holds the current
                    ' PAN when PANAvailableinC5 accepts it, and the LastPanOfEmployee value when
                    ' it does not.
                    If row.Item("TypeofChange") = "ADD" Then
                        DD.D7 = ""
                        OutWrite = OutWrite & DD.D7 & AddDelimiter()
                    Else
                        If PANAvailableinC5(row.Item("PermanentAccountNumber")) Then
                            DD.D7 = ReplaceSplChr(row.Item("PermanentAccountNumber")).Replace(" ", "").Trim.ToUpper
                        Else
                            DD.D7 = ReplaceSplChr(row.Item("LastPanOfEmployee")).Trim.ToUpper
                        End If
                        OutWrite = OutWrite & DD.D7 & AddDelimiter()
                    End If
                    ' Eighth field is the current PAN with special characters handled by
                    ' ReplaceSplChr, spaces removed and letters upper-cased.
                    DD.D8 = ReplaceSplChr(row.Item("PermanentAccountNumber")).Replace(" ", "").Trim.ToUpper
                    OutWrite = OutWrite & DD.D8 & AddDelimiter()

                    DD.D9 = ReplaceSplChr("" & row.Item("NameOfDeductee"))
                    OutWrite = OutWrite & DD.D9 & AddDelimiter()

                    DD.D10 = ""
                    OutWrite = OutWrite & DD.D10 & AddDelimiter()

                    DD.D11 = ""
                    OutWrite = OutWrite & DD.D11 & AddDelimiter()

                    ' Val turns the deductee code into a number, so "02" is written as 2 and text
                    ' with no leading digits as 0.
                    DD.D12 = Val(row.Item("DeducteeCode"))
                    OutWrite = OutWrite & DD.D12 & AddDelimiter()

                    DD.D13 = ""
                    OutWrite = OutWrite & DD.D13 & AddDelimiter()

                    DD.D14 = Trim(UCase(row.Item("TAXATION_115BAC")))
                    OutWrite = OutWrite & DD.D14 & AddDelimiter()

                    ' CodeNewITAct is cleaned and written, then reused below to decide whether a
                    ' remittance code applies.
                    DD.D15 = ReplaceSplChr(Trim(row.Item("CodeNewITAct")))
                    OutWrite = OutWrite + DD.D15 + AddDelimiter()

                    ' A remittance code is looked up only when the code is one of the listed
                    ' values from 1040 to 1057. 1047 is not in the list, so a row with that code
                    ' gets an empty remittance field.
                    If DD.D15 = "1040" Or DD.D15 = "1041" Or DD.D15 = "1042" Or DD.D15 = "1043" Or _
                            DD.D15 = "1044" Or DD.D15 = "1045" Or DD.D15 = "1046" Or DD.D15 = "1048" Or _
                            DD.D15 = "1049" Or DD.D15 = "1050" Or DD.D15 = "1051" Or DD.D15 = "1052" _
                            Or DD.D15 = "1053" Or DD.D15 = "1053" Or DD.D15 = "1054" Or DD.D15 = "1055" Or DD.D15 = "1056" Or DD.D15 = "1057" Then
                        RemittanceCd = getRemittanceCode(Trim(row.Item("Remittancecode")))
                    Else
                        RemittanceCd = ""
                    End If
                    DD.D16 = RemittanceCd
                    OutWrite = OutWrite & DD.D16 & AddDelimiter()

                    ' The country code is looked up from the trimmed CountryCode cell for every
                    ' row in this layout.
                    DD.D17 = getCountryCode(Trim(row.Item("CountryCode")))
                    OutWrite = OutWrite & DD.D17 & AddDelimiter()

                    DD.D18 = "" & row.Item("WhetherTotalTaxDeposited")
                    OutWrite = OutWrite & DD.D18 & AddDelimiter()
                    ' The payment date and amount fields are left empty for a row marked DELETE
                    ' and filled otherwise.
                    If row.Item("TypeofChange") = "DELETE" Then
                        DD.D19 = ""
                        OutWrite = OutWrite & DD.D19 & AddDelimiter()
                    Else
                        DD.D19 = DateToText("" & row.Item("DateOnWhichAmountPaid"))
                        OutWrite = OutWrite & DD.D19 & AddDelimiter()
                    End If
                    If row.Item("TypeofChange") = "DELETE" Then
                        DD.D20 = ""
                        OutWrite = OutWrite & DD.D20 & AddDelimiter()
                    Else
                        ' FormatNumber with two decimals, a leading zero and no grouping turns
                        ' 1234.5 into "1234.50" and 0.5 into "0.50". Val makes an empty cell count
                        ' as zero, giving "0.00".
                        DD.D20 = FormatNumber(Val("" & row.Item("AmountofPaymentCredit")), _
                                2, TriState.True, TriState.False, TriState.False)
                        OutWrite = OutWrite & DD.D20 & AddDelimiter()
                    End If

                    DD.D21 = DBNullToStr(row.Item("GrossingUpIndicator"))
                    OutWrite = OutWrite & DD.D21 & AddDelimiter()

                    ' The cash withdrawal amount goes into the twenty-second field for section
                    ' "194N" and into the twenty-third for "194-N". Both tests compare the trimmed
                    ' section text exactly, so a row fills at most one of the two, and only when
                    ' the amount is above zero.
                    If row.Item("section").Trim = "194N" Then
                        If Val(row.Item("AmountCash_Withdrawal")) > 0 Then
                            DD.D22 = FormatNumber(Val(row.Item("AmountCash_Withdrawal")), _
                         2, TriState.True, TriState.False, TriState.False)
                        Else
                            DD.D22 = ""
                        End If

                    Else
                        DD.D22 = ""
                    End If
                    OutWrite = OutWrite & DD.D22 & AddDelimiter()

                    If row.Item("section").Trim = "194-N" Then

                        If Val(row.Item("AmountCash_Withdrawal")) > 0 Then
                            DD.D23 = FormatNumber(Val(row.Item("AmountCash_Withdrawal")), _
                                 2, TriState.True, TriState.False, TriState.False)
                        Else
                            DD.D23 = ""
                        End If

                    Else
                        DD.D23 = ""
                    End If
                    OutWrite = OutWrite & DD.D23 & AddDelimiter()

                    ' Total tax deducted in the same two-decimal, ungrouped form. The date test
                    ' further down reads this text back with Val.
                    DD.D24 = FormatNumber(Val("" & row.Item("TotalAmountOfTaxDeducted")), _
                              2, TriState.True, TriState.False, TriState.False)
                    OutWrite = OutWrite & DD.D24 & AddDelimiter()

                    ' An added row passes TotalTaxDeposited through Val first, so an empty cell
                    ' becomes "0.00". Other rows hand the raw cell text straight to FormatNumber.
                    If row.Item("TypeofChange") = "ADD" Then
                        DD.D25 = FormatNumber(Val("" & row.Item("TotalTaxDeposited")), _
                              2, TriState.True, TriState.False, TriState.False)
                        OutWrite = OutWrite & DD.D25 & AddDelimiter()
                    Else

                        DD.D25 = FormatNumber("" & row.Item("TotalTaxDeposited"), _
                              2, TriState.True, TriState.False, TriState.False)
                        OutWrite = OutWrite & DD.D25 & AddDelimiter()

                    End If

                    ' The previous total of tax deducted is written only for rows that are not
                    ' added and stays empty for ADD.
                    If row.Item("TypeofChange") = "ADD" Then
                        DD.D26 = ""
                        OutWrite = OutWrite & DD.D26 & AddDelimiter()
                    Else

                        DD.D26 = FormatNumber(Val("" & row.Item("LastTotalTaxDeducted")), _
                        2, TriState.True, TriState.False, TriState.False)
                        OutWrite = OutWrite & DD.D26 & AddDelimiter()

                    End If
                    ' The deduction date is written only when the formatted total deducted is
                    ' above zero and a date is present. Val reads "150.00" as 150, which passes.
                    ' Grouping is switched off in that field, which matters because Val stops at a
                    ' comma and would read "1,500.00" as 1.
                    If row.Item("TypeofChange") = "DELETE" Then
                        DD.D27 = ""
                    ElseIf Val(DD.D24) > 0 Then
                        If row.Item("DateOnWhicheTaxDeducted").ToString <> "" Then
                            DD.D27 = DateToText("" & row.Item("DateOnWhicheTaxDeducted"))
                        Else
                            DD.D27 = ""
                        End If

                    Else
                        DD.D27 = ""
                    End If
                    OutWrite = OutWrite & DD.D27 & AddDelimiter()

                    If row.Item("TypeofChange") = "DELETE" Then
                        DD.D28 = ""
                        OutWrite = OutWrite & DD.D28 & AddDelimiter()
                    Else
                        ' Rate uses four decimals, so 7.5 is written as "7.5000" and an empty cell
                        ' as "0.0000".
                        DD.D28 = FormatNumber(Val("" & row.Item("RateAtWhichTaxDeducted")), _
                      4, TriState.True, TriState.False, TriState.False)
                        OutWrite = OutWrite & DD.D28 & AddDelimiter()
                    End If

                    DD.D29 = ""
                    OutWrite = OutWrite & DD.D29 & AddDelimiter()

                    ' TDSCODE and AckNoForm15CA are trimmed and written as they are for every row
                    ' in this layout.
                    DD.D30 = Trim(row.Item("TDSCODE"))
                    OutWrite = OutWrite & DD.D30 & AddDelimiter()
                    DD.D31 = Trim(row.Item("AckNoForm15CA"))
                    OutWrite = OutWrite & DD.D31 & AddDelimiter()
                    ' For a row flagged "D", reason codes A, B and Y (in any case) are blanked and
                    ' other reasons are kept. All other rows keep the reason text unchanged.
                    If DD.D6 = "D" Then
                        If UCase("" & row.Item("ReasonForNonDeduction")) = "A" Or _
                        UCase("" & row.Item("ReasonForNonDeduction")) = "B" Or _
                        UCase("" & row.Item("ReasonForNonDeduction")) = "Y" Then
                            DD.D32 = ""
                        Else
                            DD.D32 = "" & row.Item("ReasonForNonDeduction")
                        End If

                    Else

                        DD.D32 = "" & row.Item("ReasonForNonDeduction")

                    End If
                    OutWrite = OutWrite & DD.D32 & AddDelimiter()

                    ' AccYear is text compared with a number, so VB converts it to Double.
                    ' Non-numeric text raises InvalidCastException here, unlike the Val test
                    ' above. Since this layout already needs Val(AccYear) to be 2026 or more,
                    ' CertificateNo is written unless the row is marked Delete.
                    If AccYear > 2012 Then
                        If row.Item("TypeofChange") = "Delete" Then
                            DD.D33 = ""
                            DD.D34 = ""
                        Else
                            DD.D33 = row.Item("CertificateNo")
                            DD.D34 = ""
                        End If

                    Else
                        DD.D33 = ""
                        DD.D34 = ""
                    End If

                    OutWrite = OutWrite & DD.D33 & AddDelimiter()
                    OutWrite = OutWrite & DD.D34 & AddDelimiter()

                    ' Sets the two fields written next to empty for every row that reaches this
                    ' layout.
                    If AccYear > 2012 Then

                        If row.Item("TypeofChange") = "Delete" Then
                            DD.D35 = ""
                            DD.D36 = ""
                            DD.D37 = ""
                            DD.D38 = ""
                        Else
                            DD.D35 = ""
                            DD.D36 = ""
                        End If

                    End If


                    OutWrite = OutWrite & DD.D35 & AddDelimiter()
                    OutWrite = OutWrite & DD.D36 & AddDelimiter()

                    '**********Address Start
                    strCchln = ""
                    ' Joins the address parts with single spaces and trims after each step, so
                    ' empty parts leave no gaps. With NameOfPremises empty and RoadStreetLane "MG
                    ' Road", the text becomes " MG Road" and then "MG Road".
                    strCchln = Trim("" & row.Item("NameOfPremises"))
                    strCchln = Trim(strCchln)
                    strCchln = strCchln & " " & Trim("" & row.Item("RoadStreetLane"))
                    strCchln = Trim(strCchln)
                    strCchln = strCchln & " " & Trim("" & row.Item("AreaLocality"))
                    strCchln = Trim(strCchln)
                    strCchln = strCchln & " " & Trim("" & row.Item("TownDistrictCity"))
                    strCchln = Trim(strCchln)
                    strCchln = strCchln & " " & Trim("" & row.Item("State"))
                    strCchln = Trim(strCchln)
                    ' A PIN that evaluates to zero or is empty adds only a space, and the trim
                    ' that follows removes it.
                    If Val(row.Item("pin")) = 0 Then
                        strCchln = strCchln & " "
                    Else
                        strCchln = strCchln & " " & Trim("" & row.Item("pin"))
                    End If
                    strCchln = Trim(strCchln)

                    ' Address, email, contact and TIN_UID are filled only from AccYear 2016 and
                    ' only when the PAN cell is one of the three listed placeholder values.
                    If AccYear >= 2016 And (Trim(row.Item("PermanentAccountNumber")) = "PANNOTAVBL" Or _
                    Trim(row.Item("PermanentAccountNumber")) = "PANINVALID" Or Trim(row.Item("PermanentAccountNumber")) = "PANAPPLIED") Then
                        DD.D37 = ReplaceSplChr(strCchln)
                        DD.D38 = Trim(ReplaceSplChr(row.Item("EmailId")) & "")
                        DD.D39 = Trim(ReplaceSplChr(row.Item("ContactNo")) & "")
                        DD.D40 = ""
                        DD.D41 = Trim("" & row.Item("TIN_UID"))
                        If row.Item("TypeofChange") = "ADD" Then
                            DD.D42 = ""

                        Else
                            DD.D42 = FormatNumber(Val("" & row.Item("LasttotalTaxDeposited")), 2, TriState.True, _
                                TriState.False, TriState.False)
                        End If
                        DD.D43 = ""
                        DD.D44 = ""
                        DD.D45 = ""
                        DD.D46 = ""
                        DD.D47 = ""
                        DD.D48 = ""
                        DD.D50 = ""
                        DD.D51 = ""
                        DD.D52 = ""
                        DD.D53 = ""
                        ' From the thirty-seventh to the forty-fourth field each value is followed
                        ' by a delimiter. The fields after that are appended with no delimiters
                        ' between them, so the line carries no separate positions for them.
                        OutWrite = OutWrite & DD.D37 & AddDelimiter()
                        OutWrite = OutWrite & DD.D38 & AddDelimiter()
                        OutWrite = OutWrite & DD.D39 & AddDelimiter()
                        OutWrite = OutWrite & DD.D40 & AddDelimiter()
                        OutWrite = OutWrite & DD.D41 & AddDelimiter()
                        OutWrite = OutWrite & DD.D42 & AddDelimiter()
                        OutWrite = OutWrite & DD.D43 & AddDelimiter()
                        OutWrite = OutWrite & DD.D44 & AddDelimiter()
                        OutWrite = OutWrite & DD.D45
                        OutWrite = OutWrite & DD.D46
                        OutWrite = OutWrite & DD.D47
                        OutWrite = OutWrite & DD.D48
                        OutWrite = OutWrite & DD.D49
                        OutWrite = OutWrite & DD.D50
                        OutWrite = OutWrite & DD.D51
                        OutWrite = OutWrite & DD.D52
                        ' xplaceHidetxt is applied to the whole finished line before the line
                        ' break is added.
                        OutWrite = xplaceHidetxt(OutWrite & DD.D53) & Environment.NewLine
                    Else
                        ' For a row with a real PAN, or a year before 2016, the contact fields
                        ' stay empty.
                        DD.D37 = ""
                        DD.D38 = ""
                        DD.D39 = ""
                        DD.D40 = ""
                        DD.D41 = ""
                        If row.Item("TypeofChange") = "ADD" Then
                            DD.D42 = ""

                        Else
                            DD.D42 = FormatNumber(Val("" & row.Item("LasttotalTaxDeposited")), 2, TriState.True, _
                                TriState.False, TriState.False)
                        End If

                        ' This test compares the section cell untrimmed with "194N". An empty
                        ' amount cell gives "0.00" instead of an empty field.
                        If row.Item("section") = "194N" Then
                            If "" & row.Item("AmountCash_Withdrawal") <> "" Then
                                DD.D43 = FormatNumber("" & row.Item("AmountCash_Withdrawal"), 2, TriState.True, TriState.False, TriState.False)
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
                        ' Same field order and delimiter pattern as the placeholder-PAN branch
                        ' above, with the contact fields empty.
                        OutWrite = OutWrite & DD.D37 & AddDelimiter()
                        OutWrite = OutWrite & DD.D38 & AddDelimiter()
                        OutWrite = OutWrite & DD.D39 & AddDelimiter()
                        OutWrite = OutWrite & DD.D40 & AddDelimiter()
                        OutWrite = OutWrite & DD.D41 & AddDelimiter()
                        OutWrite = OutWrite & DD.D42 & AddDelimiter()
                        OutWrite = OutWrite & DD.D43 & AddDelimiter()
                        OutWrite = OutWrite & DD.D44 & AddDelimiter()
                        OutWrite = OutWrite & DD.D45
                        OutWrite = OutWrite & DD.D46
                        OutWrite = OutWrite & DD.D47
                        OutWrite = OutWrite & DD.D48
                        OutWrite = OutWrite & DD.D49
                        OutWrite = OutWrite & DD.D50
                        OutWrite = OutWrite & DD.D51
                        OutWrite = OutWrite & DD.D52
                        OutWrite = xplaceHidetxt(OutWrite & DD.D53) & Environment.NewLine

                    End If
                Else
                    ' In the older layout RecordNumber comes first. DeducteeSRNo is passed ByVal,
                    ' so the increment numbers rows only within this call: a call made with 5
                    ' writes 6, 7, 8 and so on, and the caller's variable is unchanged.
                    DD.D4 = RecordNumber
                    OutWrite = OutWrite & DD.D4 & AddDelimiter()
                    DeducteeSRNo = DeducteeSRNo + 1
                    DD.D5 = DeducteeSRNo
                    OutWrite = OutWrite & DD.D5 & AddDelimiter()

                    ' Same one-letter change flag as the newer layout, but the delete test here
                    ' uses upper-case DELETE.
                    If row.Item("TypeofChange") = "MODIFY" Then
                        DD.D6 = "U"
                        OutWrite = OutWrite & DD.D6 & AddDelimiter()
                    ElseIf row.Item("TypeofChange") = "DELETE" Then
                        DD.D6 = "D"
                        OutWrite = OutWrite & DD.D6 & AddDelimiter()
                    ElseIf row.Item("TypeofChange") = "ADD" Then
                        DD.D6 = "A"
                        OutWrite = OutWrite & DD.D6 & AddDelimiter()
                    End If
                    DD.D7 = ""
                    OutWrite = OutWrite & DD.D7 & AddDelimiter()
                    ' The deductee code is written as raw text here, with no Val conversion as in
                    ' the newer layout, and left empty for DELETE.
                    If row.Item("TypeofChange") = "DELETE" Then
                        DD.D8 = ""
                        OutWrite = OutWrite & DD.D8 & AddDelimiter()
                    Else
                        DD.D8 = "" & row.Item("DeducteeCode")
                        OutWrite = OutWrite & DD.D8 & AddDelimiter()
                    End If


                    ' The previous PAN is empty for an added row. Otherwise it is the current PAN
                    ' when PANAvailableinC5 accepts it, or LastPanOfEmployee when it does not.
                    If row.Item("TypeofChange") = "ADD" Then
                        DD.D9 = ""
                        OutWrite = OutWrite & DD.D9 & AddDelimiter()
                    Else
                        If PANAvailableinC5(row.Item("PermanentAccountNumber")) Then
                            DD.D9 = row.Item("PermanentAccountNumber")
                        Else
                            DD.D9 = "" & row.Item("LastPanOfEmployee")
                        End If
                        OutWrite = OutWrite & DD.D9 & AddDelimiter()
                    End If
                    ' Both branches write the current PAN unchanged, without the cleaning the
                    ' newer layout applies.
                    If row.Item("TypeofChange") = "ADD" Then
                        DD.D10 = row.Item("PermanentAccountNumber")
                    Else
                        DD.D10 = row.Item("PermanentAccountNumber")
                    End If
                    OutWrite = OutWrite & DD.D10 & AddDelimiter()

                    ' AddZero is called with a length of 10 on the previous PAN reference for
                    ' every row except an added one.
                    If row.Item("TypeofChange") = "ADD" Then
                        DD.D11 = ""
                    Else
                        DD.D11 = AddZero("" & row.Item("LstPartyEmpPANRefNo"), 10)
                    End If

                    OutWrite = OutWrite & DD.D11 & AddDelimiter()

                    ' ADD and MODIFY use the current PanRefNo and DELETE uses the previous one.
                    ' Any other change type uses PanRefNo only when a previous reference exists
                    ' and is otherwise left empty.
                    If row.Item("TypeofChange") = "ADD" Or row.Item("TypeofChange") = "MODIFY" Then
                        DD.D12 = AddZero("" & row.Item("PanRefNo"), 10)
                    ElseIf row.Item("TypeofChange") = "DELETE" Then
                        DD.D12 = AddZero("" & row.Item("LstPartyEmpPANRefNo"), 10)
                    ElseIf Len(Trim("" & row.Item("LstPartyEmpPANRefNo"))) > 0 Then
                        DD.D12 = AddZero("" & row.Item("PanRefNo"), 10)
                    Else
                        DD.D12 = ""
                    End If
                    OutWrite = OutWrite & DD.D12 & AddDelimiter()

                    If row.Item("TypeofChange") = "DELETE" Then
                        DD.D13 = ""
                        OutWrite = OutWrite & DD.D13 & AddDelimiter()
                    Else
                        DD.D13 = ReplaceSplChr(row.Item("NameOfDeductee"))
                        OutWrite = OutWrite & DD.D13 & AddDelimiter()
                    End If
                    ' The query has already required TDS to be zero, so this field is written as
                    ' "0.00" for the rows reaching here.
                    DD.D14 = FormatNumber(Val("" & row.Item("TDS")), _
                              2, TriState.True, TriState.False, TriState.False)
                    OutWrite = OutWrite & DD.D14 & AddDelimiter()

                    ''Surcharge
                    DD.D15 = FormatNumber(Val("" & row.Item("Surcharge")), 2, TriState.True, TriState.False, TriState.False)
                    ' Surcharge and education cess follow the same two-decimal format, and Val
                    ' turns an empty cell into "0.00".
                    OutWrite = OutWrite & DD.D15 & AddDelimiter()


                    ''------ECess
                    DD.D16 = FormatNumber(Val("" & row.Item("EducationCess")), 2, TriState.True, TriState.False, TriState.False)
                    OutWrite = OutWrite & DD.D16 & AddDelimiter()

                    ''------TotalTaxDeducted
                    DD.D17 = FormatNumber(Val("" & row.Item("TotalAmountOfTaxDeducted")), _
                               2, TriState.True, TriState.False, TriState.False)
                    OutWrite = OutWrite & DD.D17 & AddDelimiter()

                    ' The previous total deducted is empty for ADD and formatted for every other
                    ' change type.
                    If row.Item("TypeofChange") = "ADD" Then
                        DD.D18 = ""
                        OutWrite = OutWrite & DD.D18 & AddDelimiter()
                    Else
                        DD.D18 = FormatNumber(Val("" & row.Item("LastTotalTaxDeducted")), _
                           2, TriState.True, TriState.False, TriState.False)
                        OutWrite = OutWrite & DD.D18 & AddDelimiter()
                    End If

                    ' Same split as in the newer layout: Val for added rows, and raw text straight
                    ' to FormatNumber for the rest.
                    If row.Item("TypeofChange") = "ADD" Then
                        DD.D19 = FormatNumber(Val("" & row.Item("TotalTaxDeposited")), _
                           2, TriState.True, TriState.False, TriState.False)
                        OutWrite = OutWrite & DD.D19 & AddDelimiter()
                    Else
                        DD.D19 = FormatNumber("" & row.Item("TotalTaxDeposited"), _
                           2, TriState.True, TriState.False, TriState.False)
                        OutWrite = OutWrite & DD.D19 & AddDelimiter()
                    End If


                    ' The previous total deposited is formatted from raw text for non-added rows
                    ' and stays empty for ADD.
                    If row.Item("TypeofChange") = "ADD" Then
                        DD.D20 = ""
                        OutWrite = OutWrite & DD.D20 & AddDelimiter()
                    Else
                        DD.D20 = FormatNumber("" & row.Item("LasttotalTaxDeposited"), _
                           2, TriState.True, TriState.False, TriState.False)
                        OutWrite = OutWrite & DD.D20 & AddDelimiter()
                    End If

                    '------BalanceRemitted
                    DD.D21 = ""
                    OutWrite = OutWrite & DD.D21 & AddDelimiter()


                    ' The payment amount and the payment date are both blank for DELETE.
                    If row.Item("TypeofChange") = "DELETE" Then
                        DD.D22 = ""
                        OutWrite = OutWrite & DD.D22 & AddDelimiter()
                    Else
                        DD.D22 = FormatNumber("" & row.Item("AmountofPaymentCredit"), _
                       2, TriState.True, TriState.False, TriState.False)
                        OutWrite = OutWrite & DD.D22 & AddDelimiter()

                    End If
                    If row.Item("TypeofChange") = "DELETE" Then
                        DD.D23 = ""
                        OutWrite = OutWrite & DD.D23 & AddDelimiter()
                    Else
                        DD.D23 = DateToText("" & row.Item("DateOnWhichAmountPaid"))
                        OutWrite = OutWrite & DD.D23 & AddDelimiter()
                    End If
                    If row.Item("TypeofChange") = "DELETE" Then
                        DD.D24 = ""
                        OutWrite = OutWrite & DD.D24 & AddDelimiter()
                    Else

                        ' The deduction date is written only when the formatted total deducted
                        ' reads above zero through Val, which works because that text has no
                        ' grouping commas.
                        If Val(DD.D17) > 0 Then
                            DD.D24 = DateToText("" & row.Item("DateOnWhicheTaxDeducted"))
                        Else
                            DD.D24 = ""
                        End If
                        OutWrite = OutWrite & DD.D24 & AddDelimiter()
                    End If
                    DD.D25 = ""
                    OutWrite = OutWrite & DD.D25 & AddDelimiter()

                    If row.Item("TypeofChange") = "DELETE" Then
                        DD.D26 = ""
                        OutWrite = OutWrite & DD.D26 & AddDelimiter()
                    Else
                        ' The rate is written to four decimals, as in the newer layout.
                        DD.D26 = FormatNumber(Val("" & row.Item("RateAtWhichTaxDeducted")), _
                      4, TriState.True, TriState.False, TriState.False)
                        OutWrite = OutWrite & DD.D26 & AddDelimiter()
                    End If

                    ''ReasonNonDeduction
                    DD.D27 = ""
                    OutWrite = OutWrite & DD.D27 & AddDelimiter()

                    ' paidByCashCheque is written only for years up to 2012 and only when the row
                    ' is not marked DELETE. From 2013 the field is always empty.
                    If AccYear > 2012 Then
                        DD.D28 = ""
                        OutWrite = OutWrite & DD.D28 & AddDelimiter()
                    Else

                        If row.Item("TypeofChange") = "DELETE" Then
                            DD.D28 = ""
                            OutWrite = OutWrite & DD.D28 & AddDelimiter()
                        Else
                            DD.D28 = row.Item("paidByCashCheque")
                            OutWrite = OutWrite & DD.D28 & AddDelimiter()
                        End If

                    End If
                    DD.D29 = ""
                    OutWrite = OutWrite & DD.D29 & AddDelimiter()
                    ' Same reason rule as the newer layout: for a "D" row, A, B and Y are blanked
                    ' and other reasons are kept.
                    If DD.D6 = "D" Then
                        If UCase("" & row.Item("ReasonForNonDeduction")) = "A" Or _
                        UCase("" & row.Item("ReasonForNonDeduction")) = "B" Or _
                        UCase("" & row.Item("ReasonForNonDeduction")) = "Y" Then
                            DD.D30 = ""
                        Else
                            DD.D30 = "" & row.Item("ReasonForNonDeduction")
                        End If

                    Else
                        DD.D30 = "" & row.Item("ReasonForNonDeduction")

                    End If
                    OutWrite = OutWrite & DD.D30 & AddDelimiter()
                    DD.D31 = ""
                    OutWrite = OutWrite & DD.D31 & AddDelimiter()

                    DD.D32 = ""
                    OutWrite = OutWrite & DD.D32 & AddDelimiter()

                    ' From 2013 a non-deleted row gets its section code from getSectionCode27 and
                    ' its CertificateNo. Earlier years leave both fields empty.
                    If AccYear > 2012 Then

                        If row.Item("TypeofChange") = "DELETE" Then
                            DD.D33 = ""
                            DD.D34 = ""
                        Else

                            DD.D33 = getSectionCode27(Trim(row.Item("section")))
                            DD.D34 = row.Item("CertificateNo")

                        End If
                    Else

                        DD.D33 = ""
                        DD.D34 = ""

                    End If

                    OutWrite = OutWrite & DD.D33 & AddDelimiter()
                    OutWrite = OutWrite & DD.D34 & AddDelimiter()

                    ' From 2013 the next four values are TDSCODE, the looked-up remittance code,
                    ' AckNoForm15CA and the looked-up country code. Deleted rows and earlier years
                    ' get them empty.
                    If AccYear > 2012 Then


                        If row.Item("TypeofChange") = "DELETE" Then
                            DD.D35 = ""
                            DD.D36 = ""
                            DD.D37 = ""
                            DD.D38 = ""
                        Else
                            DD.D35 = Trim("" & row.Item("TDSCODE"))
                            DD.D36 = getRemittanceCode(Trim(row.Item("Remittancecode")))
                            DD.D37 = Trim(row.Item("AckNoForm15CA"))
                            DD.D38 = getCountryCode(row.Item("CountryCode"))
                        End If
                    Else
                        DD.D35 = ""
                        DD.D36 = ""
                        DD.D37 = ""
                        DD.D38 = ""
                    End If

                    ' Only three of these four values are appended now. The thirty-eighth is
                    ' appended later, ahead of the contact fields.
                    OutWrite = OutWrite & DD.D35 & AddDelimiter()
                    OutWrite = OutWrite & DD.D36 & AddDelimiter()

                    OutWrite = OutWrite & DD.D37 & AddDelimiter()

                    ' The address is built the same way as in the newer layout, but the PIN is
                    ' always appended, so a PIN of 0 stays in the text.
                    If AccYear >= 2016 Then

                        strCchln = ""
                        strCchln = Trim("" & row.Item("NameOfPremises"))
                        strCchln = Trim(strCchln)
                        strCchln = strCchln & " " & Trim("" & row.Item("RoadStreetLane"))
                        strCchln = Trim(strCchln)
                        strCchln = strCchln & " " & Trim("" & row.Item("AreaLocality"))
                        strCchln = Trim(strCchln)
                        strCchln = strCchln & " " & Trim("" & row.Item("TownDistrictCity"))
                        strCchln = Trim(strCchln)
                        strCchln = strCchln & " " & Trim("" & row.Item("State"))
                        strCchln = Trim(strCchln)
                        strCchln = strCchln & " " & Trim("" & row.Item("pin"))
                        strCchln = Trim(strCchln)


                        ' A placeholder PAN fills email, contact, the address and TIN_UID. Unlike
                        ' the newer layout, ReplaceSplChr is not applied to these values.
                        If AccYear >= 2016 And (Trim(row.Item("PermanentAccountNumber")) = "PANNOTAVBL" Or _
                        Trim(row.Item("PermanentAccountNumber")) = "PANINVALID" Or Trim(row.Item("PermanentAccountNumber")) = "PANAPPLIED") Then
                            DD.D39 = Trim("" & row.Item("EmailId"))
                            DD.D40 = Trim("" & row.Item("ContactNo"))
                            DD.D41 = strCchln
                            DD.D42 = Trim("" & row.Item("TIN_UID"))

                            If row.Item("section") = "194N" Then
                                If Val("" & row.Item("AmountCash_Withdrawal")) > 0 Then
                                    DD.D43 = FormatNumber(Val("" & row.Item("AmountCash_Withdrawal")), _
                                          2, TriState.True, TriState.False, TriState.False)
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
                            ' TAXATION_115BAC is written from AccYear 2023 onward and left empty
                            ' before that.
                            If AccYear >= 2023 Then
                                DD.D49 = Trim("" & row.Item("TAXATION_115BAC"))
                            Else
                                DD.D49 = ""
                            End If
                            DD.D50 = ""
                            DD.D51 = ""
                            DD.D52 = ""
                            DD.D53 = ""
                        Else
                            ' A real PAN leaves the four contact fields empty, but the cash
                            ' withdrawal and 2023 fields are still worked out.
                            DD.D39 = ""
                            DD.D40 = ""
                            DD.D41 = ""
                            DD.D42 = ""
                            If row.Item("section") = "194N" Then
                                If Val("" & row.Item("AmountCash_Withdrawal")) > 0 Then
                                    DD.D43 = FormatNumber(Val("" & row.Item("AmountCash_Withdrawal")), _
                                          2, TriState.True, TriState.False, TriState.False)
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
                            If AccYear >= 2023 Then
                                DD.D49 = Trim("" & row.Item("TAXATION_115BAC"))
                            Else
                                DD.D49 = ""
                            End If
                            DD.D50 = ""
                            DD.D51 = ""
                            DD.D52 = ""
                            DD.D53 = ""

                        End If
                    Else
                        ' Years before 2016 also leave the contact fields empty.
                        DD.D39 = ""
                        DD.D40 = ""
                        DD.D41 = ""
                        DD.D42 = ""
                        If row.Item("section") = "194N" Then
                            If Val("" & row.Item("AmountCash_Withdrawal")) > 0 Then
                                DD.D43 = FormatNumber(Val("" & row.Item("AmountCash_Withdrawal")), _
                                      2, TriState.True, TriState.False, TriState.False)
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
                        If AccYear >= 2023 Then
                            DD.D49 = Trim("" & row.Item("TAXATION_115BAC"))
                        Else
                            DD.D49 = ""
                        End If
                        DD.D50 = ""
                        DD.D51 = ""
                        DD.D52 = ""
                        DD.D53 = ""
                    End If        'FOR F/Y 2015-16 


                    ' The cash withdrawal value and the fields up to the fifty-third are set again
                    ' here with the same rules, whichever branch ran above. These are the values
                    ' the line receives.
                    If row.Item("section") = "194N" Then
                        If Val("" & row.Item("AmountCash_Withdrawal")) > 0 Then
                            DD.D43 = FormatNumber(Val("" & row.Item("AmountCash_Withdrawal")), _
                                  2, TriState.True, TriState.False, TriState.False)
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
                    If AccYear >= 2023 Then
                        DD.D49 = Trim("" & row.Item("TAXATION_115BAC"))
                    Else
                        DD.D49 = ""
                    End If
                    DD.D50 = ""
                    DD.D51 = ""
                    DD.D52 = ""
                    DD.D53 = ""


                    ' Appends the delayed thirty-eighth value and then every field up to the
                    ' fifty-second, each followed by a delimiter.
                    OutWrite = OutWrite & DD.D38 & AddDelimiter()
                    OutWrite = OutWrite & DD.D39 & AddDelimiter()
                    OutWrite = OutWrite & DD.D40 & AddDelimiter()
                    OutWrite = OutWrite & DD.D41 & AddDelimiter()
                    OutWrite = OutWrite & DD.D42 & AddDelimiter()
                    OutWrite = OutWrite & DD.D43 & AddDelimiter()
                    OutWrite = OutWrite & DD.D44 & AddDelimiter()
                    OutWrite = OutWrite & DD.D45 & AddDelimiter()
                    OutWrite = OutWrite & DD.D46 & AddDelimiter()
                    OutWrite = OutWrite & DD.D47 & AddDelimiter()
                    OutWrite = OutWrite & DD.D48 & AddDelimiter()
                    OutWrite = OutWrite & DD.D49 & AddDelimiter()
                    OutWrite = OutWrite & DD.D50 & AddDelimiter()
                    OutWrite = OutWrite & DD.D51 & AddDelimiter()
                    OutWrite = OutWrite & DD.D52 & AddDelimiter()


                    ' Unlike the newer layout, the last field also gets a delimiter before
                    ' xplaceHidetxt and the line break.
                    OutWrite = xplaceHidetxt(OutWrite & DD.D53 & AddDelimiter) & Environment.NewLine

                End If

                ' Lines pile up in sb and go to sw_txt in blocks, which keeps the number of writes
                ' small for large tables.
                sb.Append(OutWrite)
                ' The check runs before i is incremented. The first write happens after 10001
                ' lines, and later writes happen after every 10000, because i restarts at 0 and is
                ' raised to 1 straight after each write.
                If i = 10000 Then
                    i = 0
                    sw_txt.Write(sb)
                    sb.Clear()
                End If
                i = i + 1
            End If ' ADD ON 15.09.2016 BECAUSE AMOUNT ALWAYS COMES POSITIVE even we ticks negative.
        Next

        ' Writes whatever is still buffered once the loop ends, including nothing when no row was
        ' selected. If the loop ends with i at 10000, this write does not happen and the buffered
        ' lines stay in sb.
        If i < 10000 Then
            i = 0
            sw_txt.Write(sb)
            sb.Clear()
        End If
        ' After the final write sb has just been cleared, so the return value is empty and the
        ' lines reach the output only through sw_txt. The string is non-empty only when the final
        ' write was skipped.
        Return sb.ToString()

    End Function

#End Region

End Class
