' Builds the "CD" record lines of a delimited export, one line for each ChallanC2 entry marked for
' modification. Fields come mainly from that entry, and also from Deductor, FormName and the
' accounting year. Each field is stored on the shared CD object and appended to a line. The
' finished line goes through xplaceHidetxt and is added to the result. Field 34 calls
' C2GetInterestAmtThisQtr, which reads interest from DT_ChallanDetails by serial number. The
' builder also advances the shared iLineCount and updates govsec and intCSIflg, so a call leaves
' state changed after it returns.
Imports WebtelDownload
Imports WebtelDownload.Ext
Imports MySql.Data.MySqlClient
Imports System.Text
Imports System.Data
Imports ExcelTestVB.mdlData
Imports ExcelTestVB.UtilityFunction
Imports DevExpress.Spreadsheet
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form


#Region "Creating CD Details"
    ''' <summary>
    ''' Returns all CD lines joined, each ending in Environment.NewLine, or an empty string when no
    ''' entry has identifier Modify. AccYear is a string compared with numbers, so VB converts it at
    ''' each comparison: "2013" &gt; 2012 is true. A non-numeric value makes those comparisons
    ''' throw. Fields are appended in fixed order C1 to C40, so each field's position in the line
    ''' decides its meaning.
    ''' </summary>
    Private Function CreateChallanDetail_C2_24Q(ByVal AccYear As String) As String
        Dim c As Double
        Dim sbr As New System.Text.StringBuilder
        Dim strBldr As String
        Dim oFin As Scripting.FileSystemObject
        oFin = New Scripting.FileSystemObject
        With oFin

            ' Walks every index from 0 to the upper bound, so an empty array gives no lines.
            ' Entries not marked Modify are skipped and use no line number.
            For c = 0 To UBound(ChallanC2)
                If ChallanC2(c).Identifier.Trim.ToUpper() = "Modify".ToUpper Then
                    strBldr = ""
                    ' iLineCount is shared and not reset here, so numbering continues from earlier
                    ' counts. With iLineCount at 5, the first Modify entry gets 6.
                    iLineCount += 1
                    CD.C1 = iLineCount
                    strBldr &= CD.C1 & AddDelimiter()
                    CD.C2 = "CD"
                    strBldr &= CD.C2 & AddDelimiter()

                    CD.C3 = CountBatchNumber
                    strBldr &= CD.C3 & AddDelimiter()

                    CD.C4 = ChallanC2(c).SerialNo
                    strBldr &= CD.C4 & AddDelimiter()

                    CD.C5 = "" '' NA always Blank
                    strBldr &= CD.C5 & AddDelimiter()


                    ' Val turns a blank or non-numeric total into 0, so such an entry gets "Y".
                    ' Only a positive total gives "N".
                    If Val(ChallanC2(c).TotalTAxDepositedInChallan) > 0 Then
                        CD.C6 = "N"
                    Else
                        CD.C6 = "Y"
                    End If
                    strBldr &= CD.C6 & AddDelimiter()

                    ' The output field stays blank, but C7 is then set to 1. Every later check
                    ' against "1" in this record therefore takes the branch that writes amounts,
                    ' section and cheque number.
                    CD.C7 = "" '' 1-Challan, 2-Book Adjustment
                    strBldr &= CD.C7 & AddDelimiter()

                    CD.C7 = 1 '' 1-Challan, 2-Book Adjustment

                    CD.C8 = "" '' NA always Blank
                    strBldr &= CD.C8 & AddDelimiter()

                    CD.C9 = "" ''NA always Blank
                    strBldr &= CD.C9 & AddDelimiter()

                    CD.C10 = "" '' NA always Blank
                    strBldr &= CD.C10 & AddDelimiter()


                    ' For deductor types A and S, a book-entry record leaves this field blank.
                    ' Otherwise the bank challan number goes through AddZero with width 5. Other
                    ' types write LastChallanOrTransfer instead, but only when BankChallanNo is
                    ' non-empty. IIf evaluates both arms, so AddZero runs even when the blank is
                    ' chosen.
                    If Deductor.DeductorType = "A" Or Deductor.DeductorType = "S" Then
                        If ChallanC2(c).WhetherTdsDepositedbyBookEntry = "Y" Then
                            CD.C11 = ""
                        Else
                            CD.C11 = AddZero(ChallanC2(c).BankChallanNo, 5)
                        End If
                    Else
                        CD.C11 = IIf(Len(ChallanC2(c).BankChallanNo) > 0, AddZero(ChallanC2(c).LastChallanOrTransfer, 5), "")
                    End If
                    strBldr &= CD.C11 & AddDelimiter()


                    ' govsec depends on earlier records, because any non-book-entry record sets
                    ' intCSIflg to 1. After that, a book-entry record gets govsec False. For
                    ' records N then Y, both end with govsec False. govsec is True only for a
                    ' book-entry record while intCSIflg is not 1, or when field 36 sets it again.
                    If ChallanC2(c).WhetherTdsDepositedbyBookEntry = "Y" Then
                        If intCSIflg = 1 Then
                            govsec = False
                        Else
                            govsec = True
                        End If
                    Else
                        intCSIflg = 1
                        govsec = False
                    End If


                    If Deductor.DeductorType = "A" Or Deductor.DeductorType = "S" Then
                        If ChallanC2(c).WhetherTdsDepositedbyBookEntry = "Y" Then
                            CD.C12 = ""
                        Else
                            CD.C12 = AddZero(ChallanC2(c).BankChallanNo, 5)
                        End If
                    Else
                        CD.C12 = AddZero(ChallanC2(c).BankChallanNo, 5)
                    End If
                    strBldr &= CD.C12 & AddDelimiter()

                    ' LastChallanOrTransfer is written here only when a transfer voucher number
                    ' exists. Book-entry records of types A and S stay blank.
                    If Deductor.DeductorType = "A" Or Deductor.DeductorType = "S" Then
                        If ChallanC2(c).WhetherTdsDepositedbyBookEntry = "Y" Then
                            CD.C13 = ""
                        Else
                            CD.C13 = IIf(Len(ChallanC2(c).TransferVoucherNo) > 0, ChallanC2(c).LastChallanOrTransfer, "")
                        End If
                    Else
                        CD.C13 = IIf(Len(ChallanC2(c).TransferVoucherNo) > 0, ChallanC2(c).LastChallanOrTransfer, "")
                    End If
                    strBldr &= CD.C13 & AddDelimiter() '' Master Challan No for Book Entry

                    CD.C14 = ChallanC2(c).TransferVoucherNo '' TRANSF
                    strBldr &= CD.C14 & AddDelimiter()
                    ' For types A and S, a non-book-entry record gets the AddZero result with
                    ' width 7 only when LastBSRCode is a positive number or the year is before
                    ' 2010. Both this field and the next one test LastBSRCode. Other deductor
                    ' types always get the AddZero result.
                    If Deductor.DeductorType = "A" Or Deductor.DeductorType = "S" Then
                        If ChallanC2(c).WhetherTdsDepositedbyBookEntry = "Y" Then
                            CD.C15 = ""
                        Else
                            If Val(Trim(ChallanC2(c).LastBSRCode)) > 0 Then
                                CD.C15 = AddZero(ChallanC2(c).LastBSRCode, 7)
                            ElseIf AccYear < 2010 Then
                                CD.C15 = AddZero(ChallanC2(c).LastBSRCode, 7)
                            Else
                                CD.C15 = ""
                            End If

                        End If
                    Else
                        CD.C15 = AddZero(ChallanC2(c).LastBSRCode, 7)
                    End If
                    strBldr &= CD.C15 & AddDelimiter()

                    If Deductor.DeductorType = "A" Or Deductor.DeductorType = "S" Then
                        If ChallanC2(c).WhetherTdsDepositedbyBookEntry = "Y" Then
                            CD.C16 = ""
                        Else
                            If Val(Trim(ChallanC2(c).LastBSRCode)) > 0 Then
                                CD.C16 = AddZero(ChallanC2(c).BSRCode, 7)
                            ElseIf AccYear < 2010 Then
                                CD.C16 = AddZero(ChallanC2(c).BSRCode, 7)
                            Else
                                CD.C16 = ""
                            End If
                        End If
                    Else
                        CD.C16 = AddZero(ChallanC2(c).BSRCode, 7)
                    End If
                    strBldr &= CD.C16 & AddDelimiter()

                    CD.C17 = DateToText(ChallanC2(c).LastDateOnWhichTaxDeposited)

                    strBldr &= CD.C17 & AddDelimiter()

                    CD.C18 = DateToText(ChallanC2(c).DAteOnWhichTAxDeposited)

                    strBldr &= CD.C18 & AddDelimiter()

                    CD.C19 = ""

                    strBldr &= CD.C19 & AddDelimiter()

                    CD.C20 = "" '' NA

                    strBldr &= CD.C20 & AddDelimiter()


                    ' From 2013 on the section is blank. For earlier years each form type maps the
                    ' section its own way. A FormName other than the four listed sets nothing, so
                    ' C21 keeps the value left on the shared CD object by the previous record.
                    If AccYear > 2012 Then
                        CD.C21 = "" '' NA always blank
                    ElseIf CD.C7 = "1" Then
                        If FormName = "24Q" Then
                            CD.C21 = ChallanC2(c).section
                        ElseIf FormName = "26Q" Then
                            CD.C21 = getSection(Trim(ChallanC2(c).section))
                        ElseIf FormName = "27Q" Then
                            CD.C21 = getSectionCode27(Trim(ChallanC2(c).section))
                        ElseIf FormName = "27EQ" Then
                            CD.C21 = Trim(ChallanC2(c).section)
                        End If
                    Else
                        CD.C21 = "" '' NA always blank
                    End If
                    strBldr &= CD.C21 & AddDelimiter()

                    If CD.C7 = "1" Then
                        ' FormatNumber gives two decimals, a leading zero and no grouping. Val
                        ' stops at the first character it can't read: "1234.5" gives "1234.50",
                        ' "1,234" gives "1.00", and blank gives "0.00".
                        CD.C22 = FormatNumber(Val(ChallanC2(c).TDSInChallan), 2, TriState.True, TriState.False, TriState.False)
                    Else
                        CD.C22 = ""
                    End If
                    strBldr &= CD.C22 & AddDelimiter()

                    If CD.C7 = "1" Then
                        CD.C23 = FormatNumber(Val(ChallanC2(c).Surcharge), 2, TriState.True, TriState.False, TriState.False)
                    Else
                        CD.C23 = ""
                    End If


                    strBldr &= CD.C23 & AddDelimiter()


                    If CD.C7 = "1" Then
                        CD.C24 = FormatNumber(Val(ChallanC2(c).EducationCess), 2, TriState.True, TriState.False, TriState.False)
                    Else
                        CD.C24 = ""
                    End If

                    strBldr &= CD.C24 & AddDelimiter()

                    If CD.C7 = "1" Then
                        CD.C25 = FormatNumber(Val(ChallanC2(c).InterestInChallan), 2, TriState.True, TriState.False, TriState.False)
                    Else
                        CD.C25 = ""
                    End If

                    strBldr &= CD.C25 & AddDelimiter()


                    If CD.C7 = "1" Then
                        CD.C26 = FormatNumber(Val(ChallanC2(c).OtherAmountInChallan), 2, TriState.True, TriState.False, TriState.False)
                    Else
                        CD.C26 = ""
                    End If

                    strBldr &= CD.C26 & AddDelimiter()

                    ' Total and last total are written for every record, whatever C7 holds.
                    CD.C27 = FormatNumber(Val(ChallanC2(c).TotalTAxDepositedInChallan), 2, TriState.True, TriState.False, TriState.False)
                    strBldr &= CD.C27 & AddDelimiter()


                    CD.C28 = FormatNumber(Val(ChallanC2(c).LasttotalTaxDeposited), 2, TriState.True, TriState.False, TriState.False)
                    strBldr &= CD.C28 & AddDelimiter()

                    CD.C29 = "" '' NA always blank
                    strBldr &= CD.C29 & AddDelimiter()

                    CD.C30 = "" '' NA always blank
                    strBldr &= CD.C30 & AddDelimiter()

                    CD.C31 = "" '' NA always blank
                    strBldr &= CD.C31 & AddDelimiter()

                    CD.C32 = "" '' NA always blank
                    strBldr &= CD.C32 & AddDelimiter()

                    CD.C33 = "" '' NA always blank
                    strBldr &= CD.C33 & AddDelimiter()

                    ' Interest comes from the challan table, looked up by serial number, not from
                    ' the ChallanC2 entry.
                    CD.C34 = FormatNumber(Val(C2GetInterestAmtThisQtr(ChallanC2(c).SerialNo)), 2, TriState.True, TriState.False, TriState.False)
                    strBldr &= CD.C34 & AddDelimiter()

                    ' Written here without the C7 check, with the same amount as field 26.
                    CD.C35 = FormatNumber(Val(ChallanC2(c).OtherAmountInChallan), 2, TriState.True, TriState.False, TriState.False)
                    strBldr &= CD.C35 & AddDelimiter()

                    ' Before 2013, book-entry records of types A and S also set govsec True here,
                    ' overriding the value chosen above.
                    If AccYear > 2012 Then
                        CD.C36 = ""
                    ElseIf Deductor.DeductorType = "A" Or Deductor.DeductorType = "S" Then
                        If ChallanC2(c).WhetherTdsDepositedbyBookEntry = "Y" Then
                            CD.C36 = ""
                            govsec = True
                        ElseIf CD.C7 = "1" Then
                            CD.C36 = ChallanC2(c).Cheque_DDNo
                        Else
                            CD.C36 = ""
                        End If

                    Else
                        If CD.C7 = "1" Then
                            CD.C36 = ChallanC2(c).Cheque_DDNo
                        Else
                            CD.C36 = ""
                        End If
                    End If
                    strBldr &= CD.C36 & AddDelimiter()

                    ' Both branches write the same book-entry flag, so C7 has no effect on this
                    ' field.
                    If CD.C7 = "1" Then
                        CD.C37 = ChallanC2(c).WhetherTdsDepositedbyBookEntry
                    Else
                        CD.C37 = ChallanC2(c).WhetherTdsDepositedbyBookEntry
                    End If


                    strBldr &= CD.C37 & AddDelimiter()

                    CD.C38 = "" '' Always null
                    strBldr &= CD.C38 & AddDelimiter()


                    ' The late fee is written only for years after 2011; earlier years leave it
                    ' blank.
                    If AccYear > 2011 Then
                        CD.C39 = FormatNumber(Val(ChallanC2(c).Latefee), 2, TriState.True, TriState.False, TriState.False)
                    Else
                        CD.C39 = ""
                    End If
                    strBldr &= CD.C39 & AddDelimiter()

                    ' C40 carries its own delimiter. Non-book-entry records after 2012 get
                    ' Minorhead followed by a delimiter; all others get a bare delimiter. Every
                    ' line therefore ends with a delimiter.
                    If AccYear > 2012 Then
                        If ChallanC2(c).WhetherTdsDepositedbyBookEntry = "Y" Then
                            CD.C40 = AddDelimiter() & ""
                        Else
                            CD.C40 = ChallanC2(c).Minorhead & AddDelimiter()
                        End If
                    Else
                        CD.C40 = AddDelimiter() & "" '' blank may be in some older version of FVU
                    End If

                    ' xplaceHidetxt receives the whole line, including the final delimiter, before
                    ' the line break is added.
                    strBldr = (xplaceHidetxt(strBldr & CD.C40)) & Environment.NewLine '' End of the record
                    sbr.Append(strBldr)
                End If

            Next

        End With
        Return sbr.ToString()
    End Function

    ''' <summary>
    ''' Returns the InterestAmount of the first DT_ChallanDetails row whose SerialNo equals
    ''' ChallanNo, or 0 when no row matches. Any further rows with the same serial number are
    ''' ignored.
    ''' </summary>
    Private Function C2GetInterestAmtThisQtr(ChallanNo As Double) As Double

        ' The shared sheetChallan field is reassigned to the "Challan Details" worksheet on every
        ' call, so once for each Modify record.
        sheetChallan = workbook.Worksheets("Challan Details")
        With sheetChallan
            Dim Rnge As Range = sheetChallan.GetDataRange()

            Dim InterestAmt As Double = 0
            ' The filter is built by concatenating the number, so serial 3 gives "SerialNo = 3".
            Dim sourceData() As DataRow = DT_ChallanDetails.Select("SerialNo = " & ChallanNo)

            For Each row As DataRow In sourceData
                ' Concatenating with "" turns a DBNull into an empty string, which Val reads as 0.
                InterestAmt = Val("" & row("InterestAmount"))
                Exit For
            Next

            Return InterestAmt
        End With

    End Function

#End Region


End Class
