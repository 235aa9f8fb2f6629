' Reads deductee rows from the "Deductee Details" worksheet of the form's spreadsheet control into
' the shared Deductee array, then makes sure each challan serial those rows cite has an entry in
' the shared Challan array. Rows are gathered in two passes: first the rows whose action column
' reads Modify, Delete or Pan Modify, which are then put in order by numeric serial, and then the
' rows marked Add, appended after them in sheet order. The shared FormName picks the action
' column: 21 for 24Q and 27 for 26Q. The workbook, sheet, Deductee, TmpDeductee, NumberOfDeductee
' and Challan fields are form-level state that other methods also use. Any exception is logged and
' ends the read early.
Imports DevExpress.Office.Utils
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Model
Imports System.Data.OleDb
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' FormName must be set before the call; if it is neither "24Q" nor "26Q", rowNo stays 0 and
    ''' the action test reads column 0, the same column that marks the end of the data.
    ''' </summary>
    Private Sub getDeducteeData24Q()

        ' IIndex and JJindex are Doubles used as row and array indexes; they are converted to
        ' whole numbers wherever they are passed to Cells or used to index an array.
        Dim IIndex As Double, JJindex As Double, DeducteeFound As Boolean
        ' Despite its name, rowNo holds a column index, the one holding the action text for each
        ' row.
        Dim rowNo As Integer = 0
        Dim allRange As Range

        ' Reassigns the form-level workbook and sheet fields, so any other method that reads them
        ' afterwards sees the "Deductee Details" sheet.
        workbook = SpreadsheetControl1.Document
        sheet = workbook.Worksheets("Deductee Details")
        ' The data range bounds the row loops below; BottomRowIndex is zero-based, like the row
        ' index passed to Cells.
        allRange = sheet.GetDataRange()

        ' NumberOfDeductee counts the collected rows and is also the index of the next free slot
        ' in Deductee.
        NumberOfDeductee = 0
        If FormName = "24Q" Then
            rowNo = 21
        ElseIf FormName = "26Q" Then
            rowNo = 27
        End If

        Try
            With sheet
                ' Reading starts at row index 2, so rows 0 and 1 are never read as data.
                For IIndex = 2 To allRange.BottomRowIndex
                    ' The first row with an empty column 0 ends the pass, even if filled rows
                    ' follow further down.
                    If .Cells(IIndex, 0).DisplayText = "" Then Exit For
                    ' The array grows before the row is tested, so when the last row read does not
                    ' qualify, Deductee ends one slot longer than NumberOfDeductee; treat
                    ' NumberOfDeductee as the true count.
                    ReDim Preserve Deductee(NumberOfDeductee)
                    ' The cell text is trimmed and upper-cased before the compare, so " modify "
                    ' matches "MODIFY"; only these three actions are taken in this pass.
                    If _
                        .Cells(CInt(IIndex), rowNo).DisplayText.Trim.ToUpper = UCase("Modify") Or _
                        .Cells(CInt(IIndex), rowNo).DisplayText.Trim.ToUpper = UCase("Delete") Or _
                        .Cells(CInt(IIndex), rowNo).DisplayText.Trim.ToUpper = UCase("Pan Modify") Then
                        ' The serial from column 49 is kept as text and is the sort key for the
                        ' exchange sort below.
                        Deductee(NumberOfDeductee).SerialNo = .Cells(IIndex, 49).DisplayText
                        Deductee(NumberOfDeductee).section = getSectionData
                        ' Fields with no column on this sheet are blanked explicitly; ReDim
                        ' Preserve keeps whatever a reused slot already held, including leftovers
                        ' from an earlier call, so each field is overwritten here.
                        Deductee(NumberOfDeductee).deducteeCode = ""
                        ' Column 3 supplies the PAN, while column 2 (read next) supplies its
                        ' reference number.
                        Deductee(NumberOfDeductee).PermanentAccountNumber = .Cells(CInt(IIndex), 3).DisplayText

                        Deductee(NumberOfDeductee).PanRefNo = .Cells(CInt(IIndex), 2).DisplayText
                        Deductee(NumberOfDeductee).LstPartyEmpPANRefNo = .Cells(CInt(IIndex), 53).DisplayText


                        Deductee(NumberOfDeductee).NameOfDeductee = .Cells(CInt(IIndex), 4).DisplayText
                        Deductee(NumberOfDeductee).AmountofPaymentCredit = .Cells(CInt(IIndex), 6).DisplayText
                        Deductee(NumberOfDeductee).DateOnWhichAmountPaid = .Cells(CInt(IIndex), 5).DisplayText
                        Deductee(NumberOfDeductee).paidByCashCheque = ""
                        Deductee(NumberOfDeductee).RateAtWhichTaxDeducted = ""
                        Deductee(NumberOfDeductee).GrossingUpIndicator = ""
                        Deductee(NumberOfDeductee).TDS = .Cells(CInt(IIndex), 7).DisplayText
                        Deductee(NumberOfDeductee).Surcharge = .Cells(CInt(IIndex), 8).DisplayText
                        Deductee(NumberOfDeductee).EducationCess = .Cells(CInt(IIndex), 9).DisplayText
                        Deductee(NumberOfDeductee).TotalAmountOfTaxDeducted = .Cells(CInt(IIndex), 10).DisplayText

                        Deductee(NumberOfDeductee).DateOnWhicheTaxDeducted = .Cells(CInt(IIndex), 13).DisplayText
                        Deductee(NumberOfDeductee).TotalTaxDeposited = .Cells(CInt(IIndex), 12).DisplayText

                        Deductee(NumberOfDeductee).BankBranchCode = ""

                        Deductee(NumberOfDeductee).ChallanNoGivenByBank = ""

                        ' Val turns the displayed text into a number, so a blank cell gives 0 and
                        ' "3" gives 3; a serial of 0 is later skipped when challans are requested.
                        Deductee(NumberOfDeductee).ChallanSerialNo = Val(.Cells(CInt(IIndex), 11).DisplayText)

                        Deductee(NumberOfDeductee).DateofDepositOfTax = .Cells(CInt(IIndex), 14).DisplayText
                        Deductee(NumberOfDeductee).ReasonForNonDeduction = .Cells(CInt(IIndex), 15).DisplayText
                        Deductee(NumberOfDeductee).TotalTDS = .Cells(CInt(IIndex), 16).DisplayText
                        Deductee(NumberOfDeductee).SrNo = .Cells(CInt(IIndex), 17).DisplayText
                        Deductee(NumberOfDeductee).LastPanOfEmployee = .Cells(CInt(IIndex), 18).DisplayText
                        Deductee(NumberOfDeductee).LastTotalTaxDeducted = .Cells(CInt(IIndex), 19).DisplayText
                        Deductee(NumberOfDeductee).LasttotalTaxDeposited = .Cells(CInt(IIndex), 20).DisplayText
                        ' For 24Q, column 21 is also the action column tested above, so Identifier
                        ' then holds the trimmed action text.
                        Deductee(NumberOfDeductee).Identifier = .Cells(CInt(IIndex), 21).DisplayText.Trim

                        ' Val reads only the leading number of the shown text and gives 0 for a
                        ' blank cell, so these three fields are always numeric.
                        Deductee(NumberOfDeductee).LastTDS = Val(.Cells(CInt(IIndex), 23).DisplayText & "")
                        Deductee(NumberOfDeductee).LastSurcharge = Val(.Cells(CInt(IIndex), 24).DisplayText & "")
                        Deductee(NumberOfDeductee).LastCess = Val(.Cells(CInt(IIndex), 25).DisplayText & "")
                        ' For 26Q, column 27 is also the action column tested above.
                        Deductee(NumberOfDeductee).CertificateNo = .Cells(CInt(IIndex), 27).DisplayText

                        If Val(Deductee(NumberOfDeductee).AmountofPaymentCredit) = 0 And Val(Deductee(NumberOfDeductee).ChallanSerialNo) = 0 And Deductee(NumberOfDeductee).ChallanNoGivenByBank <> "" Then
                            Deductee(NumberOfDeductee).ChallanSerialNo = GetChallanSrNo(Val(Deductee(NumberOfDeductee).ChallanNoGivenByBank))
                        End If

                        ' The count moves on only for a qualifying row; otherwise the next row
                        ' reuses the same slot.
                        NumberOfDeductee = NumberOfDeductee + 1
                    End If
                Next
                ' A single-slot buffer that holds one record while two entries of Deductee are
                ' exchanged.
                ReDim Preserve TmpDeductee(0)
                ' An exchange sort into ascending order by numeric serial over the first
                ' NumberOfDeductee entries; the inner bound keeps the spare slot left by ReDim out
                ' of the comparisons.
                For iloop As Integer = 0 To UBound(Deductee) - 1
                    For JLoop As Integer = iloop + 1 To NumberOfDeductee - 1
                        ' Serials compare as numbers, so "9" sorts before "10" although it would
                        ' come after it as text; a blank serial counts as 0 and moves to the
                        ' front, and equal serials are left where they are.
                        If Val(Deductee(iloop).SerialNo) > Val(Deductee(JLoop).SerialNo) Then
                            ' The three blocks that follow copy the listed fields of entry iloop
                            ' into the buffer, copy entry JLoop over entry iloop, and then write
                            ' the buffered values into entry JLoop.
                            TmpDeductee(0).SerialNo = Deductee(iloop).SerialNo
                            TmpDeductee(0).section = Deductee(iloop).section
                            TmpDeductee(0).deducteeCode = Deductee(iloop).deducteeCode
                            TmpDeductee(0).PermanentAccountNumber = Deductee(iloop).PermanentAccountNumber

                            TmpDeductee(0).PanRefNo = Deductee(iloop).PanRefNo
                            TmpDeductee(0).LstPartyEmpPANRefNo = Deductee(iloop).LstPartyEmpPANRefNo

                            TmpDeductee(0).NameOfDeductee = Deductee(iloop).NameOfDeductee
                            TmpDeductee(0).AmountofPaymentCredit = Deductee(iloop).AmountofPaymentCredit
                            TmpDeductee(0).DateOnWhichAmountPaid = Deductee(iloop).DateOnWhichAmountPaid
                            TmpDeductee(0).paidByCashCheque = Deductee(iloop).paidByCashCheque
                            TmpDeductee(0).RateAtWhichTaxDeducted = Deductee(iloop).RateAtWhichTaxDeducted
                            TmpDeductee(0).GrossingUpIndicator = Deductee(iloop).GrossingUpIndicator
                            TmpDeductee(0).TDS = Deductee(iloop).TDS
                            TmpDeductee(0).Surcharge = Deductee(iloop).Surcharge
                            TmpDeductee(0).EducationCess = Deductee(iloop).EducationCess
                            TmpDeductee(0).TotalAmountOfTaxDeducted = Deductee(iloop).TotalAmountOfTaxDeducted
                            TmpDeductee(0).DateOnWhicheTaxDeducted = Deductee(iloop).DateOnWhicheTaxDeducted
                            TmpDeductee(0).TotalTaxDeposited = Deductee(iloop).TotalTaxDeposited
                            TmpDeductee(0).BankBranchCode = Deductee(iloop).BankBranchCode
                            TmpDeductee(0).ChallanNoGivenByBank = Deductee(iloop).ChallanNoGivenByBank
                            TmpDeductee(0).ChallanSerialNo = Deductee(iloop).ChallanSerialNo
                            TmpDeductee(0).DateofDepositOfTax = Deductee(iloop).DateofDepositOfTax
                            TmpDeductee(0).ReasonForNonDeduction = Deductee(iloop).ReasonForNonDeduction
                            TmpDeductee(0).TotalTDS = Deductee(iloop).TotalTDS
                            TmpDeductee(0).SrNo = Deductee(iloop).SrNo
                            TmpDeductee(0).LastPanOfEmployee = Deductee(iloop).LastPanOfEmployee
                            TmpDeductee(0).LastTotalTaxDeducted = Deductee(iloop).LastTotalTaxDeducted
                            TmpDeductee(0).LasttotalTaxDeposited = Deductee(iloop).LasttotalTaxDeposited
                            TmpDeductee(0).Identifier = Deductee(iloop).Identifier
                            TmpDeductee(0).LastTDS = Deductee(iloop).LastTDS
                            TmpDeductee(0).LastSurcharge = Deductee(iloop).LastSurcharge
                            TmpDeductee(0).LastCess = Deductee(iloop).LastCess
                            TmpDeductee(0).CertificateNo = Deductee(iloop).CertificateNo

                            ' Entry iloop now receives entry JLoop's values, field by field, using
                            ' the same list of fields as above.
                            Deductee(iloop).SerialNo = Deductee(JLoop).SerialNo
                            Deductee(iloop).deducteeCode = Deductee(JLoop).deducteeCode
                            Deductee(iloop).PermanentAccountNumber = Deductee(JLoop).PermanentAccountNumber

                            Deductee(iloop).PanRefNo = Deductee(JLoop).PanRefNo
                            Deductee(iloop).LstPartyEmpPANRefNo = Deductee(JLoop).LstPartyEmpPANRefNo

                            Deductee(iloop).NameOfDeductee = Deductee(JLoop).NameOfDeductee
                            Deductee(iloop).AmountofPaymentCredit = Deductee(JLoop).AmountofPaymentCredit
                            Deductee(iloop).DateOnWhichAmountPaid = Deductee(JLoop).DateOnWhichAmountPaid
                            Deductee(iloop).paidByCashCheque = Deductee(JLoop).paidByCashCheque
                            Deductee(iloop).RateAtWhichTaxDeducted = Deductee(JLoop).RateAtWhichTaxDeducted
                            Deductee(iloop).GrossingUpIndicator = Deductee(JLoop).GrossingUpIndicator
                            Deductee(iloop).TDS = Deductee(JLoop).TDS
                            Deductee(iloop).Surcharge = Deductee(JLoop).Surcharge
                            Deductee(iloop).EducationCess = Deductee(JLoop).EducationCess
                            Deductee(iloop).TotalAmountOfTaxDeducted = Deductee(JLoop).TotalAmountOfTaxDeducted
                            Deductee(iloop).DateOnWhicheTaxDeducted = Deductee(JLoop).DateOnWhicheTaxDeducted
                            Deductee(iloop).TotalTaxDeposited = Deductee(JLoop).TotalTaxDeposited
                            Deductee(iloop).BankBranchCode = Deductee(JLoop).BankBranchCode
                            Deductee(iloop).ChallanNoGivenByBank = Deductee(JLoop).ChallanNoGivenByBank
                            Deductee(iloop).ChallanSerialNo = Deductee(JLoop).ChallanSerialNo
                            Deductee(iloop).DateofDepositOfTax = Deductee(JLoop).DateofDepositOfTax
                            Deductee(iloop).ReasonForNonDeduction = Deductee(JLoop).ReasonForNonDeduction
                            Deductee(iloop).TotalTDS = Deductee(JLoop).TotalTDS
                            Deductee(iloop).SrNo = Deductee(JLoop).SrNo
                            Deductee(iloop).LastPanOfEmployee = Deductee(JLoop).LastPanOfEmployee
                            Deductee(iloop).LastTotalTaxDeducted = Deductee(JLoop).LastTotalTaxDeducted
                            Deductee(iloop).LasttotalTaxDeposited = Deductee(JLoop).LasttotalTaxDeposited
                            Deductee(iloop).Identifier = Deductee(JLoop).Identifier
                            Deductee(iloop).LastTDS = Deductee(JLoop).LastTDS
                            Deductee(iloop).LastSurcharge = Deductee(JLoop).LastSurcharge
                            Deductee(iloop).LastCess = Deductee(JLoop).LastCess
                            Deductee(iloop).CertificateNo = Deductee(JLoop).CertificateNo

                            ' The buffered values of the former entry iloop go into entry JLoop,
                            ' which completes the exchange.
                            Deductee(JLoop).SerialNo = TmpDeductee(0).SerialNo
                            Deductee(JLoop).deducteeCode = TmpDeductee(0).deducteeCode
                            Deductee(JLoop).PermanentAccountNumber = TmpDeductee(0).PermanentAccountNumber

                            Deductee(JLoop).PanRefNo = TmpDeductee(0).PanRefNo
                            Deductee(JLoop).LstPartyEmpPANRefNo = TmpDeductee(0).LstPartyEmpPANRefNo

                            Deductee(JLoop).NameOfDeductee = TmpDeductee(0).NameOfDeductee
                            Deductee(JLoop).AmountofPaymentCredit = TmpDeductee(0).AmountofPaymentCredit
                            Deductee(JLoop).DateOnWhichAmountPaid = TmpDeductee(0).DateOnWhichAmountPaid
                            Deductee(JLoop).paidByCashCheque = TmpDeductee(0).paidByCashCheque
                            Deductee(JLoop).RateAtWhichTaxDeducted = TmpDeductee(0).RateAtWhichTaxDeducted
                            Deductee(JLoop).GrossingUpIndicator = TmpDeductee(0).GrossingUpIndicator
                            Deductee(JLoop).TDS = TmpDeductee(0).TDS
                            Deductee(JLoop).Surcharge = TmpDeductee(0).Surcharge
                            Deductee(JLoop).EducationCess = TmpDeductee(0).EducationCess
                            Deductee(JLoop).TotalAmountOfTaxDeducted = TmpDeductee(0).TotalAmountOfTaxDeducted
                            Deductee(JLoop).DateOnWhicheTaxDeducted = TmpDeductee(0).DateOnWhicheTaxDeducted
                            Deductee(JLoop).TotalTaxDeposited = TmpDeductee(0).TotalTaxDeposited
                            Deductee(JLoop).BankBranchCode = TmpDeductee(0).BankBranchCode
                            Deductee(JLoop).ChallanNoGivenByBank = TmpDeductee(0).ChallanNoGivenByBank
                            Deductee(JLoop).ChallanSerialNo = TmpDeductee(0).ChallanSerialNo
                            Deductee(JLoop).DateofDepositOfTax = TmpDeductee(0).DateofDepositOfTax
                            Deductee(JLoop).ReasonForNonDeduction = TmpDeductee(0).ReasonForNonDeduction
                            Deductee(JLoop).TotalTDS = TmpDeductee(0).TotalTDS
                            Deductee(JLoop).SrNo = TmpDeductee(0).SrNo
                            Deductee(JLoop).LastPanOfEmployee = TmpDeductee(0).LastPanOfEmployee
                            Deductee(JLoop).LastTotalTaxDeducted = TmpDeductee(0).LastTotalTaxDeducted
                            Deductee(JLoop).LasttotalTaxDeposited = TmpDeductee(0).LasttotalTaxDeposited
                            Deductee(JLoop).Identifier = TmpDeductee(0).Identifier
                            Deductee(JLoop).LastTDS = TmpDeductee(0).LastTDS
                            Deductee(JLoop).LastSurcharge = TmpDeductee(0).LastSurcharge
                            Deductee(JLoop).LastCess = TmpDeductee(0).LastCess
                            Deductee(JLoop).CertificateNo = TmpDeductee(0).CertificateNo
                        End If
                    Next
                Next

                ' The second pass rescans from row 2 while NumberOfDeductee keeps counting, so Add
                ' rows land after the sorted rows in sheet order and are never sorted themselves.
                For IIndex = 2 To allRange.BottomRowIndex
                    If .Cells(IIndex, 0).DisplayText = "" Then Exit For
                    ' As in the first pass, this can leave one unfilled slot beyond
                    ' NumberOfDeductee when the last row read is not an Add row.
                    ReDim Preserve Deductee(NumberOfDeductee)
                    ' Only rows whose trimmed, upper-cased action text is exactly "ADD" qualify
                    ' here.
                    If .Cells(CInt(IIndex), rowNo).DisplayText.Trim.ToUpper = UCase("Add") Then
                        Deductee(NumberOfDeductee).SerialNo = .Cells(IIndex, 49).DisplayText
                        Deductee(NumberOfDeductee).section = getSectionData
                        Deductee(NumberOfDeductee).deducteeCode = ""
                        Deductee(NumberOfDeductee).PermanentAccountNumber = .Cells(CInt(IIndex), 3).DisplayText
                        Deductee(NumberOfDeductee).PanRefNo = .Cells(CInt(IIndex), 2).DisplayText
                        Deductee(NumberOfDeductee).LstPartyEmpPANRefNo = .Cells(CInt(IIndex), 53).DisplayText
                        Deductee(NumberOfDeductee).NameOfDeductee = .Cells(CInt(IIndex), 4).DisplayText
                        Deductee(NumberOfDeductee).AmountofPaymentCredit = .Cells(CInt(IIndex), 6).DisplayText
                        Deductee(NumberOfDeductee).DateOnWhichAmountPaid = .Cells(CInt(IIndex), 5).DisplayText
                        Deductee(NumberOfDeductee).paidByCashCheque = ""
                        Deductee(NumberOfDeductee).RateAtWhichTaxDeducted = ""
                        Deductee(NumberOfDeductee).GrossingUpIndicator = ""
                        ' Unlike the first pass, TDS goes through Val here, so a blank or
                        ' non-numeric cell yields zero instead of the raw text.
                        Deductee(NumberOfDeductee).TDS = Val(.Cells(CInt(IIndex), 7).DisplayText)
                        Deductee(NumberOfDeductee).Surcharge = .Cells(CInt(IIndex), 8).DisplayText
                        Deductee(NumberOfDeductee).EducationCess = .Cells(CInt(IIndex), 9).DisplayText
                        Deductee(NumberOfDeductee).TotalAmountOfTaxDeducted = .Cells(CInt(IIndex), 10).DisplayText
                        Deductee(NumberOfDeductee).DateOnWhicheTaxDeducted = .Cells(CInt(IIndex), 13).DisplayText
                        Deductee(NumberOfDeductee).TotalTaxDeposited = .Cells(CInt(IIndex), 12).DisplayText
                        Deductee(NumberOfDeductee).BankBranchCode = ""
                        Deductee(NumberOfDeductee).ChallanNoGivenByBank = ""
                        ' A blank challan cell gives 0 here too, so the row is skipped by the
                        ' challan request below.
                        Deductee(NumberOfDeductee).ChallanSerialNo = Val(.Cells(CInt(IIndex), 11).DisplayText)
                        Deductee(NumberOfDeductee).DateofDepositOfTax = .Cells(CInt(IIndex), 14).DisplayText
                        Deductee(NumberOfDeductee).ReasonForNonDeduction = .Cells(CInt(IIndex), 15).DisplayText
                        Deductee(NumberOfDeductee).TotalTDS = .Cells(CInt(IIndex), 16).DisplayText
                        Deductee(NumberOfDeductee).SrNo = .Cells(CInt(IIndex), 17).DisplayText
                        Deductee(NumberOfDeductee).LastPanOfEmployee = .Cells(CInt(IIndex), 18).DisplayText
                        Deductee(NumberOfDeductee).LastTotalTaxDeducted = .Cells(CInt(IIndex), 19).DisplayText
                        Deductee(NumberOfDeductee).LasttotalTaxDeposited = .Cells(CInt(IIndex), 20).DisplayText
                        Deductee(NumberOfDeductee).Identifier = .Cells(CInt(IIndex), 21).DisplayText.Trim

                        Deductee(NumberOfDeductee).LastTDS = Val(.Cells(CInt(IIndex), 23).DisplayText & "")
                        Deductee(NumberOfDeductee).LastSurcharge = Val(.Cells(CInt(IIndex), 24).DisplayText & "")
                        Deductee(NumberOfDeductee).LastCess = Val(.Cells(CInt(IIndex), 25).DisplayText & "")
                        Deductee(NumberOfDeductee).CertificateNo = .Cells(CInt(IIndex), 27).DisplayText

                        NumberOfDeductee = NumberOfDeductee + 1
                    End If
                Next
            End With
            ' Deductees from both passes are checked in their final order, the sorted rows first
            ' and the Add rows after them.
            If NumberOfDeductee > 0 Then
                For IIndex = 0 To NumberOfDeductee - 1
                    ' The flag is reset for each deductee, and the search runs against Challan as
                    ' it stands at that moment.
                    DeducteeFound = False
                    ' IsArrayChallanEmpty is checked first so that UBound is never taken on an
                    ' empty Challan array.
                    If IsArrayChallanEmpty() = False Then
                        For JJindex = 0 To UBound(Challan)
                            ' A match means this challan serial already has an entry, so it is not
                            ' requested again.
                            If Challan(JJindex).SerialNo = Deductee(IIndex).ChallanSerialNo Then
                                DeducteeFound = True
                                Exit For
                            End If
                        Next
                    End If
                    ' Only a serial with no existing entry and a value above 0 is passed on; for
                    ' example, a deductee whose challan cell was blank has serial 0 and is
                    ' skipped.
                    If DeducteeFound = False Then
                        If Val(Deductee(IIndex).ChallanSerialNo) > 0 Then
                            getChallanAgainstDeductee24Q(Deductee(IIndex).ChallanSerialNo)
                        End If
                    End If
                Next
            End If

            ' This test runs after the per-deductee requests, so it applies when Challan is still
            ' empty at this point but deductees were read, for example when every deductee's
            ' challan serial is 0.
            If Challan.Length = 0 And NumberOfDeductee > 0 Then
                getNILChallanAgainstDeductee24Q()
            End If

        Catch ex As Exception
            ' The error is logged with the form and method names and the method returns; Deductee
            ' and NumberOfDeductee keep whatever was filled before the failure.
            CreateLog(ex, Me.Name, "getDeducteeData24Q")
        End Try
    End Sub

End Class
