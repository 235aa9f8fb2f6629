' Builds the records for two correction sections out of the form's shared arrays. getC1data passes
' the deductor record to DeductorForC1 only when its Modify value is "Modify without TAN".
' getC5data collects each deductee whose Identifier reads "Pan Modify" into DeducteeC5, and for
' each one calls FillChallanAgainstDeducteeC5 to append the matching challan from Challan to
' ChallanC5. NotExistinC5 stops a challan serial that is already in ChallanC5 from being added
' again, and NotExistinC3 does the same membership check against ChallanC3. Once collection is
' done, getC5data sorts ChallanC5 into ascending numeric order of SerialNo.
Imports System.Math
Imports System.Runtime.InteropServices.Marshal
Imports DevExpress
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.Utils
Imports DevExpress.XtraSpreadsheet.ConditionalFormatting
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraSpreadsheet.Localization
Imports DevExpress.XtraSpreadsheet.Services
Imports DevExpress.XtraSpreadsheet.Services.Implementation
Imports DevExpress.XtraSpreadsheet.Dialogs
Imports DevExpress.XtraSpreadsheet.Localization.Internal

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' getC5data adds one for each deductee it copies into DeducteeC5, and nothing here ever resets
    ''' it, so repeated calls keep adding to the previous total.
    ''' </summary>
    Private TotalDeducteeCount As Double

    ''' <summary>
    ''' DeductorForC1 is assigned only on an exact, case-sensitive match of the Modify text, so any
    ''' other value leaves DeductorForC1 as it was.
    ''' </summary>
    Private Sub getC1data()
        If Deductor.Modify = "Modify without TAN" Then
            DeductorForC1 = Deductor
        End If

    End Sub

    ''' <summary>
    ''' Deductees are collected first and each one pulls its challan into ChallanC5 along the way.
    ''' The whole ChallanC5 array is sorted afterwards, so challans already in it from an earlier
    ''' call are sorted too.
    ''' </summary>
    Private Sub getC5data()
        Dim i As Double, j As Double
        ' The Try covers both the collection and the sort, and its Catch is empty. Any exception,
        ' such as a Nothing Identifier or a ChallanC5 that was never allocated when the sort calls
        ' UBound, ends the method quietly and keeps whatever had been copied or swapped up to that
        ' point.
        If Not IsArrayDedEmpty() Then
            Try
                For i = 0 To NumberOfDeductee - 1
                    ' Both sides are upper-cased, so "pan modify", "PAN MODIFY" and "Pan Modify"
                    ' all match.
                    If Deductee(i).Identifier.ToUpper = UCase("Pan Modify") Then
                        ' j starts at 0 on every call, so ReDim Preserve to index j leaves
                        ' DeducteeC5 with exactly j+1 slots. On the first match, any longer array
                        ' from an earlier call is cut down to one element, which is then
                        ' overwritten. If nothing matches, DeducteeC5 is not touched.
                        ReDim Preserve DeducteeC5(j)
                        TotalDeducteeCount = TotalDeducteeCount + 1
                        DeducteeC5(j).SerialNo = Deductee(i).SerialNo
                        DeducteeC5(j).section = Deductee(i).section
                        DeducteeC5(j).deducteeCode = Deductee(i).deducteeCode
                        DeducteeC5(j).PermanentAccountNumber = Deductee(i).PermanentAccountNumber
                        DeducteeC5(j).LstPartyEmpPANRefNo = Deductee(i).LstPartyEmpPANRefNo
                        DeducteeC5(j).PanRefNo = Deductee(i).PanRefNo
                        DeducteeC5(j).NameOfDeductee = Deductee(i).NameOfDeductee
                        DeducteeC5(j).AmountofPaymentCredit = Deductee(i).AmountofPaymentCredit
                        DeducteeC5(j).DateOnWhichAmountPaid = Deductee(i).DateOnWhichAmountPaid
                        DeducteeC5(j).paidByCashCheque = Deductee(i).paidByCashCheque
                        DeducteeC5(j).RateAtWhichTaxDeducted = Deductee(i).RateAtWhichTaxDeducted
                        DeducteeC5(j).GrossingUpIndicator = Deductee(i).GrossingUpIndicator
                        DeducteeC5(j).TDS = Deductee(i).TDS
                        DeducteeC5(j).Surcharge = Deductee(i).Surcharge
                        DeducteeC5(j).EducationCess = Deductee(i).EducationCess
                        DeducteeC5(j).TotalAmountOfTaxDeducted = Deductee(i).TotalAmountOfTaxDeducted
                        DeducteeC5(j).DateOnWhicheTaxDeducted = Deductee(i).DateOnWhicheTaxDeducted
                        DeducteeC5(j).TotalTaxDeposited = Deductee(i).TotalTaxDeposited
                        DeducteeC5(j).BankBranchCode = Deductee(i).BankBranchCode
                        DeducteeC5(j).ChallanNoGivenByBank = Deductee(i).ChallanNoGivenByBank
                        DeducteeC5(j).ChallanSerialNo = Deductee(i).ChallanSerialNo
                        DeducteeC5(j).ReasonForNonDeduction = Deductee(i).ReasonForNonDeduction
                        DeducteeC5(j).TotalTDS = Deductee(i).TotalTDS
                        DeducteeC5(j).SrNo = Deductee(i).SrNo
                        DeducteeC5(j).LastPanOfEmployee = Deductee(i).LastPanOfEmployee
                        DeducteeC5(j).LastTotalTaxDeducted = Deductee(i).LastTotalTaxDeducted
                        DeducteeC5(j).LasttotalTaxDeposited = Deductee(i).LasttotalTaxDeposited
                        DeducteeC5(j).Identifier = Deductee(i).Identifier
                        ' The flag is set once a deductee matches, and nothing in this method
                        ' clears it.
                        isPANModify = True
                        DeducteeC5(j).CertificateNo = Deductee(i).CertificateNo
                        ' This is called once per matched deductee, but NotExistinC5 means a
                        ' challan serial shared by several deductees lands in ChallanC5 only once.
                        ' The serial is passed to a Double parameter, so it is converted to a
                        ' number on the way in.
                        Call FillChallanAgainstDeducteeC5(DeducteeC5(j).ChallanSerialNo)
                        j = j + 1
                    End If
                Next
                Dim m As Integer, n As Integer
                Dim mm As Integer = 0
                ' TmpChallan(0) is used only as the holding slot for the three-step swap below. It
                ' is fully overwritten before each use, so what it held before does not matter.
                ReDim Preserve TmpChallan(0)
                ' Exchange sort: position m ends up holding the smallest remaining SerialNo.
                ' Comparing with Val sorts numerically, so "9" goes before "10", where a text
                ' comparison would put "10" first.
                For m = 0 To UBound(ChallanC5)

                    ' For the last index there is no later element, so n starts at m itself. The
                    ' comparison is then equal, and the record swaps with itself, which changes
                    ' nothing.
                    If m = UBound(ChallanC5) Then
                        mm = m
                    Else
                        mm = m + 1
                    End If

                    For n = mm To UBound(ChallanC5)

                        ' Serials 3,1,2 sort as follows. With m=0, 3>=1 swaps to give 1,3,2, and
                        ' 1>=2 is false. With m=1, 3>=2 swaps to give 1,2,3. Because >= is used,
                        ' equal serials are also swapped, and that leaves the order unchanged.
                        If Val(ChallanC5(m).SerialNo) >= Val(ChallanC5(n).SerialNo) Then
                            TmpChallan(0).SerialNo = ChallanC5(m).SerialNo
                            TmpChallan(0).section = ChallanC5(m).section
                            TmpChallan(0).TDSInChallan = ChallanC5(m).TDSInChallan
                            TmpChallan(0).Surcharge = ChallanC5(m).Surcharge
                            TmpChallan(0).EducationCess = ChallanC5(m).EducationCess
                            TmpChallan(0).InterestInChallan = ChallanC5(m).InterestInChallan
                            TmpChallan(0).OtherAmountInChallan = ChallanC5(m).OtherAmountInChallan
                            TmpChallan(0).Latefee = ChallanC5(m).Latefee
                            TmpChallan(0).TotalTAxDepositedInChallan = ChallanC5(m).TotalTAxDepositedInChallan
                            TmpChallan(0).Cheque_DDNo = ChallanC5(m).Cheque_DDNo
                            TmpChallan(0).BSRCode = ChallanC5(m).BSRCode
                            TmpChallan(0).DAteOnWhichTAxDeposited = ChallanC5(m).DAteOnWhichTAxDeposited
                            TmpChallan(0).WhetherTdsDepositedbyBookEntry = ChallanC5(m).WhetherTdsDepositedbyBookEntry
                            TmpChallan(0).BankChallanNo = ChallanC5(m).BankChallanNo
                            TmpChallan(0).TransferVoucherNo = ChallanC5(m).TransferVoucherNo
                            TmpChallan(0).Remarks = ChallanC5(m).Remarks
                            TmpChallan(0).Minorhead = ChallanC5(m).Minorhead
                            TmpChallan(0).NoOfDeductee = ChallanC5(m).NoOfDeductee
                            TmpChallan(0).TDSAsPerDeductee = ChallanC5(m).TDSAsPerDeductee
                            TmpChallan(0).SurchargeAsPerDeductee = ChallanC5(m).SurchargeAsPerDeductee
                            TmpChallan(0).EducationCessAsPerDeducteeDetails = ChallanC5(m).EducationCessAsPerDeducteeDetails
                            TmpChallan(0).InterestAmount = ChallanC5(m).InterestAmount
                            TmpChallan(0).OtherAmount = ChallanC5(m).OtherAmount
                            TmpChallan(0).InterestAmtThisQtr = ChallanC5(m).InterestAmtThisQtr
                            TmpChallan(0).OtherAmtThisQtr = ChallanC5(m).OtherAmtThisQtr
                            TmpChallan(0).TotalTaxDeductedasPerDeductee = ChallanC5(m).TotalTaxDeductedasPerDeductee
                            TmpChallan(0).TotalTaxDepositedAsPerDeductee = ChallanC5(m).TotalTaxDepositedAsPerDeductee
                            TmpChallan(0).LasttotalTaxDeposited = ChallanC5(m).LasttotalTaxDeposited
                            TmpChallan(0).LastBSRCode = ChallanC5(m).LastBSRCode
                            TmpChallan(0).LastDateOnWhichTaxDeposited = ChallanC5(m).LastDateOnWhichTaxDeposited
                            TmpChallan(0).LastChallanOrTransfer = ChallanC5(m).LastChallanOrTransfer
                            TmpChallan(0).Identifier = ChallanC5(m).Identifier
                            TmpChallan(0).ChallanMatchingInd = ChallanC5(m).ChallanMatchingInd

                            ' Every field listed for the temporary copy must also be listed here
                            ' and in the write-back below. A field added to only one of the three
                            ' lists would be lost or mixed up between records during a swap.
                            ChallanC5(m).SerialNo = ChallanC5(n).SerialNo
                            ChallanC5(m).section = ChallanC5(n).section
                            ChallanC5(m).TDSInChallan = ChallanC5(n).TDSInChallan
                            ChallanC5(m).Surcharge = ChallanC5(n).Surcharge
                            ChallanC5(m).EducationCess = ChallanC5(n).EducationCess
                            ChallanC5(m).InterestInChallan = ChallanC5(n).InterestInChallan
                            ChallanC5(m).OtherAmountInChallan = ChallanC5(n).OtherAmountInChallan
                            ChallanC5(m).Latefee = ChallanC5(n).Latefee
                            ChallanC5(m).TotalTAxDepositedInChallan = ChallanC5(n).TotalTAxDepositedInChallan
                            ChallanC5(m).Cheque_DDNo = ChallanC5(n).Cheque_DDNo
                            ChallanC5(m).BSRCode = ChallanC5(n).BSRCode
                            ChallanC5(m).DAteOnWhichTAxDeposited = ChallanC5(n).DAteOnWhichTAxDeposited
                            ChallanC5(m).WhetherTdsDepositedbyBookEntry = ChallanC5(n).WhetherTdsDepositedbyBookEntry
                            ChallanC5(m).BankChallanNo = ChallanC5(n).BankChallanNo
                            ChallanC5(m).TransferVoucherNo = ChallanC5(n).TransferVoucherNo
                            ChallanC5(m).Remarks = ChallanC5(n).Remarks
                            ChallanC5(m).Minorhead = ChallanC5(n).Minorhead
                            ChallanC5(m).NoOfDeductee = ChallanC5(n).NoOfDeductee
                            ChallanC5(m).TDSAsPerDeductee = ChallanC5(n).TDSAsPerDeductee
                            ChallanC5(m).SurchargeAsPerDeductee = ChallanC5(n).SurchargeAsPerDeductee
                            ChallanC5(m).EducationCessAsPerDeducteeDetails = ChallanC5(n).EducationCessAsPerDeducteeDetails
                            ChallanC5(m).InterestAmount = ChallanC5(n).InterestAmount
                            ChallanC5(m).OtherAmount = ChallanC5(n).OtherAmount
                            ChallanC5(m).InterestAmtThisQtr = ChallanC5(n).InterestAmtThisQtr
                            ChallanC5(m).OtherAmtThisQtr = ChallanC5(n).OtherAmtThisQtr
                            ChallanC5(m).TotalTaxDeductedasPerDeductee = ChallanC5(n).TotalTaxDeductedasPerDeductee
                            ChallanC5(m).TotalTaxDepositedAsPerDeductee = ChallanC5(n).TotalTaxDepositedAsPerDeductee
                            ChallanC5(m).LasttotalTaxDeposited = ChallanC5(n).LasttotalTaxDeposited
                            ChallanC5(m).LastBSRCode = ChallanC5(n).LastBSRCode
                            ChallanC5(m).LastDateOnWhichTaxDeposited = ChallanC5(n).LastDateOnWhichTaxDeposited
                            ChallanC5(m).LastChallanOrTransfer = ChallanC5(n).LastChallanOrTransfer
                            ChallanC5(m).Identifier = ChallanC5(n).Identifier
                            ChallanC5(m).ChallanMatchingInd = ChallanC5(n).ChallanMatchingInd

                            ' This finishes the swap: the old record from m, held in
                            ' TmpChallan(0), is written into position n.
                            ChallanC5(n).SerialNo = TmpChallan(0).SerialNo
                            ChallanC5(n).section = TmpChallan(0).section
                            ChallanC5(n).TDSInChallan = TmpChallan(0).TDSInChallan
                            ChallanC5(n).Surcharge = TmpChallan(0).Surcharge
                            ChallanC5(n).EducationCess = TmpChallan(0).EducationCess
                            ChallanC5(n).InterestInChallan = TmpChallan(0).InterestInChallan
                            ChallanC5(n).OtherAmountInChallan = TmpChallan(0).OtherAmountInChallan
                            ChallanC5(n).Latefee = TmpChallan(0).Latefee
                            ChallanC5(n).TotalTAxDepositedInChallan = TmpChallan(0).TotalTAxDepositedInChallan
                            ChallanC5(n).Cheque_DDNo = TmpChallan(0).Cheque_DDNo
                            ChallanC5(n).BSRCode = TmpChallan(0).BSRCode
                            ChallanC5(n).DAteOnWhichTAxDeposited = TmpChallan(0).DAteOnWhichTAxDeposited
                            ChallanC5(n).WhetherTdsDepositedbyBookEntry = TmpChallan(0).WhetherTdsDepositedbyBookEntry
                            ChallanC5(n).BankChallanNo = TmpChallan(0).BankChallanNo
                            ChallanC5(n).TransferVoucherNo = TmpChallan(0).TransferVoucherNo
                            ChallanC5(n).Remarks = TmpChallan(0).Remarks
                            ChallanC5(n).Minorhead = TmpChallan(0).Minorhead
                            ChallanC5(n).NoOfDeductee = TmpChallan(0).NoOfDeductee
                            ChallanC5(n).TDSAsPerDeductee = TmpChallan(0).TDSAsPerDeductee
                            ChallanC5(n).SurchargeAsPerDeductee = TmpChallan(0).SurchargeAsPerDeductee
                            ChallanC5(n).EducationCessAsPerDeducteeDetails = TmpChallan(0).EducationCessAsPerDeducteeDetails
                            ChallanC5(n).InterestAmount = TmpChallan(0).InterestAmount
                            ChallanC5(n).OtherAmount = TmpChallan(0).OtherAmount
                            ChallanC5(n).InterestAmtThisQtr = TmpChallan(0).InterestAmtThisQtr
                            ChallanC5(n).OtherAmtThisQtr = TmpChallan(0).OtherAmtThisQtr
                            ChallanC5(n).TotalTaxDeductedasPerDeductee = TmpChallan(0).TotalTaxDeductedasPerDeductee
                            ChallanC5(n).TotalTaxDepositedAsPerDeductee = TmpChallan(0).TotalTaxDepositedAsPerDeductee
                            ChallanC5(n).LasttotalTaxDeposited = TmpChallan(0).LasttotalTaxDeposited
                            ChallanC5(n).LastBSRCode = TmpChallan(0).LastBSRCode
                            ChallanC5(n).LastDateOnWhichTaxDeposited = TmpChallan(0).LastDateOnWhichTaxDeposited
                            ChallanC5(n).LastChallanOrTransfer = TmpChallan(0).LastChallanOrTransfer
                            ChallanC5(n).Identifier = TmpChallan(0).Identifier
                            ChallanC5(n).ChallanMatchingInd = TmpChallan(0).ChallanMatchingInd

                        End If

                    Next
                Next

            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns True when no ChallanC3 entry has a numeric SerialNo equal to the argument. When
    ''' IsArrayEmpty() reports empty, the scan is skipped and the result is also True, so "not
    ''' found" and "nothing to search" give the same answer.
    ''' </summary>
    Private Function NotExistinC3(ByVal SerialNo As Double) As Boolean
        Dim i As Double
        Dim bln As Boolean
        If Not IsArrayEmpty() Then
            For i = 0 To UBound(ChallanC3)
                ' Val turns the stored serial text into a number, so "05" and "5" both match a
                ' SerialNo of 5. The scan stops at the first hit.
                If Val(ChallanC3(i).SerialNo) = SerialNo Then bln = True : Exit For
            Next
        End If
        If bln = True Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Appends to ChallanC5 the first Challan record whose numeric serial equals SerialNo. Nothing
    ''' is added if ChallanC5 already holds that serial or if no Challan record matches.
    ''' </summary>
    Private Sub FillChallanAgainstDeducteeC5(ByVal SerialNo As Double)
        Dim i As Double, j As Double, k As Double
        If NotExistinC5(SerialNo) Then
            For i = 0 To UBound(Challan)
                If Val(Challan(i).SerialNo) = SerialNo Then
                    ' If ChallanC5 has never been allocated, UBound raises an error. Control then
                    ' jumps to L0 with j still 0, so ReDim Preserve creates the array with one
                    ' element. Otherwise j is one past the last index, and the new record is
                    ' appended.
                    On Error GoTo L0
                    ' New elements added by ReDim Preserve start with default field values. Fields
                    ' not copied below keep those defaults.
                    j = UBound(ChallanC5) + 1
