' Writes the "DD" deductee-detail lines for one challan of a text return file to the shared writer
' mdlregistrationcheck.sw_txt. It picks the challan's rows from DT_DeducteeDetails and builds one
' delimited line per row in one of two field layouts, chosen by AccYear. Lines collect in a
' StringBuilder, which is written out in blocks and once more at the end. Line numbers come from
' the shared counter iLineCount, and every row writes into the same shared DD structure, so
' successive calls continue one numbering and overwrite the same fields. When nil rows exist and
' RecordNumber equals the highest challan serial, the lines from CreateNilDeducteeDetail_24Q
' follow the regular rows.
Imports WatiN.Core.Native.InternetExplorer
Imports WatiN.Core
Imports WatiN.Core.Native
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet.Commands.Internal
Imports WatiN.Core.Exceptions
Imports System.Text

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ChallanNo selects the rows. RecordNumber is written into every line and compared with the
    ''' highest challan serial. AccYear is a string that is compared numerically. DepositDate is the
    ''' fallback deposit date for the older layout. The real output goes to sw_txt. If an exception
    ''' is caught, the function result is never assigned, so it returns Nothing.
    ''' </summary>
    Private Function CreateDeducteeDetail24Q(ChallanNo As Double, RecordNumber As Double, AccYear As String, TotalNoChallan As Double, DepositDate As String) As String

        Dim strMsg As String
        ' Counts the lines appended to sbTmp since the last block write. It starts at 0 on each
        ' call.
        Dim FlLineCount As Double
        Dim Creditdate As String
        Dim Deducteedate As String
        ' Holds the raw deposit-date text of the last row that had one. It stays Nothing when no
        ' row had one, and it is passed to the nil-deductee lines.
        Dim strDepositDate As String

        Dim sbTmp As New StringBuilder()
        Dim objfso As Scripting.FileSystemObject
        objfso = New Scripting.FileSystemObject

        ' Assigns the shared sheet field. This runs before the Try, so a failure here is not
        ' caught by this function's handler.
        sheet = workbook.Worksheets("Deductee Details")

        sheet.GetDataRange()

        ' The shared flag is reset on every call, so only this call's scan decides whether nil
        ' lines are added.
        isChallanWithNil = False

        Dim dblmaxSrl As Double
        ' Ends up holding the deductee serial of the last line written, or 0 if no row matched. It
        ' is handed to CreateNilDeducteeDetail_24Q.
        Dim intChkSrl As Integer
        intChkSrl = 0

        Try
            Dim deductCol As IEnumerable(Of DataRow)
            ' The query is deferred and runs at the For Each below, inside the Try. Field(Of
            ' Integer) throws on a null Identifier, and that lands in the Catch.
            deductCol = From p In DT_DeducteeDetails Where p("ChallanSerialNo") = ChallanNo Order By p.Field(Of Integer)("Identifier") Select p
            ' Scans the whole table, not only this challan. It finds non-MODIFY rows whose TDS is
            ' zero, and Field(Of Decimal) requires TDS to be stored as Decimal.
            Dim temp = From D In DT_DeducteeDetails Where D.Field(Of String)("TypeofChange") <> "MODIFY" And D.Field(Of Decimal)("TDS") = 0 Select D

            ' A single zero-TDS row is enough to set the flag, so the loop stops at the first one.
            For Each RD_TempChkNil_24Q In temp
                If RD_TempChkNil_24Q("TDS") = 0 Then
                    isChallanWithNil = True
                    Exit For
                End If
            Next

            ' Takes the highest ChallanSerialNo among rows with a non-empty TypeofChange. Val
            ' turns the text into a number and gives 0 for text that does not start with a digit.
            dblmaxSrl = Val(mdlregistrationcheck.NullCheckString(DT_DeducteeDetails.Compute("MAX(ChallanSerialNo)", "TypeofChange <> ''")))

            For Each RD_DeducteeDet_24Q In deductCol

                If RD_DeducteeDet_24Q("ChallanSerialNo") = ChallanNo Then
                    strMsg = ""
                    ' iLineCount is shared and never reset here. The first line of this call
                    ' continues from whatever number the previous record type reached, and the
                    ' error message reports this value.
                    iLineCount = iLineCount + 1

                    DD.D1 = CStr(iLineCount)
                    strMsg = strMsg & DD.D1 & AddDelimiter()

                    DD.D2 = "DD"
                    strMsg = strMsg & DD.D2 & AddDelimiter()

                    ' D3 is the shared batch number, the same for every line of the call.
                    DD.D3 = CountBatchNumber
                    strMsg = strMsg & DD.D3 & AddDelimiter()

                    ' The two layouts differ in field order and content. Val("2026") selects the
                    ' first layout. In the other layout the record number comes before the
                    ' deductee serial, so D4 and D5 swap roles.
                    If (Val(AccYear) >= 2026) Then
                        If RD_DeducteeDet_24Q("TypeofChange") = "ADD" Then
                            ' ADD rows get a fresh serial from getMaxDeducteeRecord for this
                            ' challan's serial. Every other type reuses the stored SerialNo.
                            DD.D4 = CStr(getMaxDeducteeRecord(CDbl(RD_DeducteeDet_24Q("ChallanSerialNo"))))
                        Else
                            DD.D4 = CStr(RD_DeducteeDet_24Q("SerialNo"))
                        End If
                        ' Implicit string-to-Integer conversion: a non-numeric serial throws, and
                        ' the error is reported through the Catch.
                        intChkSrl = DD.D4
                        strMsg = strMsg & DD.D4 & AddDelimiter()

                        DD.D5 = CStr(RecordNumber)
                        strMsg = strMsg & DD.D5 & AddDelimiter()

                        ' The value is upper-cased first, so "modify", "Modify" and "MODIFY" all
                        ' map to "U". Any type outside the three writes an empty code.
                        If RD_DeducteeDet_24Q("TypeofChange").ToString().ToUpper() = "MODIFY" Then
                            DD.D6 = "U"
                            strMsg = strMsg & DD.D6 & AddDelimiter()
                        ElseIf RD_DeducteeDet_24Q("TypeofChange").ToString().ToUpper() = "DELETE" Then
                            DD.D6 = "D"
                            strMsg = strMsg & DD.D6 & AddDelimiter()
                        ElseIf RD_DeducteeDet_24Q("TypeofChange").ToString().ToUpper() = "ADD" Then
                            DD.D6 = "A"
                            strMsg = strMsg & DD.D6 & AddDelimiter()
                        Else
                            DD.D6 = ""
                            strMsg = strMsg & DD.D6 & AddDelimiter()
                        End If

                        ' ADD rows have no earlier PAN. Other rows write the stored previous PAN,
                        ' trimmed and upper-cased.
                        If RD_DeducteeDet_24Q("TypeofChange") = "ADD" Then
                            DD.D7 = ""
                        Else
                            DD.D7 = "" & RD_DeducteeDet_24Q("LastPanOfEmployee").Trim.ToUpper
                        End If
                        strMsg = strMsg & DD.D7 & AddDelimiter()

                        DD.D8 = RD_DeducteeDet_24Q("PermanentAccountNumber")
                        strMsg = strMsg & DD.D8 & AddDelimiter()

                        Dim Trime, TrimNew As String

                        ' The name passes through ReplaceSplChr and is then given to xplace three
                        ' times, with tab, line feed and carriage return each given an empty
                        ' replacement. This keeps the name on one line of the file.
                        Trime = ReplaceSplChr(Trim(RD_DeducteeDet_24Q("NameOfDeductee")))

                        TrimNew = MdlMain.xplace(MdlMain.xplace(MdlMain.xplace(Trim(Trime), vbTab, ""), vbLf, ""), vbCr, "")

                        DD.D9 = TrimNew

                        strMsg = strMsg & DD.D9 & AddDelimiter()

                        DD.D10 = ""
                        strMsg = strMsg & DD.D10 & AddDelimiter()

                        DD.D11 = ""
                        strMsg = strMsg & DD.D11 & AddDelimiter()

                        DD.D12 = ""
                        strMsg = strMsg & DD.D12 & AddDelimiter()

                        DD.D13 = ""
                        strMsg = strMsg & DD.D13 & AddDelimiter()

                        DD.D14 = ""
                        strMsg = strMsg & DD.D14 & AddDelimiter()

                        ' Looks up the type code of the deductor sheet cell at row index 15,
                        ' column index 1. The lookup repeats for each comparison. Codes A, S, D,
                        ' E, G, H, L and N write "1001"; any other code writes "1002".
                        If Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "A" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "S" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "D" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "E" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "G" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "H" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "L" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "N" Then
                            DD.D15 = "1001"
                        Else
                            DD.D15 = "1002"
                        End If
                        strMsg = strMsg & DD.D15 & AddDelimiter()

                        DD.D16 = ""
                        strMsg = strMsg & DD.D16 & AddDelimiter()

                        DD.D17 = ""
                        strMsg = strMsg & DD.D17 & AddDelimiter()

                        DD.D18 = "Y"
                        strMsg = strMsg & DD.D18 & AddDelimiter()

                        ' CDate throws on an empty or unparseable payment date, which aborts the
                        ' whole call through the Catch.
                        Creditdate = DateToText(CDate("" & RD_DeducteeDet_24Q("DateOnWhichAmountPaid")))
                        DD.D19 = Creditdate
                        strMsg = strMsg & DD.D19 & AddDelimiter()

                        ' Two decimals with a leading zero and no grouping. Val stops at the first
                        ' character it cannot read, so "1234.5" gives "1234.50", "1,234" gives
                        ' "1.00" and an empty value gives "0.00".
                        DD.D20 = FormatNumber(Val("" & RD_DeducteeDet_24Q("AmountofPaymentCredit") & ""), 2, TriState.True, TriState.False, TriState.False)
                        strMsg = strMsg & DD.D20 & AddDelimiter()

                        DD.D21 = ""
                        strMsg = strMsg & DD.D21 & AddDelimiter()

                        DD.D22 = ""
                        strMsg = strMsg & DD.D22 & AddDelimiter()

                        DD.D23 = ""
                        strMsg = strMsg & DD.D23 & AddDelimiter()

                        DD.D24 = FormatNumber(Val("" & RD_DeducteeDet_24Q("TotalAmountOfTaxDeducted") & ""), 2, TriState.True, TriState.False, TriState.False)
                        strMsg = strMsg & DD.D24 & AddDelimiter()

                        DD.D25 = FormatNumber(Val("" & RD_DeducteeDet_24Q("TotalTaxDeposited") & ""), 2, TriState.True, TriState.False, TriState.False)
                        strMsg = strMsg & DD.D25 & AddDelimiter()

                        If RD_DeducteeDet_24Q("TypeofChange") = "ADD" Then
                            DD.D26 = ""
                            strMsg = strMsg & DD.D26 & AddDelimiter()
                        Else
                            DD.D26 = FormatNumber(Val("" & RD_DeducteeDet_24Q("LastTotalTaxDeducted") & ""), 2, TriState.True, TriState.False, TriState.False)
                            strMsg = strMsg & DD.D26 & AddDelimiter()
                        End If

                        ' The deduction date is written only when the formatted deducted tax is
                        ' above zero and a date is present. For "0.00", Val gives 0 and D27 stays
                        ' empty.
                        If Val(DD.D24) > 0 Then

                            If ("" & RD_DeducteeDet_24Q("DateOnWhicheTaxDeducted")) <> "" Then

                                Deducteedate = DateToText(CDate("" & RD_DeducteeDet_24Q("DateOnWhicheTaxDeducted")))
                                DD.D27 = Deducteedate
                            Else
                                DD.D27 = ""
                            End If
                        Else
                            DD.D27 = ""
                        End If
                        strMsg = strMsg & DD.D27 & AddDelimiter()

                        DD.D28 = ""
                        strMsg = strMsg & DD.D28 & AddDelimiter()

                        Dim dddate As String

                        ' When the row has a deposit date, it is formatted into D29 and its raw
                        ' text is kept in strDepositDate for the nil lines. Without one, D29 stays
                        ' empty.
                        If mdlregistrationcheck.NullCheckString(RD_DeducteeDet_24Q("DateofDepositOfTax")).Length > 0 Then

                            dddate = mdlregistrationcheck.NullCheckString(RD_DeducteeDet_24Q("DateofDepositOfTax"))
                            If dddate <> "" Then
                                Deducteedate = DateToText(CDate("" & RD_DeducteeDet_24Q("DateofDepositOfTax")))
                                DD.D29 = Deducteedate
                                strDepositDate = "" & RD_DeducteeDet_24Q("DateofDepositOfTax")
                            Else
                                DD.D29 = DateToText(CDate(DepositDate))
                            End If
                        Else
                            DD.D29 = ""
                        End If

                        strMsg = strMsg & DD.D29 & AddDelimiter()

                        DD.D30 = ""
                        strMsg = strMsg & DD.D30 & AddDelimiter()

                        DD.D31 = ""
                        strMsg = strMsg & DD.D31 & AddDelimiter()

                        ' AccYear is compared numerically. For years after 2009 the reason code is
                        ' copied as is.
                        If AccYear > 2009 Then
                            DD.D32 = "" & RD_DeducteeDet_24Q("ReasonForNonDeduction")
                        Else
                            If Trim(UCase("" & RD_DeducteeDet_24Q("ReasonForNonDeduction"))) = "C" Then
                                DD.D32 = ""
                            Else
                                DD.D32 = "" & RD_DeducteeDet_24Q("ReasonForNonDeduction")
                            End If
                        End If
                        strMsg = strMsg & DD.D32 & AddDelimiter()

                        DD.D33 = RD_DeducteeDet_24Q("CertificateNo")
                        strMsg = strMsg & DD.D33 & AddDelimiter()

                        DD.D34 = ""
                        strMsg = strMsg & DD.D34 & AddDelimiter()

                        DD.D35 = ""
                        strMsg = strMsg & DD.D35 & AddDelimiter()

                        DD.D36 = ""
                        strMsg = strMsg & DD.D36 & AddDelimiter()

                        DD.D37 = ""
                        strMsg = strMsg & DD.D37 & AddDelimiter()

                        DD.D38 = ""
                        strMsg = strMsg & DD.D38 & AddDelimiter()

                        DD.D39 = ""
                        strMsg = strMsg & DD.D39 & AddDelimiter()

                        DD.D40 = ""
                        strMsg = strMsg & DD.D40 & AddDelimiter()

                        DD.D41 = ""
                        strMsg = strMsg & DD.D41 & AddDelimiter()

                        ' Previous deposited tax is written only for non-ADD rows, in the same
                        ' format as the other amounts.
                        If RD_DeducteeDet_24Q("TypeofChange") = "ADD" Then
                            DD.D42 = ""
                            strMsg = strMsg & DD.D42 & AddDelimiter()
                        Else
                            DD.D42 = FormatNumber(Val("" & RD_DeducteeDet_24Q("LasttotalTaxDeposited") & ""), 2, TriState.True, TriState.False, TriState.False)
                            strMsg = strMsg & DD.D42 & AddDelimiter()
                        End If

                        DD.D43 = ""
                        strMsg = strMsg & DD.D43 & AddDelimiter()

                        DD.D44 = ""
                        strMsg = strMsg & DD.D44 & AddDelimiter()

                        DD.D45 = ""
                        ' This layout ends its last field without a trailing delimiter. The older
                        ' layout ends with a delimiter after D53.
                        strMsg = strMsg & DD.D45

                        ' D53 is not assigned in this branch, so the value appended is whatever
                        ' the shared DD structure last held. The whole line passes through
                        ' xplaceHidetxt before the newline is added.
                        strMsg = xplaceHidetxt(strMsg & DD.D53) & Environment.NewLine
                    Else

                        ' The older layout puts the challan record number in D4 and the deductee
                        ' serial in D5.
                        DD.D4 = RecordNumber
                        strMsg = strMsg & DD.D4 & AddDelimiter()

                        If RD_DeducteeDet_24Q("TypeofChange") = "ADD" Then
                            DD.D5 = CStr(getMaxDeducteeRecord(CDbl(RD_DeducteeDet_24Q("ChallanSerialNo"))))
                        Else
                            DD.D5 = CStr(RD_DeducteeDet_24Q("SerialNo"))
                        End If

                        ' Same implicit conversion as in the other layout: the last row's serial
                        ' ends up in intChkSrl.
                        intChkSrl = DD.D5

                        strMsg = strMsg & DD.D5 & AddDelimiter()

                        If RD_DeducteeDet_24Q("TypeofChange").ToString().ToUpper() = "MODIFY" Then
                            DD.D6 = "U"
                            strMsg = strMsg & DD.D6 & AddDelimiter()
                        ElseIf RD_DeducteeDet_24Q("TypeofChange").ToString().ToUpper() = "DELETE" Then
                            DD.D6 = "D"
                            strMsg = strMsg & DD.D6 & AddDelimiter()
                        ElseIf RD_DeducteeDet_24Q("TypeofChange").ToString().ToUpper() = "ADD" Then
                            DD.D6 = "A"
                            strMsg = strMsg & DD.D6 & AddDelimiter()
                        Else
                            DD.D6 = ""
                            strMsg = strMsg & DD.D6 & AddDelimiter()
                        End If

                        ' After 2009, a PAN reference padded to 9 characters by AddZero is written
                        ' only when the PAN is one of the literal values PANNOTAVBL, PANINVALID or
                        ' PANAPPLIED.
                        If AccYear > 2009 Then
                            If Trim(UCase(RD_DeducteeDet_24Q("PermanentAccountNumber"))) = "PANNOTAVBL" Or Trim(UCase(RD_DeducteeDet_24Q("PermanentAccountNumber"))) = "PANINVALID" Or Trim(UCase(RD_DeducteeDet_24Q("PermanentAccountNumber"))) = "PANAPPLIED" Then
                                DD.D7 = AddZero(CStr(RD_DeducteeDet_24Q("PanRefNo")), 9)
                            Else
                                DD.D7 = ""
                            End If
                        Else
                            ' Up to 2009, ADD and MODIFY rows also write a padded reference when
                            ' PanRefNo is a positive number. For example, PanRefNo "0" is skipped
                            ' because Val gives 0.
                            If RD_DeducteeDet_24Q("TypeofChange").ToString().ToUpper() = "ADD" Or RD_DeducteeDet_24Q("TypeofChange").ToString().ToUpper() = "MODIFY" Then

                                If Trim(UCase(RD_DeducteeDet_24Q("PermanentAccountNumber"))) = "PANNOTAVBL" Or Trim(UCase(RD_DeducteeDet_24Q("PermanentAccountNumber"))) = "PANINVALID" Or Trim(UCase(RD_DeducteeDet_24Q("PermanentAccountNumber"))) = "PANAPPLIED" Then
                                    DD.D7 = AddZero(CStr(RD_DeducteeDet_24Q("PanRefNo")), 9)
                                ElseIf Len(Trim(RD_DeducteeDet_24Q("PanRefNo"))) > 0 Then
                                    If Val(Trim("" & RD_DeducteeDet_24Q("PanRefNo"))) > 0 Then
                                        DD.D7 = AddZero(CStr("" & RD_DeducteeDet_24Q("PanRefNo")), 9)
                                    Else
                                        DD.D7 = ""
                                    End If
                                Else
                                    DD.D7 = ""
                                End If
                            End If
                        End If
                        strMsg = strMsg & DD.D7 & AddDelimiter()

                        ' DELETE rows write an empty deductee code. All other types write the
                        ' trimmed DeducteeCode.
                        If RD_DeducteeDet_24Q("TypeofChange").ToString().ToUpper() = "DELETE" Then
                            DD.D8 = ""
                            strMsg = strMsg & DD.D8 & AddDelimiter()
                        Else
                            DD.D8 = Trim("" & RD_DeducteeDet_24Q("DeducteeCode"))
                            strMsg = strMsg & DD.D8 & AddDelimiter()
                        End If

                        ' ADD rows leave this empty. Other rows write the current PAN when
                        ' PANAvailableinC5 accepts it, and otherwise the previous PAN.
                        If RD_DeducteeDet_24Q("TypeofChange").ToString().ToUpper() = "ADD" Then
                            DD.D9 = ""
                            strMsg = strMsg & DD.D9 & AddDelimiter()
                        Else
                            If PANAvailableinC5("" & RD_DeducteeDet_24Q("PermanentAccountNumber")) Then
                                DD.D9 = "" & RD_DeducteeDet_24Q("PermanentAccountNumber").Trim().ToUpper
                            Else
                                DD.D9 = "" & RD_DeducteeDet_24Q("LastPanOfEmployee").Trim().ToUpper
                            End If
                            strMsg = strMsg & DD.D9 & AddDelimiter()
                        End If

                        ' Both arms write the trimmed, upper-cased current PAN, so every change
                        ' type gets the same value.
                        If RD_DeducteeDet_24Q("TypeofChange").ToString().ToUpper() = "ADD" Then
                            DD.D10 = "" & RD_DeducteeDet_24Q("PermanentAccountNumber").Trim().ToUpper
                        Else
                            DD.D10 = "" & RD_DeducteeDet_24Q("PermanentAccountNumber").Trim().ToUpper
                        End If
                        strMsg = strMsg & DD.D10 & AddDelimiter()

                        If RD_DeducteeDet_24Q("TypeofChange").ToString().ToUpper() = "ADD" Then
                            DD.D11 = ""
                        Else
                            DD.D11 = ""
                        End If
                        strMsg = strMsg & DD.D11 & AddDelimiter()

                        ' After 2009, ADD and MODIFY rows pad PanRefNo to 10 characters. DELETE
                        ' rows pad LstPartyEmpPANRefNo when it is non-empty. Other types write
                        ' PanRefNo only when LstPartyEmpPANRefNo is non-empty.
                        If AccYear > 2009 Then
                            If RD_DeducteeDet_24Q("TypeofChange").ToString().ToUpper() = "ADD" Or RD_DeducteeDet_24Q("TypeofChange").ToString().ToUpper() = "MODIFY" Then
                                DD.D12 = AddZero("" & RD_DeducteeDet_24Q("PanRefNo"), 10)
                            ElseIf RD_DeducteeDet_24Q("TypeofChange").ToString().ToUpper() = "DELETE" Then
                                If Len("" & RD_DeducteeDet_24Q("LstPartyEmpPANRefNo")) > 0 Then
                                    DD.D12 = AddZero("" & RD_DeducteeDet_24Q("LstPartyEmpPANRefNo"), 10)
                                Else
                                    DD.D12 = ""
                                End If
                            Else
                                If Len(Trim("" & RD_DeducteeDet_24Q("LstPartyEmpPANRefNo"))) > 0 Then
                                    DD.D12 = AddZero("" & RD_DeducteeDet_24Q("PanRefNo"), 10)
                                Else
                                    DD.D12 = ""
                                End If
                            End If
                        Else
                            ' Up to 2009, only DELETE rows write a reference, taken from
                            ' LstPartyEmpPANRefNo.
                            If RD_DeducteeDet_24Q("TypeofChange").ToString().ToUpper() = "DELETE" Then
                                If Len("" & RD_DeducteeDet_24Q("LstPartyEmpPANRefNo")) > 0 Then
                                    DD.D12 = AddZero("" & RD_DeducteeDet_24Q("LstPartyEmpPANRefNo"), 10)
                                Else
                                    DD.D12 = ""
                                End If
                            Else
                                DD.D12 = ""
                            End If
                        End If
                        strMsg = strMsg & DD.D12 & AddDelimiter()

                        ' Unlike the other layout, this name goes only through ReplaceSplChr, with
                        ' no trimming and no removal of tabs or line breaks.
                        If RD_DeducteeDet_24Q("TypeofChange").ToString().ToUpper() = "DELETE" Then
                            DD.D13 = ""
                            strMsg = strMsg & DD.D13 & AddDelimiter()
                        Else
                            Dim DedDetName As String
                            DedDetName = ReplaceSplChr("" & RD_DeducteeDet_24Q("NameOfDeductee"))

                            DD.D13 = DedDetName
                            strMsg = strMsg & DD.D13 & AddDelimiter()
                        End If

                        ' D14 to D17 are tax, surcharge, cess and total deducted, each formatted
                        ' to two decimals. D17 is reused below to decide the deduction date.
                        DD.D14 = FormatNumber(Val("" & RD_DeducteeDet_24Q("TDS") & ""), 2, TriState.True, TriState.False, TriState.False)
                        strMsg = strMsg & DD.D14 & AddDelimiter()

                        DD.D15 = FormatNumber(Val("" & RD_DeducteeDet_24Q("Surcharge")), 2, TriState.True, TriState.False, TriState.False)
                        strMsg = strMsg & DD.D15 & AddDelimiter()

                        DD.D16 = FormatNumber(Val("" & RD_DeducteeDet_24Q("EducationCess")), 2, TriState.True, TriState.False, TriState.False)
                        strMsg = strMsg & DD.D16 & AddDelimiter()

                        DD.D17 = FormatNumber(Val("" & RD_DeducteeDet_24Q("TotalAmountOfTaxDeducted")), 2, TriState.True, TriState.False, TriState.False)
                        strMsg = strMsg & DD.D17 & AddDelimiter()

                        ' Previous deducted and previous deposited amounts (D18 and D20) stay
                        ' empty for ADD rows. D19 writes the current deposited amount for every
                        ' type.
                        If RD_DeducteeDet_24Q("TypeofChange") = "ADD" Then
                            DD.D18 = ""
                            strMsg = strMsg & DD.D18 & AddDelimiter()
                        Else
                            DD.D18 = FormatNumber(Val("" & RD_DeducteeDet_24Q("LastTotalTaxDeducted") & ""), 2, TriState.True, TriState.False, TriState.False)
                            strMsg = strMsg & DD.D18 & AddDelimiter()
                        End If

                        If RD_DeducteeDet_24Q("TypeofChange") = "ADD" Then
                            DD.D19 = FormatNumber(Val("" & RD_DeducteeDet_24Q("TotalTaxDeposited") & ""), 2, TriState.True, TriState.False, TriState.False)
                            strMsg = strMsg & DD.D19 & AddDelimiter()
                        Else
                            DD.D19 = FormatNumber(Val("" & RD_DeducteeDet_24Q("TotalTaxDeposited") & ""), 2, TriState.True, TriState.False, TriState.False)
                            strMsg = strMsg & DD.D19 & AddDelimiter()
                        End If

                        If RD_DeducteeDet_24Q("TypeofChange") = "ADD" Then
                            DD.D20 = ""
                            strMsg = strMsg & DD.D20 & AddDelimiter()
                        Else
                            DD.D20 = FormatNumber(Val("" & RD_DeducteeDet_24Q("LasttotalTaxDeposited") & ""), 2, TriState.True, TriState.False, TriState.False)
                            strMsg = strMsg & DD.D20 & AddDelimiter()
                        End If

                        DD.D21 = ""
                        strMsg = strMsg & DD.D21 & AddDelimiter()

                        If RD_DeducteeDet_24Q("TypeofChange").ToString().ToUpper() = "DELETE" Then
                            DD.D22 = ""
                            strMsg = strMsg & DD.D22 & AddDelimiter()
                        Else
                            DD.D22 = FormatNumber(Val("" & RD_DeducteeDet_24Q("AmountofPaymentCredit") & ""), 2, TriState.True, TriState.False, TriState.False)
                            strMsg = strMsg & DD.D22 & AddDelimiter()
                        End If

                        ' DELETE rows skip the date conversion entirely, so they do not need a
                        ' valid payment date.
                        If RD_DeducteeDet_24Q("TypeofChange").ToString().ToUpper() = "DELETE" Then
                            DD.D23 = ""
                            strMsg = strMsg & DD.D23 & AddDelimiter()
                        Else
                            Creditdate = DateToText(CDate("" & RD_DeducteeDet_24Q("DateOnWhichAmountPaid")))
                            DD.D23 = Creditdate
                            strMsg = strMsg & DD.D23 & AddDelimiter()
                        End If

                        If RD_DeducteeDet_24Q("TypeofChange").ToString().ToUpper() = "DELETE" Then
                            DD.D24 = ""
                            strMsg = strMsg & DD.D24 & AddDelimiter()
                        Else

                            ' As in the other layout, the deduction date needs a positive total
                            ' deducted and a non-empty date. DELETE rows write an empty field.
                            If Val(DD.D17) > 0 Then
                                If ("" & RD_DeducteeDet_24Q("DateOnWhicheTaxDeducted")) <> "" Then
                                    Deducteedate = DateToText(CDate("" & RD_DeducteeDet_24Q("DateOnWhicheTaxDeducted")))
                                    DD.D24 = Deducteedate
                                Else
                                    DD.D24 = ""
                                End If
                            Else
                                DD.D24 = ""
                            End If

                            strMsg = strMsg & DD.D24 & AddDelimiter()
                        End If

                        If RD_DeducteeDet_24Q("TypeofChange").ToString().ToUpper() = "DELETE" Then
                            DD.D25 = ""
                            strMsg = strMsg & DD.D25 & AddDelimiter()
                        Else

                            ' A row without a deposit date falls back to the DepositDate
                            ' parameter. CDate throws if that parameter is not a date, and the
                            ' Catch handles it.
                            If mdlregistrationcheck.NullCheckString(RD_DeducteeDet_24Q("DateofDepositOfTax")) <> "" Then
                                Deducteedate = DateToText(CDate("" & RD_DeducteeDet_24Q("DateofDepositOfTax")))
                                DD.D25 = Deducteedate
                                strDepositDate = "" & RD_DeducteeDet_24Q("DateofDepositOfTax")

                            Else
                                DD.D25 = DateToText(CDate(DepositDate))
                            End If

                            strMsg = strMsg & DD.D25 & AddDelimiter()
                        End If

                        If RD_DeducteeDet_24Q("TypeofChange").ToString().ToUpper() = "DELETE" Then
                            DD.D26 = ""
                            strMsg = strMsg & DD.D26 & AddDelimiter()
                        Else
                            DD.D26 = ""
                            strMsg = strMsg & DD.D26 & AddDelimiter()
                        End If

                        DD.D27 = ""
                        strMsg = strMsg & DD.D27 & AddDelimiter()

                        ' For years after 2012 the paid-by-cash-or-cheque flag moves out of D28
                        ' into the D33 code below. Up to 2012 it is copied here as is.
                        If RD_DeducteeDet_24Q("TypeofChange").ToString().ToUpper() = "DELETE" Then
                            DD.D28 = ""
                            strMsg = strMsg & DD.D28 & AddDelimiter()
                        Else
                            If AccYear > 2012 Then
                                DD.D28 = ""
                            Else
                                DD.D28 = "" & RD_DeducteeDet_24Q("paidByCashCheque")
                            End If
                            strMsg = strMsg & DD.D28 & AddDelimiter()
                        End If

                        DD.D29 = ""
                        strMsg = strMsg & DD.D29 & AddDelimiter()

                        If AccYear > 2009 Then
                            DD.D30 = "" & RD_DeducteeDet_24Q("ReasonForNonDeduction")
                        Else
                            If Trim(UCase("" & RD_DeducteeDet_24Q("ReasonForNonDeduction"))) = "C" Then
                                DD.D30 = ""
                            Else
                                DD.D30 = "" & RD_DeducteeDet_24Q("ReasonForNonDeduction")
                            End If
                        End If
                        strMsg = strMsg & DD.D30 & AddDelimiter()

                        DD.D31 = ""
                        strMsg = strMsg & DD.D31 & AddDelimiter()

                        DD.D32 = ""
                        strMsg = strMsg & DD.D32 & AddDelimiter()

                        ' After 2012, a flag of exactly "Y" gives "92A" and anything else gives
                        ' "92B", followed by the certificate number. DELETE rows and earlier years
                        ' leave both fields empty.
                        If AccYear > 2012 Then
                            If RD_DeducteeDet_24Q("TypeofChange").ToString().ToUpper() = "DELETE" Then
                                DD.D33 = ""
                                DD.D34 = ""
                            Else
                                If Trim("" & RD_DeducteeDet_24Q("paidByCashCheque")) = "Y" Then
                                    DD.D33 = Trim("92A")
                                Else
                                    DD.D33 = Trim("92B")
                                End If
                                DD.D34 = "" & RD_DeducteeDet_24Q("CertificateNo")
                            End If
                        Else
                            DD.D33 = ""
                            DD.D34 = ""
                        End If
                        strMsg = strMsg & DD.D33 & AddDelimiter()
                        strMsg = strMsg & DD.D34 & AddDelimiter()

                        ' D35 to D53 are all empty in this layout. They are assigned in batches,
                        ' and D38 is written together with D39 onward.
                        DD.D35 = ""
                        DD.D36 = ""
                        DD.D37 = ""
                        DD.D38 = ""

                        strMsg = strMsg & DD.D35 & AddDelimiter()
                        strMsg = strMsg & DD.D36 & AddDelimiter()
                        strMsg = strMsg & DD.D37 & AddDelimiter()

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

                        strMsg = strMsg & DD.D38 & AddDelimiter()
                        strMsg = strMsg & DD.D39 & AddDelimiter()
                        strMsg = strMsg & DD.D40 & AddDelimiter()
                        strMsg = strMsg & DD.D41 & AddDelimiter()
                        strMsg = strMsg & DD.D42 & AddDelimiter()
                        strMsg = strMsg & DD.D43 & AddDelimiter()
                        strMsg = strMsg & DD.D44 & AddDelimiter()
                        strMsg = strMsg & DD.D45 & AddDelimiter()
                        strMsg = strMsg & DD.D46 & AddDelimiter()
                        strMsg = strMsg & DD.D47 & AddDelimiter()
                        strMsg = strMsg & DD.D48 & AddDelimiter()
                        strMsg = strMsg & DD.D49 & AddDelimiter()
                        strMsg = strMsg & DD.D50 & AddDelimiter()
                        strMsg = strMsg & DD.D51 & AddDelimiter()
                        strMsg = strMsg & DD.D52 & AddDelimiter()
                        ' This layout ends with a delimiter after D53, and the line passes through
                        ' xplaceHidetxt before the newline is added.
                        strMsg = xplaceHidetxt(strMsg & DD.D53 & AddDelimiter()) & Environment.NewLine

                    End If

                    sbTmp.Append(strMsg)

                    ' The count is checked before it is incremented. The first block write happens
                    ' when the 50,001st line is appended, and later blocks hold 50,000 lines each.
                    If FlLineCount = 50000 Then
                        FlLineCount = 0
                        mdlregistrationcheck.sw_txt.Write(sbTmp)
                        sbTmp.Clear()
                    End If
                    FlLineCount = FlLineCount + 1
                End If
            Next

            ' Nil lines are added only when some qualifying zero-TDS row exists, the year is after
            ' 2012, and RecordNumber equals the highest challan serial. In practice this means
            ' only the call for that challan adds them.
            If isChallanWithNil = True And AccYear > 2012 And dblmaxSrl = RecordNumber Then

                ' dlDeducteeNo and dlDeducteeCount are shared fields. The count is set to 1 only
                ' when the number is still 0.
                If dlDeducteeNo = 0 Then
                    dlDeducteeCount = 1
                End If

                ' Writes the pending regular lines first, so the nil lines land after them in the
                ' file.
                If FlLineCount <= 50000 Then
                    FlLineCount = 0
                    mdlregistrationcheck.sw_txt.Write(sbTmp)
                    sbTmp.Clear()
                End If

                ' Passes the deposit date and serial taken from the last regular row.
                ' strDepositDate is Nothing if no row had a deposit date.
                sbTmp.Append(CreateNilDeducteeDetail_24Q(ChallanNo, RecordNumber, strDepositDate, AccYear, intChkSrl))

            End If

            ' FlLineCount never exceeds 50000 at this point, so this final write runs whenever
            ' anything remains in the buffer.
            If FlLineCount <= 50000 Then
                FlLineCount = 0
                If sbTmp.Length > 0 Then
                    mdlregistrationcheck.sw_txt.Write(sbTmp)
                    sbTmp.Clear()
                End If
            End If

            ' sbTmp is empty after the flushes above, so this returns an empty string.
            CreateDeducteeDetail24Q = sbTmp.ToString()

        Catch ex As Exception
            ' Ends the wait display and reports the line number being built. Lines still in sbTmp
            ' are not written, and the caller receives Nothing.
            mdlMain.FinishWaiting()
            MsgBox("Error in Deductee Details - Line No:" & iLineCount & "  , Error Type : " & ex.Message)
        End Try
    End Function

End Class
