' Loads deductee rows from the spreadsheet's "Deductee Details" sheet into the shared Deductee
' array. It keeps only rows flagged Modify, Delete, Pan Modify or Add, then checks that each kept
' row's challan serial has a matching entry in the shared Challan array. getDeducteeData27Q drives
' this: after filling Deductee it calls a challan loader for each unmatched serial, and calls
' getNILChallanAgainstDeductee when no challan was loaded at all. getChallanAgainstDeductee24Q is
' a loader of the same shape that appends one matching "Challan Details" row at index
' NumberOfChallan, so Challan and NumberOfChallan must stay in step between calls.
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports ExcelTestVB.mdlData
Imports DevExpress.XtraSpreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "New Utility Code"
    ''' <summary>
    ''' Count of deductee rows accepted so far, which is also the next free index in Deductee;
    ''' getDeducteeData27Q resets it to 0 each time it runs.
    ''' </summary>
    Dim NumberOfDeductee As Double
    Private Sub getDeducteeData27Q()

        ' Overwrites the shared workbook and sheet variables with the control's current document
        ' and its "Deductee Details" sheet.
        workbook = SpreadsheetControl1.Document
        sheet = workbook.Worksheets("Deductee Details")

        Dim dataRange As Range = sheet.GetDataRange()
        ' Despite the name, this is the last row index of the used range and serves as the scan's
        ' upper bound.
        Dim firstRowIndex As Integer = dataRange.BottomRowIndex

        Dim i As Double
        Dim SectionIndex As Integer = 0

        NumberOfDeductee = 0

        ' SectionIndex picks the column holding the row's action flag: 21 for 24Q, 27 for 26Q and
        ' 27Q; any other FormName leaves it at 0, so the flag test reads the section column.
        If FormName = "24Q" Then
            SectionIndex = 21
        ElseIf FormName = "26Q" Or FormName = "27Q" Then
            SectionIndex = 27
        End If


        With sheet

            ' Rows are zero-based, so the scan starts at the third sheet row; the first row with a
            ' blank column 0 ends it even if later rows hold data.
            For i = 2 To firstRowIndex
                If .Cells(i, 0).DisplayText = "" Then Exit For
                ' The array grows before the flag test, so a rejected row leaves a slot that the
                ' next accepted row overwrites; Deductee can end one element longer than
                ' NumberOfDeductee, which is why the later loop is bounded by the count rather
                ' than UBound.
                ReDim Preserve Deductee(NumberOfDeductee)

                ' A row is kept only when its action column reads exactly one of these four
                ' values; all other rows are skipped without advancing the count.
                If .Cells(i, SectionIndex).DisplayText = "Modify" Or .Cells(i, SectionIndex).DisplayText = "Delete" Or .Cells(i, SectionIndex).DisplayText = "Pan Modify" Or .Cells(i, SectionIndex).DisplayText = "Add" Then

                    Deductee(NumberOfDeductee).SerialNo = .Cells(i, 49).DisplayText
                    Deductee(NumberOfDeductee).section = .Cells(i, 0).DisplayText
                    Deductee(NumberOfDeductee).deducteeCode = .Cells(i, 1).DisplayText
                    Deductee(NumberOfDeductee).PermanentAccountNumber = .Cells(i, 2).DisplayText
                    Deductee(NumberOfDeductee).PanRefNo = .Cells(i, 3).DisplayText
                    Deductee(NumberOfDeductee).LstPartyEmpPANRefNo = .Cells(i, 53).DisplayText
                    Deductee(NumberOfDeductee).NameOfDeductee = .Cells(i, 4).DisplayText
                    Deductee(NumberOfDeductee).AmountofPaymentCredit = .Cells(i, 5).DisplayText
                    Deductee(NumberOfDeductee).DateOnWhichAmountPaid = .Cells(i, 6).DisplayText
                    Deductee(NumberOfDeductee).paidByCashCheque = .Cells(i, 7).DisplayText
                    Deductee(NumberOfDeductee).RateAtWhichTaxDeducted = .Cells(i, 8).DisplayText
                    Deductee(NumberOfDeductee).GrossingUpIndicator = .Cells(i, 9).DisplayText

                    Deductee(NumberOfDeductee).TDS = .Cells(i, 10).DisplayText
                    Deductee(NumberOfDeductee).Surcharge = .Cells(i, 11).DisplayText
                    Deductee(NumberOfDeductee).EducationCess = .Cells(i, 12).DisplayText
                    Deductee(NumberOfDeductee).TotalAmountOfTaxDeducted = .Cells(i, 13).DisplayText
                    Deductee(NumberOfDeductee).DateOnWhicheTaxDeducted = .Cells(i, 14).DisplayText
                    Deductee(NumberOfDeductee).TotalTaxDeposited = .Cells(i, 15).DisplayText

                    Deductee(NumberOfDeductee).BankBranchCode = .Cells(i, 16).DisplayText
                    Deductee(NumberOfDeductee).ChallanNoGivenByBank = .Cells(i, 17).DisplayText
                    ' Val gives 0 for blank or non-numeric text and reads leading digits, so "12"
                    ' gives 12; a 0 here later means no challan lookup is made for this deductee.
                    Deductee(NumberOfDeductee).ChallanSerialNo = Val(.Cells(i, 18).DisplayText)
                    Deductee(NumberOfDeductee).ReasonForNonDeduction = .Cells(i, 19).DisplayText
                    Deductee(NumberOfDeductee).TotalTDS = .Cells(i, 21).DisplayText
                    Deductee(NumberOfDeductee).SrNo = .Cells(i, 22).DisplayText
                    Deductee(NumberOfDeductee).LastPanOfEmployee = .Cells(i, 23).DisplayText
                    Deductee(NumberOfDeductee).LastTotalTaxDeducted = .Cells(i, 24).DisplayText
                    Deductee(NumberOfDeductee).LasttotalTaxDeposited = .Cells(i, 25).DisplayText
                    Deductee(NumberOfDeductee).Identifier = .Cells(i, 27).DisplayText
                    Deductee(NumberOfDeductee).LastTDS = Val(.Cells(i, 37).DisplayText & "")
                    Deductee(NumberOfDeductee).LastSurcharge = Val(.Cells(i, 38).DisplayText & "")
                    Deductee(NumberOfDeductee).LastCess = Val(.Cells(i, 39).DisplayText & "")
                    Deductee(NumberOfDeductee).CertificateNo = .Cells(i, 20).DisplayText


                    ' A blank cell is stored as -1; any other text must be numeric because CDbl is
                    ' applied to it directly.
                    If Trim(.Cells(i, 70).DisplayText) = "" Then
                        Deductee(NumberOfDeductee).TmpDeletedChallanNo = -1
                    Else
                        Deductee(NumberOfDeductee).TmpDeletedChallanNo = CDbl(.Cells(i, 70).DisplayText)

                    End If

                    NumberOfDeductee = NumberOfDeductee + 1

                End If

            Next

        End With


        ' Second pass: for every kept deductee, check whether its challan serial is already
        ' present in Challan.
        If NumberOfDeductee > 0 Then
            Dim d As Double
            For i = 0 To NumberOfDeductee - 1
                Dim foundChallan As Boolean = False
                ' When Challan has entries, a linear search compares each SerialNo with the
                ' deductee's ChallanSerialNo and stops at the first match.
                If IsArrayChallanEmpty() = False Then
                    For d = 0 To UBound(Challan)

                        If Challan(d).SerialNo = Deductee(i).ChallanSerialNo Then
                            foundChallan = True
                            Exit For
                        End If

                    Next
                End If
                ' Unmatched serials above zero go to getChallanAgainstDeductee26Q; for example,
                ' with Challan holding serials 1 and 2, a deductee with serial 3 triggers the call
                ' and one with serial 0 does not.
                If foundChallan = False AndAlso Val(Deductee(i).ChallanSerialNo) > 0 Then getChallanAgainstDeductee26Q(Deductee(i).ChallanSerialNo)
            Next
        End If

        ' If deductees were kept but Challan is still empty, getNILChallanAgainstDeductee is
        ' called instead.
        If Challan.Length = 0 And NumberOfDeductee > 0 Then getNILChallanAgainstDeductee()

    End Sub
    ''' <summary>
    ''' Finds the challan whose serial equals ChallanNo in "Challan Details" and appends it to
    ''' Challan at index NumberOfChallan.
    ''' </summary>
    Private Sub getChallanAgainstDeductee24Q(ByVal ChallanNo As Double)

        sheetChallan = SpreadsheetControl1.Document.Worksheets("Challan Details")

        Dim dataRange As Range = sheetChallan.GetDataRange()

        Dim firstRowIndex As Integer = dataRange.BottomRowIndex

        Dim i As Double

        Try
            With sheetChallan
                ' Data starts at zero-based row 3, the fourth sheet row, and a blank column 0 ends
                ' the scan.
                For i = 3 To firstRowIndex

                    If .Cells(i, 0).DisplayText = "" Then Exit For

                    ' Each scanned row re-sizes Challan to upper bound NumberOfChallan before the
                    ' match test, so if no row matches, Challan still ends with one empty element
                    ' beyond NumberOfChallan.
                    ReDim Preserve Challan(NumberOfChallan)

                    ' Both sides compare as numbers, so cell text "3" or "3.0" matches ChallanNo
                    ' 3.
                    If Val(.Cells(i, 0).DisplayText) = ChallanNo Then

                        Challan(NumberOfChallan).SerialNo = Val(.Cells(i, 0).DisplayText)
                        Challan(NumberOfChallan).section = getSectionData
                        Challan(NumberOfChallan).TDSInChallan = .Cells(i, 1).DisplayText
                        Challan(NumberOfChallan).Surcharge = .Cells(i, 2).DisplayText
                        Challan(NumberOfChallan).EducationCess = .Cells(i, 3).DisplayText
                        Challan(NumberOfChallan).InterestInChallan = .Cells(i, 4).DisplayText
                        ' InterestAmount and OtherAmount are first set from columns 4 and 5, then
                        ' overwritten from columns 20 and 21 below, so the later columns are the
                        ' values that remain.
                        Challan(NumberOfChallan).InterestAmount = .Cells(i, 4).DisplayText
                        Challan(NumberOfChallan).OtherAmountInChallan = .Cells(i, 5).DisplayText
                        Challan(NumberOfChallan).OtherAmount = .Cells(i, 5).DisplayText
                        Challan(NumberOfChallan).Latefee = .Cells(i, 6).DisplayText
                        Challan(NumberOfChallan).TotalTAxDepositedInChallan = .Cells(i, 7).DisplayText
                        Challan(NumberOfChallan).Cheque_DDNo = .Cells(i, 8).DisplayText
                        Challan(NumberOfChallan).BSRCode = .Cells(i, 9).DisplayText
                        Challan(NumberOfChallan).DAteOnWhichTAxDeposited = .Cells(i, 10).DisplayText
                        Challan(NumberOfChallan).WhetherTdsDepositedbyBookEntry = .Cells(i, 11).DisplayText
                        Challan(NumberOfChallan).BankChallanNo = .Cells(i, 12).DisplayText
                        Challan(NumberOfChallan).TransferVoucherNo = .Cells(i, 13).DisplayText
                        Challan(NumberOfChallan).Remarks = .Cells(i, 14).DisplayText

                        Challan(NumberOfChallan).Minorhead = .Cells(i, 15).DisplayText
                        Challan(NumberOfChallan).NoOfDeductee = .Cells(i, 16).DisplayText
                        Challan(NumberOfChallan).TDSAsPerDeductee = .Cells(i, 17).DisplayText
                        Challan(NumberOfChallan).SurchargeAsPerDeductee = .Cells(i, 18).DisplayText
                        Challan(NumberOfChallan).EducationCessAsPerDeducteeDetails = .Cells(i, 19).DisplayText
                        Challan(NumberOfChallan).InterestAmount = .Cells(i, 20).DisplayText
                        Challan(NumberOfChallan).OtherAmount = .Cells(i, 21).DisplayText
                        Challan(NumberOfChallan).TotalTaxDeductedasPerDeductee = .Cells(i, 22).DisplayText
                        Challan(NumberOfChallan).TotalTaxDepositedAsPerDeductee = .Cells(i, 23).DisplayText
                        Challan(NumberOfChallan).LasttotalTaxDeposited = Val(.Cells(i, 24).DisplayText & "")
                        Challan(NumberOfChallan).LastBSRCode = .Cells(i, 25).DisplayText
                        Challan(NumberOfChallan).LastDateOnWhichTaxDeposited = (.Cells(i, 26).DisplayText)

                        Challan(NumberOfChallan).LastChallanOrTransfer = .Cells(i, 27).DisplayText
                        ' Every challan loaded here is marked "Modify", whatever the sheet holds.
                        Challan(NumberOfChallan).Identifier = "Modify"
                        Challan(NumberOfChallan).MaxDedSlNo = Val(.Cells(i, 49).DisplayText & "")
                        Challan(NumberOfChallan).ExptDeducteeSrNo = Val(.Cells(i, 46).DisplayText)
                        Challan(NumberOfChallan).ChallanMatchingInd = .Cells(i, 47).DisplayText
                        Challan(NumberOfChallan).InterestAmtThisQtr = .Cells(i, 20).DisplayText
                        Challan(NumberOfChallan).OtherAmtThisQtr = .Cells(i, 21).DisplayText


                        ' Only the first matching row is taken: the counter advances and the
                        ' method returns at once.
                        NumberOfChallan = NumberOfChallan + 1

                        Exit Sub

                    End If
                Next

            End With
        Catch ex As Exception
            ' Any exception is logged with the form name and this method's name and then
            ' swallowed; if it occurs mid-copy, the entry stays partly filled and NumberOfChallan
            ' is not advanced.
            CreateLog(ex, Name, "getChallanAgainstDeductee24Q")
        End Try

    End Sub

#End Region
End Class
