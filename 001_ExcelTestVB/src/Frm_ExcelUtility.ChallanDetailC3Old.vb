' Builds one delimited "CD" record for each qualifying entry of the shared ChallanC3 array, writes
' it to sw_txt, and gathers the deductee-detail text from the builder that matches FormName. Each
' record's 40 columns are staged in the shared CD structure and appended in column order, with
' AddDelimiter after each one. Column values depend on the year taken from AccYr, the book-entry
' flag, Deductor.DeductorType and the column-7 modify flag, which many later columns read back.
' Record numbers continue from whatever value the shared iLineCount holds on entry.
Imports DevExpress.Spreadsheet
Imports System.Text
Imports DevExpress.Spreadsheet.Functions
Imports System.Data.OleDb

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Only the deductee text collected in sb is returned; the challan lines themselves go straight
    ''' to sw_txt. If an exception occurs, the Catch block shows a message and logs it, then the
    ''' function ends without a Return, so it yields Nothing.
    ''' </summary>
    Private Function CreateChallanDetailC3_old(ByVal AccYr As String) As String
        ' Declared outside the Try so that the Catch block can still show the year in its message.
        Dim i As Integer
        Try

            Dim fs As New Scripting.FileSystemObject
            Dim sPath As String
            Dim tdsDate, tdsradio As String
            Dim myline As String
            ' Collects the deductee-detail text from every processed challan, in the same order as
            ' the challan lines.
            Dim sb As New System.Text.StringBuilder()
            Dim d As Double

            ' Val reads the leading number and stops at the first character that is not numeric,
            ' so "2013-14" gives 2013. That value is compared against the year thresholds further
            ' down. A non-numeric AccYr gives 0, which sends every year test down its lowest-year
            ' branch.
            i = Val(AccYr)
            ' If ChallanC3 is empty, UBound returns -1, so the loop never runs and an empty string
            ' is returned.
            For d = 0 To UBound(ChallanC3)
                ' Entries whose Identifier is "Add", and entries whose SerialNo is not a positive
                ' number, are skipped entirely. A skipped entry takes no line number and produces
                ' no deductee text.
                If ChallanC3(d).Identifier <> "Add" And Val((ChallanC3(d).SerialNo)) > 0 Then
                    myline = ""
                    tdsradio = ""
                    ' The shared counter numbers every line written, and column 1 of the record
                    ' carries its value.
                    iLineCount = iLineCount + 1
                    CD.C1 = iLineCount
                    myline = myline & CD.C1 & AddDelimiter()
                    CD.C2 = "CD"
                    myline = myline & CD.C2 & AddDelimiter()

                    CD.C3 = CountBatchNumber
                    myline = myline & CD.C3 & AddDelimiter()

                    ' Column 4 is the challan serial number. It is also passed, converted to a
                    ' number, to the deductee builder at the end of the iteration.
                    CD.C4 = ChallanC3(d).SerialNo
                    If CD.C4 = 19 Then
                        CD.C4 = ChallanC3(d).SerialNo
                    End If
                    myline = myline & CD.C4 & AddDelimiter()

                    ' For years after 2012, only the challan whose serial number matches the last
                    ' array element's serial number uses the count that includes nil records. It
                    ' falls back to the plain deductee count when that result is zero or less.
                    ' Example: with AccYr 2013 and serials 1, 2 and 3, only serial 3 tries
                    ' GetTotalDeducteeWithNilRecord.
                    If i > 2012 And CD.C4 = ChallanC3(ChallanC3.Length - 1).SerialNo Then
                        CD.C5 = GetTotalDeducteeWithNilRecord(CDbl(ChallanC3(d).SerialNo))
                        If Val(CD.C5) <= 0 Then
                            CD.C5 = getNumberOfDeductee(Val(ChallanC3(d).SerialNo))
                        End If
                    Else
                        CD.C5 = getNumberOfDeductee(Val(ChallanC3(d).SerialNo))
                    End If
                    myline = myline & CD.C5 & AddDelimiter()

                    ' "N" is used when the deposited total is positive. A zero, negative or
                    ' non-numeric amount (Val gives 0) yields "Y".
                    If Val(ChallanC3(d).TotalTAxDepositedInChallan) > 0 Then
                        CD.C6 = "N"
                    Else
                        CD.C6 = "Y"
                    End If
                    myline = myline & CD.C6 & AddDelimiter()

                    ' The modify flag becomes 1 through a deductee check only when the interest or
                    ' other amount is positive and the revised deducted amount is also positive.
                    ' In every other case it is 1 only when the Identifier is "Modify". Columns
                    ' 14, 21–26, 34, 36, 39 and 40 all read this flag.
                    If (Val(CheckInterestAmtforModifyFlag(ChallanC3(d).SerialNo)) > 0 Or Val(CheckOtherAmtforModifyFlag(ChallanC3(d).SerialNo)) > 0) And Val(getRevisedDeducted(ChallanC3(d).SerialNo)) > 0 Then
                        If CheckModifyDeductee(ChallanC3(d).SerialNo) Then
                            CD.C7 = 1
                        Else
                            CD.C7 = IIf(ChallanC3(d).Identifier = "Modify", 1, 0)
                        End If
                    Else
                        CD.C7 = IIf(ChallanC3(d).Identifier = "Modify", 1, 0)
                    End If
                    myline = myline & CD.C7 & AddDelimiter()
                    ' Columns 8 to 10 are always written empty.
                    CD.C8 = ""
                    myline = myline & CD.C8 & AddDelimiter()
                    CD.C9 = ""
                    myline = myline & CD.C9 & AddDelimiter()
                    CD.C10 = ""
                    myline = myline & CD.C10 & AddDelimiter()

                    ' govsec and intCSIflg are shared state. A book-entry challan sets govsec to
                    ' True unless intCSIflg is already 1. Any other challan forces intCSIflg to 1,
                    ' so every later book-entry challan in the same run gets govsec False.
                    If ChallanC3(d).WhetherTdsDepositedbyBookEntry = "Y" Then
                        If intCSIflg = 1 Then
                            govsec = False
                        Else
                            govsec = True
                        End If
                    Else
                        intCSIflg = 1
                        govsec = False
                    End If

                    ' A blank book-entry flag is treated like "N" here. For such entries, columns
                    ' 11 and 12 are filled only when a bank challan number exists, and column 11
                    ' is passed through AddZero with width 5. Book-entry challans of deductor
                    ' types "A" and "S" leave both columns empty. All other book-entry challans
                    ' take LastChallanOrTransfer without AddZero.
                    If ChallanC3(d).WhetherTdsDepositedbyBookEntry = "N" Or Trim(ChallanC3(d).WhetherTdsDepositedbyBookEntry) = "" Then
                        CD.C11 = IIf(Len(ChallanC3(d).BankChallanNo) > 0, AddZero(ChallanC3(d).LastChallanOrTransfer, 5), "")
                        myline = myline & CD.C11 & AddDelimiter()
                        CD.C12 = ChallanC3(d).BankChallanNo
                        myline = myline & CD.C12 & AddDelimiter()
                    ElseIf Deductor.DeductorType = "A" Or Deductor.DeductorType = "S" Then
                        CD.C11 = ""
                        myline = myline & CD.C11 & AddDelimiter()
                        CD.C12 = ""
                        myline = myline & CD.C12 & AddDelimiter()
                    Else
                        CD.C11 = IIf(Len(ChallanC3(d).BankChallanNo) > 0, ChallanC3(d).LastChallanOrTransfer, "")
                        myline = myline & CD.C11 & AddDelimiter()
                        CD.C12 = ChallanC3(d).BankChallanNo
                        myline = myline & CD.C12 & AddDelimiter()
                    End If

                    ' Only an exact "N" empties column 13 here, so an entry with a blank flag goes
                    ' through the year branches. For deductor types other than "A" and "S", column
                    ' 13 is filled only when TransferVoucherNo is not blank. Its AddZero width is
                    ' 9 before 2010 and 5 from 2010 onward.
                    If ChallanC3(d).WhetherTdsDepositedbyBookEntry = "N" Then
                        CD.C13 = ""
                    ElseIf i < 2010 Then
                        If Deductor.DeductorType = "A" Or Deductor.DeductorType = "S" Then
                            If Trim(ChallanC3(d).LastChallanOrTransfer) <> "" Then
                                CD.C13 = ""
                            ElseIf Trim(ChallanC3(d).LastChallanOrTransfer) = "" Then
                                CD.C13 = Trim(ChallanC3(d).LastChallanOrTransfer)
                            Else
                                CD.C13 = AddZero(ChallanC3(d).LastChallanOrTransfer, 9)
                            End If

                        Else
                            CD.C13 = IIf(Len(Trim(ChallanC3(d).TransferVoucherNo)) > 0, AddZero(ChallanC3(d).LastChallanOrTransfer, 9), "")
                        End If

                    Else
                        If Deductor.DeductorType = "A" Or Deductor.DeductorType = "S" Then
                            If Trim(ChallanC3(d).LastChallanOrTransfer) = "" Then
                                CD.C13 = Trim(ChallanC3(d).LastChallanOrTransfer)
                            Else
                                CD.C13 = ""
                            End If
                        Else
                            CD.C13 = IIf(Len(Trim(ChallanC3(d).TransferVoucherNo)) > 0, AddZero(ChallanC3(d).LastChallanOrTransfer, 5), "")
                        End If

                    End If

                    myline = myline & CD.C13 & AddDelimiter()

                    ' For book-entry challans without a transfer voucher, the bank challan number
                    ' is used with AddZero width 9 from 2010 onward, unless it is blank or "0".
                    ' When a voucher exists, "A" and "S" deductors fill column 14 only for
                    ' modified challans, with width 9. Other deductors use width 5 from 2010;
                    ' before 2010 they use width 9 when modified and width 5 otherwise.
                    If ChallanC3(d).WhetherTdsDepositedbyBookEntry = "Y" Then
                        If Trim(ChallanC3(d).TransferVoucherNo) = "" Then
                            If Trim(ChallanC3(d).BankChallanNo) = "" Or Trim(ChallanC3(d).BankChallanNo) = "0" Then
                                CD.C14 = ""
                            Else
                                If i > 2009 Then
                                    CD.C14 = AddZero(ChallanC3(d).BankChallanNo, 9)
                                Else
                                    CD.C14 = ""
                                End If
                            End If
                        Else
                            If Deductor.DeductorType = "A" Or Deductor.DeductorType = "S" Then
                                If CDbl(CD.C7) = 1 Then
                                    CD.C14 = AddZero(ChallanC3(d).TransferVoucherNo, 9)
                                Else
                                    CD.C14 = ""
                                End If
                            Else
                                If i > 2009 Then
                                    CD.C14 = AddZero(ChallanC3(d).TransferVoucherNo, 5)
                                Else
                                    If CDbl(CD.C7) = 1 Then
                                        CD.C14 = AddZero(ChallanC3(d).TransferVoucherNo, 9)
                                    Else
                                        CD.C14 = AddZero(ChallanC3(d).TransferVoucherNo, 5)
                                    End If
                                End If
                            End If
                        End If

                    Else
                        ' An "N" entry has an empty column 13, so Val gives 0 and column 14 stays
                        ' empty. Only entries with a blank flag and a positive numeric column 13
                        ' carry the raw voucher number.
                        If Val(CD.C13) > 0 Then
                            CD.C14 = ChallanC3(d).TransferVoucherNo
                        Else
                            CD.C14 = ""
                        End If
                    End If

                    myline = myline & CD.C14 & AddDelimiter()
                    CD.C15 = ""
                    CD.C16 = ""
                    ' Both BSR columns are reset first so that no value from the previous challan
                    ' survives. Book-entry challans fill them, with AddZero width 7, only from
                    ' 2010 onward and only when LastBSRCode is non-empty. Other challans fill them
                    ' whenever a bank challan number exists.
                    If ChallanC3(d).WhetherTdsDepositedbyBookEntry = "Y" Then
                        If i > 2009 Then
                            If Len(ChallanC3(d).LastBSRCode) > 0 Then
                                CD.C15 = AddZero(ChallanC3(d).LastBSRCode, 7)
                                CD.C16 = AddZero(ChallanC3(d).BSRCode, 7)
                            End If
                        Else
                            If Len(Trim(ChallanC3(d).BSRCode)) > 0 Then
                                CD.C15 = ""
                                CD.C16 = ""
                            Else
                                CD.C15 = ""
                                CD.C16 = ""
                            End If
                        End If
                        myline = myline & CD.C15 & AddDelimiter()
                        myline = myline & CD.C16 & AddDelimiter()
                    Else
                        If Len(ChallanC3(d).BankChallanNo) > 0 Then
                            CD.C15 = AddZero(ChallanC3(d).LastBSRCode, 7)
                            myline = myline & CD.C15 & AddDelimiter()
                            CD.C16 = AddZero(ChallanC3(d).BSRCode, 7)
                            myline = myline & CD.C16 & AddDelimiter()
                        Else
                            CD.C15 = ""
                            myline = myline & CD.C15 & AddDelimiter()
                            CD.C16 = ""
                            myline = myline & CD.C16 & AddDelimiter()
                        End If
                    End If

                    ' The earlier deposit date is converted only when it is present; the current
                    ' deposit date in column 18 is always converted.
                    If Trim(ChallanC3(d).LastDateOnWhichTaxDeposited) <> "" Then CD.C17 = DateToText(ChallanC3(d).LastDateOnWhichTaxDeposited) Else CD.C17 = ""
                    myline = myline & CD.C17 & AddDelimiter()

                    CD.C18 = DateToText(ChallanC3(d).DAteOnWhichTAxDeposited)
                    ' The raw deposit date is kept for the 24Q deductee builder, which is the only
                    ' builder that takes it.
                    tdsDate = ChallanC3(d).DAteOnWhichTAxDeposited
                    myline = myline & CD.C18 & AddDelimiter()
                    CD.C19 = ""
                    myline = myline & CD.C19 & AddDelimiter()
                    CD.C20 = ""
                    myline = myline & CD.C20 & AddDelimiter()

                    ' Column 21 holds the section. It is empty after 2012. From 2007 to 2012, 24Q
                    ' always writes the raw section. For 26Q, 27Q and 27EQ it is written only for
                    ' modified challans, through getSection, getSectionCode27 or as is. Before
                    ' 2007 it requires the flag "1".
                    If i > 2012 Then
                        CD.C21 = ""
                    ElseIf i >= 2007 Then
                        If FormName = "24Q" Then
                            If i < 2018 And i > 2010 Then
                                CD.C21 = ChallanC3(d).section
                            Else
                                CD.C21 = ChallanC3(d).section
                            End If
                        ElseIf FormName = "26Q" Then
                            If CDbl(CD.C7) = 1 Then
                                CD.C21 = getSection(Trim(ChallanC3(d).section))
                            Else
                                CD.C21 = ""
                            End If
                        ElseIf FormName = "27Q" Then
                            If (CDbl(CD.C7) = 1) Then
                                CD.C21 = getSectionCode27(Trim(ChallanC3(d).section))
                            Else
                                CD.C21 = ""
                            End If
                        ElseIf FormName = "27EQ" Then
                            If (CDbl(CD.C7) = 1) Then
                                CD.C21 = (ChallanC3(d).section)
                            Else
                                CD.C21 = ""
                            End If
                        End If
                    Else
                        If CD.C7 = "1" Then
                            If FormName = "26Q" Then
                                CD.C21 = getSection(Trim(ChallanC3(d).section))
                            ElseIf FormName = "27Q" Then
                                CD.C21 = getSectionCode27(Trim(ChallanC3(d).section))
                            ElseIf FormName = "27EQ" Then
                                CD.C21 = Trim(ChallanC3(d).section)
                            End If
                        Else
                            CD.C21 = ""
                        End If
                    End If
                    myline = myline & CD.C21 & AddDelimiter()

                    ' Columns 22 to 26 are filled only for modified challans. FormatNumber with
                    ' these arguments gives two decimals, a leading zero, a minus sign rather than
                    ' parentheses, and no digit grouping, so 1234.5 becomes "1234.50".
                    If CD.C7 = "1" Then
                        CD.C22 = FormatNumber(Val(ChallanC3(d).TDSInChallan), 2, True, False, False)
                    Else
                        CD.C22 = ""
                    End If
                    myline = myline & CD.C22 & AddDelimiter()

                    If CD.C7 = "1" Then
                        CD.C23 = FormatNumber(Val(ChallanC3(d).Surcharge), 2, True, False, False)
                    Else
                        CD.C23 = ""
                    End If
                    myline = myline & CD.C23 & AddDelimiter()

                    If CD.C7 = "1" Then
                        CD.C24 = FormatNumber(Val(ChallanC3(d).EducationCess), 2, True, False, False)
                    Else
                        CD.C24 = ""
                    End If

                    myline = myline & CD.C24 & AddDelimiter()

                    If CD.C7 = "1" Then
                        CD.C25 = FormatNumber(Val(ChallanC3(d).InterestInChallan), 2, True, False, False)
                    Else
                        CD.C25 = ""
                    End If
                    myline = myline & CD.C25 & AddDelimiter()

                    If CD.C7 = "1" Then
                        CD.C26 = FormatNumber(Val(ChallanC3(d).OtherAmountInChallan), 2, True, False, False)
                    Else
                        CD.C26 = ""
                    End If
                    myline = myline & CD.C26 & AddDelimiter()

                    ' Unlike columns 22 to 26, the current and previous deposited totals are
                    ' always written, whether or not the challan is modified.
                    CD.C27 = FormatNumber(Val(ChallanC3(d).TotalTAxDepositedInChallan), 2, True, False, False)
                    myline = myline & CD.C27 & AddDelimiter()
                    CD.C28 = FormatNumber(Val(ChallanC3(d).LasttotalTaxDeposited), 2, True, False, False)

                    myline = myline & CD.C28 & AddDelimiter()
                    ' Columns 29 to 33 come from helper lookups keyed by the challan serial
                    ' number, and each is formatted to two decimals.
                    CD.C29 = FormatNumber(gettotalTaxDeposited(ChallanC3(d).SerialNo), 2, True, False, False)
                    myline = myline & CD.C29 & AddDelimiter()

                    CD.C30 = FormatNumber(getRevisedTDS(ChallanC3(d).SerialNo), 2, True, False, False)
                    myline = myline & CD.C30 & AddDelimiter()

                    CD.C31 = FormatNumber(getRevisedSURCHARGE(ChallanC3(d).SerialNo), 2, True, False, False)
                    myline = myline & CD.C31 & AddDelimiter()

                    CD.C32 = FormatNumber(getRevisedCess(ChallanC3(d).SerialNo), 2, True, False, False)
                    myline = myline & CD.C32 & AddDelimiter()

                    CD.C33 = FormatNumber(getRevisedDeducted(ChallanC3(d).SerialNo), 2, True, False, False)
                    myline = myline & CD.C33 & AddDelimiter()

                    ' The interest for this quarter appears only for modified challans; otherwise
                    ' the column is written as "0.00".
                    If CD.C7 = "1" Then
                        CD.C34 = FormatNumber(Val(GetInterestAmtThisQtr(ChallanC3(d).SerialNo)), 2, True, False, False)
                    Else
                        CD.C34 = "0.00"
                    End If
                    myline = myline & CD.C34 & AddDelimiter()
                    If CheckModifyDeductee(ChallanC3(d).SerialNo) And IdentifierType = "Modify" Then
                        CD.C35 = "0.00"
                    ElseIf Val(GetOtherAmtThisQtr(ChallanC3(d).SerialNo)) > 0 Then
                        If Val(GetOtherAmtThisQtr(ChallanC3(d).SerialNo)) > 0 Then
                            CD.C35 = "0.00"
                        Else
                            CD.C35 = "0.00"
                        End If
                    Else
                        CD.C35 = "0.00"
                    End If
                    myline = myline & CD.C35 & AddDelimiter()

                    ' Column 36 holds the cheque or DD number. It is empty after 2012. For 2010 to
                    ' 2012 it is filled only for modified non-book-entry challans that have a bank
                    ' challan number, and it falls back to "0" when no cheque number is stored.
                    ' Before 2010 the same applies, except that a transfer voucher number must
                    ' also be absent.
                    If i > 2012 Then
                        CD.C36 = ""
                    ElseIf i > 2009 Then
                        If ChallanC3(d).WhetherTdsDepositedbyBookEntry = "Y" Then
                            CD.C36 = ""
                        Else
                            If CD.C7 = "1" And Len(ChallanC3(d).BankChallanNo) > 0 Then
                                If Trim(ChallanC3(d).Cheque_DDNo) = "" Then
                                    CD.C36 = "0"
                                Else
                                    CD.C36 = ChallanC3(d).Cheque_DDNo
                                End If
                            Else
                                CD.C36 = ""
                            End If
                        End If
                    Else
                        If (CD.C7 = "1" And Len(ChallanC3(d).BankChallanNo) > 0) Then
                            If ChallanC3(d).TransferVoucherNo = "" Then
                                If Trim(ChallanC3(d).Cheque_DDNo) = "" Then
                                    CD.C36 = "0"
                                Else
                                    CD.C36 = ChallanC3(d).Cheque_DDNo
                                End If
                            Else
                                CD.C36 = ""
                            End If
                        Else
                            CD.C36 = ""
                        End If
                    End If
                    myline = myline & CD.C36 & AddDelimiter()

                    If CD.C7 = "1" Then
                        CD.C37 = ChallanC3(d).WhetherTdsDepositedbyBookEntry
                    Else
                        CD.C37 = ChallanC3(d).WhetherTdsDepositedbyBookEntry
                    End If
                    myline = myline & CD.C37 & AddDelimiter()
                    ' Column 38 is always written empty.
                    CD.C38 = ""
                    myline = myline & CD.C38 & AddDelimiter()

                    ' The late fee exists only from 2012 onward. In those years it is "0.00" for
                    ' challans that are not modified, and before 2012 the column is empty.
                    If i > 2011 Then
                        If CDbl(CD.C7) = 1 Then
                            CD.C39 = FormatNumber(Val(ChallanC3(d).Latefee), 2, True, False, False)
                        Else
                            CD.C39 = "0.00"
                        End If
                    Else
                        CD.C39 = ""
                    End If
                    myline = myline & CD.C39 & AddDelimiter()

                    ' The minor head is written only after 2012, and only for modified challans
                    ' whose book-entry flag is not "Y".
                    If i > 2012 Then
                        If ChallanC3(d).WhetherTdsDepositedbyBookEntry = "Y" Then
                            CD.C40 = ""
                        Else
                            If CDbl(CD.C7) = 1 Then
                                CD.C40 = ChallanC3(d).Minorhead
                            Else
                                CD.C40 = ""
                            End If
                        End If
                    Else
                        CD.C40 = ""
                    End If
                    ' xplaceHidetxt is applied to the whole assembled line, including the last
                    ' delimiter, before the newline is added. The challan line is written to
                    ' sw_txt immediately, while its deductee text is only gathered in sb.
                    myline = xplaceHidetxt(myline & CD.C40 & AddDelimiter()) & Environment.NewLine
                    sw_txt.Write(myline)
                    If FormName = "24Q" Then
                        ' Every builder receives the serial number, the numeric column 4, the year
                        ' and the full array size. That size is UBound + 1 and includes any
                        ' skipped entries. When FormName matches none of the four forms, nothing
                        ' is appended for the challan.
                        sb.Append(CreateDeducteeDetail24Q(ChallanC3(d).SerialNo, CDbl(CD.C4), i, UBound(ChallanC3) + 1, tdsDate))
                    ElseIf FormName = "26Q" Then
                        sb.Append(CreateDeducteeDetail26Q(ChallanC3(d).SerialNo, CDbl(CD.C4), i, UBound(ChallanC3) + 1))
                    ElseIf FormName = "27Q" Then
                        sb.Append(CreateDeducteeDetail27Q(ChallanC3(d).SerialNo, CDbl(CD.C4), i, UBound(ChallanC3) + 1))
                    ElseIf FormName = "27EQ" Then
                        sb.Append(CreateDeducteeDetail27EQ(ChallanC3(d).SerialNo, CDbl(CD.C4), i, UBound(ChallanC3) + 1))
                    End If

                End If
            Next

            Return sb.ToString()
        Catch ex As Exception
            ' The year is placed directly before "Line No:", so the message reads like "2013Line
            ' No:5, Challan no:3". Lines already written to sw_txt stay written, and iLineCount
            ' keeps the values it has already advanced to.
            MsgBox(i & "Line No:" & iLineCount & ", Challan no:" & CD.C4)
            ' The log entry uses the same method label for every FormName value.
            CreateLog(ex.Message.ToString(), "Excel " & FormName, "CreateChallanDetailC3_24Q")
        End Try
    End Function


End Class
