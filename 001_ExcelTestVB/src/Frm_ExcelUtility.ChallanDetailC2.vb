' Builds delimited CD text records for challan rows in DT_ChallanDetails whose TypeofChange is
' MODIFY and which have no matching rows in DT_DeducteeDetails, and writes them to sw_txt as one
' block. Val(AccYear) picks one of two layouts: a shorter record from 2026 on, and a longer one
' before that whose fields also vary by AccYear, FormName and Deductor.DeductorType. Each record
' takes the next value of the shared mdlData.iLineCount as its first field and CountBatchNumber as
' its third, so calls must run in the order the output lines are wanted. The shared flags govsec
' and intCSIflg are updated row by row and carry their values to later rows and to code outside
' this method.
Imports System.Text
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Spreadsheet
Imports System.Linq
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Writes one CD record for each challan marked MODIFY that has no deductee rows. All records
    ''' are built first and written to sw_txt in a single call. The method returns an empty string
    ''' on success, because the builder is cleared before ToString. If an exception occurs, it shows
    ''' the error and iLineCount, sets iLineCount back and returns Nothing.
    ''' </summary>
    Private Function CreateChallanDetail_C2(AccYear As String) As String

        ' Rows are collected here rather than written one by one, which lets a failure drop the
        ' whole call's output.
        Dim sbChallan As New StringBuilder
        Dim fso As New Scripting.FileSystemObject
        ' Saved so the Catch block can return the shared counter to where this call found it.
        Dim startLineCount = mdlData.iLineCount

        Try
            Dim m As String

            ' Val reads the leading number of AccYear, so an empty or non-numeric year gives 0 and
            ' takes the older layout below, while "2026" or "2027" take this one.
            If Val(AccYear) >= 2026 Then
                ' The filter compares TypeofChange exactly with "MODIFY", so only rows holding
                ' that exact text reach the loop.
                Dim query = From C2 In DT_ChallanDetails Where C2.Field(Of String)("TypeofChange") = "MODIFY" Select C2
                For Each C2 As DataRow In query
                    ' Finds deductee rows linked to this challan by serial number. A challan is
                    ' written only when there are none, e.g. a challan with SerialNo 3 and no
                    ' deductee row whose ChallanSerialNo is 3.
                    Dim Match = From P In DT_DeducteeDetails Where P.Field(Of Decimal)("ChallanSerialNo") = C2("SerialNo") Select P
                    Dim distinctMatch = Match.Distinct.Count

                    If distinctMatch = 0 Then
                        If C2.Item("TypeofChange").Trim.ToUpper = "MODIFY" Then
                            m = ""
                            ' The counter is advanced before the field is built, so if it stood at
                            ' 10 the first record gets 11 and the next one 12.
                            mdlData.iLineCount = mdlData.iLineCount + 1
                            CD.C1 = mdlData.iLineCount
                            ' Every field is followed by the delimiter, so a field is known by its
                            ' position in the line; adding or removing one shifts all later
                            ' fields.
                            m = m & CD.C1 & UtilityFunction.AddDelimiter
                            CD.C2 = "CD"
                            m = m & CD.C2 & UtilityFunction.AddDelimiter
                            CD.C3 = CountBatchNumber
                            m = m & CD.C3 & UtilityFunction.AddDelimiter
                            CD.C4 = C2.Item("SerialNo")
                            m = m & CD.C4 & UtilityFunction.AddDelimiter
                            CD.C5 = ""
                            m = m & CD.C5 & UtilityFunction.AddDelimiter
                            ' Val turns an empty total into 0, so a challan with nothing deposited
                            ' gets "Y" and any positive total gets "N"; e.g. "0.00" gives "Y" and
                            ' "150" gives "N".
                            If Val(C2.Item("TotalTAxDepositedInChallan")) > 0 Then
                                CD.C6 = "N"
                            Else
                                CD.C6 = "Y"
                            End If
                            m = m & CD.C6 & UtilityFunction.AddDelimiter
                            CD.C7 = ""
                            ' The empty C7 is what goes into the record. C7 is set to 1 only after
                            ' it has been written, so the later tests of C7 read 1 while the line
                            ' keeps an empty field.
                            m = m & CD.C7 & UtilityFunction.AddDelimiter
                            CD.C7 = 1
                            ' FormatNumber with these arguments gives two decimals, a leading
                            ' zero, no digit grouping and a minus sign rather than parentheses. So
                            ' 1234.5 becomes "1234.50", and an empty cell, read by Val as 0,
                            ' becomes "0.00".
                            CD.C8 = FormatNumber(Val(C2.Item("TDSInChallan")), 2, TriState.True, TriState.False, TriState.False)
                            m = m & CD.C8 & UtilityFunction.AddDelimiter
                            CD.C9 = FormatNumber(Val(C2.Item("InterestInChallan")), 2, TriState.True, TriState.False, TriState.False)
                            m = m & CD.C9 & UtilityFunction.AddDelimiter
                            CD.C10 = FormatNumber(Val(C2.Item("Latefee")), 2, TriState.True, TriState.False, TriState.False)
                            m = m & CD.C10 & UtilityFunction.AddDelimiter
                            CD.C11 = FormatNumber(Val(C2.Item("OtherAmountInChallan")), 2, TriState.True, TriState.False, TriState.False)
                            m = m & CD.C11 & UtilityFunction.AddDelimiter
                            ' The "" & prefix makes the cell a string before Val reads it; this is
                            ' the same value that decided C6 above.
                            CD.C12 = FormatNumber(Val("" & C2.Item("TotalTAxDepositedInChallan")), 2, TriState.True, TriState.False, TriState.False)
                            m = m & CD.C12 & UtilityFunction.AddDelimiter
                            ' Only a trimmed "Y" gives "B"; "N", "C", an empty value or anything
                            ' else gives "C".
                            If C2.Item("WhetherTdsDepositedbyBookEntry").Trim = "Y" Then
                                CD.C13 = "B"
                            Else
                                CD.C13 = "C"
                            End If
                            m = m & CD.C13 & UtilityFunction.AddDelimiter
                            ' Both BSR fields depend on LastBSRCode alone: when it is empty, C15
                            ' stays empty too, even if BSRCode holds a value. Each present code
                            ' goes through mdlMain.AddZero with 7.
                            If Len(C2.Item("LastBSRCode")) > 0 Then
                                CD.C14 = mdlMain.AddZero(C2.Item("LastBSRCode"), 7)
                                CD.C15 = mdlMain.AddZero(C2.Item("BSRCode"), 7)
                            Else
                                CD.C14 = ""
                                CD.C15 = ""
                            End If
                            m = m & CD.C14 & UtilityFunction.AddDelimiter
                            m = m & CD.C15 & UtilityFunction.AddDelimiter
                            ' Unlike the test above, this one does not trim, so " N" falls to the
                            ' Else and writes two empty fields. IIf evaluates both of its
                            ' arguments, so AddZero is called on LastChallanOrTransfer even when
                            ' BankChallanNo is empty, and its result is then discarded.
                            If C2.Item("WhetherTdsDepositedbyBookEntry") = "N" Or C2.Item("WhetherTdsDepositedbyBookEntry") = "C" Then
                                CD.C16 = IIf(Len("" & C2.Item("BankChallanNo")) > 0, mdlMain.AddZero(C2.Item("LastChallanOrTransfer"), 5), "")
                                m = m & CD.C16 & UtilityFunction.AddDelimiter

                                CD.C17 = "" & C2.Item("BankChallanNo")
                                m = m & CD.C17 & UtilityFunction.AddDelimiter
                            Else
                                CD.C16 = ""
                                CD.C17 = ""
                                m = m & CD.C16 & UtilityFunction.AddDelimiter
                                m = m & CD.C17 & UtilityFunction.AddDelimiter
                            End If
                            ' A blank last deposit date gives an empty field instead of being
                            ' passed to DateToText. The current deposit date in the next field is
                            ' always converted.
                            If Trim(C2.Item("LastDateOnWhichTaxDeposited")) <> "" Then
                                CD.C18 = DateToText(C2.Item("LastDateOnWhichTaxDeposited"))
                            Else
                                CD.C18 = ""
                            End If
                            m = m & CD.C18 & UtilityFunction.AddDelimiter
                            CD.C19 = DateToText(C2.Item("DAteOnWhichTAxDeposited"))
                            m = m & CD.C19 & UtilityFunction.AddDelimiter
                            CD.C20 = FormatNumber(Val(C2.Item("LasttotalTaxDeposited")), 2, TriState.True, TriState.False, TriState.False)
                            m = m & CD.C20 & UtilityFunction.AddDelimiter
                            CD.C21 = ""
                            m = m & CD.C21 & UtilityFunction.AddDelimiter
                            CD.C22 = ""
                            m = m & CD.C22 & UtilityFunction.AddDelimiter
                            ' With C7 set to 1 above, the minor head here and both amounts below
                            ' come from the row.
                            If CD.C7 = 1 Then
                                CD.C23 = C2.Item("Minorhead")
                            Else
                                CD.C23 = ""
                            End If
                            m = m & CD.C23 & UtilityFunction.AddDelimiter
                            If CD.C7 = "1" Then
                                ' C24 and C25 carry their own trailing delimiter, and C26 to C28
                                ' carry a leading one with no value. Each therefore still adds
                                ' exactly one delimiter when they are joined without separators
                                ' further down.
                                CD.C24 = FormatNumber(Val(C2.Item("InterestAmount")), 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter
                            Else
                                CD.C24 = UtilityFunction.AddDelimiter & ""
                            End If
                            If CD.C7 = "1" Then
                                CD.C25 = FormatNumber(Val(C2.Item("OtherAmount")), 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter
                            Else
                                CD.C25 = UtilityFunction.AddDelimiter & ""
                            End If
                            CD.C26 = UtilityFunction.AddDelimiter & ""
                            CD.C27 = UtilityFunction.AddDelimiter & ""
                            CD.C28 = UtilityFunction.AddDelimiter & ""

                            ' Here govsec only ever moves from True to False. Once it is True, a
                            ' row whose trimmed flag is "Y" or "B" keeps it and any other row
                            ' clears it; a False value is left as is. After rows Y, B, N it is
                            ' False for every later row of this branch.
                            If govsec = True Then
                                If C2.Item("WhetherTdsDepositedbyBookEntry").Trim = "Y" Or C2.Item("WhetherTdsDepositedbyBookEntry").Trim = "B" Then
                                    govsec = True
                                Else
                                    govsec = False
                                End If
                            End If

                            ' CD.C29 is not assigned in this branch, so it contributes whatever
                            ' value it already holds, and the final delimiter closes that field.
                            ' xplaceHidetxt receives the whole line before the line break is
                            ' added.
                            m = xplaceHidetxt(m & CD.C24 & CD.C25 & CD.C26 & CD.C27 & CD.C28 & CD.C29 & UtilityFunction.AddDelimiter()) & Environment.NewLine

                            sbChallan.Append(m)
                        End If
                    End If
                Next
            Else
                ' The layout before 2026 starts with the same selection and the same first seven
                ' fields as the branch above.
                Dim query = From C2 In DT_ChallanDetails Where C2.Field(Of String)("TypeofChange") = "MODIFY" Select C2
                For Each C2 As DataRow In query
                    Dim Match = From P In DT_DeducteeDetails Where P.Field(Of Decimal)("ChallanSerialNo") = C2("SerialNo") Select P
                    Dim distinctMatch = Match.Distinct.Count

                    If distinctMatch = 0 Then
                        If C2.Item("TypeofChange").Trim.ToUpper = "MODIFY" Then
                            m = ""
                            mdlData.iLineCount = mdlData.iLineCount + 1
                            CD.C1 = mdlData.iLineCount
                            m = m & CD.C1 & UtilityFunction.AddDelimiter
                            CD.C2 = "CD"
                            m = m & CD.C2 & UtilityFunction.AddDelimiter
                            CD.C3 = CountBatchNumber
                            m = m & CD.C3 & UtilityFunction.AddDelimiter
                            CD.C4 = C2.Item("SerialNo")
                            m = m & CD.C4 & UtilityFunction.AddDelimiter
                            CD.C5 = ""
                            m = m & CD.C5 & UtilityFunction.AddDelimiter
                            If Val(C2.Item("TotalTAxDepositedInChallan")) > 0 Then
                                CD.C6 = "N"
                            Else
                                CD.C6 = "Y"
                            End If
                            m = m & CD.C6 & UtilityFunction.AddDelimiter
                            CD.C7 = ""
                            m = m & CD.C7 & UtilityFunction.AddDelimiter
                            CD.C7 = 1
                            ' C8 to C10 stay empty in this layout; the challan amounts are written
                            ' further along, from C22 onward.
                            CD.C8 = ""
                            m = m & CD.C8 & UtilityFunction.AddDelimiter
                            CD.C9 = ""
                            m = m & CD.C9 & UtilityFunction.AddDelimiter
                            CD.C10 = ""
                            m = m & CD.C10 & UtilityFunction.AddDelimiter
                            ' For DeductorType "A" or "S", a book-entry row ("Y") leaves the bank
                            ' challan fields empty, and other rows pad BankChallanNo itself. For
                            ' other deductor types, C11 holds the padded LastChallanOrTransfer
                            ' only when BankChallanNo is present.
                            If Deductor.DeductorType = "A" Or Deductor.DeductorType = "S" Then
                                If C2.Item("WhetherTdsDepositedbyBookEntry") = "Y" Then
                                    CD.C11 = ""
                                Else
                                    CD.C11 = mdlMain.AddZero(C2.Item("BankChallanNo"), 5)
                                End If
                            Else
                                CD.C11 = IIf(Len(C2.Item("BankChallanNo")) > 0, mdlMain.AddZero(C2.Item("LastChallanOrTransfer"), 5), "")
                            End If
                            m = m & CD.C11 & UtilityFunction.AddDelimiter

                            ' intCSIflg records that a row not deposited by book entry has been
                            ' seen, and this method never clears it. With intCSIflg at 0 and rows
                            ' Y, N, Y, govsec becomes True, then False with intCSIflg set to 1,
                            ' then False.
                            If C2.Item("WhetherTdsDepositedbyBookEntry") = "Y" Then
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
                                If C2.Item("WhetherTdsDepositedbyBookEntry") = "Y" Then
                                    CD.C12 = ""
                                Else
                                    CD.C12 = mdlMain.AddZero(C2.Item("BankChallanNo"), 5)
                                End If
                            Else
                                ' Other deductor types always pass BankChallanNo to AddZero with
                                ' 5, book entry or not.
                                CD.C12 = mdlMain.AddZero(C2.Item("BankChallanNo"), 5)
                            End If
                            m = m & CD.C12 & UtilityFunction.AddDelimiter
                            If Deductor.DeductorType = "A" Or Deductor.DeductorType = "S" Then
                                If C2.Item("WhetherTdsDepositedbyBookEntry") = "Y" Then
                                    CD.C13 = ""
                                Else
                                    ' The transfer-voucher case writes LastChallanOrTransfer as it
                                    ' stands, without AddZero, and only when TransferVoucherNo is
                                    ' present. C14 then writes TransferVoucherNo itself.
                                    CD.C13 = IIf(Len(C2.Item("TransferVoucherNo")) > 0, C2.Item("LastChallanOrTransfer"), "")
                                End If
                            Else
                                CD.C13 = IIf(Len(C2.Item("TransferVoucherNo")) > 0, C2.Item("LastChallanOrTransfer"), "")
                            End If
                            m = m & CD.C13 & UtilityFunction.AddDelimiter

                            CD.C14 = C2.Item("TransferVoucherNo")
                            m = m & CD.C14 & UtilityFunction.AddDelimiter
                            ' For A or S deductors, both BSR codes are written when LastBSRCode
                            ' reads as a number above 0, or when the year is before 2010 even if
                            ' it is empty; otherwise, and for book entry, they stay empty. AccYear
                            ' is a string here and the comparison converts it to a number, so
                            ' "2009" counts as before 2010. Other deductor types always pass both
                            ' codes to AddZero with 7.
                            If Deductor.DeductorType = "A" Or Deductor.DeductorType = "S" Then
                                If C2.Item("WhetherTdsDepositedbyBookEntry") = "Y" Then
                                    CD.C15 = ""
                                ElseIf Val(Trim(C2.Item("LastBSRCode"))) > 0 Then
                                    CD.C15 = mdlMain.AddZero(C2.Item("LastBSRCode"), 7)
                                ElseIf AccYear < 2010 Then
                                    CD.C15 = mdlMain.AddZero(C2.Item("LastBSRCode"), 7)
                                Else
                                    CD.C15 = ""
                                End If
                            Else
                                CD.C15 = mdlMain.AddZero(C2.Item("LastBSRCode"), 7)
                            End If
                            m = m & CD.C15 & UtilityFunction.AddDelimiter
                            If Deductor.DeductorType = "A" Or Deductor.DeductorType = "S" Then
                                If C2.Item("WhetherTdsDepositedbyBookEntry") = "Y" Then
                                    CD.C16 = ""
                                ElseIf Val(Trim(C2.Item("LastBSRCode"))) > 0 Then
                                    CD.C16 = mdlMain.AddZero(C2.Item("BSRCode"), 7)
                                ElseIf AccYear < 2010 Then
                                    CD.C16 = mdlMain.AddZero(C2.Item("BSRCode"), 7)
                                Else
                                    CD.C16 = ""
                                End If
                            Else
                                CD.C16 = mdlMain.AddZero(C2.Item("BSRCode"), 7)
                            End If
                            m = m & CD.C16 & UtilityFunction.AddDelimiter
                            ' Unlike the 2026 layout, the last deposit date is passed to
                            ' DateToText even when it is blank.
                            CD.C17 = DateToText(C2.Item("LastDateOnWhichTaxDeposited"))
                            m = m & CD.C17 & UtilityFunction.AddDelimiter
                            CD.C18 = DateToText(C2.Item("DAteOnWhichTAxDeposited"))
                            m = m & CD.C18 & UtilityFunction.AddDelimiter
                            CD.C19 = ""
                            m = m & CD.C19 & UtilityFunction.AddDelimiter
                            CD.C20 = ""
                            m = m & CD.C20 & UtilityFunction.AddDelimiter

                            ' From 2013 on (AccYear above 2012) the section field is left empty.
                            ' For earlier years it depends on FormName: 24Q writes the cell as it
                            ' is, 26Q and 27Q map the trimmed value through getSection and
                            ' getSectionCode27, and 27EQ writes it trimmed.
                            If AccYear > 2012 Then
                                CD.C21 = ""
                            ElseIf CD.C7 = "1" Then
                                If FormName = "24Q" Then
                                    CD.C21 = C2.Item("section")
                                ElseIf FormName = "26Q" Then
                                    CD.C21 = getSection(Trim(C2.Item("section")))
                                ElseIf FormName = "27Q" Then
                                    CD.C21 = getSectionCode27(Trim(C2.Item("section")))
                                ElseIf FormName = "27EQ" Then
                                    CD.C21 = Trim(C2.Item("section"))
                                End If
                            Else
                                CD.C21 = ""
                            End If
                            m = m & CD.C21 & UtilityFunction.AddDelimiter

                            'M - Tax Deducted amount
                            If CD.C7 = "1" Then
                                CD.C22 = FormatNumber(Val(C2.Item("TDSInChallan")), 2, TriState.True, TriState.False, TriState.False)
                            Else
                                CD.C22 = ""
                            End If

                            m = m & CD.C22 & UtilityFunction.AddDelimiter

                            'N - Surcharge
                            If CD.C7 = "1" Then
                                CD.C23 = FormatNumber(Val(C2.Item("Surcharge")), 2, TriState.True, TriState.False, TriState.False)
                            Else
                                CD.C23 = ""
                            End If

                            m = m & CD.C23 & UtilityFunction.AddDelimiter

                            'O - Cess
                            If CD.C7 = "1" Then
                                CD.C24 = FormatNumber(Val(C2.Item("EducationCess")), 2, TriState.True, TriState.False, TriState.False)
                            Else
                                CD.C24 = ""
                            End If
                            m = m & CD.C24 & UtilityFunction.AddDelimiter

                            If CD.C7 = "1" Then
                                CD.C25 = FormatNumber(Val(C2.Item("InterestInChallan")), 2, TriState.True, TriState.False, TriState.False)
                            Else
                                CD.C25 = ""
                            End If
                            m = m & CD.C25 & UtilityFunction.AddDelimiter

                            If CD.C7 = "1" Then
                                CD.C26 = FormatNumber(Val(C2.Item("OtherAmountInChallan")), 2, TriState.True, TriState.False, TriState.False)
                            Else
                                CD.C26 = ""
                            End If
                            m = m & CD.C26 & UtilityFunction.AddDelimiter


                            ' The total and the last total are always written and are not gated by
                            ' C7; C27 uses the same TotalTAxDepositedInChallan value that decided
                            ' C6.
                            CD.C27 = FormatNumber(Val(C2.Item("TotalTAxDepositedInChallan")), 2, TriState.True, TriState.False, TriState.False)
                            m = m & CD.C27 & UtilityFunction.AddDelimiter

                            CD.C28 = FormatNumber(Val(C2.Item("LasttotalTaxDeposited")), 2, TriState.True, TriState.False, TriState.False)

                            m = m & CD.C28 & UtilityFunction.AddDelimiter

                            CD.C29 = ""
                            m = m & CD.C29 & UtilityFunction.AddDelimiter

                            CD.C30 = ""
                            m = m & CD.C30 & UtilityFunction.AddDelimiter

                            CD.C31 = ""
                            m = m & CD.C31 & UtilityFunction.AddDelimiter


                            CD.C32 = ""
                            m = m & CD.C32 & UtilityFunction.AddDelimiter

                            CD.C33 = ""
                            m = m & CD.C33 & UtilityFunction.AddDelimiter

                            ' This interest comes from C2GetInterestAmtThisQtr for the challan's
                            ' serial number rather than from the row, and is formatted like the
                            ' other amounts. C35 repeats the OtherAmountInChallan value already
                            ' written as C26.
                            CD.C34 = FormatNumber(Val(C2GetInterestAmtThisQtr(C2.Item("SerialNo"))), 2, TriState.True, TriState.False, TriState.False)
                            m = m & CD.C34 & UtilityFunction.AddDelimiter
                            CD.C35 = FormatNumber(Val(C2.Item("OtherAmountInChallan")), 2, TriState.True, TriState.False, TriState.False)
                            m = m & CD.C35 & UtilityFunction.AddDelimiter
                            ' For A or S deductors before 2013, a book-entry row sets govsec back
                            ' to True here, after the intCSIflg step may have cleared it. The
                            ' govsec block below then keeps it True because the flag is "Y". So
                            ' with intCSIflg already 1 and AccYear 2012, a Y row from an A
                            ' deductor still leaves govsec True.
                            If AccYear > 2012 Then
                                CD.C36 = ""
                            ElseIf Deductor.DeductorType = "A" Or Deductor.DeductorType = "S" Then
                                If C2.Item("WhetherTdsDepositedbyBookEntry") = "Y" Then
                                    CD.C36 = ""
                                    govsec = True
                                ElseIf CD.C7 = "1" Then
                                    CD.C36 = C2.Item("Cheque_DDNo")
                                Else
                                    CD.C36 = ""
                                End If
                            Else
                                If CD.C7 = "1" Then
                                    CD.C36 = C2.Item("Cheque_DDNo")
                                Else
                                    CD.C36 = ""
                                End If
                            End If
                            m = m & CD.C36 & UtilityFunction.AddDelimiter
                            ' C37 carries the book-entry flag as stored, untrimmed.
                            If CD.C7 = "1" Then
                                CD.C37 = C2.Item("WhetherTdsDepositedbyBookEntry")
                            Else
                                CD.C37 = C2.Item("WhetherTdsDepositedbyBookEntry")
                            End If
                            m = m & CD.C37 & UtilityFunction.AddDelimiter
                            CD.C38 = ""
                            m = m & CD.C38 & UtilityFunction.AddDelimiter
                            ' The late fee is filled only from 2012 on (AccYear above 2011). The
                            ' minor head below is filled only from 2013 on, and only for rows not
                            ' deposited by book entry.
                            If AccYear > 2011 Then
                                CD.C39 = FormatNumber(Val(C2.Item("Latefee")), 2, TriState.True, TriState.False, TriState.False)
                            Else
                                CD.C39 = ""
                            End If
                            m = m & CD.C39 & UtilityFunction.AddDelimiter

                            If AccYear > 2012 Then
                                If C2.Item("WhetherTdsDepositedbyBookEntry") = "Y" Then
                                    ' C40 already ends with the delimiter, so the line ends with
                                    ' one after its last field, as in the 2026 layout.
                                    CD.C40 = "" & UtilityFunction.AddDelimiter
                                Else
                                    CD.C40 = C2.Item("Minorhead") & UtilityFunction.AddDelimiter
                                End If
                            Else
                                CD.C40 = "" & UtilityFunction.AddDelimiter
                            End If
                            ' This is the same narrowing as in the 2026 layout: a True govsec
                            ' survives only a trimmed "Y" or "B" flag.
                            If govsec = True Then
                                If C2.Item("WhetherTdsDepositedbyBookEntry").Trim = "Y" Or C2.Item("WhetherTdsDepositedbyBookEntry").Trim = "B" Then
                                    govsec = True
                                Else
                                    govsec = False
                                End If
                            End If
                            m = xplaceHidetxt(m & CD.C40) & Environment.NewLine

                            ' Records are appended in the order the query yields challan rows,
                            ' which is also the order of their line numbers.
                            sbChallan.Append(m)
                        End If
                    End If
                Next
            End If

            ' Nothing from this call reaches the file until every row has been built. If an
            ' exception is thrown partway, no records from this call are written, and iLineCount
            ' is set back to its value from before this call.
            sw_txt.Write(sbChallan)
            sbChallan.Clear()
            Return sbChallan.ToString
        Catch ex As Exception
            ' The message box shows the error and the line counter reached when it occurred.
            MsgBox(ex.Message & " (" & iLineCount & ")")
            ' Only the line counter is restored. Changes that earlier rows of this call made to
            ' govsec, intCSIflg and CD remain.
            mdlData.iLineCount = startLineCount
        End Try
    End Function
End Class
