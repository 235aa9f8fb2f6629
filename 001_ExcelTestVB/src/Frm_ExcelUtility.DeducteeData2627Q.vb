Imports System.Threading
Imports DevExpress.Spreadsheet
Imports ExcelTestVB.clsSFFileMaker
Imports System.Data.OleDb
Imports DevExpress.XtraSpreadsheet
Imports System.Security.Cryptography
Imports TIN.Rule._26Q_24Q_Revised
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json
Imports WebtelDownload
Imports WatiN.Core
Imports System.Data.SqlClient
Imports WebControlCS.DownloadFile
Imports TIN
Imports WebtelDownload.Ext
Imports Express
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils
Imports System.Runtime.CompilerServices
Imports Microsoft.VisualBasic.Devices
Imports Microsoft.VisualBasic
Imports DevExpress.Office.Utils
Imports System.Web
Imports System.Drawing.Printing
Imports WebtelPostActivity
Imports TIN.Rules
Imports ExtExpress

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills Deductee from the Deductee Details sheet in three steps: Modify, Delete and Pan Modify
    ''' rows first, sorted by SerialNo; then Add rows; then the challans those entries refer to.
    ''' NumberOfDeductee ends as the count of filled entries.
    ''' </summary>
    Private Sub getDeducteeData2627Q()
        ' The workbook and sheet fields are set from the spreadsheet control on every call, so
        ' this method reads whatever document SpreadsheetControl1 currently holds. The sheet must
        ' be named exactly "Deductee Details".
        workbook = SpreadsheetControl1.Document
        ' sheet is assigned without a local declaration, so it is shared form state. After this
        ' call it points at the Deductee Details sheet for any other code of the form that reads
        ' it.
        sheet = workbook.Worksheets("Deductee Details")
        ' The event is never set and the timeout passed below is zero, so each
        ' CoWaitForMultipleHandles call returns without waiting on it. The event must stay alive
        ' and undisposed while its raw handle is being passed.
        Dim evt As New ManualResetEvent(False)
        ' The array holds a single handle, so the count passed as the third argument of each
        ' CoWaitForMultipleHandles call below is 1.
        Dim waitHandles_f1() As IntPtr = {evt.SafeWaitHandle.DangerousGetHandle()}
        ' CDeductee is passed as the last argument of every CoWaitForMultipleHandles call. Neither
        ' it nor the calls' return values are read anywhere in this method.
        Dim CDeductee As Integer = 0
        Dim mRange As DevExpress.Spreadsheet.Range
        ' i is a Double but only ever holds whole numbers: sheet row indexes in the two scans and
        ' entry indexes in the challan loop. Using it as an index therefore never rounds.
        Dim i As Double
        ' j selects the column whose text decides which pass takes a row. Modify, Delete and Pan
        ' Modify rows go to the first pass, Add rows to the second.
        Dim j As Integer = 0
        ' Only the count is reset here; the Deductee array itself is not cleared. The ReDim
        ' Preserve calls in both scans resize it around this count, and each matched row writes
        ' its fields into the slot at this index.
        NumberOfDeductee = 0
        ' The data range is taken once, and its BottomRowIndex bounds both scans. Each scan
        ' usually ends earlier, at the first blank section cell.
        mRange = sheet.GetDataRange
        ' Column j holds the action word (Add, Modify, Delete or Pan Modify): column 21 for 24Q,
        ' column 27 for 26Q and 27Q. Any other FormName leaves j at 0, which is the section
        ' column.
        If FormName = "24Q" Then
            j = 21
        ElseIf FormName = "26Q" Or FormName = "27Q" Then '26Q
            j = 27
        End If
        ' Any exception in the code below is passed on to the caller.
        Try
            ' BeginUpdate is paired with the EndUpdate in the Finally block below. The control is
            ' therefore released from batch update even when reading or sorting a row throws.
            workbook.BeginUpdate()
            ' r indexes Challan in the lookup loop that runs after both scans.
            Dim r As Double
            ' For each deductee in turn, IsExist records whether its challan serial was found
            ' among the challans already in Challan.
            Dim IsExist As Boolean
            ' This inner Try covers only the sheet reading and the sort. The challan loading after
            ' it runs with the workbook update already ended.
            Try
            ' Inside this With block, .Cells refers to the Deductee Details sheet. The one
            ' sheet.Cells call in the 27Q remittance fallback reads the same worksheet.
            With sheet
                ' Row indexes are zero-based, so scanning starts at the third sheet row. It stops
                ' at the first row whose section in column 0 is blank.
                For i = 2 To mRange.BottomRowIndex
                    ' The text is not trimmed, so a row whose column 0 shows only spaces does not
                    ' end the scan.
                    If CStr(.Cells(i, 0).DisplayText) = "" Then
                        Exit For
                    End If
                    ' StartWaiting is given the zero-based index, so the third sheet row is
                    ' reported as 2. In this pass it runs for every scanned row, matched or not.
                    StartWaiting("Total Deductee  Current Row Is:" & i)
                    ' Runs for every scanned row, not only matched ones. A row that does not match
                    ' leaves its slot to be reused by the next matching row; when the last scanned
                    ' row matches, no spare slot is left.
                    ReDim Preserve Deductee(NumberOfDeductee)
                    ' The action word is trimmed and uppercased before the comparison, so " pan
                    ' modify " matches. Any other word, including Add or a blank, leaves the row
                    ' to the second pass or to no pass at all.
                    If .Cells(i, j).DisplayText.Trim.ToUpper = UCase("Modify") Or .Cells(i, j).DisplayText.Trim.ToUpper = UCase("Delete") Or .Cells(i, j).DisplayText.Trim.ToUpper = UCase("Pan Modify") Then
                        ' Val gives 0 for a blank or non-numeric cell, and the SrNo fallback below
                        ' depends on that.
                        Deductee(NumberOfDeductee).SerialNo = Val(.Cells(i, 49).DisplayText) 'deductee details online table
                        ' Column 0 is both the section stored here and the column whose blank
                        ' value ends the scan. Every stored entry therefore has a section whose
                        ' display text is not empty.
                        Deductee(NumberOfDeductee).section = .Cells(i, 0).DisplayText
                        Deductee(NumberOfDeductee).deducteeCode = .Cells(i, 1).DisplayText
                        Deductee(NumberOfDeductee).PermanentAccountNumber = .Cells(i, 2).DisplayText
                        Deductee(NumberOfDeductee).PanRefNo = .Cells(i, 3).DisplayText
                        ' The last-party PAN reference comes from column 53, well away from the
                        ' other identity columns 1 to 4.
                        Deductee(NumberOfDeductee).LstPartyEmpPANRefNo = .Cells(i, 53).DisplayText
                        Deductee(NumberOfDeductee).NameOfDeductee = .Cells(i, 4).DisplayText
                        ' Amounts and dates are stored as the sheet's display text, so they keep
                        ' its number and date formatting. Only the later Val call on the amount
                        ' treats it as a number.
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
                        ' Val turns a blank or non-numeric challan serial into 0. That 0 is what
                        ' the bank-number lookup below and the challan loading step test for.
                        Deductee(NumberOfDeductee).ChallanSerialNo = Val(.Cells(i, 18).DisplayText)
                        Deductee(NumberOfDeductee).ReasonForNonDeduction = .Cells(i, 19).DisplayText
                        ' For 24Q, column 21 is also the action column j, so for that form
                        ' TotalTDS receives the row's action word.
                        Deductee(NumberOfDeductee).TotalTDS = .Cells(i, 21).DisplayText
                        ' SrNo keeps the text of column 22 exactly as shown. It is used again just
                        ' below as the fallback sort key.
                        Deductee(NumberOfDeductee).SrNo = .Cells(i, 22).DisplayText
                        Deductee(NumberOfDeductee).AmountCash_Withdrawal = .Cells(i, 29).DisplayText
                        ' A Modify or Pan Modify row with a blank or zero serial in column 49
                        ' takes SrNo from column 22 as its sort key. Delete rows keep 0 and so
                        ' sort ahead of every numbered row.
                        If Val(Deductee(NumberOfDeductee).SerialNo) = 0 And (.Cells(i, j).DisplayText.ToUpper = UCase("Modify") Or .Cells(i, j).DisplayText.ToUpper = UCase("Pan Modify")) Then
                            ' The fallback test compares the action word without Trim, so a Modify
                            ' cell with surrounding spaces passes the check above but keeps its
                            ' zero serial here. SrNo is text, and the sort later reads it through
                            ' Val, so an SrNo of 12 sorts as 12.
                            Deductee(NumberOfDeductee).SerialNo = Deductee(NumberOfDeductee).SrNo
                        End If
                        ' Columns 23 to 25 fill the three Last fields; column 26 is not read by
                        ' this method.
                        Deductee(NumberOfDeductee).LastPanOfEmployee = .Cells(i, 23).DisplayText
                        Deductee(NumberOfDeductee).LastTotalTaxDeducted = .Cells(i, 24).DisplayText
                        Deductee(NumberOfDeductee).LasttotalTaxDeposited = .Cells(i, 25).DisplayText
                        ' For 26Q and 27Q, column 27 is also the action column j, so for those
                        ' forms Identifier holds the trimmed action word.
                        Deductee(NumberOfDeductee).Identifier = .Cells(i, 27).DisplayText.Trim()
                        ' Appending "" turns Nothing into an empty string, so a blank cell yields
                        ' 0 from Val.
                        Deductee(NumberOfDeductee).LastTDS = Val(.Cells(i, 37).DisplayText & "")
                        Deductee(NumberOfDeductee).LastSurcharge = Val(.Cells(i, 38).DisplayText & "")
                        Deductee(NumberOfDeductee).LastCess = Val(.Cells(i, 39).DisplayText & "")
                        Deductee(NumberOfDeductee).CertificateNo = .Cells(i, 20).DisplayText
                        If FormName = "27Q" Then
                            ' For 27Q, column 29 holds RoadStreetLane, so the cash-withdrawal
                            ' amount read above is replaced by the value in column 46.
                            Deductee(NumberOfDeductee).AmountCash_Withdrawal = .Cells(i, 46).DisplayText
                            Deductee(NumberOfDeductee).TDSCODE = .Cells(i, 42).DisplayText
                            ' Each of these 27Q fields has a second column that is used when the
                            ' first is blank: TDSCODE 42 then 54, Remittancecode 43 then 55,
                            ' AckNoForm15CA 44 then 56.
                            If Deductee(NumberOfDeductee).TDSCODE = "" Then
                                Deductee(NumberOfDeductee).TDSCODE = .Cells(i, 54).DisplayText
                            End If
                            Deductee(NumberOfDeductee).Remittancecode = .Cells(i, 43).DisplayText
                            If Deductee(NumberOfDeductee).Remittancecode = "" Then
                                Deductee(NumberOfDeductee).Remittancecode = sheet.Cells(i, 55).DisplayText
                            End If
                            ' Takes the cell value's own text rather than DisplayText, so number
                            ' formatting on the sheet does not change what is stored.
                            Deductee(NumberOfDeductee).AckNoForm15CA = .Cells(i, 44).Value.ToString
                            ' The column 56 fallback applies only when the value text of column 44
                            ' comes out as an empty string.
                            If Deductee(NumberOfDeductee).AckNoForm15CA = "" Then
                                Deductee(NumberOfDeductee).AckNoForm15CA = .Cells(i, 56).Value.ToString()
                            End If
                            ' The order is reversed for CountryCode: column 57 is read first and
                            ' column 45 is the fallback.
                            Deductee(NumberOfDeductee).CountryCode = .Cells(i, 57).DisplayText
                            If Deductee(NumberOfDeductee).CountryCode = "" Then
                                Deductee(NumberOfDeductee).CountryCode = .Cells(i, 45).DisplayText
                            End If
                            ' Columns 28 to 36 are read only for 27Q. For 24Q and 26Q this method
                            ' never assigns these fields, and the sort does not move them for
                            ' those forms either.
                            Deductee(NumberOfDeductee).NameOfPremises = .Cells(i, 28).DisplayText
                            Deductee(NumberOfDeductee).RoadStreetLane = .Cells(i, 29).DisplayText
                            Deductee(NumberOfDeductee).AreaLocality = .Cells(i, 30).DisplayText
                            Deductee(NumberOfDeductee).TownDistrictCity = .Cells(i, 31).DisplayText
                            Deductee(NumberOfDeductee).State = .Cells(i, 32).DisplayText
                            Deductee(NumberOfDeductee).pin = .Cells(i, 33).DisplayText
                            Deductee(NumberOfDeductee).EmailId = .Cells(i, 34).DisplayText
                            Deductee(NumberOfDeductee).ContactNo = .Cells(i, 35).DisplayText
                            ' Like AckNoForm15CA, TIN_UID takes the raw value text instead of the
                            ' display text.
                            Deductee(NumberOfDeductee).TIN_UID = .Cells(i, 36).Value.ToString
                        End If
                        ' A row with a zero payment amount and no challan serial, but with a bank
                        ' challan number, gets its serial looked up from that number. Val reads
                        ' only the leading numeric part, so a non-numeric challan number is passed
                        ' as 0.
                        If Val(Deductee(NumberOfDeductee).AmountofPaymentCredit) = 0 And Val(Deductee(NumberOfDeductee).ChallanSerialNo) = 0 And Deductee(NumberOfDeductee).ChallanNoGivenByBank <> "" Then
                            ' Example: amount 0, a blank serial and bank challan number "00123"
                            ' send 123 to GetChallanSrNo. The result replaces the 0 in
                            ' ChallanSerialNo, and that value later decides whether a challan is
                            ' loaded for this entry.
                            Deductee(NumberOfDeductee).ChallanSerialNo = GetChallanSrNo(Val(Deductee(NumberOfDeductee).ChallanNoGivenByBank))
                        End If
                        ' The value -1 marks a blank column 70. Otherwise the column's text is
                        ' kept as it is.
                        If Trim(.Cells(i, 70).DisplayText) = "" Then
                            Deductee(NumberOfDeductee).TmpDeletedChallanNo = -1 'ADDED ON 29 JAN
                        Else
                            Deductee(NumberOfDeductee).TmpDeletedChallanNo = .Cells(i, 70).DisplayText
                        End If
                        ' Only rows with a matching action advance the count.
                        NumberOfDeductee = NumberOfDeductee + 1
                    End If
                    ' Called once per scanned row, after the row is handled, whether or not it
                    ' matched.
                    CoWaitForMultipleHandles(0, 0, waitHandles_f1.Length, waitHandles_f1, CDeductee)
                Next

                ' TmpDeductee is a one-slot buffer that holds entry k during a swap. ReDim
                ' Preserve keeps whatever slot 0 already held, but every field the swap reads from
                ' it is first written under the same FormName test.
                ReDim Preserve TmpDeductee(0)
                ' Ascending exchange sort on numeric SerialNo. The sort covers the NumberOfDeductee
                ' filled entries, 0 to NumberOfDeductee - 1; a spare trailing slot, if any, is left
                ' out. Serials 5, 0, 3 end up as 0, 3, 5.
                For k As Integer = 0 To UBound(Deductee, 1) - 1
                    For m As Integer = k + 1 To NumberOfDeductee - 1
                        ' Both sides go through Val. A SerialNo holding SrNo text such as "12"
                        ' compares as 12, and a blank one compares as 0.
                        If Val(Deductee(k).SerialNo) > Val(Deductee(m).SerialNo) Then
                            ' Only the fields copied in these three blocks move with a swap. Any
                            ' field left out stays at its array position, so a new field must be
                            ' added to all three blocks.
                            TmpDeductee(0).SerialNo = Deductee(k).SerialNo
                            TmpDeductee(0).section = Deductee(k).section
                            TmpDeductee(0).deducteeCode = Deductee(k).deducteeCode
                            TmpDeductee(0).PermanentAccountNumber = Deductee(k).PermanentAccountNumber
                            TmpDeductee(0).PanRefNo = Deductee(k).PanRefNo
                            TmpDeductee(0).LstPartyEmpPANRefNo = Deductee(k).LstPartyEmpPANRefNo
                            TmpDeductee(0).NameOfDeductee = Deductee(k).NameOfDeductee
                            TmpDeductee(0).AmountofPaymentCredit = Deductee(k).AmountofPaymentCredit
                            TmpDeductee(0).DateOnWhichAmountPaid = Deductee(k).DateOnWhichAmountPaid
                            TmpDeductee(0).paidByCashCheque = Deductee(k).paidByCashCheque
                            TmpDeductee(0).RateAtWhichTaxDeducted = Deductee(k).RateAtWhichTaxDeducted
                            TmpDeductee(0).GrossingUpIndicator = Deductee(k).GrossingUpIndicator
                            TmpDeductee(0).TDS = Deductee(k).TDS
                            TmpDeductee(0).Surcharge = Deductee(k).Surcharge
                            TmpDeductee(0).EducationCess = Deductee(k).EducationCess
                            TmpDeductee(0).TotalAmountOfTaxDeducted = Deductee(k).TotalAmountOfTaxDeducted
                            TmpDeductee(0).DateOnWhicheTaxDeducted = Deductee(k).DateOnWhicheTaxDeducted
                            TmpDeductee(0).TotalTaxDeposited = Deductee(k).TotalTaxDeposited
                            TmpDeductee(0).BankBranchCode = Deductee(k).BankBranchCode
                            TmpDeductee(0).ChallanNoGivenByBank = Deductee(k).ChallanNoGivenByBank
                            TmpDeductee(0).ChallanSerialNo = Deductee(k).ChallanSerialNo
                            TmpDeductee(0).ReasonForNonDeduction = Deductee(k).ReasonForNonDeduction
                            TmpDeductee(0).TotalTDS = Deductee(k).TotalTDS
                            TmpDeductee(0).SrNo = Deductee(k).SrNo
                            TmpDeductee(0).LastPanOfEmployee = Deductee(k).LastPanOfEmployee
                            TmpDeductee(0).LastTotalTaxDeducted = Deductee(k).LastTotalTaxDeducted
                            TmpDeductee(0).LasttotalTaxDeposited = Deductee(k).LasttotalTaxDeposited
                            TmpDeductee(0).Identifier = Deductee(k).Identifier
                            TmpDeductee(0).LastTDS = Deductee(k).LastTDS
                            TmpDeductee(0).LastSurcharge = Deductee(k).LastSurcharge
                            TmpDeductee(0).LastCess = Deductee(k).LastCess
                            TmpDeductee(0).CertificateNo = Deductee(k).CertificateNo
                            TmpDeductee(0).AmountCash_Withdrawal = Deductee(k).AmountCash_Withdrawal
                            TmpDeductee(0).TmpDeletedChallanNo = Deductee(k).TmpDeletedChallanNo
                            ' The 27Q-only fields are filled only when FormName is 27Q, so for
                            ' other forms there is nothing here to move.
                            If FormName = "27Q" Then
                                TmpDeductee(0).TDSCODE = Deductee(k).TDSCODE
                                TmpDeductee(0).Remittancecode = Deductee(k).Remittancecode
                                TmpDeductee(0).AckNoForm15CA = Deductee(k).AckNoForm15CA
                                TmpDeductee(0).CountryCode = Deductee(k).CountryCode
                                TmpDeductee(0).NameOfPremises = Deductee(k).NameOfPremises
                                TmpDeductee(0).RoadStreetLane = Deductee(k).RoadStreetLane
                                TmpDeductee(0).AreaLocality = Deductee(k).AreaLocality
                                TmpDeductee(0).TownDistrictCity = Deductee(k).TownDistrictCity
                                TmpDeductee(0).State = Deductee(k).State
                                TmpDeductee(0).pin = Deductee(k).pin
                                TmpDeductee(0).EmailId = Deductee(k).EmailId
                                TmpDeductee(0).ContactNo = Deductee(k).ContactNo
                                TmpDeductee(0).TIN_UID = Deductee(k).TIN_UID
                            End If

                            ' Second step of the swap: entry m moves into slot k, overwriting
                            ' values that are now saved in TmpDeductee(0).
                            Deductee(k).SerialNo = Deductee(m).SerialNo
                            Deductee(k).section = Deductee(m).section
                            Deductee(k).deducteeCode = Deductee(m).deducteeCode
                            Deductee(k).PermanentAccountNumber = Deductee(m).PermanentAccountNumber
                            Deductee(k).PanRefNo = Deductee(m).PanRefNo
                            Deductee(k).LstPartyEmpPANRefNo = Deductee(m).LstPartyEmpPANRefNo
                            Deductee(k).NameOfDeductee = Deductee(m).NameOfDeductee
                            Deductee(k).AmountofPaymentCredit = Deductee(m).AmountofPaymentCredit
                            Deductee(k).DateOnWhichAmountPaid = Deductee(m).DateOnWhichAmountPaid
                            Deductee(k).paidByCashCheque = Deductee(m).paidByCashCheque
                            Deductee(k).RateAtWhichTaxDeducted = Deductee(m).RateAtWhichTaxDeducted
                            Deductee(k).GrossingUpIndicator = Deductee(m).GrossingUpIndicator
                            Deductee(k).TDS = Deductee(m).TDS
                            Deductee(k).Surcharge = Deductee(m).Surcharge
                            Deductee(k).EducationCess = Deductee(m).EducationCess
                            Deductee(k).TotalAmountOfTaxDeducted = Deductee(m).TotalAmountOfTaxDeducted
                            Deductee(k).DateOnWhicheTaxDeducted = Deductee(m).DateOnWhicheTaxDeducted
                            Deductee(k).TotalTaxDeposited = Deductee(m).TotalTaxDeposited
                            Deductee(k).BankBranchCode = Deductee(m).BankBranchCode
                            Deductee(k).ChallanNoGivenByBank = Deductee(m).ChallanNoGivenByBank
                            Deductee(k).ChallanSerialNo = Deductee(m).ChallanSerialNo
                            Deductee(k).ReasonForNonDeduction = Deductee(m).ReasonForNonDeduction
                            Deductee(k).TotalTDS = Deductee(m).TotalTDS
                            Deductee(k).SrNo = Deductee(m).SrNo
                            Deductee(k).LastPanOfEmployee = Deductee(m).LastPanOfEmployee
                            Deductee(k).LastTotalTaxDeducted = Deductee(m).LastTotalTaxDeducted
                            Deductee(k).LasttotalTaxDeposited = Deductee(m).LasttotalTaxDeposited
                            Deductee(k).Identifier = Deductee(m).Identifier
                            Deductee(k).LastTDS = Deductee(m).LastTDS
                            Deductee(k).LastSurcharge = Deductee(m).LastSurcharge
                            Deductee(k).LastCess = Deductee(m).LastCess
                            Deductee(k).CertificateNo = Deductee(m).CertificateNo
                            Deductee(k).AmountCash_Withdrawal = Deductee(m).AmountCash_Withdrawal
                            Deductee(k).TmpDeletedChallanNo = Deductee(m).TmpDeletedChallanNo
                            If FormName = "27Q" Then
                                Deductee(k).TDSCODE = Deductee(m).TDSCODE
                                Deductee(k).Remittancecode = Deductee(m).Remittancecode
                                Deductee(k).AckNoForm15CA = Deductee(m).AckNoForm15CA
                                Deductee(k).CountryCode = Deductee(m).CountryCode
                                Deductee(k).NameOfPremises = Deductee(m).NameOfPremises
                                Deductee(k).RoadStreetLane = Deductee(m).RoadStreetLane
                                Deductee(k).AreaLocality = Deductee(m).AreaLocality
                                Deductee(k).TownDistrictCity = Deductee(m).TownDistrictCity
                                Deductee(k).State = Deductee(m).State
                                Deductee(k).pin = Deductee(m).pin
                                Deductee(k).EmailId = Deductee(m).EmailId
                                Deductee(k).ContactNo = Deductee(m).ContactNo
                                Deductee(k).TIN_UID = Deductee(m).TIN_UID
                            End If

                            ' Last step of the swap: the saved copy of the old entry k lands in
                            ' slot m. Each swap leaves the smaller serial at position k.
                            Deductee(m).SerialNo = TmpDeductee(0).SerialNo
                            Deductee(m).section = TmpDeductee(0).section
                            Deductee(m).deducteeCode = TmpDeductee(0).deducteeCode
                            Deductee(m).PermanentAccountNumber = TmpDeductee(0).PermanentAccountNumber
                            Deductee(m).PanRefNo = TmpDeductee(0).PanRefNo
                            Deductee(m).LstPartyEmpPANRefNo = TmpDeductee(0).LstPartyEmpPANRefNo
                            Deductee(m).NameOfDeductee = TmpDeductee(0).NameOfDeductee
                            Deductee(m).AmountofPaymentCredit = TmpDeductee(0).AmountofPaymentCredit
                            Deductee(m).DateOnWhichAmountPaid = TmpDeductee(0).DateOnWhichAmountPaid
                            Deductee(m).paidByCashCheque = TmpDeductee(0).paidByCashCheque
                            Deductee(m).RateAtWhichTaxDeducted = TmpDeductee(0).RateAtWhichTaxDeducted
                            Deductee(m).GrossingUpIndicator = TmpDeductee(0).GrossingUpIndicator
                            Deductee(m).TDS = TmpDeductee(0).TDS
                            Deductee(m).Surcharge = TmpDeductee(0).Surcharge
                            Deductee(m).EducationCess = TmpDeductee(0).EducationCess
                            Deductee(m).TotalAmountOfTaxDeducted = TmpDeductee(0).TotalAmountOfTaxDeducted
                            Deductee(m).DateOnWhicheTaxDeducted = TmpDeductee(0).DateOnWhicheTaxDeducted
                            Deductee(m).TotalTaxDeposited = TmpDeductee(0).TotalTaxDeposited
                            Deductee(m).BankBranchCode = TmpDeductee(0).BankBranchCode
                            Deductee(m).ChallanNoGivenByBank = TmpDeductee(0).ChallanNoGivenByBank
                            Deductee(m).ChallanSerialNo = TmpDeductee(0).ChallanSerialNo
                            Deductee(m).ReasonForNonDeduction = TmpDeductee(0).ReasonForNonDeduction
                            Deductee(m).TotalTDS = TmpDeductee(0).TotalTDS
                            Deductee(m).SrNo = TmpDeductee(0).SrNo
                            Deductee(m).LastPanOfEmployee = TmpDeductee(0).LastPanOfEmployee
                            Deductee(m).LastTotalTaxDeducted = TmpDeductee(0).LastTotalTaxDeducted
                            Deductee(m).LasttotalTaxDeposited = TmpDeductee(0).LasttotalTaxDeposited
                            Deductee(m).Identifier = TmpDeductee(0).Identifier
                            Deductee(m).LastTDS = TmpDeductee(0).LastTDS
                            Deductee(m).LastSurcharge = TmpDeductee(0).LastSurcharge
                            Deductee(m).LastCess = TmpDeductee(0).LastCess
                            Deductee(m).CertificateNo = TmpDeductee(0).CertificateNo
                            Deductee(m).AmountCash_Withdrawal = TmpDeductee(0).AmountCash_Withdrawal
                            Deductee(m).TmpDeletedChallanNo = TmpDeductee(0).TmpDeletedChallanNo
                            If FormName = "27Q" Then
                                Deductee(m).TDSCODE = TmpDeductee(0).TDSCODE
                                Deductee(m).Remittancecode = TmpDeductee(0).Remittancecode
                                Deductee(m).AckNoForm15CA = TmpDeductee(0).AckNoForm15CA
                                Deductee(m).CountryCode = TmpDeductee(0).CountryCode
                                Deductee(m).NameOfPremises = TmpDeductee(0).NameOfPremises
                                Deductee(m).RoadStreetLane = TmpDeductee(0).RoadStreetLane
                                Deductee(m).AreaLocality = TmpDeductee(0).AreaLocality
                                Deductee(m).TownDistrictCity = TmpDeductee(0).TownDistrictCity
                                Deductee(m).State = TmpDeductee(0).State
                                Deductee(m).pin = TmpDeductee(0).pin
                                Deductee(m).EmailId = TmpDeductee(0).EmailId
                                Deductee(m).ContactNo = TmpDeductee(0).ContactNo
                                Deductee(m).TIN_UID = TmpDeductee(0).TIN_UID
                            End If

                        End If
                    Next
                    ' Called once per outer sort step, not once per comparison.
                    CoWaitForMultipleHandles(0, 0, waitHandles_f1.Length, waitHandles_f1, CDeductee)
                Next

                ' The second pass appends Add rows after the sorted block, in sheet order. They
                ' are not sorted, so they always follow the Modify, Delete and Pan Modify entries
                ' whatever their serial.
                For i = 2 To mRange.BottomRowIndex
                    ' Uses the same stop rule as the first pass, so both passes scan exactly the
                    ' same rows.
                    If CStr(.Cells(i, 0).DisplayText) = "" Then
                        Exit For
                    End If
                    ' Reuses the spare slot left by the first pass, if any.
                    ReDim Preserve Deductee(NumberOfDeductee)
                    ' Only Add rows are taken here, with the same trim and case rules as the first
                    ' pass. A row whose action column is blank or holds any other word is stored
                    ' by neither pass.
                    If .Cells(i, j).DisplayText.Trim.ToUpper = UCase("Add") Then 'ADD CONDITION
                        ' Unlike the first pass, the progress text is shown only for rows that
                        ' match Add.
                        StartWaiting("Total Deductee Add  Current Row Is:" & i)
                        ' The serial from column 49 is stored for Add rows too. No sort follows
                        ' this pass, so it does not affect their position.
                        Deductee(NumberOfDeductee).SerialNo = Val(.Cells(i, 49).DisplayText) 'deductee details online table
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
                        Deductee(NumberOfDeductee).ChallanSerialNo = Val(.Cells(i, 18).DisplayText)
                        Deductee(NumberOfDeductee).ReasonForNonDeduction = .Cells(i, 19).DisplayText
                        Deductee(NumberOfDeductee).TotalTDS = .Cells(i, 21).DisplayText
                        Deductee(NumberOfDeductee).SrNo = .Cells(i, 22).DisplayText
                        Deductee(NumberOfDeductee).AmountCash_Withdrawal = .Cells(i, 29).DisplayText
                        If Val(Deductee(NumberOfDeductee).SerialNo) = 0 And (.Cells(i, j).DisplayText.ToUpper = UCase("Modify") Or .Cells(i, j).DisplayText.ToUpper = UCase("Pan Modify")) Then
                            Deductee(NumberOfDeductee).SerialNo = Deductee(NumberOfDeductee).SrNo
                        End If
                        Deductee(NumberOfDeductee).LastPanOfEmployee = .Cells(i, 23).DisplayText
                        Deductee(NumberOfDeductee).LastTotalTaxDeducted = .Cells(i, 24).DisplayText
                        Deductee(NumberOfDeductee).LasttotalTaxDeposited = .Cells(i, 25).DisplayText
                        Deductee(NumberOfDeductee).Identifier = .Cells(i, 27).DisplayText.Trim()
                        Deductee(NumberOfDeductee).LastTDS = Val(.Cells(i, 37).DisplayText & "")
                        Deductee(NumberOfDeductee).LastSurcharge = Val(.Cells(i, 38).DisplayText & "")
                        Deductee(NumberOfDeductee).LastCess = Val(.Cells(i, 39).DisplayText & "")
                        Deductee(NumberOfDeductee).CertificateNo = .Cells(i, 20).DisplayText
                        ' The 27Q block repeats the first pass's column choices and fallbacks
                        ' exactly. A change to either block must be made in both.
                        If FormName = "27Q" Then
                            Deductee(NumberOfDeductee).AmountCash_Withdrawal = .Cells(i, 46).DisplayText
                            Deductee(NumberOfDeductee).TDSCODE = .Cells(i, 42).DisplayText
                            If Deductee(NumberOfDeductee).TDSCODE = "" Then
                                Deductee(NumberOfDeductee).TDSCODE = .Cells(i, 54).DisplayText
                            End If
                            Deductee(NumberOfDeductee).Remittancecode = .Cells(i, 43).DisplayText
                            If Deductee(NumberOfDeductee).Remittancecode = "" Then
                                Deductee(NumberOfDeductee).Remittancecode = .Cells(i, 55).DisplayText
                            End If
                            Deductee(NumberOfDeductee).AckNoForm15CA = .Cells(i, 44).Value.ToString
                            If Deductee(NumberOfDeductee).AckNoForm15CA = "" Then
                                Deductee(NumberOfDeductee).AckNoForm15CA = .Cells(i, 56).Value.ToString()
                            End If
                            Deductee(NumberOfDeductee).CountryCode = .Cells(i, 57).DisplayText
                            If Deductee(NumberOfDeductee).CountryCode = "" Then
                                Deductee(NumberOfDeductee).CountryCode = .Cells(i, 45).DisplayText
                            End If
                            Deductee(NumberOfDeductee).NameOfPremises = .Cells(i, 28).DisplayText
                            Deductee(NumberOfDeductee).RoadStreetLane = .Cells(i, 29).DisplayText
                            Deductee(NumberOfDeductee).AreaLocality = .Cells(i, 30).DisplayText
                            Deductee(NumberOfDeductee).TownDistrictCity = .Cells(i, 31).DisplayText
                            Deductee(NumberOfDeductee).State = .Cells(i, 32).DisplayText
                            Deductee(NumberOfDeductee).pin = .Cells(i, 33).DisplayText
                            Deductee(NumberOfDeductee).EmailId = .Cells(i, 34).DisplayText
                            Deductee(NumberOfDeductee).ContactNo = .Cells(i, 35).DisplayText
                            Deductee(NumberOfDeductee).TIN_UID = .Cells(i, 36).Value.ToString
                        End If
                        ' Uses the same -1 marker for a blank column 70 as the first pass.
                        If Trim(.Cells(i, 70).DisplayText) = "" Then
                            Deductee(NumberOfDeductee).TmpDeletedChallanNo = -1 'ADDED ON 29 JAN
                        Else
                            Deductee(NumberOfDeductee).TmpDeletedChallanNo = .Cells(i, 70).DisplayText
                        End If
                        ' After both passes, NumberOfDeductee counts the matched rows. Deductee
                        ' can still hold one spare slot past them when the last scanned row was
                        ' not an Add row, so NumberOfDeductee, not UBound, bounds the filled
                        ' entries.
                        NumberOfDeductee = NumberOfDeductee + 1
                    End If
                    ' Called once per scanned row in this pass as well, matched or not.
                    CoWaitForMultipleHandles(0, 0, waitHandles_f1.Length, waitHandles_f1, CDeductee)
                Next
            End With
            Finally
                ' Runs whether the scans finish or throw, ending the BeginUpdate started above. An
                ' exception then still leaves the method through the outer Try.
                workbook.EndUpdate()
            End Try
            ' Worked example for 26Q: rows Add (serial 9), Modify (serial 5), Delete (blank
            ' serial) and Modify (blank serial, SrNo 3). The first pass stores 5, 0, 3 and sorts
            ' them to Delete 0, Modify 3, Modify 5. The second pass appends Add 9, so
            ' NumberOfDeductee ends at 4.
            If NumberOfDeductee > 0 Then

                ' Each deductee's challan is loaded only if its serial is not already in Challan.
                ' A serial of 0, from a blank or unresolved cell, triggers no load.
                For i = 0 To NumberOfDeductee - 1
                    ' Reset for each deductee, so a match found for one entry does not carry over
                    ' to the next.
                    IsExist = False
                    If IsArrayChallanEmpty() = False Then
                        ' The scan runs only when IsArrayChallanEmpty returns False, because
                        ' UBound on an unallocated array throws.
                        For r = 0 To UBound(Challan, 1)
                            ' Challan is read afresh for each deductee, so anything added to it
                            ' while handling an earlier entry is seen here. For example, with
                            ' Challan holding serials 1 and 3, a deductee with serial 3 is found
                            ' and skipped, while one with serial 2 goes to the loader.
                            If Challan(r).SerialNo = Deductee(i).ChallanSerialNo Then
                                IsExist = True
                                Exit For
                            End If
                        Next
                    End If
                    If IsExist = False Then
                        If Val(Deductee(i).ChallanSerialNo) > 0 Then
                            ' The same loader is called whatever FormName is, with the deductee's
                            ' challan serial as its only argument.
                            getChallanAgainstDeductee26Q(Deductee(i).ChallanSerialNo)
                        ElseIf Val(Deductee(i).ChallanSerialNo) = 0 And NumberOfDeductee > 0 Then
                        End If
                    End If
                Next
            End If
            ' Challan must be allocated here, or Length throws. With at least
            ' one deductee, zero or one loaded challan leads to getNILChallanAgainstDeductee, and
            ' two or more skip it.
            If Challan.Length = 0 And NumberOfDeductee > 0 Then
                ' These checks run after the per-deductee loads, so they count whatever challans
                ' those loads left in Challan.
                getNILChallanAgainstDeductee()
            ElseIf Challan.Length = 1 And NumberOfDeductee > 0 Then
                getNILChallanAgainstDeductee()
            End If
        Catch ex As Exception
            ' Throw with no operand rethrows the caught exception and keeps its original stack
            ' trace.
            Throw
        End Try
    End Sub

End Class
