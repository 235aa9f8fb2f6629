' Builds the C3 working set from the loaded deductee rows and orders the challan rows that go with
' it. getC3data copies each added, modified or deleted deductee into DeducteeC3, adds its amounts
' to the shared running totals, and calls FillChallanAgainstDeductee with each row's challan
' serial number. If no copied row has a challan serial above zero, it falls back to ChallanNo for
' every row. Finally it sorts ChallanC3 by the numeric value of SerialNo. Everything it touches
' (Deductee, DeducteeC3, ChallanC3, TmpChallan and the totals) is form-level state shared with the
' other partial parts of the form.
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports DevExpress.Spreadsheet
Imports ExcelTestVB.ModPrintTextFile

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Works in three stages: select and copy deductee rows, restamp them with ChallanNo when none
    ''' carries a challan, then sort ChallanC3 ascending by Val(SerialNo). Results are left in the
    ''' shared arrays and totals rather than returned. The totals and TotalDeducteeCount are only
    ''' ever added to here, so a caller that needs fresh figures must clear them before calling.
    ''' Counters and loop indexes are Doubles that stay whole numbers, and VB converts them to
    ''' integers when they are used as array indexes.
    ''' </summary>
    Private Sub getC3data()
        ' Assigned before any check, so DeductorForC3 is set even when the method leaves early
        ' because the deductee array is empty.
        DeductorForC3 = Deductor
        ' The event starts unsignalled and nothing in this method sets it. Waiting on it with a
        ' zero timeout therefore never blocks, and the wait calls below return at once.
        Dim handle As New Threading.ManualResetEvent(False)
        Dim EventsArray(0) As IntPtr
        ' The wait call takes raw handles, so the event's OS handle goes into a one-slot IntPtr
        ' array. The handle stays valid only while the ManualResetEvent object is alive, which
        ' holds for the whole method.
        EventsArray(0) = handle.SafeWaitHandle.DangerousGetHandle()
        ' Receives the index of a signalled handle from each wait call; its value is never read
        ' afterwards.
        Dim ncount As Integer = 0

        ' Any exception thrown below is passed on to the caller.
        Try
            ' With upper bound 0, ReDim Preserve keeps only element 0 of ChallanC3, or creates it
            ' if the array was Nothing, and drops every later element. The sorts at the end
            ' therefore see that slot plus whatever the challan-filling calls leave in the array.
            ReDim Preserve ChallanC3(0)
            ' DedCnt is the next free index in DeducteeC3, and it also counts how many rows were
            ' copied in this call.
            Dim DedCnt As Double
            Dim i As Double
            ' Stays False unless at least one copied row has a challan serial number whose numeric
            ' value is above zero; it drives the ChallanNo fallback after the loop.
            Dim ChallanAdd As Boolean
            DedCnt = 0
            ' Leaves before any deductee row is read. At that point ChallanC3 has already been cut
            ' to one element, while DeducteeC3 and the running totals keep whatever they held
            ' before.
            If IsArrayDedEmpty() Then Exit Sub

            ' Goes through every Deductee element from index 0. Rows whose Identifier is anything
            ' other than the three listed values are skipped and are not counted in any total.
            For i = 0 To UBound(Deductee)
                If Deductee(i).Identifier = "Modify" Or Deductee(i).Identifier = "Delete" Or Deductee(i).Identifier = "Add" Then
                    ' Rows for which DeducteeForNewChallan returns True for their challan serial
                    ' number are left out of DeducteeC3 and out of all the totals.
                    If DeducteeForNewChallan(Deductee(i).ChallanSerialNo) = False Then
                        ' The array grows by one slot per accepted row. With DedCnt starting at 0
                        ' in each call, the first ReDim also truncates DeducteeC3 to one element,
                        ' so rows copied by an earlier call beyond that slot are discarded.
                        ReDim Preserve DeducteeC3(DedCnt)
                        ' This form-level count is added to and never reset here, so it carries on
                        ' from any earlier call.
                        TotalDeducteeCount = TotalDeducteeCount + 1
                        ' Field-by-field copy of the common deductee fields. A field added to the
                        ' deductee record must be added here, and to the restamp loop below, or it
                        ' will be missing from DeducteeC3.
                        DeducteeC3(DedCnt).SerialNo = Deductee(i).SerialNo
                        DeducteeC3(DedCnt).section = Deductee(i).section
                        DeducteeC3(DedCnt).deducteeCode = Deductee(i).deducteeCode
                        DeducteeC3(DedCnt).PermanentAccountNumber = Deductee(i).PermanentAccountNumber
                        DeducteeC3(DedCnt).LstPartyEmpPANRefNo = Deductee(i).LstPartyEmpPANRefNo
                        DeducteeC3(DedCnt).PanRefNo = Deductee(i).PanRefNo
                        DeducteeC3(DedCnt).NameOfDeductee = Deductee(i).NameOfDeductee
                        DeducteeC3(DedCnt).AmountofPaymentCredit = Deductee(i).AmountofPaymentCredit
                        DeducteeC3(DedCnt).DateOnWhichAmountPaid = Deductee(i).DateOnWhichAmountPaid
                        DeducteeC3(DedCnt).paidByCashCheque = Deductee(i).paidByCashCheque
                        DeducteeC3(DedCnt).RateAtWhichTaxDeducted = Deductee(i).RateAtWhichTaxDeducted
                        DeducteeC3(DedCnt).GrossingUpIndicator = Deductee(i).GrossingUpIndicator
                        DeducteeC3(DedCnt).TDS = Deductee(i).TDS
                        DeducteeC3(DedCnt).Surcharge = Deductee(i).Surcharge
                        DeducteeC3(DedCnt).EducationCess = Deductee(i).EducationCess
                        DeducteeC3(DedCnt).TotalAmountOfTaxDeducted = Deductee(i).TotalAmountOfTaxDeducted
                        DeducteeC3(DedCnt).DateOnWhicheTaxDeducted = Deductee(i).DateOnWhicheTaxDeducted
                        DeducteeC3(DedCnt).TotalTaxDeposited = Deductee(i).TotalTaxDeposited
                        DeducteeC3(DedCnt).BankBranchCode = Deductee(i).BankBranchCode
                        DeducteeC3(DedCnt).ChallanNoGivenByBank = Deductee(i).ChallanNoGivenByBank
                        DeducteeC3(DedCnt).ChallanSerialNo = Deductee(i).ChallanSerialNo
                        DeducteeC3(DedCnt).ReasonForNonDeduction = Deductee(i).ReasonForNonDeduction
                        DeducteeC3(DedCnt).DateofDepositOfTax = Deductee(i).DateofDepositOfTax
                        DeducteeC3(DedCnt).TotalTDS = Deductee(i).TotalTDS
                        DeducteeC3(DedCnt).SrNo = Deductee(i).SrNo
                        DeducteeC3(DedCnt).LastPanOfEmployee = Deductee(i).LastPanOfEmployee
                        DeducteeC3(DedCnt).LastTotalTaxDeducted = Deductee(i).LastTotalTaxDeducted
                        DeducteeC3(DedCnt).LasttotalTaxDeposited = Deductee(i).LasttotalTaxDeposited
                        DeducteeC3(DedCnt).Identifier = Deductee(i).Identifier
                        DeducteeC3(DedCnt).LastTDS = Deductee(i).LastTDS
                        DeducteeC3(DedCnt).LastCess = Deductee(i).LastCess
                        DeducteeC3(DedCnt).LastSurcharge = Deductee(i).LastSurcharge
                        DeducteeC3(DedCnt).CertificateNo = Deductee(i).CertificateNo
                        DeducteeC3(DedCnt).AmountCash_Withdrawal = Deductee(i).AmountCash_Withdrawal

                        ' Form-specific fields: 27Q rows also carry remittance, country, address
                        ' and contact details. 27EQ rows carry collectee and purchase fields. Any
                        ' other FormName copies only the common fields above.
                        If FormName = "27Q" Then
                            DeducteeC3(DedCnt).TDSCODE = Deductee(i).TDSCODE
                            DeducteeC3(DedCnt).Remittancecode = Deductee(i).Remittancecode
                            DeducteeC3(DedCnt).AckNoForm15CA = Deductee(i).AckNoForm15CA
                            DeducteeC3(DedCnt).CountryCode = Deductee(i).CountryCode
                            DeducteeC3(DedCnt).NameOfPremises = Deductee(i).NameOfPremises
                            DeducteeC3(DedCnt).RoadStreetLane = Deductee(i).RoadStreetLane
                            DeducteeC3(DedCnt).AreaLocality = Deductee(i).AreaLocality
                            DeducteeC3(DedCnt).TownDistrictCity = Deductee(i).TownDistrictCity
                            DeducteeC3(DedCnt).State = Deductee(i).State
                            DeducteeC3(DedCnt).pin = Deductee(i).pin
                            DeducteeC3(DedCnt).EmailId = Deductee(i).EmailId
                            DeducteeC3(DedCnt).ContactNo = Deductee(i).ContactNo
                            DeducteeC3(DedCnt).TIN_UID = Deductee(i).TIN_UID
                        ElseIf FormName = "27EQ" Then
                            DeducteeC3(DedCnt).CollecteeNonResident = Deductee(i).CollecteeNonResident
                            DeducteeC3(DedCnt).Permanent_Establishment_India = Deductee(i).Permanent_Establishment_India
                            ' Val turns the purchase value into a number, so text without a
                            ' leading number becomes 0. For example, "1500.50" gives 1500.5 and
                            ' "abc" gives 0.
                            DeducteeC3(DedCnt).TotalValueofPurchases = Val(Deductee(i).TotalValueofPurchases)
                        End If


                        ' Deleted rows do not add to the payment/credit total, but their tax still
                        ' goes into TotalTaxDeducted on the next line. For example, an Add row of
                        ' 1000 with tax 100 plus a Delete row of 500 with tax 50 adds 1000 to
                        ' payments and 150 to tax.
                        If Deductee(i).Identifier <> "Delete" Then
                            TotalAmountPaymentCredit = TotalAmountPaymentCredit + Val(Deductee(i).AmountofPaymentCredit)
                        End If
                        TotalTaxDeducted = TotalTaxDeducted + Val(Deductee(i).TotalAmountOfTaxDeducted)
                        ' Val reads the leading number of the serial. "0", an empty string or
                        ' non-numeric text all leave ChallanAdd unchanged.
                        If Val(DeducteeC3(DedCnt).ChallanSerialNo) > 0 Then ChallanAdd = True
                        ' Called once per copied row, so a challan serial shared by several rows
                        ' is passed to FillChallanAgainstDeductee once for each of them.
                        FillChallanAgainstDeductee(DeducteeC3(DedCnt).ChallanSerialNo)
                        ' A PAN change is only considered when a previous PAN is recorded and
                        ' differs from the current one once surrounding spaces are trimmed.
                        If Len(Deductee(i).LastPanOfEmployee) > 0 Then
                            If Trim(Deductee(i).LastPanOfEmployee) <> Trim(Deductee(i).PermanentAccountNumber) Then
                                If Deductee(i).LastPanOfEmployee <> "PANINVALID" Or Deductee(i).LastPanOfEmployee <> "PANAPPLIED" Or Deductee(i).LastPanOfEmployee <> "PANNOTAVBL" Then
                                    ' The current PAN must not be one of the three placeholder
                                    ' values for the row to be marked as a PAN change.
                                    If Deductee(i).PermanentAccountNumber <> "PANINVALID" = True And Deductee(i).PermanentAccountNumber <> "PANAPPLIED" And Deductee(i).PermanentAccountNumber <> "PANNOTAVBL" Then
                                        ' Only the source Deductee row is relabelled. DeducteeC3
                                        ' already received the old Identifier above, so its copy
                                        ' still reads Add, Modify or Delete.
                                        Deductee(i).Identifier = "Pan Modify"
                                    End If
                                End If
                            End If
                        End If


                        ' Advanced only for accepted rows, so DeducteeC3 stays packed with no gaps
                        ' between copied rows.
                        DedCnt = DedCnt + 1
                    End If
                End If
                ' Runs once per Deductee element, whether or not the row was copied, and returns
                ' immediately because the event is never set. It only gives the calling thread a
                ' pause point between rows.
                CoWaitForMultipleHandles(0, 0, EventsArray.Length, EventsArray, ncount)
            Next i
            ' Fallback when no row copied in this call named a challan. Because TotalDeducteeCount
            ' keeps counts from earlier calls, a count left from before also satisfies the >= 1
            ' test.
            If ChallanAdd = False And TotalDeducteeCount >= 1 Then
                ' The shared ChallanNo is passed to FillChallanAgainstDeductee once, before every
                ' DeducteeC3 row is pointed at it.
                FillChallanAgainstDeductee(ChallanNo)
                ' Restarts the write index so that it moves in step with i through the loop below.
                DedCnt = 0
                ' DedCnt and i both start at 0 and rise by one per pass, so each row is written
                ' back onto itself. The only value that actually changes is ChallanSerialNo. For
                ' example, three rows with serial "0" all end up holding ChallanNo.
                For i = 0 To UBound(DeducteeC3)
                    DeducteeC3(DedCnt).SerialNo = DeducteeC3(i).SerialNo
                    DeducteeC3(DedCnt).section = DeducteeC3(i).section
                    DeducteeC3(DedCnt).deducteeCode = DeducteeC3(i).deducteeCode
                    DeducteeC3(DedCnt).PermanentAccountNumber = DeducteeC3(i).PermanentAccountNumber
                    DeducteeC3(DedCnt).LstPartyEmpPANRefNo = DeducteeC3(i).LstPartyEmpPANRefNo
                    DeducteeC3(DedCnt).PanRefNo = DeducteeC3(i).PanRefNo
                    DeducteeC3(DedCnt).NameOfDeductee = DeducteeC3(i).NameOfDeductee
                    DeducteeC3(DedCnt).AmountofPaymentCredit = DeducteeC3(i).AmountofPaymentCredit
                    DeducteeC3(DedCnt).DateOnWhichAmountPaid = DeducteeC3(i).DateOnWhichAmountPaid
                    DeducteeC3(DedCnt).paidByCashCheque = DeducteeC3(i).paidByCashCheque
                    DeducteeC3(DedCnt).RateAtWhichTaxDeducted = DeducteeC3(i).RateAtWhichTaxDeducted
                    DeducteeC3(DedCnt).GrossingUpIndicator = DeducteeC3(i).GrossingUpIndicator
                    DeducteeC3(DedCnt).TDS = DeducteeC3(i).TDS
                    DeducteeC3(DedCnt).Surcharge = DeducteeC3(i).Surcharge
                    DeducteeC3(DedCnt).EducationCess = DeducteeC3(i).EducationCess
                    DeducteeC3(DedCnt).TotalAmountOfTaxDeducted = DeducteeC3(i).TotalAmountOfTaxDeducted
                    DeducteeC3(DedCnt).DateOnWhicheTaxDeducted = DeducteeC3(i).DateOnWhicheTaxDeducted
                    DeducteeC3(DedCnt).TotalTaxDeposited = DeducteeC3(i).TotalTaxDeposited
                    DeducteeC3(DedCnt).BankBranchCode = DeducteeC3(i).BankBranchCode
                    DeducteeC3(DedCnt).ChallanNoGivenByBank = DeducteeC3(i).ChallanNoGivenByBank
                    ' The one real change in this loop: every row in DeducteeC3 is tied to the
                    ' shared ChallanNo.
                    DeducteeC3(DedCnt).ChallanSerialNo = ChallanNo
                    DeducteeC3(DedCnt).ReasonForNonDeduction = DeducteeC3(i).ReasonForNonDeduction
                    DeducteeC3(DedCnt).DateofDepositOfTax = DeducteeC3(i).DateofDepositOfTax
                    DeducteeC3(DedCnt).TotalTDS = DeducteeC3(i).TotalTDS
                    DeducteeC3(DedCnt).SrNo = DeducteeC3(i).SrNo
                    DeducteeC3(DedCnt).LastPanOfEmployee = DeducteeC3(i).LastPanOfEmployee
                    DeducteeC3(DedCnt).LastTotalTaxDeducted = DeducteeC3(i).LastTotalTaxDeducted
                    DeducteeC3(DedCnt).LasttotalTaxDeposited = DeducteeC3(i).LasttotalTaxDeposited
                    DeducteeC3(DedCnt).Identifier = DeducteeC3(i).Identifier
                    DeducteeC3(DedCnt).LastTDS = DeducteeC3(i).LastTDS
                    DeducteeC3(DedCnt).LastCess = DeducteeC3(i).LastCess
                    DeducteeC3(DedCnt).LastSurcharge = DeducteeC3(i).LastSurcharge
                    DeducteeC3(DedCnt).CertificateNo = DeducteeC3(i).CertificateNo
                    DeducteeC3(DedCnt).AmountCash_Withdrawal = DeducteeC3(i).AmountCash_Withdrawal
                    ' Same form-specific split as in the copy loop, so 27Q and 27EQ fields are
                    ' written back onto themselves as well.
                    If FormName = "27Q" Then
                        DeducteeC3(DedCnt).TDSCODE = DeducteeC3(i).TDSCODE
                        DeducteeC3(DedCnt).Remittancecode = DeducteeC3(i).Remittancecode
                        DeducteeC3(DedCnt).AckNoForm15CA = DeducteeC3(i).AckNoForm15CA
                        DeducteeC3(DedCnt).CountryCode = DeducteeC3(i).CountryCode
                        DeducteeC3(DedCnt).NameOfPremises = DeducteeC3(i).NameOfPremises
                        DeducteeC3(DedCnt).RoadStreetLane = DeducteeC3(i).RoadStreetLane
                        DeducteeC3(DedCnt).AreaLocality = DeducteeC3(i).AreaLocality
                        DeducteeC3(DedCnt).TownDistrictCity = DeducteeC3(i).TownDistrictCity
                        DeducteeC3(DedCnt).State = DeducteeC3(i).State
                        DeducteeC3(DedCnt).pin = DeducteeC3(i).pin
                        DeducteeC3(DedCnt).EmailId = DeducteeC3(i).EmailId
                        DeducteeC3(DedCnt).ContactNo = DeducteeC3(i).ContactNo
                        DeducteeC3(DedCnt).TIN_UID = DeducteeC3(i).TIN_UID
                    ElseIf FormName = "27EQ" Then
                        DeducteeC3(DedCnt).CollecteeNonResident = DeducteeC3(i).CollecteeNonResident
                        DeducteeC3(DedCnt).Permanent_Establishment_India = DeducteeC3(i).Permanent_Establishment_India
                        DeducteeC3(DedCnt).TotalValueofPurchases = Val(DeducteeC3(i).TotalValueofPurchases)
                    End If


                    DedCnt = DedCnt + 1
                    ' Runs once per row, giving the same non-blocking pause as in the first loop.
                    CoWaitForMultipleHandles(0, 0, EventsArray.Length, EventsArray, ncount)

                Next i
            End If
            ' With a single As clause in VB.NET, all three variables are Integer.
            Dim kj, gh, jk As Integer

            ' jk is the start of the inner scan: the slot after gh, or gh itself on the last slot
            ' so the inner loop still runs once.
            jk = 0

            ' ReDim without Preserve gives TmpChallan a single empty element, which serves only as
            ' the temporary holder for each swap below.
            ReDim TmpChallan(0)
            ' Exchange sort ascending by Val(SerialNo): each slot gh is compared with every later
            ' slot and swapped whenever it is not smaller. For example, serials 3,1,2 become 1,3,2
            ' (gh=0, kj=1), then stay (kj=2), then become 1,2,3 (gh=1, kj=2).
            For gh = 0 To UBound(ChallanC3)
                ' On the last slot there is no later element, so the scan starts at gh itself. The
                ' self-comparison is true and swaps the record with itself, which leaves it
                ' unchanged.
                If gh = UBound(ChallanC3) Then
                    jk = gh
                Else
                    jk = gh + 1
                End If
                For kj = jk To UBound(ChallanC3)
                    ' Uses >= rather than >, so records with equal numeric serials are also
                    ' exchanged. Ties may therefore end in a different order than they started.
                    ' Non-numeric serials compare as 0.
                    If Val(ChallanC3(gh).SerialNo) >= Val(ChallanC3(kj).SerialNo) Then
                        ' The swap has three steps: save record gh into TmpChallan(0), copy record
                        ' kj over gh, then copy the saved values into kj. Each step lists every
                        ' challan field, so a new field must be added to all three lists.
                        TmpChallan(0).SerialNo = ChallanC3(gh).SerialNo
                        TmpChallan(0).section = ChallanC3(gh).section
                        TmpChallan(0).TDSInChallan = ChallanC3(gh).TDSInChallan
                        TmpChallan(0).Surcharge = ChallanC3(gh).Surcharge
                        TmpChallan(0).EducationCess = ChallanC3(gh).EducationCess
                        TmpChallan(0).InterestInChallan = ChallanC3(gh).InterestInChallan
                        TmpChallan(0).OtherAmountInChallan = ChallanC3(gh).OtherAmountInChallan
                        TmpChallan(0).Latefee = ChallanC3(gh).Latefee
                        TmpChallan(0).TotalTAxDepositedInChallan = ChallanC3(gh).TotalTAxDepositedInChallan
                        TmpChallan(0).Cheque_DDNo = ChallanC3(gh).Cheque_DDNo
                        TmpChallan(0).BSRCode = ChallanC3(gh).BSRCode
                        TmpChallan(0).DAteOnWhichTAxDeposited = ChallanC3(gh).DAteOnWhichTAxDeposited
                        TmpChallan(0).WhetherTdsDepositedbyBookEntry = ChallanC3(gh).WhetherTdsDepositedbyBookEntry
                        TmpChallan(0).BankChallanNo = ChallanC3(gh).BankChallanNo
                        TmpChallan(0).TransferVoucherNo = ChallanC3(gh).TransferVoucherNo
                        TmpChallan(0).Remarks = ChallanC3(gh).Remarks
                        TmpChallan(0).Minorhead = ChallanC3(gh).Minorhead
                        TmpChallan(0).NoOfDeductee = ChallanC3(gh).NoOfDeductee
                        TmpChallan(0).TDSAsPerDeductee = ChallanC3(gh).TDSAsPerDeductee
                        TmpChallan(0).SurchargeAsPerDeductee = ChallanC3(gh).SurchargeAsPerDeductee
                        TmpChallan(0).EducationCessAsPerDeducteeDetails = ChallanC3(gh).EducationCessAsPerDeducteeDetails
                        TmpChallan(0).InterestAmount = ChallanC3(gh).InterestAmount
                        TmpChallan(0).OtherAmount = ChallanC3(gh).OtherAmount
                        TmpChallan(0).InterestAmtThisQtr = ChallanC3(gh).InterestAmtThisQtr
                        TmpChallan(0).OtherAmtThisQtr = ChallanC3(gh).OtherAmtThisQtr
                        TmpChallan(0).TotalTaxDeductedasPerDeductee = ChallanC3(gh).TotalTaxDeductedasPerDeductee
                        TmpChallan(0).TotalTaxDepositedAsPerDeductee = ChallanC3(gh).TotalTaxDepositedAsPerDeductee
                        TmpChallan(0).LasttotalTaxDeposited = ChallanC3(gh).LasttotalTaxDeposited
                        TmpChallan(0).LastBSRCode = ChallanC3(gh).LastBSRCode
                        TmpChallan(0).LastDateOnWhichTaxDeposited = ChallanC3(gh).LastDateOnWhichTaxDeposited
                        TmpChallan(0).LastChallanOrTransfer = ChallanC3(gh).LastChallanOrTransfer
                        TmpChallan(0).Identifier = ChallanC3(gh).Identifier
                        TmpChallan(0).ChallanMatchingInd = ChallanC3(gh).ChallanMatchingInd

                        ' Record gh now takes record kj's values; its originals survive only in
                        ' TmpChallan(0).
                        ChallanC3(gh).SerialNo = ChallanC3(kj).SerialNo
                        ChallanC3(gh).section = ChallanC3(kj).section
                        ChallanC3(gh).TDSInChallan = ChallanC3(kj).TDSInChallan
                        ChallanC3(gh).Surcharge = ChallanC3(kj).Surcharge
                        ChallanC3(gh).EducationCess = ChallanC3(kj).EducationCess
                        ChallanC3(gh).InterestInChallan = ChallanC3(kj).InterestInChallan
                        ChallanC3(gh).OtherAmountInChallan = ChallanC3(kj).OtherAmountInChallan
                        ChallanC3(gh).Latefee = ChallanC3(kj).Latefee
                        ChallanC3(gh).TotalTAxDepositedInChallan = ChallanC3(kj).TotalTAxDepositedInChallan
                        ChallanC3(gh).Cheque_DDNo = ChallanC3(kj).Cheque_DDNo
                        ChallanC3(gh).BSRCode = ChallanC3(kj).BSRCode
                        ChallanC3(gh).DAteOnWhichTAxDeposited = ChallanC3(kj).DAteOnWhichTAxDeposited
                        ChallanC3(gh).WhetherTdsDepositedbyBookEntry = ChallanC3(kj).WhetherTdsDepositedbyBookEntry
                        ChallanC3(gh).BankChallanNo = ChallanC3(kj).BankChallanNo
                        ChallanC3(gh).TransferVoucherNo = ChallanC3(kj).TransferVoucherNo
                        ChallanC3(gh).Remarks = ChallanC3(kj).Remarks
                        ChallanC3(gh).Minorhead = ChallanC3(kj).Minorhead
                        ChallanC3(gh).NoOfDeductee = ChallanC3(kj).NoOfDeductee
                        ChallanC3(gh).TDSAsPerDeductee = ChallanC3(kj).TDSAsPerDeductee
                        ChallanC3(gh).SurchargeAsPerDeductee = ChallanC3(kj).SurchargeAsPerDeductee
                        ChallanC3(gh).EducationCessAsPerDeducteeDetails = ChallanC3(kj).EducationCessAsPerDeducteeDetails
                        ChallanC3(gh).InterestAmount = ChallanC3(kj).InterestAmount
                        ChallanC3(gh).OtherAmount = ChallanC3(kj).OtherAmount
                        ChallanC3(gh).InterestAmtThisQtr = ChallanC3(kj).InterestAmtThisQtr
                        ChallanC3(gh).OtherAmtThisQtr = ChallanC3(kj).OtherAmtThisQtr
                        ChallanC3(gh).TotalTaxDeductedasPerDeductee = ChallanC3(kj).TotalTaxDeductedasPerDeductee
                        ChallanC3(gh).TotalTaxDepositedAsPerDeductee = ChallanC3(kj).TotalTaxDepositedAsPerDeductee
                        ChallanC3(gh).LasttotalTaxDeposited = ChallanC3(kj).LasttotalTaxDeposited
                        ChallanC3(gh).LastBSRCode = ChallanC3(kj).LastBSRCode
                        ChallanC3(gh).LastDateOnWhichTaxDeposited = ChallanC3(kj).LastDateOnWhichTaxDeposited
                        ChallanC3(gh).LastChallanOrTransfer = ChallanC3(kj).LastChallanOrTransfer
                        ChallanC3(gh).Identifier = ChallanC3(kj).Identifier
                        ChallanC3(gh).ChallanMatchingInd = ChallanC3(kj).ChallanMatchingInd

                        ' Completes the swap by putting gh's saved values into slot kj.
                        ChallanC3(kj).SerialNo = TmpChallan(0).SerialNo
                        ChallanC3(kj).section = TmpChallan(0).section
                        ChallanC3(kj).TDSInChallan = TmpChallan(0).TDSInChallan
                        ChallanC3(kj).Surcharge = TmpChallan(0).Surcharge
                        ChallanC3(kj).EducationCess = TmpChallan(0).EducationCess
                        ChallanC3(kj).InterestInChallan = TmpChallan(0).InterestInChallan
                        ChallanC3(kj).OtherAmountInChallan = TmpChallan(0).OtherAmountInChallan
                        ChallanC3(kj).Latefee = TmpChallan(0).Latefee
                        ChallanC3(kj).TotalTAxDepositedInChallan = TmpChallan(0).TotalTAxDepositedInChallan
                        ChallanC3(kj).Cheque_DDNo = TmpChallan(0).Cheque_DDNo
                        ChallanC3(kj).BSRCode = TmpChallan(0).BSRCode
                        ChallanC3(kj).DAteOnWhichTAxDeposited = TmpChallan(0).DAteOnWhichTAxDeposited
                        ChallanC3(kj).WhetherTdsDepositedbyBookEntry = TmpChallan(0).WhetherTdsDepositedbyBookEntry
                        ChallanC3(kj).BankChallanNo = TmpChallan(0).BankChallanNo
                        ChallanC3(kj).TransferVoucherNo = TmpChallan(0).TransferVoucherNo
                        ChallanC3(kj).Remarks = TmpChallan(0).Remarks
                        ChallanC3(kj).Minorhead = TmpChallan(0).Minorhead
                        ChallanC3(kj).NoOfDeductee = TmpChallan(0).NoOfDeductee
                        ChallanC3(kj).TDSAsPerDeductee = TmpChallan(0).TDSAsPerDeductee
                        ChallanC3(kj).SurchargeAsPerDeductee = TmpChallan(0).SurchargeAsPerDeductee
                        ChallanC3(kj).EducationCessAsPerDeducteeDetails = TmpChallan(0).EducationCessAsPerDeducteeDetails
                        ChallanC3(kj).InterestAmount = TmpChallan(0).InterestAmount
                        ChallanC3(kj).OtherAmount = TmpChallan(0).OtherAmount
                        ChallanC3(kj).InterestAmtThisQtr = TmpChallan(0).InterestAmtThisQtr
                        ChallanC3(kj).OtherAmtThisQtr = TmpChallan(0).OtherAmtThisQtr
                        ChallanC3(kj).TotalTaxDeductedasPerDeductee = TmpChallan(0).TotalTaxDeductedasPerDeductee
                        ChallanC3(kj).TotalTaxDepositedAsPerDeductee = TmpChallan(0).TotalTaxDepositedAsPerDeductee
                        ChallanC3(kj).LasttotalTaxDeposited = TmpChallan(0).LasttotalTaxDeposited
                        ChallanC3(kj).LastBSRCode = TmpChallan(0).LastBSRCode
                        ChallanC3(kj).LastDateOnWhichTaxDeposited = TmpChallan(0).LastDateOnWhichTaxDeposited
                        ChallanC3(kj).LastChallanOrTransfer = TmpChallan(0).LastChallanOrTransfer
                        ChallanC3(kj).Identifier = TmpChallan(0).Identifier
                        ChallanC3(kj).ChallanMatchingInd = TmpChallan(0).ChallanMatchingInd
                    End If
                Next kj
            Next gh

            'Array Sort
            ReDim TmpChallan(0)
            ' Second pass over the already sorted array. Both loops stop at UBound - 1, so the
            ' last record is never compared or moved. With one or two records this pass does
            ' nothing. On sorted input the >= test only holds for equal serials, so its only
            ' effect is to swap records with equal serial values.
            For gh = 0 To UBound(ChallanC3) - 1

                For kj = gh + 1 To UBound(ChallanC3) - 1
                    ' The same comparison as the first pass, so a swap happens only when the
                    ' earlier slot's serial is numerically greater than or equal to the later
                    ' one's.
                    If Val(ChallanC3(gh).SerialNo) >= Val(ChallanC3(kj).SerialNo) Then
                        ' The same three-step exchange through TmpChallan(0) as in the first pass,
                        ' with the same complete field list.
                        TmpChallan(0).SerialNo = ChallanC3(gh).SerialNo
                        TmpChallan(0).section = ChallanC3(gh).section
                        TmpChallan(0).TDSInChallan = ChallanC3(gh).TDSInChallan
                        TmpChallan(0).Surcharge = ChallanC3(gh).Surcharge
                        TmpChallan(0).EducationCess = ChallanC3(gh).EducationCess
                        TmpChallan(0).InterestInChallan = ChallanC3(gh).InterestInChallan
                        TmpChallan(0).OtherAmountInChallan = ChallanC3(gh).OtherAmountInChallan
                        TmpChallan(0).Latefee = ChallanC3(gh).Latefee
                        TmpChallan(0).TotalTAxDepositedInChallan = ChallanC3(gh).TotalTAxDepositedInChallan
                        TmpChallan(0).Cheque_DDNo = ChallanC3(gh).Cheque_DDNo
                        TmpChallan(0).BSRCode = ChallanC3(gh).BSRCode
                        TmpChallan(0).DAteOnWhichTAxDeposited = ChallanC3(gh).DAteOnWhichTAxDeposited
                        TmpChallan(0).WhetherTdsDepositedbyBookEntry = ChallanC3(gh).WhetherTdsDepositedbyBookEntry
                        TmpChallan(0).BankChallanNo = ChallanC3(gh).BankChallanNo
                        TmpChallan(0).TransferVoucherNo = ChallanC3(gh).TransferVoucherNo
                        TmpChallan(0).Remarks = ChallanC3(gh).Remarks
                        TmpChallan(0).Minorhead = ChallanC3(gh).Minorhead
                        TmpChallan(0).NoOfDeductee = ChallanC3(gh).NoOfDeductee
                        TmpChallan(0).TDSAsPerDeductee = ChallanC3(gh).TDSAsPerDeductee
                        TmpChallan(0).SurchargeAsPerDeductee = ChallanC3(gh).SurchargeAsPerDeductee
                        TmpChallan(0).EducationCessAsPerDeducteeDetails = ChallanC3(gh).EducationCessAsPerDeducteeDetails
                        TmpChallan(0).InterestAmount = ChallanC3(gh).InterestAmount
                        TmpChallan(0).OtherAmount = ChallanC3(gh).OtherAmount
                        TmpChallan(0).InterestAmtThisQtr = ChallanC3(gh).InterestAmtThisQtr
                        TmpChallan(0).OtherAmtThisQtr = ChallanC3(gh).OtherAmtThisQtr
                        TmpChallan(0).TotalTaxDeductedasPerDeductee = ChallanC3(gh).TotalTaxDeductedasPerDeductee
                        TmpChallan(0).TotalTaxDepositedAsPerDeductee = ChallanC3(gh).TotalTaxDepositedAsPerDeductee
                        TmpChallan(0).LasttotalTaxDeposited = ChallanC3(gh).LasttotalTaxDeposited
                        TmpChallan(0).LastBSRCode = ChallanC3(gh).LastBSRCode
                        TmpChallan(0).LastDateOnWhichTaxDeposited = ChallanC3(gh).LastDateOnWhichTaxDeposited
                        TmpChallan(0).LastChallanOrTransfer = ChallanC3(gh).LastChallanOrTransfer
                        TmpChallan(0).Identifier = ChallanC3(gh).Identifier
                        TmpChallan(0).ChallanMatchingInd = ChallanC3(gh).ChallanMatchingInd

                        ChallanC3(gh).SerialNo = ChallanC3(kj).SerialNo
                        ChallanC3(gh).section = ChallanC3(kj).section
                        ChallanC3(gh).TDSInChallan = ChallanC3(kj).TDSInChallan
                        ChallanC3(gh).Surcharge = ChallanC3(kj).Surcharge
                        ChallanC3(gh).EducationCess = ChallanC3(kj).EducationCess
                        ChallanC3(gh).InterestInChallan = ChallanC3(kj).InterestInChallan
                        ChallanC3(gh).OtherAmountInChallan = ChallanC3(kj).OtherAmountInChallan
                        ChallanC3(gh).Latefee = ChallanC3(kj).Latefee
                        ChallanC3(gh).TotalTAxDepositedInChallan = ChallanC3(kj).TotalTAxDepositedInChallan
                        ChallanC3(gh).Cheque_DDNo = ChallanC3(kj).Cheque_DDNo
                        ChallanC3(gh).BSRCode = ChallanC3(kj).BSRCode
                        ChallanC3(gh).DAteOnWhichTAxDeposited = ChallanC3(kj).DAteOnWhichTAxDeposited
                        ChallanC3(gh).WhetherTdsDepositedbyBookEntry = ChallanC3(kj).WhetherTdsDepositedbyBookEntry
                        ChallanC3(gh).BankChallanNo = ChallanC3(kj).BankChallanNo
                        ChallanC3(gh).TransferVoucherNo = ChallanC3(kj).TransferVoucherNo
                        ChallanC3(gh).Remarks = ChallanC3(kj).Remarks
                        ChallanC3(gh).Minorhead = ChallanC3(kj).Minorhead
                        ChallanC3(gh).NoOfDeductee = ChallanC3(kj).NoOfDeductee
                        ChallanC3(gh).TDSAsPerDeductee = ChallanC3(kj).TDSAsPerDeductee
                        ChallanC3(gh).SurchargeAsPerDeductee = ChallanC3(kj).SurchargeAsPerDeductee
                        ChallanC3(gh).EducationCessAsPerDeducteeDetails = ChallanC3(kj).EducationCessAsPerDeducteeDetails
                        ChallanC3(gh).InterestAmount = ChallanC3(kj).InterestAmount
                        ChallanC3(gh).OtherAmount = ChallanC3(kj).OtherAmount
                        ChallanC3(gh).InterestAmtThisQtr = ChallanC3(kj).InterestAmtThisQtr
                        ChallanC3(gh).OtherAmtThisQtr = ChallanC3(kj).OtherAmtThisQtr
                        ChallanC3(gh).TotalTaxDeductedasPerDeductee = ChallanC3(kj).TotalTaxDeductedasPerDeductee
                        ChallanC3(gh).TotalTaxDepositedAsPerDeductee = ChallanC3(kj).TotalTaxDepositedAsPerDeductee
                        ChallanC3(gh).LasttotalTaxDeposited = ChallanC3(kj).LasttotalTaxDeposited
                        ChallanC3(gh).LastBSRCode = ChallanC3(kj).LastBSRCode
                        ChallanC3(gh).LastDateOnWhichTaxDeposited = ChallanC3(kj).LastDateOnWhichTaxDeposited
                        ChallanC3(gh).LastChallanOrTransfer = ChallanC3(kj).LastChallanOrTransfer
                        ChallanC3(gh).Identifier = ChallanC3(kj).Identifier
                        ChallanC3(gh).ChallanMatchingInd = ChallanC3(kj).ChallanMatchingInd

                        ChallanC3(kj).SerialNo = TmpChallan(0).SerialNo
                        ChallanC3(kj).section = TmpChallan(0).section
                        ChallanC3(kj).TDSInChallan = TmpChallan(0).TDSInChallan
                        ChallanC3(kj).Surcharge = TmpChallan(0).Surcharge
                        ChallanC3(kj).EducationCess = TmpChallan(0).EducationCess
                        ChallanC3(kj).InterestInChallan = TmpChallan(0).InterestInChallan
                        ChallanC3(kj).OtherAmountInChallan = TmpChallan(0).OtherAmountInChallan
                        ChallanC3(kj).Latefee = TmpChallan(0).Latefee
                        ChallanC3(kj).TotalTAxDepositedInChallan = TmpChallan(0).TotalTAxDepositedInChallan
                        ChallanC3(kj).Cheque_DDNo = TmpChallan(0).Cheque_DDNo
                        ChallanC3(kj).BSRCode = TmpChallan(0).BSRCode
                        ChallanC3(kj).DAteOnWhichTAxDeposited = TmpChallan(0).DAteOnWhichTAxDeposited
                        ChallanC3(kj).WhetherTdsDepositedbyBookEntry = TmpChallan(0).WhetherTdsDepositedbyBookEntry
                        ChallanC3(kj).BankChallanNo = TmpChallan(0).BankChallanNo
                        ChallanC3(kj).TransferVoucherNo = TmpChallan(0).TransferVoucherNo
                        ChallanC3(kj).Remarks = TmpChallan(0).Remarks
                        ChallanC3(kj).Minorhead = TmpChallan(0).Minorhead
                        ChallanC3(kj).NoOfDeductee = TmpChallan(0).NoOfDeductee
                        ChallanC3(kj).TDSAsPerDeductee = TmpChallan(0).TDSAsPerDeductee
                        ChallanC3(kj).SurchargeAsPerDeductee = TmpChallan(0).SurchargeAsPerDeductee
                        ChallanC3(kj).EducationCessAsPerDeducteeDetails = TmpChallan(0).EducationCessAsPerDeducteeDetails
                        ChallanC3(kj).InterestAmount = TmpChallan(0).InterestAmount
                        ChallanC3(kj).OtherAmount = TmpChallan(0).OtherAmount
                        ChallanC3(kj).InterestAmtThisQtr = TmpChallan(0).InterestAmtThisQtr
                        ChallanC3(kj).OtherAmtThisQtr = TmpChallan(0).OtherAmtThisQtr
                        ChallanC3(kj).TotalTaxDeductedasPerDeductee = TmpChallan(0).TotalTaxDeductedasPerDeductee
                        ChallanC3(kj).TotalTaxDepositedAsPerDeductee = TmpChallan(0).TotalTaxDepositedAsPerDeductee
                        ChallanC3(kj).LasttotalTaxDeposited = TmpChallan(0).LasttotalTaxDeposited
                        ChallanC3(kj).LastBSRCode = TmpChallan(0).LastBSRCode
                        ChallanC3(kj).LastDateOnWhichTaxDeposited = TmpChallan(0).LastDateOnWhichTaxDeposited
                        ChallanC3(kj).LastChallanOrTransfer = TmpChallan(0).LastChallanOrTransfer
                        ChallanC3(kj).Identifier = TmpChallan(0).Identifier
                        ChallanC3(kj).ChallanMatchingInd = TmpChallan(0).ChallanMatchingInd
                    End If
                Next
            Next
        Catch ex As Exception
            ' Throw without an argument rethrows the original exception with its stack trace
            ' intact. Shared arrays and totals changed before the failure are not rolled back.
            Throw
        End Try

    End Sub

End Class
