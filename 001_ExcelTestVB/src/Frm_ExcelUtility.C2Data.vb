Imports Microsoft.Office.Interop
Imports Pelrevel.Ext
Imports ExcelTestVB.ModuleVariable
Imports MySql.Data.MySqlClient
Imports ExcelTestVB.Frm_ExcelUtility

Partial Public Class Frm_ExcelUtility
    Inherits Form

    'To display Deductee wise C2 details.
    Private Sub getC2data()
        ' Builds ChallanC2 from the challans whose Identifier is Modify or Delete and for which
        ' NotExistinC3 returns True, adds their TotalTAxDepositedInChallan to TotalTaxDeposited,
        ' then orders ChallanC2 by serial number. Any exception is passed on to the caller.
        Try
            ' DeductorForC2 is set before the empty check, so it is updated even when no challan
            ' is processed.
            DeductorForC2 = Deductor
            ' k counts the challans copied so far and is the next free index; after the loop
            ' ChallanC2 holds exactly k entries if at least one challan matched.
            Dim idx, k As Double

            ' Returning here leaves ChallanC2 and TotalTaxDeposited as they were before the call.
            If IsArrayChallanEmpty() Then
                ' Leaving here also skips both sorting passes, so TmpChallan is not resized on
                ' this path and keeps whatever an earlier swap left in it.
                Exit Sub
            End If
            ' i and j index ChallanC2 only during the two sorting passes, and each pass starts
            ' them again. The copy loop above uses idx and k instead, so nothing carries over
            ' between the two phases.
            Dim i, j As Integer
            ' Each challan is visited once, in index order, so ChallanC2 starts out in Challan
            ' order before sorting. Because the Identifier test is joined to NotExistinC3 with
            ' AndAlso, NotExistinC3 runs only for challans already marked Modify or Delete. A
            ' challan it rejects adds nothing to ChallanC2 or to TotalTaxDeposited. An Identifier
            ' of Nothing would make Trim throw, and the Catch at the end passes that exception on.
            For idx = 0 To UBound(Challan)
                ' The Identifier test ignores case, so "MODIFY" or "delete" also match. Only
                ' challans that pass NotExistinC3 for their serial number are taken.
                If (Challan(idx).Identifier.Trim().ToUpper() = "Modify".ToUpper() Or Challan(idx).Identifier.Trim().ToUpper() = "Delete".ToUpper()) AndAlso NotExistinC3(Challan(idx).SerialNo) Then
                    ' ReDim Preserve grows the array by one and keeps the entries already copied.
                    ' Because k starts at 0, the first match resizes ChallanC2 to one entry,
                    ' dropping anything it held from an earlier call.
                    ReDim Preserve ChallanC2(k)
                    ' Each field is copied separately; a field added to the challan structure is
                    ' not carried into ChallanC2 unless it is listed here too.
                    ChallanC2(k).SerialNo = Challan(idx).SerialNo
                    ' The order of these assignments does not matter, since each reads only
                    ' Challan(idx) and writes only ChallanC2(k). The set of fields, 33 in all, is
                    ' the same set that every swap block below moves.
                    ChallanC2(k).section = Challan(idx).section
                    ChallanC2(k).TDSInChallan = Challan(idx).TDSInChallan
                    ChallanC2(k).Surcharge = Challan(idx).Surcharge
                    ChallanC2(k).EducationCess = Challan(idx).EducationCess
                    ChallanC2(k).InterestInChallan = Challan(idx).InterestInChallan
                    ChallanC2(k).OtherAmountInChallan = Challan(idx).OtherAmountInChallan
                    ' This is the same amount that is added to TotalTaxDeposited further down. For
                    ' example, two matching challans of 1000 and 250 raise TotalTaxDeposited by
                    ' 1250, and a second call over unchanged arrays raises it by another 1250.
                    ChallanC2(k).TotalTAxDepositedInChallan = Challan(idx).TotalTAxDepositedInChallan
                    ChallanC2(k).Cheque_DDNo = Challan(idx).Cheque_DDNo
                    ChallanC2(k).BSRCode = Challan(idx).BSRCode
                    ChallanC2(k).DAteOnWhichTAxDeposited = Challan(idx).DAteOnWhichTAxDeposited
                    ChallanC2(k).WhetherTdsDepositedbyBookEntry = Challan(idx).WhetherTdsDepositedbyBookEntry
                    ChallanC2(k).BankChallanNo = Challan(idx).BankChallanNo
                    ChallanC2(k).TransferVoucherNo = Challan(idx).TransferVoucherNo
                    ChallanC2(k).Remarks = Challan(idx).Remarks
                    ChallanC2(k).NoOfDeductee = Challan(idx).NoOfDeductee
                    ChallanC2(k).TDSAsPerDeductee = Challan(idx).TDSAsPerDeductee
                    ChallanC2(k).SurchargeAsPerDeductee = Challan(idx).SurchargeAsPerDeductee
                    ChallanC2(k).EducationCessAsPerDeducteeDetails = Challan(idx).EducationCessAsPerDeducteeDetails
                    ChallanC2(k).InterestAmount = Challan(idx).InterestAmount
                    ChallanC2(k).OtherAmount = Challan(idx).OtherAmount
                    ChallanC2(k).InterestAmtThisQtr = Challan(idx).InterestAmtThisQtr
                    ChallanC2(k).OtherAmtThisQtr = Challan(idx).OtherAmtThisQtr
                    ChallanC2(k).TotalTaxDeductedasPerDeductee = Challan(idx).TotalTaxDeductedasPerDeductee
                    ChallanC2(k).TotalTaxDepositedAsPerDeductee = Challan(idx).TotalTaxDepositedAsPerDeductee
                    ChallanC2(k).LasttotalTaxDeposited = Challan(idx).LasttotalTaxDeposited
                    ChallanC2(k).LastBSRCode = Challan(idx).LastBSRCode
                    ChallanC2(k).LastDateOnWhichTaxDeposited = Challan(idx).LastDateOnWhichTaxDeposited
                    ChallanC2(k).LastChallanOrTransfer = Challan(idx).LastChallanOrTransfer
                    ChallanC2(k).Identifier = Challan(idx).Identifier
                    ' Latefee and Minorhead are copied here near the end, while the swap blocks
                    ' move them right after OtherAmountInChallan and Remarks. Only the set of
                    ' fields has to agree between the copy and the swaps, not their order.
                    ChallanC2(k).Latefee = Challan(idx).Latefee
                    ChallanC2(k).Minorhead = Challan(idx).Minorhead
                    ChallanC2(k).ChallanMatchingInd = Challan(idx).ChallanMatchingInd
                    ' TotalTaxDeposited is never reset in this method, so the sum is added to
                    ' whatever it held on entry.
                    TotalTaxDeposited += Challan(idx).TotalTAxDepositedInChallan
                    ' k advances only after the entry is complete and its amount summed, so the
                    ' next ReDim Preserve ChallanC2(k) adds exactly one slot. With three matches k
                    ' ends at 3, and the trimming ReDim to k - 1 = 2 keeps all three entries
                    ' unchanged.
                    k = k + 1
                End If
            Next
            ' With no match ChallanC2 is left empty, so the sort below has nothing to do.
            ReDim Preserve ChallanC2(k - 1)

            ' m holds the index where the inner loop starts for the current i. It is recomputed on
            ' every outer pass, so its value from one pass does not affect the next.
            Dim m As Integer = 0
            ' TmpChallan(0) is the scratch slot used to swap two entries.
            ReDim TmpChallan(0)

            ' Exchange sort into ascending Val(SerialNo). For each position i it compares every
            ' later entry and swaps whenever entry i is not smaller, so position i ends with the
            ' smallest remaining value. Example: serials "3","1","2" become "1","3","2" at i = 0
            ' and "1","2","3" at i = 1.
            For i = 0 To UBound(ChallanC2)
                ' For the last index m equals i, so the inner loop runs once and compares the
                ' entry with itself; the swap this triggers leaves the entry unchanged.
                If i = UBound(ChallanC2) Then
                    m = i
                Else
                    ' For every other position the inner loop starts just after i. With four
                    ' entries UBound is 3: i = 0 compares j = 1 to 3, i = 2 compares only j = 3,
                    ' and i = 3 falls into the self-comparison case above.
                    m = i + 1
                End If
                ' The entry at position i can change during this loop, and each later j is
                ' compared with its current value, not the one it held when the pass began. With
                ' serials 4, 2, 1: at j = 1 the entries swap to 2, 4, 1, then at j = 2 the test
                ' compares 2 with 1 and swaps again, giving 1, 4, 2.
                For j = m To UBound(ChallanC2)
                    ' Val reads the leading number of the text, so "12A" counts as 12, and a blank
                    ' or non-numeric serial counts as 0 and sorts first. Because the test is >=,
                    ' entries with equal serial values are also swapped, so their input order is
                    ' not kept.
                    If Val(ChallanC2(i).SerialNo) >= Val(ChallanC2(j).SerialNo) Then
                        ' The swap copies field by field in three blocks: entry i into
                        ' TmpChallan(0), entry j into i, then TmpChallan(0) into j. A field added
                        ' to the structure must go into all three blocks, here and in the second
                        ' pass, or it stays at its old position while the rest of the entry moves.
                        TmpChallan(0).SerialNo = ChallanC2(i).SerialNo
                        ' The section and every later field follow SerialNo into the scratch slot,
                        ' so the whole entry travels together rather than only its key.
                        TmpChallan(0).section = ChallanC2(i).section
                        TmpChallan(0).TDSInChallan = ChallanC2(i).TDSInChallan
                        TmpChallan(0).Surcharge = ChallanC2(i).Surcharge
                        TmpChallan(0).EducationCess = ChallanC2(i).EducationCess
                        TmpChallan(0).InterestInChallan = ChallanC2(i).InterestInChallan
                        TmpChallan(0).OtherAmountInChallan = ChallanC2(i).OtherAmountInChallan
                        TmpChallan(0).Latefee = ChallanC2(i).Latefee
                        TmpChallan(0).TotalTAxDepositedInChallan = ChallanC2(i).TotalTAxDepositedInChallan
                        TmpChallan(0).Cheque_DDNo = ChallanC2(i).Cheque_DDNo
                        TmpChallan(0).BSRCode = ChallanC2(i).BSRCode
                        TmpChallan(0).DAteOnWhichTAxDeposited = ChallanC2(i).DAteOnWhichTAxDeposited
                        TmpChallan(0).WhetherTdsDepositedbyBookEntry = ChallanC2(i).WhetherTdsDepositedbyBookEntry
                        TmpChallan(0).BankChallanNo = ChallanC2(i).BankChallanNo
                        TmpChallan(0).TransferVoucherNo = ChallanC2(i).TransferVoucherNo
                        TmpChallan(0).Remarks = ChallanC2(i).Remarks
                        TmpChallan(0).Minorhead = ChallanC2(i).Minorhead
                        TmpChallan(0).NoOfDeductee = ChallanC2(i).NoOfDeductee
                        TmpChallan(0).TDSAsPerDeductee = ChallanC2(i).TDSAsPerDeductee
                        TmpChallan(0).SurchargeAsPerDeductee = ChallanC2(i).SurchargeAsPerDeductee
                        TmpChallan(0).EducationCessAsPerDeducteeDetails = ChallanC2(i).EducationCessAsPerDeducteeDetails
                        TmpChallan(0).InterestAmount = ChallanC2(i).InterestAmount
                        TmpChallan(0).OtherAmount = ChallanC2(i).OtherAmount
                        TmpChallan(0).InterestAmtThisQtr = ChallanC2(i).InterestAmtThisQtr
                        TmpChallan(0).OtherAmtThisQtr = ChallanC2(i).OtherAmtThisQtr
                        TmpChallan(0).TotalTaxDeductedasPerDeductee = ChallanC2(i).TotalTaxDeductedasPerDeductee
                        TmpChallan(0).TotalTaxDepositedAsPerDeductee = ChallanC2(i).TotalTaxDepositedAsPerDeductee
                        TmpChallan(0).LasttotalTaxDeposited = ChallanC2(i).LasttotalTaxDeposited
                        TmpChallan(0).LastBSRCode = ChallanC2(i).LastBSRCode
                        TmpChallan(0).LastDateOnWhichTaxDeposited = ChallanC2(i).LastDateOnWhichTaxDeposited
                        TmpChallan(0).LastChallanOrTransfer = ChallanC2(i).LastChallanOrTransfer
                        TmpChallan(0).Identifier = ChallanC2(i).Identifier
                        ' At this point TmpChallan(0) is a full copy of entry i. Doing this first
                        ' is what lets the next block overwrite entry i without losing its values.
                        TmpChallan(0).ChallanMatchingInd = ChallanC2(i).ChallanMatchingInd

                        ' From here on entry i receives entry j's values, which moves the smaller
                        ' or equal serial into position i. Two serials with equal Val but
                        ' different text, such as "5" and "05", may end up in either order.
                        ChallanC2(i).SerialNo = ChallanC2(j).SerialNo
                        ChallanC2(i).section = ChallanC2(j).section
                        ChallanC2(i).TDSInChallan = ChallanC2(j).TDSInChallan
                        ChallanC2(i).Surcharge = ChallanC2(j).Surcharge
                        ChallanC2(i).EducationCess = ChallanC2(j).EducationCess
                        ChallanC2(i).InterestInChallan = ChallanC2(j).InterestInChallan
                        ChallanC2(i).OtherAmountInChallan = ChallanC2(j).OtherAmountInChallan
                        ChallanC2(i).Latefee = ChallanC2(j).Latefee
                        ChallanC2(i).TotalTAxDepositedInChallan = ChallanC2(j).TotalTAxDepositedInChallan
                        ChallanC2(i).Cheque_DDNo = ChallanC2(j).Cheque_DDNo
                        ChallanC2(i).BSRCode = ChallanC2(j).BSRCode
                        ChallanC2(i).DAteOnWhichTAxDeposited = ChallanC2(j).DAteOnWhichTAxDeposited
                        ChallanC2(i).WhetherTdsDepositedbyBookEntry = ChallanC2(j).WhetherTdsDepositedbyBookEntry
                        ChallanC2(i).BankChallanNo = ChallanC2(j).BankChallanNo
                        ChallanC2(i).TransferVoucherNo = ChallanC2(j).TransferVoucherNo
                        ChallanC2(i).Remarks = ChallanC2(j).Remarks
                        ChallanC2(i).Minorhead = ChallanC2(j).Minorhead
                        ChallanC2(i).NoOfDeductee = ChallanC2(j).NoOfDeductee
                        ChallanC2(i).TDSAsPerDeductee = ChallanC2(j).TDSAsPerDeductee
                        ChallanC2(i).SurchargeAsPerDeductee = ChallanC2(j).SurchargeAsPerDeductee
                        ChallanC2(i).EducationCessAsPerDeducteeDetails = ChallanC2(j).EducationCessAsPerDeducteeDetails
                        ChallanC2(i).InterestAmount = ChallanC2(j).InterestAmount
                        ChallanC2(i).OtherAmount = ChallanC2(j).OtherAmount
                        ChallanC2(i).InterestAmtThisQtr = ChallanC2(j).InterestAmtThisQtr
                        ChallanC2(i).OtherAmtThisQtr = ChallanC2(j).OtherAmtThisQtr
                        ChallanC2(i).TotalTaxDeductedasPerDeductee = ChallanC2(j).TotalTaxDeductedasPerDeductee
                        ChallanC2(i).TotalTaxDepositedAsPerDeductee = ChallanC2(j).TotalTaxDepositedAsPerDeductee
                        ChallanC2(i).LasttotalTaxDeposited = ChallanC2(j).LasttotalTaxDeposited
                        ChallanC2(i).LastBSRCode = ChallanC2(j).LastBSRCode
                        ChallanC2(i).LastDateOnWhichTaxDeposited = ChallanC2(j).LastDateOnWhichTaxDeposited
                        ChallanC2(i).LastChallanOrTransfer = ChallanC2(j).LastChallanOrTransfer
                        ChallanC2(i).Identifier = ChallanC2(j).Identifier
                        ' After this line entries i and j hold identical data. Entry i's old
                        ' values now exist only in TmpChallan(0).
                        ChallanC2(i).ChallanMatchingInd = ChallanC2(j).ChallanMatchingInd

                        ' Entry j takes the old entry i back from TmpChallan(0), which completes
                        ' the exchange. Both entries have now traded every listed field.
                        ChallanC2(j).SerialNo = TmpChallan(0).SerialNo
                        ChallanC2(j).section = TmpChallan(0).section
                        ChallanC2(j).TDSInChallan = TmpChallan(0).TDSInChallan
                        ChallanC2(j).Surcharge = TmpChallan(0).Surcharge
                        ChallanC2(j).EducationCess = TmpChallan(0).EducationCess
                        ChallanC2(j).InterestInChallan = TmpChallan(0).InterestInChallan
                        ChallanC2(j).OtherAmountInChallan = TmpChallan(0).OtherAmountInChallan
                        ChallanC2(j).Latefee = TmpChallan(0).Latefee
                        ChallanC2(j).TotalTAxDepositedInChallan = TmpChallan(0).TotalTAxDepositedInChallan
                        ChallanC2(j).Cheque_DDNo = TmpChallan(0).Cheque_DDNo
                        ChallanC2(j).BSRCode = TmpChallan(0).BSRCode
                        ChallanC2(j).DAteOnWhichTAxDeposited = TmpChallan(0).DAteOnWhichTAxDeposited
                        ChallanC2(j).WhetherTdsDepositedbyBookEntry = TmpChallan(0).WhetherTdsDepositedbyBookEntry
                        ChallanC2(j).BankChallanNo = TmpChallan(0).BankChallanNo
                        ChallanC2(j).TransferVoucherNo = TmpChallan(0).TransferVoucherNo
                        ChallanC2(j).Remarks = TmpChallan(0).Remarks
                        ChallanC2(j).Minorhead = TmpChallan(0).Minorhead
                        ChallanC2(j).NoOfDeductee = TmpChallan(0).NoOfDeductee
                        ChallanC2(j).TDSAsPerDeductee = TmpChallan(0).TDSAsPerDeductee
                        ChallanC2(j).SurchargeAsPerDeductee = TmpChallan(0).SurchargeAsPerDeductee
                        ChallanC2(j).EducationCessAsPerDeducteeDetails = TmpChallan(0).EducationCessAsPerDeducteeDetails
                        ChallanC2(j).InterestAmount = TmpChallan(0).InterestAmount
                        ChallanC2(j).OtherAmount = TmpChallan(0).OtherAmount
                        ChallanC2(j).InterestAmtThisQtr = TmpChallan(0).InterestAmtThisQtr
                        ChallanC2(j).OtherAmtThisQtr = TmpChallan(0).OtherAmtThisQtr
                        ChallanC2(j).TotalTaxDeductedasPerDeductee = TmpChallan(0).TotalTaxDeductedasPerDeductee
                        ChallanC2(j).TotalTaxDepositedAsPerDeductee = TmpChallan(0).TotalTaxDepositedAsPerDeductee
                        ChallanC2(j).LasttotalTaxDeposited = TmpChallan(0).LasttotalTaxDeposited
                        ChallanC2(j).LastBSRCode = TmpChallan(0).LastBSRCode
                        ChallanC2(j).LastDateOnWhichTaxDeposited = TmpChallan(0).LastDateOnWhichTaxDeposited
                        ChallanC2(j).LastChallanOrTransfer = TmpChallan(0).LastChallanOrTransfer
                        ChallanC2(j).Identifier = TmpChallan(0).Identifier
                        ' TmpChallan(0) still holds a copy of the moved entry after the swap.
                        ' Nothing reads it until the next swap overwrites all its fields, or until
                        ' the ReDim before the second pass replaces it with a fresh default
                        ' element.
                        ChallanC2(j).ChallanMatchingInd = TmpChallan(0).ChallanMatchingInd
                    End If
                Next
            Next

            ' With ChallanC2 already ascending after the first pass, the >= test here holds only
            ' for equal serial values, so this pass only reorders entries that share a serial
            ' value. Its inner loop stops at UBound - 1, so the last entry is never compared.
            ReDim TmpChallan(0)
            ' With the outer bound at UBound - 1, the last entry never takes the i role. For two
            ' entries UBound is 1, so i runs only at 0 and the inner loop runs from 1 to 0, which
            ' is empty. For one or zero entries the outer loop does not run at all. Any swap in
            ' this pass therefore needs at least three entries.
            For i = 0 To UBound(ChallanC2) - 1
                ' j stops one short of the last index. With five entries (UBound 4), i = 0
                ' compares j = 1 to 3, i = 2 compares only j = 3, and i = 3 compares nothing, so
                ' index 4 is left out of every comparison in this pass.
                For j = i + 1 To UBound(ChallanC2) - 1
                    ' For example, with ascending serials 5, 5, 7: at i = 0, j = 1 the two 5s
                    ' trade places. The inner loop then stops at index 1 because UBound - 1 is 1,
                    ' so the 7 is never compared.
                    If Val(ChallanC2(i).SerialNo) >= Val(ChallanC2(j).SerialNo) Then
                        ' This is the same three-step exchange as in the first pass, using the
                        ' TmpChallan(0) slot that the ReDim above has just reset.
                        TmpChallan(0).SerialNo = ChallanC2(i).SerialNo
                        TmpChallan(0).section = ChallanC2(i).section
                        TmpChallan(0).TDSInChallan = ChallanC2(i).TDSInChallan
                        TmpChallan(0).Surcharge = ChallanC2(i).Surcharge
                        TmpChallan(0).EducationCess = ChallanC2(i).EducationCess
                        TmpChallan(0).InterestInChallan = ChallanC2(i).InterestInChallan
                        TmpChallan(0).OtherAmountInChallan = ChallanC2(i).OtherAmountInChallan
                        TmpChallan(0).Latefee = ChallanC2(i).Latefee
                        TmpChallan(0).TotalTAxDepositedInChallan = ChallanC2(i).TotalTAxDepositedInChallan
                        TmpChallan(0).Cheque_DDNo = ChallanC2(i).Cheque_DDNo
                        TmpChallan(0).BSRCode = ChallanC2(i).BSRCode
                        TmpChallan(0).DAteOnWhichTAxDeposited = ChallanC2(i).DAteOnWhichTAxDeposited
                        TmpChallan(0).WhetherTdsDepositedbyBookEntry = ChallanC2(i).WhetherTdsDepositedbyBookEntry
                        TmpChallan(0).BankChallanNo = ChallanC2(i).BankChallanNo
                        TmpChallan(0).TransferVoucherNo = ChallanC2(i).TransferVoucherNo
                        TmpChallan(0).Remarks = ChallanC2(i).Remarks
                        TmpChallan(0).Minorhead = ChallanC2(i).Minorhead
                        TmpChallan(0).NoOfDeductee = ChallanC2(i).NoOfDeductee
                        TmpChallan(0).TDSAsPerDeductee = ChallanC2(i).TDSAsPerDeductee
                        TmpChallan(0).SurchargeAsPerDeductee = ChallanC2(i).SurchargeAsPerDeductee
                        TmpChallan(0).EducationCessAsPerDeducteeDetails = ChallanC2(i).EducationCessAsPerDeducteeDetails
                        TmpChallan(0).InterestAmount = ChallanC2(i).InterestAmount
                        TmpChallan(0).OtherAmount = ChallanC2(i).OtherAmount
                        TmpChallan(0).InterestAmtThisQtr = ChallanC2(i).InterestAmtThisQtr
                        TmpChallan(0).OtherAmtThisQtr = ChallanC2(i).OtherAmtThisQtr
                        TmpChallan(0).TotalTaxDeductedasPerDeductee = ChallanC2(i).TotalTaxDeductedasPerDeductee
                        TmpChallan(0).TotalTaxDepositedAsPerDeductee = ChallanC2(i).TotalTaxDepositedAsPerDeductee
                        TmpChallan(0).LasttotalTaxDeposited = ChallanC2(i).LasttotalTaxDeposited
                        TmpChallan(0).LastBSRCode = ChallanC2(i).LastBSRCode
                        TmpChallan(0).LastDateOnWhichTaxDeposited = ChallanC2(i).LastDateOnWhichTaxDeposited
                        TmpChallan(0).LastChallanOrTransfer = ChallanC2(i).LastChallanOrTransfer
                        TmpChallan(0).Identifier = ChallanC2(i).Identifier
                        TmpChallan(0).ChallanMatchingInd = ChallanC2(i).ChallanMatchingInd

                        ' Entry j has the same Val(SerialNo) as entry i in this pass, so the
                        ' numeric serial at position i does not change. Its text can still change,
                        ' for example from "05" to "5".
                        ChallanC2(i).SerialNo = ChallanC2(j).SerialNo
                        ChallanC2(i).section = ChallanC2(j).section
                        ChallanC2(i).TDSInChallan = ChallanC2(j).TDSInChallan
                        ChallanC2(i).Surcharge = ChallanC2(j).Surcharge
                        ChallanC2(i).EducationCess = ChallanC2(j).EducationCess
                        ChallanC2(i).InterestInChallan = ChallanC2(j).InterestInChallan
                        ChallanC2(i).OtherAmountInChallan = ChallanC2(j).OtherAmountInChallan
                        ChallanC2(i).Latefee = ChallanC2(j).Latefee
                        ChallanC2(i).TotalTAxDepositedInChallan = ChallanC2(j).TotalTAxDepositedInChallan
                        ChallanC2(i).Cheque_DDNo = ChallanC2(j).Cheque_DDNo
                        ChallanC2(i).BSRCode = ChallanC2(j).BSRCode
                        ChallanC2(i).DAteOnWhichTAxDeposited = ChallanC2(j).DAteOnWhichTAxDeposited
                        ChallanC2(i).WhetherTdsDepositedbyBookEntry = ChallanC2(j).WhetherTdsDepositedbyBookEntry
                        ChallanC2(i).BankChallanNo = ChallanC2(j).BankChallanNo
                        ChallanC2(i).TransferVoucherNo = ChallanC2(j).TransferVoucherNo
                        ChallanC2(i).Remarks = ChallanC2(j).Remarks
                        ChallanC2(i).Minorhead = ChallanC2(j).Minorhead
                        ChallanC2(i).NoOfDeductee = ChallanC2(j).NoOfDeductee
                        ChallanC2(i).TDSAsPerDeductee = ChallanC2(j).TDSAsPerDeductee
                        ChallanC2(i).SurchargeAsPerDeductee = ChallanC2(j).SurchargeAsPerDeductee
                        ChallanC2(i).EducationCessAsPerDeducteeDetails = ChallanC2(j).EducationCessAsPerDeducteeDetails
                        ChallanC2(i).InterestAmount = ChallanC2(j).InterestAmount
                        ChallanC2(i).OtherAmount = ChallanC2(j).OtherAmount
                        ChallanC2(i).InterestAmtThisQtr = ChallanC2(j).InterestAmtThisQtr
                        ChallanC2(i).OtherAmtThisQtr = ChallanC2(j).OtherAmtThisQtr
                        ChallanC2(i).TotalTaxDeductedasPerDeductee = ChallanC2(j).TotalTaxDeductedasPerDeductee
                        ChallanC2(i).TotalTaxDepositedAsPerDeductee = ChallanC2(j).TotalTaxDepositedAsPerDeductee
                        ChallanC2(i).LasttotalTaxDeposited = ChallanC2(j).LasttotalTaxDeposited
                        ChallanC2(i).LastBSRCode = ChallanC2(j).LastBSRCode
                        ChallanC2(i).LastDateOnWhichTaxDeposited = ChallanC2(j).LastDateOnWhichTaxDeposited
                        ChallanC2(i).LastChallanOrTransfer = ChallanC2(j).LastChallanOrTransfer
                        ChallanC2(i).Identifier = ChallanC2(j).Identifier
                        ChallanC2(i).ChallanMatchingInd = ChallanC2(j).ChallanMatchingInd

                        ' Entry j receives the old entry i, which completes the exchange of the
                        ' two entries with equal serial values.
                        ChallanC2(j).SerialNo = TmpChallan(0).SerialNo
                        ChallanC2(j).section = TmpChallan(0).section
                        ChallanC2(j).TDSInChallan = TmpChallan(0).TDSInChallan
                        ChallanC2(j).Surcharge = TmpChallan(0).Surcharge
                        ChallanC2(j).EducationCess = TmpChallan(0).EducationCess
                        ChallanC2(j).InterestInChallan = TmpChallan(0).InterestInChallan
                        ChallanC2(j).OtherAmountInChallan = TmpChallan(0).OtherAmountInChallan
                        ChallanC2(j).Latefee = TmpChallan(0).Latefee
                        ChallanC2(j).TotalTAxDepositedInChallan = TmpChallan(0).TotalTAxDepositedInChallan
                        ChallanC2(j).Cheque_DDNo = TmpChallan(0).Cheque_DDNo
                        ChallanC2(j).BSRCode = TmpChallan(0).BSRCode
                        ChallanC2(j).DAteOnWhichTAxDeposited = TmpChallan(0).DAteOnWhichTAxDeposited
                        ChallanC2(j).WhetherTdsDepositedbyBookEntry = TmpChallan(0).WhetherTdsDepositedbyBookEntry
                        ChallanC2(j).BankChallanNo = TmpChallan(0).BankChallanNo
                        ChallanC2(j).TransferVoucherNo = TmpChallan(0).TransferVoucherNo
                        ChallanC2(j).Remarks = TmpChallan(0).Remarks
                        ChallanC2(j).Minorhead = TmpChallan(0).Minorhead
                        ChallanC2(j).NoOfDeductee = TmpChallan(0).NoOfDeductee
                        ChallanC2(j).TDSAsPerDeductee = TmpChallan(0).TDSAsPerDeductee
                        ChallanC2(j).SurchargeAsPerDeductee = TmpChallan(0).SurchargeAsPerDeductee
                        ChallanC2(j).EducationCessAsPerDeducteeDetails = TmpChallan(0).EducationCessAsPerDeducteeDetails
                        ChallanC2(j).InterestAmount = TmpChallan(0).InterestAmount
                        ChallanC2(j).OtherAmount = TmpChallan(0).OtherAmount
                        ChallanC2(j).InterestAmtThisQtr = TmpChallan(0).InterestAmtThisQtr
                        ChallanC2(j).OtherAmtThisQtr = TmpChallan(0).OtherAmtThisQtr
                        ChallanC2(j).TotalTaxDeductedasPerDeductee = TmpChallan(0).TotalTaxDeductedasPerDeductee
                        ChallanC2(j).TotalTaxDepositedAsPerDeductee = TmpChallan(0).TotalTaxDepositedAsPerDeductee
                        ChallanC2(j).LasttotalTaxDeposited = TmpChallan(0).LasttotalTaxDeposited
                        ChallanC2(j).LastBSRCode = TmpChallan(0).LastBSRCode
                        ChallanC2(j).LastDateOnWhichTaxDeposited = TmpChallan(0).LastDateOnWhichTaxDeposited
                        ChallanC2(j).LastChallanOrTransfer = TmpChallan(0).LastChallanOrTransfer
                        ChallanC2(j).Identifier = TmpChallan(0).Identifier
                        ' After both passes ChallanC2 stays ascending by Val(SerialNo). The second
                        ' pass can change only the relative order of entries that share a serial
                        ' value.
                        ChallanC2(j).ChallanMatchingInd = TmpChallan(0).ChallanMatchingInd
                    End If
                Next
            Next
        Catch ex As Exception
            ' A bare Throw passes the original exception on with its stack trace intact. Work done
            ' before the failure is not undone: ChallanC2 may be partly built or partly sorted,
            ' and TotalTaxDeposited may already include the amounts of the challans copied so far.
            Throw
        End Try
    End Sub

End Class
