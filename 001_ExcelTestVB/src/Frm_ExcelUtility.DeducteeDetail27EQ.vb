' Writes the deductee ("DD") lines of one challan into the 27EQ text return. Each row of
' DT_DeducteeDetails whose ChallanSerialNo equals ChallanNo becomes one delimited line, built
' field by field in the shared DD object, buffered in a StringBuilder and written in batches to
' the shared writer sw_txt. AccYear picks one of two line layouts: 2026 and later, or earlier. In
' the earlier layout, several fields also depend on 2012, 2017 and 2023. The running line number
' iLineCount lives on the form and grows across calls, so challans have to be written in file
' order. When a qualifying zero-TDS row exists and this call carries the highest challan serial, a
' nil-deductee line from CreateNilDeducteeDetail27EQ follows the rows; on any error a message box
' is shown and Nothing is returned.
Imports Brasatia.ExcelTraces
Imports Microsoft.Office.Interop
Imports Brasatia.ExcelSearch
Imports System.Text

Imports System.Data.SqlClient


Imports WINExcel = Microsoft.Office.Interop.Excel
Imports WINExcelChart = Microsoft.Office.Interop.Excel.Chart
Imports System.Net.Mail
Imports DevExpress.Spreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ChallanNo selects the rows to write. RecordNumber is copied into every line (D5 in the newer
    ''' layout, D4 in the older one) and is also compared with the highest challan serial to decide
    ''' on the nil line. AccYear is read as a number both for the layout choice and for the
    ''' year-gated fields.
    ''' </summary>
    Private Function CreateDeducteeDetail27EQ(ByVal ChallanNo As Double, ByVal RecordNumber As Double, ByVal AccYear As String, ByVal TotalNoChallan As Double) As String
        Dim Text, Txt As String
        Dim StringBuilder As New StringBuilder
        ' Counts rows appended to the buffer since the last flush, not characters; it drives the
        ' 50000-row batching below.
        Dim TextLength As Double = 0
        Dim Fs As Scripting.FileSystemObject
        Fs = New Scripting.FileSystemObject
        ' Ends up holding the serial number of the last row written for this challan, which is
        ' handed to CreateNilDeducteeDetail27EQ; it stays 0 when the challan has no rows.
        Dim DeducteeSerialNo As Integer = 0
        ' Declared outside the loop so the Catch block can still name the row being processed, or
        ' the last row once the loop has finished.
        Dim Deductee As DataRow
        Dim dblCheckRecordNumber As Double

        DeducteeSerialNo = 0
        Try
            ' Scans the whole table, not only this challan, for a non-MODIFY row with zero TDS.
            ' The method only ever sets isChallanWithNil to True and never back to False. Field(Of
            ' Decimal) throws on a DBNull TDS, which ends in the Catch block.
            For Each Deductee1 As DataRow In (From D In DT_DeducteeDetails Where D.Field(Of String)("TypeofChange") <> "MODIFY" And D.Field(Of Decimal)("TDS") = 0 Select D)
                If Deductee1.Item("TDS") = 0 Then
                    isChallanWithNil = True
                    Exit For
                End If
            Next
            ' Highest ChallanSerialNo among rows with a non-empty TypeofChange. Val turns the text
            ' into a number, giving 0 when it has no leading digits. It is compared with
            ' RecordNumber after the loop so that only the matching call appends the nil line.
            dblCheckRecordNumber = Val(NullCheckString(DT_DeducteeDetails.Compute("MAX(ChallanSerialNo)", "TypeofChange <> ''")))

            '0.	S. No. 1 (3 length) : -Serially choose line no – Start from 1 to N.
            If ChallanNo = 3 Then Text = ""
            ' The rows of this challan in Identifier order: MODIFY (1), ADD (2), then the others.
            For Each Deductee In (From P In DT_DeducteeDetails Where P.Field(Of Decimal)("ChallanSerialNo") = ChallanNo Order By P.Field(Of Integer)("Identifier") Select P)
                If Deductee.Item("ChallanSerialNo") = ChallanNo Then
                    ' Each row starts from an empty line; Text is the text of one record only.
                    Text = ""
                    ' The first field is this running counter, so the numbers continue from
                    ' whatever the earlier calls on the form have written.
                    iLineCount = iLineCount + 1
                    If iLineCount = 192893 Then
                        Text = ""
                    End If
                    '1.	S. No. 1 (2 length) : ‘DD’ – (Detail of Collectee).
                    If Val(AccYear) >= 2026 Then
                        DD.D1 = iLineCount
                        Text = Text + DD.D1 + AddDelimiter
                        DD.D2 = "DD"
                        Text = Text + DD.D2 + AddDelimiter
                        DD.D3 = CountBatchNumber
                        Text = Text + DD.D3 + AddDelimiter
                        ' ADD rows take a new serial from getMaxDeducteeRecord for their challan;
                        ' every other change type keeps the SerialNo already stored on the row.
                        If Deductee.Item("TypeofChange") = "ADD" Then
                            DD.D4 = getMaxDeducteeRecord(Deductee.Item("ChallanSerialNo"))
                        Else
                            DD.D4 = Deductee.Item("SerialNo")
                        End If
                        ' Val of the field text keeps the serial numeric for the nil line; a
                        ' non-numeric serial gives 0.
                        DeducteeSerialNo = Val(DD.D4)

                        Text = Text + DD.D4 + AddDelimiter
                        DD.D5 = RecordNumber
                        Text = Text + DD.D5 + AddDelimiter
                        ' Change flag: MODIFY gives U, DELETE gives D, ADD gives A, and any other
                        ' or empty TypeofChange gives an empty field.
                        If Deductee.Item("TypeofChange") = "MODIFY" Then
                            DD.D6 = "U"
                            Text = Text + DD.D6 + AddDelimiter
                        ElseIf Deductee.Item("TypeofChange") = "DELETE" Then
                            DD.D6 = "D"
                            Text = Text + DD.D6 + AddDelimiter
                        ElseIf Deductee.Item("TypeofChange") = "ADD" Then
                            DD.D6 = "A"
                            Text = Text + DD.D6 + AddDelimiter
                        Else
                            DD.D6 = ""
                            Text = Text + DD.D6 + AddDelimiter
                        End If
                        ' D7 is empty for ADD and the previous PAN for MODIFY. For the other types
                        ' it is the current PAN when PANAvailableinC5 accepts the value after
                        ' SpaceReplace, and otherwise the previous PAN, upper-cased in both cases.
                        If Deductee.Item("TypeofChange") = "ADD" Then
                            DD.D7 = ""
                        ElseIf Deductee.Item("TypeofChange") = "MODIFY" Then
                            DD.D7 = "" & Deductee.Item("LastPanOfEmployee").Trim.ToUpper
                        Else
                            If PANAvailableinC5(SpaceReplace(Deductee.Item("PermanentAccountNumber"))) = True Then
                                DD.D7 = SpaceReplace(Deductee.Item("PermanentAccountNumber")).Trim.ToUpper
                            Else
                                DD.D7 = "" & Deductee.Item("LastPanOfEmployee").Trim.ToUpper
                            End If
                        End If
                        Text = Text + DD.D7 + AddDelimiter
                        ' D8 is always the current PAN for ADD; for the other types it follows the
                        ' same rule as D7, falling back to LastPanOfEmployee.
                        If Deductee.Item("TypeofChange") = "ADD" Then
                            DD.D8 = SpaceReplace(Deductee.Item("PermanentAccountNumber")).Trim.ToUpper
                        Else
                            If PANAvailableinC5(SpaceReplace(Deductee.Item("PermanentAccountNumber"))) = True Then
                                DD.D8 = SpaceReplace(Deductee.Item("PermanentAccountNumber")).Trim.ToUpper
                            Else
                                DD.D8 = "" & Deductee.Item("LastPanOfEmployee").Trim.ToUpper
                            End If
                        End If
                        Text = Text + DD.D8 + AddDelimiter
                        ' Deleted rows carry no name; otherwise the name passes through
                        ' ReplaceSplChr before it goes into the line.
                        If Deductee.Item("TypeofChange") = "DELETE" Then
                            DD.D9 = ""
                        Else

                            DD.D9 = ReplaceSplChr("" & Deductee.Item("NameOfDeductee"))
                        End If
                        Text = Text + DD.D9 + AddDelimiter
                        '0.	S. No. 10 (10 length) : -“”.
                        DD.D10 = ""
                        Text = Text + DD.D10 + AddDelimiter
                        '0.	S. No. 11 (1 length) : 
                        DD.D11 = Trim(Deductee.Item("CollecteeNonResident"))
                        Text = Text + DD.D11 + AddDelimiter

                        '0.	S. No. 12 (20 length) : “”  
                        DD.D12 = Trim("" & Deductee.Item("DeducteeCode"))
                        Text = Text + DD.D12 + AddDelimiter
                        DD.D13 = ""
                        Text = Text + DD.D13 + AddDelimiter

                        '0.	S. No. 14 (1 length) : 
                        DD.D14 = Trim(Deductee.Item("TAXATION_115BAC"))
                        Text = Text + DD.D14 + AddDelimiter
                        DD.D15 = Trim(Deductee.Item("CodeNewITAct"))
                        Text = Text + DD.D15 + AddDelimiter

                        'SR No 16 14Q
                        DD.D16 = ""
                        Text = Text + DD.D16 + AddDelimiter

                        'SR No.17 14Q
                        DD.D17 = ""
                        Text = Text + DD.D17 + AddDelimiter

                        'SR No.18 14Q
                        DD.D18 = "Y"
                        Text = Text + DD.D18 + AddDelimiter
                        If Deductee.Item("TypeofChange") = "DELETE" Then
                            DD.D19 = ""

                            Text = Text + DD.D19 + AddDelimiter
                        Else
                            ' Deleted rows leave the payment date empty; otherwise DateToText
                            ' formats the stored value.
                            DD.D19 = DateToText("" & Deductee.Item("DateOnWhichAmountPaid"))
                            Text = Text + DD.D19 + AddDelimiter
                        End If

                        If Deductee.Item("TypeofChange") = "DELETE" Then
                            DD.D20 = ""
                            Text = Text + DD.D20 + AddDelimiter
                        Else
                            ' Two decimals with a leading zero, a minus sign rather than brackets
                            ' and no digit grouping: 12345.6 becomes "12345.60", 0.5 becomes
                            ' "0.50" and an empty value becomes "0.00" through Val.
                            DD.D20 = FormatNumber(Val("" & Deductee.Item("AmountofPaymentCredit")), 2, TriState.True, TriState.False, TriState.False)
                            Text = Text + DD.D20 + AddDelimiter
                        End If

                        ' DBNullToStr lets a DBNull indicator through as text instead of failing
                        ' the concatenation.
                        DD.D21 = DBNullToStr(Deductee.Item("GrossingUpIndicator"))
                        Text = Text + DD.D21 + AddDelimiter

                        DD.D22 = ""
                        Text = Text + DD.D22 + AddDelimiter
                        DD.D23 = ""
                        Text = Text + DD.D23 + AddDelimiter

                        DD.D24 = FormatNumber(Val("" & Deductee.Item("TotalAmountOfTaxDeducted")), 2, TriState.True, TriState.False, TriState.False)
                        Text = Text + DD.D24 + AddDelimiter

                        ' ADD goes through Val, so empty or non-numeric text becomes "0.00". The
                        ' other types pass the raw text to FormatNumber, where empty text raises a
                        ' conversion error that ends in the Catch block.
                        If Deductee.Item("TypeofChange") = "ADD" Then
                            DD.D25 = FormatNumber(Val("" & Deductee.Item("TotalTaxDeposited")), 2, TriState.True, TriState.False, TriState.False)
                            Text = Text + DD.D25 + AddDelimiter
                        Else
                            DD.D25 = FormatNumber("" & Deductee.Item("TotalTaxDeposited"), 2, TriState.True, TriState.False, TriState.False)
                            Text = Text + DD.D25 + AddDelimiter
                        End If

                        ' Additions have no earlier filing, so the previous tax-deducted amount is
                        ' left empty for them.
                        If Deductee.Item("TypeofChange") = "ADD" Then
                            DD.D26 = ""
                            Text = Text + DD.D26 + AddDelimiter
                        Else
                            DD.D26 = FormatNumber(Val("" & Deductee.Item("LastTotalTaxDeducted")), 2, TriState.True, TriState.False, TriState.False)
                            Text = Text + DD.D26 + AddDelimiter
                        End If

                        ' The tax-deduction date is empty for deletes and for rows with no stored
                        ' date, so DateToText only sees non-empty values.
                        If Deductee.Item("TypeofChange") = "DELETE" Then
                            DD.D27 = ""
                        ElseIf Deductee.Item("DateOnWhicheTaxDeducted").ToString <> "" Then
                            DD.D27 = DateToText("" & Deductee.Item("DateOnWhicheTaxDeducted"))
                        Else
                            DD.D27 = ""
                        End If
                        Text = Text + DD.D27 + AddDelimiter

                        If Deductee.Item("TypeofChange") = "DELETE" Then
                            DD.D28 = ""
                            Text = Text + DD.D28 + AddDelimiter
                        Else
                            ' The rate keeps four decimals: 1 becomes "1.0000" and 0.75 becomes
                            ' "0.7500".
                            DD.D28 = FormatNumber(Val("" & Deductee.Item("RateAtWhichTaxDeducted")), 4, TriState.True, TriState.False, TriState.False)
                            Text = Text + DD.D28 + AddDelimiter
                        End If

                        DD.D29 = ""
                        Text = Text + DD.D29 + AddDelimiter

                        DD.D30 = ""
                        Text = Text + DD.D30 + AddDelimiter

                        DD.D31 = ""
                        Text = Text + DD.D31 + AddDelimiter

                        ' For deleted rows, reason codes A, B and Y in either case are dropped.
                        ' Every other code, and every code on non-deleted rows, is copied as
                        ' stored.
                        If DD.D6 = "D" Then
                            If UCase("" & Deductee.Item("ReasonForNonDeduction")) = "A" Or UCase("" & Deductee.Item("ReasonForNonDeduction")) = "B" Or UCase("" & Deductee.Item("ReasonForNonDeduction")) = "Y" Then
                                DD.D32 = ""
                            Else
                                DD.D32 = "" & Deductee.Item("ReasonForNonDeduction")
                            End If
                        Else
                            DD.D32 = "" & Deductee.Item("ReasonForNonDeduction")
                        End If
                        Text = Text + DD.D32 + AddDelimiter
                        ' AccYear is a string compared with a number here, so it is converted
                        ' numerically: "2013" passes and "2012" does not. Text that does not
                        ' convert raises an error caught below.
                        If AccYear > 2012 Then
                            If Deductee.Item("TypeofChange") = "DELETE" Then
                                DD.D33 = ""
                            Else
                                DD.D33 = Deductee.Item("CertificateNo")
                            End If

                        Else
                            DD.D33 = ""
                        End If
                        Text = Text + DD.D33 + AddDelimiter

                        DD.D34 = ""
                        Text = Text + DD.D34 + AddDelimiter

                        DD.D35 = ""
                        Text = Text + DD.D35 + AddDelimiter

                        DD.D36 = ""
                        Text = Text + DD.D36 + AddDelimiter

                        DD.D37 = ""
                        Text = Text + DD.D37 + AddDelimiter

                        DD.D38 = ""
                        Text = Text + DD.D38 + AddDelimiter

                        DD.D39 = ""
                        Text = Text + DD.D39 + AddDelimiter

                        DD.D40 = ""
                        Text = Text + DD.D40 + AddDelimiter

                        DD.D41 = ""
                        Text = Text + DD.D41 + AddDelimiter

                        If Deductee.Item("TypeofChange") = "ADD" Then
                            DD.D42 = ""
                            Text = Text + DD.D42 + AddDelimiter
                        Else
                            ' Like D25 for non-ADD rows, the raw text goes to FormatNumber, so an
                            ' empty previous deposit raises a conversion error.
                            DD.D42 = FormatNumber("" & Deductee.Item("LasttotalTaxDeposited"), 2, TriState.True, TriState.False, TriState.False)
                            Text = Text + DD.D42 + AddDelimiter
                        End If

                        DD.D43 = ""
                        Text = Text + DD.D43 + AddDelimiter

                        DD.D44 = ""
                        Text = Text + DD.D44 + AddDelimiter

                        DD.D45 = ""
                        Text = Text + DD.D45
                        Text = Text + DD.D46
                        Text = Text + DD.D47
                        Text = Text + DD.D48
                        Text = Text + DD.D49
                        Text = Text + DD.D50
                        Text = Text + DD.D51
                        Text = Text + DD.D52
                        ' The whole line passes through xplaceHidetxt before the line break is
                        ' added.
                        Text = xplaceHidetxt(Text) & Environment.NewLine

                    Else
                        ' In the older layout the challan record number comes before the deductee
                        ' serial, the reverse of the newer layout.
                        DD.D1 = iLineCount
                        Text = Text + DD.D1 + AddDelimiter
                        DD.D2 = "DD"
                        Text = Text + DD.D2 + AddDelimiter
                        DD.D3 = CountBatchNumber
                        Text = Text + DD.D3 + AddDelimiter
                        DD.D4 = RecordNumber
                        Text = Text + DD.D4 + AddDelimiter

                        If Deductee.Item("ChallanSerialNo") = 8 Or Deductee.Item("ChallanSerialNo") = 9 Then
                            If Deductee.Item("TypeofChange") = "ADD" Then
                            End If

                        End If

                        '3.	S. No. 5 (3 length) : Serially choose record number.
                        If Deductee.Item("TypeofChange") = "ADD" Then
                            ' Same serial rule as in the newer layout: a fresh number for ADD and
                            ' the stored SerialNo otherwise.
                            DD.D5 = getMaxDeducteeRecord(Deductee.Item("ChallanSerialNo"))
                        Else
                            DD.D5 = Deductee.Item("SerialNo")
                        End If
                        DeducteeSerialNo = Val(DD.D5)
                        Text = Text + DD.D5 + AddDelimiter

                        If Deductee.Item("TypeofChange") = "MODIFY" Then
                            DD.D6 = "U"
                            Text = Text + DD.D6 + AddDelimiter
                        ElseIf Deductee.Item("TypeofChange") = "DELETE" Then
                            DD.D6 = "D"
                            Text = Text + DD.D6 + AddDelimiter
                        ElseIf Deductee.Item("TypeofChange") = "ADD" Then
                            DD.D6 = "A"
                            Text = Text + DD.D6 + AddDelimiter
                        Else
                            DD.D6 = ""
                            Text = Text + DD.D6 + AddDelimiter
                        End If
                        '6.	S. No. 7 (10 length) : ‘0000000000’ – (Create a dummy record).
                        DD.D7 = ""
                        Text = Text + DD.D7 + AddDelimiter
                        '7.	S. No. 8 (20 length) : -“Deductee Code” from C5.
                        If Deductee.Item("TypeofChange") = "DELETE" Then
                            DD.D8 = ""
                            Text = Text + DD.D8 + AddDelimiter
                        Else
                            DD.D8 = Trim("" & Deductee.Item("DeducteeCode"))
                            Text = Text + DD.D8 + AddDelimiter
                        End If
                        '8.	S. No. 10 (10 length) : -For Modification:-Modification Fields of Collectee PAN (Left allign with Blank).	
                        '                      - For Normal Challan:-Collectee PAN get from C5 ‘PAN No’ variable of Deductee Array (Left allign with Blank).
                        If Deductee.Item("TypeofChange") = "ADD" Then
                            DD.D9 = ""
                            Text = Text + DD.D9 + AddDelimiter
                        Else
                            If PANAvailableinC5(SpaceReplace(Deductee.Item("PermanentAccountNumber"))) = True Then
                                DD.D9 = SpaceReplace(Deductee.Item("PermanentAccountNumber")).Trim.ToUpper
                            Else
                                DD.D9 = "" & Deductee.Item("LastPanOfEmployee").Trim.ToUpper
                            End If
                            Text = Text + DD.D9 + AddDelimiter
                        End If

                        ' Both branches give the same value, so D10 is always the current PAN
                        ' after SpaceReplace, upper-cased.
                        If Deductee.Item("TypeofChange") = "ADD" Then
                            DD.D10 = SpaceReplace(Deductee.Item("PermanentAccountNumber")).Trim.ToUpper
                        Else
                            DD.D10 = SpaceReplace(Deductee.Item("PermanentAccountNumber")).Trim.ToUpper
                        End If
                        Text = Text + DD.D10 + AddDelimiter
                        If Deductee.Item("TypeofChange") = "ADD" Then
                            DD.D11 = ""
                        Else
                            ' The earlier PAN reference number goes through AddZero with a length
                            ' of 10; additions leave it empty.
                            DD.D11 = AddZero("" & Deductee.Item("LstPartyEmpPANRefNo"), 10)
                        End If
                        Text = Text + DD.D11 + AddDelimiter


                        ' ADD and MODIFY always take the current reference number. DELETE takes
                        ' the earlier one only when it is non-empty. Any other type takes the
                        ' current number only when a trimmed earlier reference exists.
                        If Deductee.Item("TypeofChange") = "ADD" Or Deductee.Item("TypeofChange") = "MODIFY" Then
                            DD.D12 = AddZero(Deductee.Item("PanRefNo"), 10)
                        ElseIf Deductee.Item("TypeofChange") = "DELETE" Then
                            If Len("" & Deductee.Item("LstPartyEmpPANRefNo")) > 0 Then
                                DD.D12 = AddZero("" & Deductee.Item("LstPartyEmpPANRefNo"), 10)
                            Else
                                DD.D12 = ""
                            End If
                        Else
                            If Len(Trim("" & Deductee.Item("LstPartyEmpPANRefNo"))) > 0 Then
                                DD.D12 = AddZero(Deductee.Item("PanRefNo"), 10)
                            Else
                                DD.D12 = ""
                            End If
                        End If
                        Text = Text + DD.D12 + AddDelimiter
                        '8.	S. No. 12 (40 length) : -“Collectee name” from C5.
                        If Deductee.Item("TypeofChange") = "DELETE" Then
                            DD.D13 = ""
                            Text = Text + DD.D13 + AddDelimiter
                        Else
                            DD.D13 = ReplaceSplChr("" & Deductee.Item("NameOfDeductee"))
                            Text = Text + DD.D13 + AddDelimiter
                        End If

                        '0.	S. No. 14 (13 length) : - Total TDS get from C5 Total Tax Deducted.
                        DD.D14 = FormatNumber(Val("" & Deductee.Item("TDS")), 2, TriState.True, TriState.False, TriState.False)
                        Text = Text + DD.D14 + AddDelimiter

                        DD.D15 = FormatNumber(Val("" & Deductee.Item("Surcharge")), 2, TriState.True, TriState.False, TriState.False)
                        Text = Text + DD.D15 + AddDelimiter

                        DD.D16 = FormatNumber(Val("" & Deductee.Item("EducationCess")), 2, TriState.True, TriState.False, TriState.False)
                        Text = Text + DD.D16 + AddDelimiter

                        '0.	S. No. 17 (13 length) : -Take total Tax Deducted (Value should be in Rupees).
                        DD.D17 = FormatNumber(Val("" & Deductee.Item("TotalAmountOfTaxDeducted")), 2, TriState.True, TriState.False, TriState.False)
                        Text = Text + DD.D17 + AddDelimiter

                        ' Additions leave the previous total tax deducted empty; other types
                        ' report the earlier amount.
                        If Deductee.Item("TypeofChange") = "ADD" Then
                            '0.	S. No. 18 (13 length) : -Take total Tax Deducted for Addition.
                            DD.D18 = ""
                            Text = Text + DD.D18 + AddDelimiter
                        Else
                            '0.	S. No. 18 (13 length) : -Take total Tax Deducted for 14Q-Other Four Quarter.
                            DD.D18 = FormatNumber(Val("" & Deductee.Item("LastTotalTaxDeducted")), 2, TriState.True, TriState.False, TriState.False)
                            Text = Text + DD.D18 + AddDelimiter
                        End If

                        ' ADD reads the deposit through Val, so empty text gives "0.00". The other
                        ' types format the raw text, and empty text raises a conversion error.
                        If Deductee.Item("TypeofChange") = "ADD" Then
                            '0.	S. No. 19 (13 length) : -Take total Tax Deducted for Addition.
                            DD.D19 = FormatNumber(Val("" & Deductee.Item("TotalTaxDeposited")), 2, TriState.True, TriState.False, TriState.False)
                            Text = Text + DD.D19 + AddDelimiter
                        Else
                            '0.	S. No. 19 (13 length) : -Take total Tax Deducted for 14Q-Other Four Quarter.
                            DD.D19 = FormatNumber("" & Deductee.Item("TotalTaxDeposited"), 2, TriState.True, TriState.False, TriState.False)
                            Text = Text + DD.D19 + AddDelimiter
                        End If

                        If Deductee.Item("TypeofChange") = "ADD" Then
                            '0.	S. No. 20 (13 length) : -Take total Tax Deposited for Addition.
                            DD.D20 = ""
                            Text = Text + DD.D20 + AddDelimiter
                        Else
                            '0.	S. No. 19 (13 length) : -Take total Tax Deposited for 14Q-Other Four Quarter.
                            DD.D20 = FormatNumber("" & Deductee.Item("LasttotalTaxDeposited"), 2, TriState.True, TriState.False, TriState.False)
                            Text = Text + DD.D20 + AddDelimiter
                        End If

                        '0.	S. No. 21 (13 length) : -Take total Value of Purchase get from C5 & Total Amount.	
                        If Deductee.Item("TypeofChange") = "DELETE" Then
                            DD.D21 = ""
                        Else
                            DD.D21 = FormatNumber(Val("" & Deductee.Item("TotalValueofPurchases")), 2, TriState.True, TriState.False, TriState.False)
                        End If
                        ' Deleted rows leave the purchase value empty; all others format
                        ' TotalValueofPurchases to two decimals.
                        Text = Text + DD.D21 + AddDelimiter

                        If Deductee.Item("TypeofChange") = "DELETE" Then
                            '9.	S. No. 24 (13 length) : - Blank for Delete Type Challan.	
                            '                        - Take Amount of payment get from Detail Payment Form (Value should be in Rupees).
                            DD.D22 = ""
                            Text = Text + DD.D22 + AddDelimiter
                        Else
                            DD.D22 = FormatNumber(Val("" & Deductee.Item("AmountofPaymentCredit")), 2, TriState.True, TriState.False, TriState.False)
                            Text = Text + DD.D22 + AddDelimiter
                        End If

                        '9.	S. No. 23 (11 length) : - Blank for Delete Type Challan.	
                        '                        - Take Amount of payment get from Detail Payment Form (Value should be in Rupees).
                        If Deductee.Item("TypeofChange") = "DELETE" Then
                            DD.D23 = ""
                            Text = Text + DD.D23 + AddDelimiter
                        Else
                            DD.D23 = DateToText("" & Deductee.Item("DateOnWhichAmountPaid"))
                            Text = Text + DD.D23 + AddDelimiter
                        End If

                        '9.	S. No. 24 (11 length) : - Blank for Delete Type Challan.	
                        '                        - Take value from A212 of Detail Payment Form.
                        If Deductee.Item("TypeofChange") = "DELETE" Then
                            DD.D24 = ""
                            Text = Text + DD.D24 + AddDelimiter
                        Else
                            ' Val works here only because D17 was formatted without digit
                            ' grouping. "1500.00" reads as 1500 and the date is written, while
                            ' "0.00" or a negative amount leaves the date empty.
                            If Val(DD.D17) > 0 Then
                                '0.	S. No. 24 (11 length) : -11 Date Format ddMMyyyy (Date get from A212 of detail payment form).
                                DD.D24 = DateToText("" & Deductee.Item("DateOnWhicheTaxDeducted"))
                                Text = Text + DD.D24 + AddDelimiter
                            Else
                                DD.D24 = ""
                                Text = Text + DD.D24 + AddDelimiter
                            End If
                        End If

                        '0.	S. No. 25 (5 length) : ‘00000’ – (Create a dummy record). 
                        DD.D25 = ""
                        Text = Text + DD.D25 + AddDelimiter

                        If Deductee.Item("TypeofChange") = "DELETE" Then
                            DD.D26 = ""
                            Text = Text + DD.D26 + AddDelimiter
                        Else
                            DD.D26 = FormatNumber(Val("" & Deductee.Item("RateAtWhichTaxDeducted")), 4, TriState.True, TriState.False, TriState.False)
                            Text = Text + DD.D26 + AddDelimiter
                        End If

                        '11.	S. No. 27 (20 length) : ‘00000000000000000000’ – (Create a dummy record).
                        DD.D27 = ""
                        Text = Text + DD.D27 + AddDelimiter

                        '12.	S. No. 28 (1 length) : ‘0’ – (Create a dummy Record).	
                        If AccYear > 2012 Then
                            DD.D28 = ""
                            Text = Text + DD.D28 + AddDelimiter
                        Else
                            If Deductee.Item("TypeofChange") = "DELETE" Then
                                DD.D28 = ""
                                Text = Text + DD.D28 + AddDelimiter
                            Else
                                DD.D28 = "" & Deductee.Item("paidByCashCheque")
                                Text = Text + DD.D28 + AddDelimiter
                            End If

                        End If

                        '0.	S. No. 29 (25 length) : ‘' – (Create a dummy record).  
                        DD.D29 = ""
                        Text = Text + DD.D29 + AddDelimiter

                        If DD.D6 = "D" Then
                            If UCase("" & Deductee.Item("ReasonForNonDeduction")) = "A" Or UCase("" & Deductee.Item("ReasonForNonDeduction")) = "B" Or UCase("" & Deductee.Item("ReasonForNonDeduction")) = "Y" Then
                                DD.D30 = ""
                            Else
                                DD.D30 = "" & Deductee.Item("ReasonForNonDeduction")
                            End If
                        Else
                            DD.D30 = "" & Deductee.Item("ReasonForNonDeduction")
                        End If
                        Text = Text + DD.D30 + AddDelimiter
                        ' From 2017 on, these fields are filled only when the PAN is one of the
                        ' three placeholder values PANAPPLIED, PANINVALID or PANNOTAVBL. D31 then
                        ' holds the non-resident flag, and D32 holds the permanent-establishment
                        ' value only when that flag is "Y".
                        If AccYear >= 2017 Then
                            If Deductee.Item("PermanentAccountNumber") = "PANAPPLIED" Or Deductee.Item("PermanentAccountNumber") = "PANINVALID" Or Deductee.Item("PermanentAccountNumber") = "PANNOTAVBL" Then
                                If Trim("" & Deductee.Item("CollecteeNonResident")) = "Y" Then
                                    DD.D31 = Trim("" & Deductee.Item("CollecteeNonResident"))
                                    DD.D32 = Trim("" & Deductee.Item("Permanent_Establishment_India"))
                                    Text = Text + DD.D31 + AddDelimiter
                                    Text = Text + DD.D32 + AddDelimiter
                                Else

                                    DD.D31 = Trim("" & Deductee.Item("CollecteeNonResident"))
                                    DD.D32 = ""
                                    Text = Text + DD.D31 + AddDelimiter
                                    Text = Text + DD.D32 + AddDelimiter
                                End If

                            Else
                                DD.D31 = ""
                                Text = Text + DD.D31 + AddDelimiter
                                DD.D32 = ""
                                Text = Text + DD.D32 + AddDelimiter

                            End If
                        Else
                            DD.D31 = ""
                            Text = Text + DD.D31 + AddDelimiter
                            DD.D32 = ""
                            Text = Text + DD.D32 + AddDelimiter
                        End If
                        ' From 2013 on, non-deleted rows carry the section code and certificate
                        ' number; deleted rows and earlier years leave both empty.
                        If AccYear > 2012 Then
                            If Deductee.Item("TypeofChange") = "DELETE" Then
                                DD.D33 = ""
                                DD.D34 = ""
                            Else
                                DD.D33 = Trim(Deductee.Item("section"))
                                DD.D34 = Deductee.Item("CertificateNo")
                            End If

                        Else
                            DD.D33 = ""
                            DD.D34 = ""
                        End If
                        Text = Text + DD.D33 + AddDelimiter
                        Text = Text + DD.D34 + AddDelimiter

                        ' D35 is filled only for reason codes F and G: "Y" when whetherTDSDeducted
                        ' is YES or Y in any case, "N" otherwise.
                        If (Trim("" & Deductee.Item("ReasonForNonDeduction"))).ToUpper = "F" Or (Trim("" & Deductee.Item("ReasonForNonDeduction"))).ToUpper = "G" Then
                            If (Trim("" & Deductee.Item("whetherTDSDeducted"))).ToUpper = "YES" Or (Trim("" & Deductee.Item("whetherTDSDeducted"))).ToUpper = "Y" Then
                                DD.D35 = "Y"
                            Else
                                DD.D35 = "N"
                            End If
                        Else
                            DD.D35 = ""
                        End If

                        ' The challan number and payment date are filled whenever
                        ' whetherTDSDeducted is YES or Y, whatever the reason code. An empty
                        ' DateofPaymentforFG gives an empty date, and CDate raises an error when
                        ' it is not a date.
                        If (Trim("" & Deductee.Item("whetherTDSDeducted"))).ToUpper = "YES" Or (Trim("" & Deductee.Item("whetherTDSDeducted"))).ToUpper = "Y" Then
                            DD.D36 = PreAddZero(Trim("" & Deductee.Item("ChallanNumberforFG")), 5)
                            ' CDate parses the stored date under the current culture. A value read
                            ' as 5 March 2024 becomes "05032024", with any "/", "\" or "-" then
                            ' stripped.
                            Dim D371 As String = If(Trim("" & Deductee.Item("DateofPaymentforFG")) = "", "", CDate("" & Deductee.Item("DateofPaymentforFG")).ToString("ddMMyyyy"))
                            DD.D37 = Replace(CStr(Replace(CStr(Replace(D371, "/", "")), "\", "")), "-", "")
                        Else
                            DD.D36 = ""
                            DD.D37 = ""
                        End If
                        DD.D38 = ""
                        Text = Text + DD.D35 + AddDelimiter
                        Text = Text + DD.D36 + AddDelimiter
                        Text = Text + DD.D37 + AddDelimiter
                        Text = Text + DD.D38 + AddDelimiter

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
                        ' Only from 2023 on does D49 carry the TAXATION_115BAC value; the other
                        ' fields from D38 to D53 are always empty in this layout.
                        If AccYear >= 2023 Then
                            DD.D49 = Trim("" & Deductee.Item("TAXATION_115BAC"))
                        Else
                            DD.D49 = ""
                        End If
                        DD.D50 = ""
                        DD.D51 = ""
                        DD.D52 = ""
                        DD.D53 = ""
                        Text = Text + DD.D39 + AddDelimiter
                        Text = Text + DD.D40 + AddDelimiter
                        Text = Text + DD.D41 + AddDelimiter
                        Text = Text + DD.D42 + AddDelimiter
                        Text = Text + DD.D43 + AddDelimiter
                        Text = Text + DD.D44 + AddDelimiter
                        Text = Text + DD.D45 + AddDelimiter
                        Text = Text + DD.D46 + AddDelimiter
                        Text = Text + DD.D47 + AddDelimiter
                        Text = Text + DD.D48 + AddDelimiter
                        Text = Text + DD.D49 + AddDelimiter
                        Text = Text + DD.D50 + AddDelimiter
                        Text = Text + DD.D51 + AddDelimiter
                        Text = Text + DD.D52 + AddDelimiter
                        ' Unlike the newer layout, this line ends with a delimiter after D53
                        ' before xplaceHidetxt and the line break.
                        Text = xplaceHidetxt(Text + DD.D53 + AddDelimiter) & Environment.NewLine
                    End If


                    ' Lines are buffered and written in batches rather than one by one.
                    StringBuilder.Append(Text)
                    ' The check runs after the append but before the increment. The first flush
                    ' therefore carries 50001 lines, since TextLength starts at 0 with the first
                    ' line already in the buffer, and every later flush carries 50000.
                    If TextLength = 50000 Then
                        TextLength = 0
                        sw_txt.Write(StringBuilder)
                        StringBuilder.Clear()
                    End If
                    TextLength = TextLength + 1
                End If
            Next


            If iLineCount = 192893 Then
                Text = ""
            End If

            ' The nil line is added only when the zero-TDS flag is set, the year is after 2012 and
            ' RecordNumber equals the highest challan serial found above, so at most one call per
            ' table meets the serial test.
            If isChallanWithNil = True And AccYear > 2012 And dblCheckRecordNumber = RecordNumber Then
                'Append 02DD27EQ value at last 
                If dlDeducteeNo = 0 Then
                    dlDeducteeCount = 1
                End If
                ' TextLength never exceeds 50000 after the loop, so the pending lines are always
                ' written out before the nil line is buffered. This keeps the nil line after the
                ' deductee lines in the file.
                If TextLength <= 50000 Then
                    TextLength = 0
                    sw_txt.Write(StringBuilder)
                    StringBuilder.Clear()
                End If

                ' The nil line goes into an empty buffer and reaches sw_txt through the final
                ' flush below.
                StringBuilder.Append(CreateNilDeducteeDetail27EQ(ChallanNo, RecordNumber, AccYear, DeducteeSerialNo))
            End If

            ' After the loop TextLength is at most 50000, so the buffer is written and cleared
            ' here and Txt is empty.
            If TextLength <= 50000 Then
                TextLength = 0
                If StringBuilder.Length > 0 Then
                    sw_txt.Write(StringBuilder)
                    StringBuilder.Clear()
                End If
            End If
            Txt = StringBuilder.ToString
        Catch ex As Exception
            ' FinishWaiting runs before the message box so that the user can read the error.
            FinishWaiting()
            ' Deductee is Nothing only when the failure came before the first row, for example in
            ' the zero-TDS scan or in Compute; the name and PAN are then left empty.
            MsgBox("Error in Collectee Details - Line No:" & iLineCount & ", Collectee name: " & If(Deductee Is Nothing, "", "" & Deductee.Item("NameOfDeductee")) & " , PAN No : " & If(Deductee Is Nothing, "", "" & Deductee.Item("PermanentAccountNumber")) & "  , Error Type : " & ex.Message, MsgBoxStyle.OkOnly)
        End Try

        ' Txt is never assigned when an exception occurs, so the caller gets Nothing after the
        ' message box rather than an exception.
        Return Txt
    End Function

End Class