L0:
                    ReDim Preserve ChallanC5(j)
                    ChallanC5(j).SerialNo = Challan(i).SerialNo
                    ChallanC5(j).section = Challan(i).section
                    ChallanC5(j).TDSInChallan = Challan(i).TDSInChallan
                    ChallanC5(j).Surcharge = Challan(i).Surcharge
                    ChallanC5(j).EducationCess = Challan(i).EducationCess
                    ChallanC5(j).InterestInChallan = Challan(i).InterestInChallan
                    ChallanC5(j).OtherAmountInChallan = Challan(i).OtherAmountInChallan
                    ChallanC5(j).Latefee = Challan(i).Latefee
                    ChallanC5(j).TotalTAxDepositedInChallan = Challan(i).TotalTAxDepositedInChallan
                    ChallanC5(j).Cheque_DDNo = Challan(i).Cheque_DDNo
                    ChallanC5(j).BSRCode = Challan(i).BSRCode
                    ChallanC5(j).DAteOnWhichTAxDeposited = Challan(i).DAteOnWhichTAxDeposited
                    ChallanC5(j).WhetherTdsDepositedbyBookEntry = Challan(i).WhetherTdsDepositedbyBookEntry
                    ChallanC5(j).BankChallanNo = Challan(i).BankChallanNo
                    ChallanC5(j).TransferVoucherNo = Challan(i).TransferVoucherNo
                    ChallanC5(j).Remarks = Challan(i).Remarks
                    ChallanC5(j).Minorhead = Challan(i).Minorhead
                    ChallanC5(j).NoOfDeductee = Challan(i).NoOfDeductee
                    ChallanC5(j).TDSAsPerDeductee = Challan(i).TDSAsPerDeductee
                    ChallanC5(j).SurchargeAsPerDeductee = Challan(i).SurchargeAsPerDeductee
                    ChallanC5(j).EducationCessAsPerDeducteeDetails = Challan(i).EducationCessAsPerDeducteeDetails
                    ChallanC5(j).InterestAmount = Challan(i).InterestAmount
                    ChallanC5(j).OtherAmount = Challan(i).OtherAmount
                    ChallanC5(j).InterestAmtThisQtr = Challan(i).InterestAmtThisQtr
                    ChallanC5(j).OtherAmtThisQtr = Challan(i).OtherAmtThisQtr
                    ChallanC5(j).TotalTaxDeductedasPerDeductee = Challan(i).TotalTaxDeductedasPerDeductee
                    ChallanC5(j).TotalTaxDepositedAsPerDeductee = Challan(i).TotalTaxDepositedAsPerDeductee
                    ChallanC5(j).LasttotalTaxDeposited = Challan(i).LasttotalTaxDeposited
                    ChallanC5(j).LastBSRCode = Challan(i).LastBSRCode
                    ChallanC5(j).LastDateOnWhichTaxDeposited = Challan(i).LastDateOnWhichTaxDeposited
                    ChallanC5(j).LastChallanOrTransfer = Challan(i).LastChallanOrTransfer
                    ChallanC5(j).Identifier = Challan(i).Identifier
                    ChallanC5(j).ChallanMatchingInd = Challan(i).ChallanMatchingInd
                    ' Only the first Challan record with this serial is copied; any later
                    ' duplicates in Challan are ignored.
                    Exit For
                End If

            Next
        End If
    End Sub

    ''' <summary>
    ''' Same test as NotExistinC3, but against ChallanC5. FillChallanAgainstDeducteeC5 uses it to
    ''' avoid appending a serial twice.
    ''' </summary>
    Private Function NotExistinC5(ByVal SerialNo As Double) As Boolean
        Dim i As Double
        Dim bln As Boolean
        Try
            If Not IsArrayC5Empty() Then
                For i = 0 To UBound(ChallanC5)
                    ' Both sides go through Val, so the Double argument is turned into text and
                    ' parsed back again. A serial stored as "12" therefore matches an argument of
                    ' 12.
                    If Val(ChallanC5(i).SerialNo) = Val(SerialNo) Then bln = True : Exit For
                Next
            End If
            If bln = True Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ' A failure during the check is treated as "not present", so the caller goes on to
            ' append the challan rather than skip it.
            Return True
        End Try

    End Function
End Class
