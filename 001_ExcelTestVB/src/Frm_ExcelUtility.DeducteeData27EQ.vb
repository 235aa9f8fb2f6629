' Loads collectee rows from the "Collectee Details" sheet of the form's spreadsheet control into
' the form-level Deductee array, then loads the challans those rows point to. The sheet is read
' twice. The first pass keeps rows marked Modify, Delete or Pan Modify and sorts them by serial
' number. The second pass appends rows marked Add, in sheet order. NumberOfDeductee counts the
' filled entries across both passes and is reset at the start. After loading, challans not yet in
' the Challan array are fetched by serial number, and a NIL challan routine runs when there are no
' challans, or only one with a zero deductee serial.
Imports DevExpress.Spreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Rebuilds Deductee from the start on each call, because the count is reset to 0. Callers
    ''' should rely on NumberOfDeductee rather than the array bound, since the array can end with
    ''' one unused slot (see the ReDim inside the loops). Any exception raised inside the Try is
    ''' swallowed by the empty Catch, so the method then returns with whatever had been loaded up to
    ''' that point.
    ''' </summary>
    Private Sub getDeducteeData27EQ()
        workbook = SpreadsheetControl1.Document
        ' The sheet is looked up by its exact name. The workbook and sheet are kept in form-level
        ' fields shared with other code of the form.
        sheet = workbook.Worksheets("Collectee Details")
        ' The data range only supplies the last used row index. Rows are read through Cells by
        ' fixed zero-based column indexes, not through the range.
        Dim Range As Range = sheet.GetDataRange()
        Dim i As Double
        Dim Identifer As Integer = 0
        Dim j As Integer
        Dim EndRow As Double
        Dim k As Integer
        Dim flag2 As Boolean
        NumberOfDeductee = 0
        ' Column 28 holds the action text (Modify, Delete, Pan Modify or Add) that decides which
        ' pass picks a row up. The same column is also copied into Identifier.
        Identifer = 28

        Try

            With sheet


                ' BottomRowIndex is zero-based, which matches the zero-based row index passed to
                ' Cells below.
                EndRow = Range.BottomRowIndex

                ' Reading starts at zero-based row 2, the third sheet row, so the two rows above
                ' it are skipped. The first row with an empty column 0 ends the pass, even if
                ' filled rows follow it.
                For i = 2 To EndRow
                    If .Cells(i, 0).DisplayText = "" Then
                        Exit For


                    End If
                    ' DoEvents lets the form process messages, so the StartWaiting text can show
                    ' during a long read. Only this first pass calls it.
                    Application.DoEvents()
                    StartWaiting("Total Collectee  Current Row Is:" & i)
                    ' The array is grown to NumberOfDeductee + 1 elements before the action is
                    ' checked. A row that is not kept still leaves an empty slot at the end, which
                    ' the next kept row overwrites. Example: after two kept rows and then one
                    ' skipped row, the count is 2 but the upper bound is also 2, giving three
                    ' slots.
                    ReDim Preserve Deductee(NumberOfDeductee)


                    ' The cell text is trimmed and upper-cased, so "modify", " Delete " and "pan
                    ' modify" all match. Any other value, including Add or blank, is left to the
                    ' second pass or ignored.
                    If .Cells(i, Identifer).DisplayText.Trim.ToUpper = UCase("Modify") Or .Cells(i, Identifer).DisplayText.Trim.ToUpper = UCase("Delete") Or .Cells(i, Identifer).DisplayText.Trim.ToUpper = UCase("Pan Modify") Then

                        ' Val takes the leading numeric part of the text and gives 0 for blank or
                        ' non-numeric text. A missing serial in column 49 therefore becomes 0 and
                        ' sorts ahead of positive serials.
                        Deductee(NumberOfDeductee).SerialNo = Val(.Cells(i, 49).DisplayText)
                        Deductee(NumberOfDeductee).section = .Cells(i, 0).DisplayText
                        Deductee(NumberOfDeductee).deducteeCode = .Cells(i, 1).DisplayText
                        Deductee(NumberOfDeductee).PermanentAccountNumber = .Cells(i, 2).DisplayText
                        Deductee(NumberOfDeductee).PanRefNo = .Cells(i, 3).DisplayText
                        Deductee(NumberOfDeductee).LstPartyEmpPANRefNo = .Cells(i, 53).DisplayText
                        Deductee(NumberOfDeductee).NameOfDeductee = .Cells(i, 4).DisplayText
                        ' Most amounts and dates are stored as the cell's display text, so they
                        ' keep the sheet's formatting instead of being parsed.
                        Deductee(NumberOfDeductee).TotalValueofPurchases = .Cells(i, 5).DisplayText
                        Deductee(NumberOfDeductee).AmountofPaymentCredit = .Cells(i, 6).DisplayText
                        Deductee(NumberOfDeductee).DateOnWhichAmountPaid = .Cells(i, 7).DisplayText
                        Deductee(NumberOfDeductee).paidByCashCheque = .Cells(i, 8).DisplayText
                        Deductee(NumberOfDeductee).RateAtWhichTaxDeducted = .Cells(i, 9).DisplayText
                        Deductee(NumberOfDeductee).GrossingUpIndicator = .Cells(i, 10).DisplayText
                        Deductee(NumberOfDeductee).TDS = .Cells(i, 11).DisplayText
                        Deductee(NumberOfDeductee).Surcharge = .Cells(i, 12).DisplayText
                        Deductee(NumberOfDeductee).EducationCess = .Cells(i, 13).DisplayText
                        Deductee(NumberOfDeductee).TotalAmountOfTaxDeducted = .Cells(i, 14).DisplayText
                        Deductee(NumberOfDeductee).DateOnWhicheTaxDeducted = .Cells(i, 15).DisplayText
                        Deductee(NumberOfDeductee).TotalTaxDeposited = .Cells(i, 16).DisplayText
                        Deductee(NumberOfDeductee).BankBranchCode = .Cells(i, 17).DisplayText
                        Deductee(NumberOfDeductee).ChallanNoGivenByBank = .Cells(i, 18).DisplayText
                        ' The challan serial is parsed with Val, so a blank cell gives 0. The
                        ' lookup below and the challan matching after both passes treat 0 as no
                        ' challan link.
                        Deductee(NumberOfDeductee).ChallanSerialNo = Val(.Cells(i, 19).DisplayText)
                        Deductee(NumberOfDeductee).ReasonForNonDeduction = .Cells(i, 20).DisplayText
                        Deductee(NumberOfDeductee).TotalTDS = .Cells(i, 22).DisplayText
                        Deductee(NumberOfDeductee).SrNo = .Cells(i, 23).DisplayText
                        Deductee(NumberOfDeductee).LastPanOfEmployee = .Cells(i, 24).DisplayText
                        Deductee(NumberOfDeductee).LastTotalTaxDeducted = .Cells(i, 25).DisplayText
                        Deductee(NumberOfDeductee).LasttotalTaxDeposited = .Cells(i, 26).DisplayText
                        ' Identifier keeps the trimmed action text in its original casing, unlike
                        ' the upper-cased copy tested above.
                        Deductee(NumberOfDeductee).Identifier = .Cells(i, 28).DisplayText.Trim
                        ' Appending an empty string keeps the Val argument a string even when the
                        ' cell shows nothing, so blank previous amounts come out as 0.
                        Deductee(NumberOfDeductee).LastTDS = Val(.Cells(i, 38).DisplayText & "")
                        Deductee(NumberOfDeductee).LastSurcharge = Val(.Cells(i, 39).DisplayText & "")
                        Deductee(NumberOfDeductee).LastCess = Val(.Cells(i, 40).DisplayText & "")
                        ' Column 21 is used when it has non-blank text. Otherwise column 42
                        ' supplies the certificate number, even if it is blank too.
                        If Trim(.Cells(i, 21).DisplayText) <> "" Then
                            Deductee(NumberOfDeductee).CertificateNo = .Cells(i, 21).DisplayText
                        Else
                            Deductee(NumberOfDeductee).CertificateNo = .Cells(i, 42).DisplayText
                        End If

                        ' Only YES or NO, in any case and with surrounding spaces, map to Y or N.
                        ' Anything else, such as a Y typed directly, is stored as an empty flag.
                        If UCase(Trim(.Cells(i, 43).DisplayText)) = "YES" Then
                            Deductee(NumberOfDeductee).CollecteeNonResident = "Y"
                        ElseIf UCase(Trim(.Cells(i, 43).DisplayText)) = "NO" Then
                            Deductee(NumberOfDeductee).CollecteeNonResident = "N"
                        Else
                            Deductee(NumberOfDeductee).CollecteeNonResident = ""
                        End If
                        ' Uses the same YES/NO to Y/N mapping as above, read from column 44.
                        If UCase(Trim(.Cells(i, 44).DisplayText)) = "YES" Then
                            Deductee(NumberOfDeductee).Permanent_Establishment_India = "Y"
                        ElseIf UCase(Trim(.Cells(i, 44).DisplayText)) = "NO" Then
                            Deductee(NumberOfDeductee).Permanent_Establishment_India = "N"
                        Else
                            Deductee(NumberOfDeductee).Permanent_Establishment_India = ""
                        End If


                        ' When a row has no payment amount and no challan serial but does carry a
                        ' bank challan number, the serial is looked up from that number. Example:
                        ' a blank amount gives Val 0, a blank serial gives 0, and a challan number
                        ' of "281" gives 281 > 0, so GetChallanSrNo(281) fills ChallanSerialNo.
                        ' Because And evaluates every operand, all three Val calls run for each
                        ' kept row.
                        If Val(Deductee(NumberOfDeductee).AmountofPaymentCredit) = 0 And Val(Deductee(NumberOfDeductee).ChallanSerialNo) = 0 And Val(Deductee(NumberOfDeductee).ChallanNoGivenByBank) > 0 Then
                            Deductee(NumberOfDeductee).ChallanSerialNo = GetChallanSrNo(Val(Deductee(NumberOfDeductee).ChallanNoGivenByBank))
                        End If
                            ' The count only moves for kept rows, so it equals the number of
                            ' filled entries counted from index 0.
                            NumberOfDeductee += 1 'NumberOfcollectee
                    End If

                Next i

                ' TmpDeductee(0) is a one-slot holding area used to swap two entries field by
                ' field.
                ReDim Preserve TmpDeductee(0)
                ' This is an exchange sort, ascending by numeric SerialNo, over the entries from
                ' the first pass only. The Add rows are appended later and stay in sheet order.
                ' The inner bound uses NumberOfDeductee - 1, so a trailing unused slot is never
                ' compared. Example with serials 3, 1, 2: j = 0 swaps with k = 1, giving 1, 3, 2;
                ' then j = 1 swaps with k = 2, giving 1, 2, 3.
                For j = 0 To UBound(Deductee) - 1

                    For k = j + 1 To NumberOfDeductee - 1
                        ' Only a strictly larger serial triggers a swap, so two entries with equal
                        ' serials are never exchanged with each other here.
                        If Val(Deductee(j).SerialNo) > Val(Deductee(k).SerialNo) Then
                            ' The structure is copied one field at a time. A new field added to
                            ' the deductee structure must be added to all three copy blocks;
                            ' otherwise it stays at its old position while the other fields move.
                            TmpDeductee(0).SerialNo = Deductee(j).SerialNo
                            TmpDeductee(0).section = Deductee(j).section
                            TmpDeductee(0).deducteeCode = Deductee(j).deducteeCode
                            TmpDeductee(0).PermanentAccountNumber = Deductee(j).PermanentAccountNumber
                            TmpDeductee(0).PanRefNo = Deductee(j).PanRefNo
                            TmpDeductee(0).LstPartyEmpPANRefNo = Deductee(j).LstPartyEmpPANRefNo
                            TmpDeductee(0).NameOfDeductee = Deductee(j).NameOfDeductee
                            TmpDeductee(0).TotalValueofPurchases = Deductee(j).TotalValueofPurchases
                            TmpDeductee(0).AmountofPaymentCredit = Deductee(j).AmountofPaymentCredit
                            TmpDeductee(0).DateOnWhichAmountPaid = Deductee(j).DateOnWhichAmountPaid
                            TmpDeductee(0).paidByCashCheque = Deductee(j).paidByCashCheque
                            TmpDeductee(0).RateAtWhichTaxDeducted = Deductee(j).RateAtWhichTaxDeducted
                            TmpDeductee(0).GrossingUpIndicator = Deductee(j).GrossingUpIndicator
                            TmpDeductee(0).TDS = Deductee(j).TDS
                            TmpDeductee(0).Surcharge = Deductee(j).Surcharge
                            TmpDeductee(0).EducationCess = Deductee(j).EducationCess
                            TmpDeductee(0).TotalAmountOfTaxDeducted = Deductee(j).TotalAmountOfTaxDeducted
                            TmpDeductee(0).DateOnWhicheTaxDeducted = Deductee(j).DateOnWhicheTaxDeducted
                            TmpDeductee(0).TotalTaxDeposited = Deductee(j).TotalTaxDeposited
                            TmpDeductee(0).BankBranchCode = Deductee(j).BankBranchCode
                            TmpDeductee(0).ChallanNoGivenByBank = Deductee(j).ChallanNoGivenByBank
                            TmpDeductee(0).ChallanSerialNo = Deductee(j).ChallanSerialNo
                            TmpDeductee(0).ReasonForNonDeduction = Deductee(j).ReasonForNonDeduction
                            TmpDeductee(0).TotalTDS = Deductee(j).TotalTDS
                            TmpDeductee(0).SrNo = Deductee(j).SrNo
                            TmpDeductee(0).LastPanOfEmployee = Deductee(j).LastPanOfEmployee
                            TmpDeductee(0).LastTotalTaxDeducted = Deductee(j).LastTotalTaxDeducted
                            TmpDeductee(0).LasttotalTaxDeposited = Deductee(j).LasttotalTaxDeposited
                            TmpDeductee(0).Identifier = Deductee(j).Identifier
                            TmpDeductee(0).LastTDS = Deductee(j).LastTDS
                            TmpDeductee(0).LastSurcharge = Deductee(j).LastSurcharge
                            TmpDeductee(0).LastCess = Deductee(j).LastCess
                            TmpDeductee(0).CertificateNo = Deductee(j).CertificateNo
                            TmpDeductee(0).CollecteeNonResident = Deductee(j).CollecteeNonResident
                            TmpDeductee(0).Permanent_Establishment_India = Deductee(j).Permanent_Establishment_India

                            ' Second step of the swap: entry k's values overwrite entry j.
                            Deductee(j).SerialNo = Deductee(k).SerialNo
                            Deductee(j).section = Deductee(k).section
                            Deductee(j).deducteeCode = Deductee(k).deducteeCode
                            Deductee(j).PermanentAccountNumber = Deductee(k).PermanentAccountNumber
                            Deductee(j).PanRefNo = Deductee(k).PanRefNo
                            Deductee(j).LstPartyEmpPANRefNo = Deductee(k).LstPartyEmpPANRefNo
                            Deductee(j).NameOfDeductee = Deductee(k).NameOfDeductee
                            Deductee(j).TotalValueofPurchases = Deductee(k).TotalValueofPurchases
                            Deductee(j).AmountofPaymentCredit = Deductee(k).AmountofPaymentCredit
                            Deductee(j).DateOnWhichAmountPaid = Deductee(k).DateOnWhichAmountPaid
                            Deductee(j).paidByCashCheque = Deductee(k).paidByCashCheque
                            Deductee(j).RateAtWhichTaxDeducted = Deductee(k).RateAtWhichTaxDeducted
                            Deductee(j).GrossingUpIndicator = Deductee(k).GrossingUpIndicator
                            Deductee(j).TDS = Deductee(k).TDS
                            Deductee(j).Surcharge = Deductee(k).Surcharge
                            Deductee(j).EducationCess = Deductee(k).EducationCess
                            Deductee(j).TotalAmountOfTaxDeducted = Deductee(k).TotalAmountOfTaxDeducted
                            Deductee(j).DateOnWhicheTaxDeducted = Deductee(k).DateOnWhicheTaxDeducted
                            Deductee(j).TotalTaxDeposited = Deductee(k).TotalTaxDeposited
                            Deductee(j).BankBranchCode = Deductee(k).BankBranchCode
                            Deductee(j).ChallanNoGivenByBank = Deductee(k).ChallanNoGivenByBank
                            Deductee(j).ChallanSerialNo = Deductee(k).ChallanSerialNo
                            Deductee(j).ReasonForNonDeduction = Deductee(k).ReasonForNonDeduction
                            Deductee(j).TotalTDS = Deductee(k).TotalTDS
                            Deductee(j).SrNo = Deductee(k).SrNo
                            Deductee(j).LastPanOfEmployee = Deductee(k).LastPanOfEmployee
                            Deductee(j).LastTotalTaxDeducted = Deductee(k).LastTotalTaxDeducted
                            Deductee(j).LasttotalTaxDeposited = Deductee(k).LasttotalTaxDeposited
                            Deductee(j).Identifier = Deductee(k).Identifier
                            Deductee(j).LastTDS = Deductee(k).LastTDS
                            Deductee(j).LastSurcharge = Deductee(k).LastSurcharge
                            Deductee(j).LastCess = Deductee(k).LastCess
                            Deductee(j).CertificateNo = Deductee(k).CertificateNo
                            Deductee(j).CollecteeNonResident = Deductee(k).CollecteeNonResident
                            Deductee(j).Permanent_Establishment_India = Deductee(k).Permanent_Establishment_India

                            ' Last step: the saved copy of entry j goes into slot k, completing
                            ' the exchange.
                            Deductee(k).SerialNo = TmpDeductee(0).SerialNo
                            Deductee(k).section = TmpDeductee(0).section
                            Deductee(k).deducteeCode = TmpDeductee(0).deducteeCode
                            Deductee(k).PermanentAccountNumber = TmpDeductee(0).PermanentAccountNumber
                            Deductee(k).PanRefNo = TmpDeductee(0).PanRefNo
                            Deductee(k).LstPartyEmpPANRefNo = TmpDeductee(0).LstPartyEmpPANRefNo
                            Deductee(k).NameOfDeductee = TmpDeductee(0).NameOfDeductee
                            Deductee(k).TotalValueofPurchases = TmpDeductee(0).TotalValueofPurchases
                            Deductee(k).AmountofPaymentCredit = TmpDeductee(0).AmountofPaymentCredit
                            Deductee(k).DateOnWhichAmountPaid = TmpDeductee(0).DateOnWhichAmountPaid
                            Deductee(k).paidByCashCheque = TmpDeductee(0).paidByCashCheque
                            Deductee(k).RateAtWhichTaxDeducted = TmpDeductee(0).RateAtWhichTaxDeducted
                            Deductee(k).GrossingUpIndicator = TmpDeductee(0).GrossingUpIndicator
                            Deductee(k).TDS = TmpDeductee(0).TDS
                            Deductee(k).Surcharge = TmpDeductee(0).Surcharge
                            Deductee(k).EducationCess = TmpDeductee(0).EducationCess
                            Deductee(k).TotalAmountOfTaxDeducted = TmpDeductee(0).TotalAmountOfTaxDeducted
                            Deductee(k).DateOnWhicheTaxDeducted = TmpDeductee(0).DateOnWhicheTaxDeducted
                            Deductee(k).TotalTaxDeposited = TmpDeductee(0).TotalTaxDeposited
                            Deductee(k).BankBranchCode = TmpDeductee(0).BankBranchCode
                            Deductee(k).ChallanNoGivenByBank = TmpDeductee(0).ChallanNoGivenByBank
                            Deductee(k).ChallanSerialNo = TmpDeductee(0).ChallanSerialNo
                            Deductee(k).ReasonForNonDeduction = TmpDeductee(0).ReasonForNonDeduction
                            Deductee(k).TotalTDS = TmpDeductee(0).TotalTDS
                            Deductee(k).SrNo = TmpDeductee(0).SrNo
                            Deductee(k).LastPanOfEmployee = TmpDeductee(0).LastPanOfEmployee
                            Deductee(k).LastTotalTaxDeducted = TmpDeductee(0).LastTotalTaxDeducted
                            Deductee(k).LasttotalTaxDeposited = TmpDeductee(0).LasttotalTaxDeposited
                            Deductee(k).Identifier = TmpDeductee(0).Identifier
                            Deductee(k).LastTDS = TmpDeductee(0).LastTDS
                            Deductee(k).LastSurcharge = TmpDeductee(0).LastSurcharge
                            Deductee(k).LastCess = TmpDeductee(0).LastCess
                            Deductee(k).CertificateNo = TmpDeductee(0).CertificateNo
                            Deductee(k).CollecteeNonResident = TmpDeductee(0).CollecteeNonResident
                            Deductee(k).Permanent_Establishment_India = TmpDeductee(0).Permanent_Establishment_India

                        End If

                    Next k
                Next j
                ' The second pass rescans the same rows with the same start row and stop rule, now
                ' looking only for Add rows.
                EndRow = Range.BottomRowIndex

                For i = 2 To EndRow
                    If .Cells(i, 0).DisplayText = "" Then
                        Exit For
                    End If
                    StartWaiting("Total add Collectee Current Row Is:" & i)
                    ' The array grows as in the first pass but continues from the first pass's
                    ' count, so Add entries land right after the sorted entries.
                    ReDim Preserve Deductee(NumberOfDeductee)
                    ' Add rows use the same column mapping as the first pass. Unlike it, there is
                    ' no DoEvents call and no challan serial lookup from the bank challan number.
                    If .Cells(i, Identifer).DisplayText.Trim.ToUpper = UCase("Add") Then
                        Deductee(NumberOfDeductee).SerialNo = Val(.Cells(i, 49).DisplayText)
                        Deductee(NumberOfDeductee).section = .Cells(i, 0).DisplayText
                        Deductee(NumberOfDeductee).deducteeCode = .Cells(i, 1).DisplayText
                        Deductee(NumberOfDeductee).PermanentAccountNumber = .Cells(i, 2).DisplayText
                        Deductee(NumberOfDeductee).PanRefNo = .Cells(i, 3).DisplayText
                        Deductee(NumberOfDeductee).LstPartyEmpPANRefNo = .Cells(i, 53).DisplayText
                        Deductee(NumberOfDeductee).NameOfDeductee = .Cells(i, 4).DisplayText
                        Deductee(NumberOfDeductee).TotalValueofPurchases = .Cells(i, 5).DisplayText
                        Deductee(NumberOfDeductee).AmountofPaymentCredit = .Cells(i, 6).DisplayText
                        Deductee(NumberOfDeductee).DateOnWhichAmountPaid = .Cells(i, 7).DisplayText
                        Deductee(NumberOfDeductee).paidByCashCheque = .Cells(i, 8).DisplayText
                        Deductee(NumberOfDeductee).RateAtWhichTaxDeducted = .Cells(i, 9).DisplayText
                        Deductee(NumberOfDeductee).GrossingUpIndicator = .Cells(i, 10).DisplayText
                        Deductee(NumberOfDeductee).TDS = .Cells(i, 11).DisplayText
                        Deductee(NumberOfDeductee).Surcharge = .Cells(i, 12).DisplayText
                        Deductee(NumberOfDeductee).EducationCess = .Cells(i, 13).DisplayText
                        Deductee(NumberOfDeductee).TotalAmountOfTaxDeducted = .Cells(i, 14).DisplayText
                        Deductee(NumberOfDeductee).DateOnWhicheTaxDeducted = .Cells(i, 15).DisplayText
                        Deductee(NumberOfDeductee).TotalTaxDeposited = .Cells(i, 16).DisplayText
                        Deductee(NumberOfDeductee).BankBranchCode = .Cells(i, 17).DisplayText
                        Deductee(NumberOfDeductee).ChallanNoGivenByBank = .Cells(i, 18).DisplayText
                        Deductee(NumberOfDeductee).ChallanSerialNo = Val(.Cells(i, 19).DisplayText)
                        Deductee(NumberOfDeductee).ReasonForNonDeduction = .Cells(i, 20).DisplayText
                        Deductee(NumberOfDeductee).TotalTDS = .Cells(i, 22).DisplayText
                        Deductee(NumberOfDeductee).SrNo = .Cells(i, 23).DisplayText
                        Deductee(NumberOfDeductee).LastPanOfEmployee = .Cells(i, 24).DisplayText
                        Deductee(NumberOfDeductee).LastTotalTaxDeducted = .Cells(i, 25).DisplayText
                        Deductee(NumberOfDeductee).LasttotalTaxDeposited = .Cells(i, 26).DisplayText
                        Deductee(NumberOfDeductee).Identifier = .Cells(i, 28).DisplayText.Trim
                        Deductee(NumberOfDeductee).LastTDS = Val(.Cells(i, 38).DisplayText & "")
                        Deductee(NumberOfDeductee).LastSurcharge = Val(.Cells(i, 39).DisplayText & "")
                        Deductee(NumberOfDeductee).LastCess = Val(.Cells(i, 40).DisplayText & "")
                        If Trim(.Cells(i, 21).DisplayText) <> "" Then
                            Deductee(NumberOfDeductee).CertificateNo = .Cells(i, 21).DisplayText
                        Else
                            Deductee(NumberOfDeductee).CertificateNo = .Cells(i, 42).DisplayText
                        End If

                        If UCase(Trim(.Cells(i, 43).DisplayText)) = "YES" Then
                            Deductee(NumberOfDeductee).CollecteeNonResident = "Y"
                        ElseIf UCase(Trim(.Cells(i, 43).DisplayText)) = "NO" Then
                            Deductee(NumberOfDeductee).CollecteeNonResident = "N"
                        Else
                            Deductee(NumberOfDeductee).CollecteeNonResident = ""
                        End If
                        If UCase(Trim(.Cells(i, 44).DisplayText)) = "YES" Then
                            Deductee(NumberOfDeductee).Permanent_Establishment_India = "Y"
                        ElseIf UCase(Trim(.Cells(i, 44).DisplayText)) = "NO" Then
                            Deductee(NumberOfDeductee).Permanent_Establishment_India = "N"
                        Else
                            Deductee(NumberOfDeductee).Permanent_Establishment_India = ""
                        End If
                        NumberOfDeductee += 1
                    End If
                Next i
            End With

            ' The status text is set to an empty message once both passes are done.
            StartWaiting("")

            ' For each loaded entry, its challan serial is searched for in the Challan array. The
            ' inner loop stops at the first match, and flag2 records whether one was found.
            If NumberOfDeductee > 0 Then
                For i = 0 To NumberOfDeductee - 1
                    flag2 = False
                    ' The search runs only when IsArrayChallanEmpty returns False. Otherwise flag2
                    ' stays False and the entry counts as unmatched.
                    If IsArrayChallanEmpty() = False Then
                        For j = 0 To UBound(Challan)
                            If Challan(j).SerialNo = Deductee(i).ChallanSerialNo Then
                                flag2 = True
                                Exit For
                            End If
                        Next j
                    End If
                    ' An unmatched entry with a positive challan serial has that challan fetched
                    ' by getChallanAgainstDeductee26Q. Entries whose serial is 0 get no challan
                    ' fetched here.
                    If flag2 = False AndAlso Val(Deductee(i).ChallanSerialNo) > 0 Then
                        getChallanAgainstDeductee26Q(CDbl(Deductee(i).ChallanSerialNo))
                    End If
                Next i
            End If

            ' When deductees were loaded but the Challan array is still empty, the NIL challan
            ' routine supplies the challan data instead.
            If Challan.Length = 0 And NumberOfDeductee > 0 Then

                getNILChallanAgainstDeductee27EQ()

            ElseIf Challan.Length = 1 And Challan(0).ExptDeducteeSrNo = 0.0 And NumberOfDeductee > 0 Then
                '' In case of cenvat code scenario, applied to import section challan having blank exptDeducteeSrNo, only filled with cenvat deductees rows

                getNILChallanAgainstDeductee27EQ()
            End If

        Catch ex As Exception

        End Try
    End Sub
End Class
