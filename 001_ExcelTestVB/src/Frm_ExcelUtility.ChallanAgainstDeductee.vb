' Loads one challan row from the "Challan Details" worksheet into the shared Challan array. The
' serial number is either passed in by the caller or picked from the end of the sheet. Both
' routines scan rows from index 3, stop at the first matching serial, copy that row's cells by
' column position into slot NumberOfChallan, then advance NumberOfChallan, so each call adds at
' most one entry. getChallanAgainstDeductee26Q appends to the existing entries, while
' getNILChallanAgainstDeductee resets the count first and chooses the serial itself. Both share
' sheetChallan, Challan and NumberOfChallan with the rest of the form class.
Imports BrasatiaExpressUtility.Express
Imports ExtExpress
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports System.Data.OleDb
Imports DevExpress.Office.History
Imports DevExpress.Utils
Imports DevExpress.Office
Imports DevExpress.Utils.Svg

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Appends the row whose column 0 serial equals ChallanNo. If no row matches before a blank
    ''' serial, NumberOfChallan is unchanged. The count is never reset here, so the caller decides
    ''' where appending starts.
    ''' </summary>
    Private Sub getChallanAgainstDeductee26Q(ByVal ChallanNo As Double)
        sheetChallan = SpreadsheetControl1.Document.Worksheets("Challan Details")
        ' BottomRowIndex is the last used row of the data range, and it is zero-based like the
        ' Cells indexes below.
        Dim r As Range = sheetChallan.GetDataRange
        ' Any exception inside the scan is caught and discarded. A failure part-way through leaves
        ' the slot partly filled and NumberOfChallan not advanced.
        Try
            With sheetChallan

                Dim row As Double
                ' Rows 0 to 2 are skipped, so data starts at index 3, the fourth sheet row.
                For row = 3 To r.BottomRowIndex
                    If .Cells(row, 0).DisplayText = "" Then
                        Exit For
                    End If
                    ' This runs on every scanned row, not only on the match. It sets the upper
                    ' bound to NumberOfChallan while keeping earlier entries, so with a count of 2
                    ' the array holds slots 0 to 2. Without a match, the array still ends one slot
                    ' longer than the count.
                    ReDim Preserve Challan(NumberOfChallan)
                    ' The cell text is read with Val for this comparison, so non-numeric text
                    ' counts as 0 and the scan moves on to the next row.
                    If Val(.Cells(row, 0).DisplayText) = ChallanNo Then
                        Challan(NumberOfChallan).SerialNo = Val(.Cells(row, 0).DisplayText)
                        Challan(NumberOfChallan).section = .Cells(row, 1).DisplayText
                        Challan(NumberOfChallan).TDSInChallan = .Cells(row, 2).DisplayText
                        ' basic balance
                        Challan(NumberOfChallan).Surcharge = .Cells(row, 3).DisplayText ' Surcharge
                        Challan(NumberOfChallan).EducationCess = .Cells(row, 4).DisplayText ' education cess
                        Challan(NumberOfChallan).InterestInChallan = .Cells(row, 5).DisplayText ' interest
                        Challan(NumberOfChallan).OtherAmountInChallan = .Cells(row, 6).DisplayText ' Other amount
                        Challan(NumberOfChallan).Latefee = .Cells(row, 7).DisplayText ' Late fees
                        Challan(NumberOfChallan).TotalTAxDepositedInChallan = .Cells(row, 8).DisplayText 'total of T , S,C and I
                        Challan(NumberOfChallan).Cheque_DDNo = .Cells(row, 9).DisplayText
                        Challan(NumberOfChallan).BSRCode = .Cells(row, 10).DisplayText 'BsrCode
                        Challan(NumberOfChallan).DAteOnWhichTAxDeposited = .Cells(row, 11).DisplayText 'date
                        Challan(NumberOfChallan).WhetherTdsDepositedbyBookEntry = .Cells(row, 12).DisplayText ' Transfer
                        Challan(NumberOfChallan).BankChallanNo = .Cells(row, 13).DisplayText 'challan No
                        Challan(NumberOfChallan).TransferVoucherNo = .Cells(row, 14).DisplayText
                        Challan(NumberOfChallan).Remarks = .Cells(row, 15).DisplayText
                        Challan(NumberOfChallan).Minorhead = .Cells(row, 16).DisplayText
                        Challan(NumberOfChallan).NoOfDeductee = .Cells(row, 17).DisplayText
                        Challan(NumberOfChallan).TDSAsPerDeductee = .Cells(row, 18).DisplayText
                        Challan(NumberOfChallan).SurchargeAsPerDeductee = .Cells(row, 19).DisplayText
                        Challan(NumberOfChallan).EducationCessAsPerDeducteeDetails = .Cells(row, 20).DisplayText ' education cess
                        ' The as-per-deductee interest and other amounts are always set to zero
                        ' text. The row's columns 21 and 22 go to the this-quarter fields further
                        ' down instead.
                        Challan(NumberOfChallan).InterestAmount = "0.00" '      Interest
                        Challan(NumberOfChallan).OtherAmount = "0.00" '       Others
                        Challan(NumberOfChallan).TotalTaxDeductedasPerDeductee = .Cells(row, 23).DisplayText 'Total tax deducted against grossAmount as per deductee
                        Challan(NumberOfChallan).TotalTaxDepositedAsPerDeductee = .Cells(row, 24).DisplayText 'Total tax deposited against grossAmount as per deductee
                        ' For 27EQ, column 25 holds the section, which overrides the section read
                        ' from column 1. That also shifts the last-deposit fields one column
                        ' right, to 26 through 29 instead of 25 through 28.
                        If FormName = "27EQ" Then
                            Challan(NumberOfChallan).section = .Cells(row, 25).DisplayText
                            Challan(NumberOfChallan).LasttotalTaxDeposited = Val(.Cells(row, 26).DisplayText)
                            Challan(NumberOfChallan).LastBSRCode = .Cells(row, 27).DisplayText 'bsr code last
                            Challan(NumberOfChallan).LastDateOnWhichTaxDeposited = .Cells(row, 28).DisplayText
                            Challan(NumberOfChallan).LastChallanOrTransfer = .Cells(row, 29).DisplayText
                        Else
                            Challan(NumberOfChallan).LasttotalTaxDeposited = Val(.Cells(row, 25).DisplayText)
                            Challan(NumberOfChallan).LastBSRCode = .Cells(row, 26).DisplayText 'bsr code last
                            Challan(NumberOfChallan).LastDateOnWhichTaxDeposited = .Cells(row, 27).DisplayText
                            Challan(NumberOfChallan).LastChallanOrTransfer = .Cells(row, 28).DisplayText
                        End If
                        Challan(NumberOfChallan).Identifier = "Modify"
                        ' Every field is read by fixed column position, so these far-right indexes
                        ' must track the sheet layout exactly.
                        Challan(NumberOfChallan).MaxDedSlNo = .Cells(row, 49).DisplayText
                        Challan(NumberOfChallan).ExptDeducteeSrNo = Val(.Cells(row, 46).DisplayText)
                        ' tmpExptDeducteeSrNo acts as a floor. For example, a sheet value of 3
                        ' with the floor at 5 stores 5, while a sheet value of 7 stays 7.
                        If Challan(NumberOfChallan).ExptDeducteeSrNo < tmpExptDeducteeSrNo Then
                            Challan(NumberOfChallan).ExptDeducteeSrNo = tmpExptDeducteeSrNo
                        End If
                        Challan(NumberOfChallan).ChallanMatchingInd = .Cells(row, 47).DisplayText
                        Challan(NumberOfChallan).InterestAmtThisQtr = .Cells(row, 21).DisplayText
                        Challan(NumberOfChallan).OtherAmtThisQtr = .Cells(row, 22).DisplayText
                        ' Advancing the count commits the entry. Exit For then limits the call to
                        ' the first matching row, even if the serial repeats further down.
                        NumberOfChallan = NumberOfChallan + 1
                        Exit For
                    End If
                Next
            End With
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Chooses a challan serial from the end of the sheet and loads only that row, as entry 0.
    ''' There is no exception handler here, so errors reach the caller.
    ''' </summary>
    Private Sub getNILChallanAgainstDeductee()
        sheetChallan = SpreadsheetControl1.Document.Worksheets("Challan Details")
        Dim r As DevExpress.Spreadsheet.Range = sheetChallan.GetDataRange
        ' Once a row is scanned below, ReDim Preserve shrinks the array to a single slot, so
        ' earlier entries are dropped.
        NumberOfChallan = 0
        Dim row As Double
        With sheetChallan
            ' The loop runs one row past the last used row, so the end-of-data branch still fires
            ' when every row up to BottomRowIndex is filled.
            For row = 3 To r.BottomRowIndex + 1
                ' The end of the data is the first blank serial, an "End of Data" marker in column
                ' 1, or the row after the last used row, whichever comes first.
                If Trim(.Cells(row, 0).DisplayText) = "" Or (Trim(.Cells(row, 1).DisplayText) = "End of Data") Or row = r.BottomRowIndex + 1 Then

                    ' Column 31 of the last data row decides which serial is used. With rows 3 to
                    ' 7 filled, "Matched" in row 7 picks row 7's serial, and anything else picks
                    ' row 6's. ChallanNo here is the class-level field.
                    If Trim(.Cells(row - 1, 31).DisplayText) = "Matched" Then
                        ChallanNo = Val(.Cells(row - 1, 0).DisplayText)
                    Else
                        ChallanNo = Val(.Cells(row - 2, 0).DisplayText)
                    End If

                    Exit For
                End If
            Next
            ' A zero serial, for example from non-numeric text, skips loading and leaves
            ' NumberOfChallan at 0.
            If ChallanNo <> 0 Then
                For row = 3 To r.BottomRowIndex
                    ' This scan stops at a blank section in column 1, whereas the 26Q routine
                    ' stops at a blank serial in column 0.
                    If .Cells(row, 1).DisplayText = "" Then
                        Exit For
                    End If
                    ReDim Preserve Challan(NumberOfChallan)
                    If Val(.Cells(row, 0).DisplayText) = ChallanNo Then
                        Challan(NumberOfChallan).SerialNo = Val(.Cells(row, 0).DisplayText)
                        Challan(NumberOfChallan).section = .Cells(row, 1).DisplayText
                        Challan(NumberOfChallan).TDSInChallan = .Cells(row, 2).DisplayText
                        ' basic balance
                        Challan(NumberOfChallan).Surcharge = .Cells(row, 3).DisplayText ' Surcharge
                        Challan(NumberOfChallan).EducationCess = .Cells(row, 4).DisplayText ' education cess
                        Challan(NumberOfChallan).InterestInChallan = .Cells(row, 5).DisplayText ' interest
                        Challan(NumberOfChallan).OtherAmountInChallan = .Cells(row, 6).DisplayText ' Other amount
                        Challan(NumberOfChallan).Latefee = .Cells(row, 7).DisplayText ' Late fees
                        Challan(NumberOfChallan).TotalTAxDepositedInChallan = .Cells(row, 8).DisplayText 'total of T , S,C and I
                        Challan(NumberOfChallan).Cheque_DDNo = .Cells(row, 9).DisplayText
                        Challan(NumberOfChallan).BSRCode = .Cells(row, 10).DisplayText 'BsrCode
                        Challan(NumberOfChallan).DAteOnWhichTAxDeposited = .Cells(row, 11).DisplayText 'date
                        Challan(NumberOfChallan).WhetherTdsDepositedbyBookEntry = .Cells(row, 12).DisplayText ' Transfer
                        Challan(NumberOfChallan).BankChallanNo = .Cells(row, 13).DisplayText 'challan No
                        Challan(NumberOfChallan).TransferVoucherNo = .Cells(row, 14).DisplayText
                        Challan(NumberOfChallan).Remarks = .Cells(row, 15).DisplayText
                        Challan(NumberOfChallan).Minorhead = .Cells(row, 16).DisplayText
                        Challan(NumberOfChallan).NoOfDeductee = .Cells(row, 17).DisplayText
                        Challan(NumberOfChallan).TDSAsPerDeductee = .Cells(row, 18).DisplayText
                        Challan(NumberOfChallan).SurchargeAsPerDeductee = .Cells(row, 19).DisplayText
                        Challan(NumberOfChallan).EducationCessAsPerDeducteeDetails = .Cells(row, 20).DisplayText ' education cess
                        Challan(NumberOfChallan).InterestAmount = "0.00" '      Interest
                        Challan(NumberOfChallan).OtherAmount = "0.00" '       Others
                        Challan(NumberOfChallan).TotalTaxDeductedasPerDeductee = .Cells(row, 23).DisplayText 'Total tax deducted against grossAmount as per deductee
                        Challan(NumberOfChallan).TotalTaxDepositedAsPerDeductee = .Cells(row, 24).DisplayText 'Total tax deposited against grossAmount as per deductee
                        ' The last-deposit fields always come from columns 25 to 28, with no 27EQ
                        ' shift. The deposited total is assigned as cell text rather than passed
                        ' through Val.
                        Challan(NumberOfChallan).LasttotalTaxDeposited = .Cells(row, 25).DisplayText
                        Challan(NumberOfChallan).LastBSRCode = .Cells(row, 26).DisplayText 'bsr code last
                        Challan(NumberOfChallan).LastDateOnWhichTaxDeposited = .Cells(row, 27).DisplayText
                        Challan(NumberOfChallan).LastChallanOrTransfer = .Cells(row, 28).DisplayText

                        ' The "Modify1" tag sets this entry apart from those loaded by the 26Q
                        ' routine. ExptDeducteeSrNo below is taken straight from the sheet,
                        ' without the tmpExptDeducteeSrNo floor.
                        Challan(NumberOfChallan).Identifier = "Modify1"

                        Challan(NumberOfChallan).MaxDedSlNo = .Cells(row, 49).DisplayText
                        Challan(NumberOfChallan).ExptDeducteeSrNo = Val(.Cells(row, 46).DisplayText)
                        Challan(NumberOfChallan).ChallanMatchingInd = .Cells(row, 47).DisplayText
                        Challan(NumberOfChallan).InterestAmtThisQtr = .Cells(row, 21).DisplayText
                        Challan(NumberOfChallan).OtherAmtThisQtr = .Cells(row, 22).DisplayText

                        NumberOfChallan = NumberOfChallan + 1
                        Exit For

                    End If
                Next
            End If
        End With

    End Sub

End Class
