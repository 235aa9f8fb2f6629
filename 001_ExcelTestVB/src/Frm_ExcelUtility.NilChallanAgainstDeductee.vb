' Picks one challan row from the "Challan Details" worksheet of the spreadsheet control and copies
' it into the shared Challan array, with one routine per return layout. Each routine first finds
' where the data ends and takes the serial of the last row if column 31 says "Matched", or else
' the serial one row higher, and stores it in ChallanNo. A second pass looks for the first row
' with that serial and maps its cells onto one Challan record by fixed column positions. Both
' routines reset NumberOfChallan and leave it at 1 on a match, or 0 when no row carries the chosen
' serial.
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits Form

#Region "Deductee_TDS"


#End Region
#Region "Deductee_Others"

#End Region


    ''' <summary>
    ''' Builds the 24Q record: amounts start at column 1, and the section comes from getSectionData
    ''' rather than from a cell. Results are left in sheetChallan, ChallanNo, Challan and
    ''' NumberOfChallan, which are not local and outlive the call.
    ''' </summary>
    Private Sub getNILChallanAgainstDeductee24Q()
        sheetChallan = SpreadsheetControl1.Document.Worksheets("Challan Details")
        ' GetDataRange covers the used cells, so BottomRowIndex is the zero-based index of the
        ' last row with content; Cells also takes zero-based row and column numbers, so a scan
        ' starting at 3 begins on the fourth sheet row.
        Dim rngChallan As Range = sheetChallan.GetDataRange
        ' Reset before the early exit, so a run that finds no serial reports zero challans.
        NumberOfChallan = 0
        Dim i As Double
        For i = 3 To rngChallan.BottomRowIndex + 1

            ' The stop row is the first blank serial, the "End of Data" marker, or the row just
            ' past the last data row. For example, with data in rows 3 to 7 and no blank, the scan
            ' stops at row 8 and then inspects row 7.
            If (Trim(sheetChallan.Cells(i, 0).DisplayText) = "" Or Trim(sheetChallan.Cells(i, 1).DisplayText) = "End of Data" Or i = rngChallan.BottomRowIndex + 1) Then
                ' Column 31 holds the match status. With data in rows 3 to 7, a "Matched" row 7
                ' gives ChallanNo from row 7; any other text there falls back to row 6's serial.
                If (Trim(sheetChallan.Cells(i - 1, 31).DisplayText) = "Matched") Then
                    ChallanNo = Val(sheetChallan.Cells(i - 1, 0).DisplayText)
                Else
                    ' If the very first scanned row is already blank, i is 3 and this reads row 1,
                    ' above the scanned area.
                    ChallanNo = Val(sheetChallan.Cells(i - 2, 0).DisplayText)
                End If
                Exit For
            End If
        Next

        ' When ChallanNo holds zero, as Val gives for a blank or non-numeric serial, this test
        ' ends the method with NumberOfChallan still 0.
        If ChallanNo = Nothing Then
            Exit Sub
        End If

        ' The second pass stops at the first row whose column 1 is blank and, unlike the first
        ' pass, does not look past BottomRowIndex.
        For i = 3 To rngChallan.BottomRowIndex
            If (sheetChallan.Cells(i, 1).DisplayText = "") Then
                Exit For
            End If
            ' The array is resized on every scanned row with its contents kept; since
            ' NumberOfChallan stays 0 until a match, Challan holds a single element at index 0,
            ' and that element receives the match.
            ReDim Preserve Challan(NumberOfChallan)
            ' Serials are compared numerically through Val, so cell text such as "2" or "2.0" both
            ' match a ChallanNo of 2.
            If Val(sheetChallan.Cells(i, 0).DisplayText) = ChallanNo Then

                Challan(NumberOfChallan).SerialNo = Val(sheetChallan.Cells(i, 0).DisplayText)
                ' The section is the one value in this record not read from the row.
                Challan(NumberOfChallan).section = getSectionData
                Challan(NumberOfChallan).TDSInChallan = sheetChallan.Cells(i, 1).DisplayText
                Challan(NumberOfChallan).Surcharge = sheetChallan.Cells(i, 2).DisplayText
                Challan(NumberOfChallan).EducationCess = sheetChallan.Cells(i, 3).DisplayText
                Challan(NumberOfChallan).InterestInChallan = sheetChallan.Cells(i, 4).DisplayText
                Challan(NumberOfChallan).InterestAmount = sheetChallan.Cells(i, 4).DisplayText
                Challan(NumberOfChallan).OtherAmountInChallan = sheetChallan.Cells(i, 5).DisplayText
                Challan(NumberOfChallan).OtherAmount = sheetChallan.Cells(i, 5).DisplayText
                Challan(NumberOfChallan).Latefee = sheetChallan.Cells(i, 6).DisplayText
                Challan(NumberOfChallan).TotalTAxDepositedInChallan = sheetChallan.Cells(i, 7).DisplayText
                Challan(NumberOfChallan).Cheque_DDNo = sheetChallan.Cells(i, 8).DisplayText
                Challan(NumberOfChallan).BSRCode = sheetChallan.Cells(i, 9).DisplayText
                Challan(NumberOfChallan).DAteOnWhichTAxDeposited = sheetChallan.Cells(i, 10).DisplayText
                Challan(NumberOfChallan).WhetherTdsDepositedbyBookEntry = sheetChallan.Cells(i, 11).DisplayText
                Challan(NumberOfChallan).BankChallanNo = sheetChallan.Cells(i, 12).DisplayText
                Challan(NumberOfChallan).TransferVoucherNo = sheetChallan.Cells(i, 13).DisplayText
                Challan(NumberOfChallan).Remarks = sheetChallan.Cells(i, 14).DisplayText
                Challan(NumberOfChallan).Minorhead = sheetChallan.Cells(i, 15).DisplayText
                Challan(NumberOfChallan).NoOfDeductee = sheetChallan.Cells(i, 16).DisplayText
                Challan(NumberOfChallan).TDSAsPerDeductee = sheetChallan.Cells(i, 17).DisplayText
                Challan(NumberOfChallan).SurchargeAsPerDeductee = sheetChallan.Cells(i, 18).DisplayText
                Challan(NumberOfChallan).EducationCessAsPerDeducteeDetails = sheetChallan.Cells(i, 19).DisplayText
                Challan(NumberOfChallan).InterestAmount = sheetChallan.Cells(i, 20).DisplayText
                Challan(NumberOfChallan).OtherAmount = sheetChallan.Cells(i, 21).DisplayText
                Challan(NumberOfChallan).TotalTaxDeductedasPerDeductee = sheetChallan.Cells(i, 22).DisplayText
                Challan(NumberOfChallan).TotalTaxDepositedAsPerDeductee = sheetChallan.Cells(i, 23).DisplayText
                ' Val converts the cell text to a number, giving 0 for a blank cell.
                Challan(NumberOfChallan).LasttotalTaxDeposited = Val(sheetChallan.Cells(i, 24).DisplayText & "")
                Challan(NumberOfChallan).LastBSRCode = sheetChallan.Cells(i, 25).DisplayText
                Challan(NumberOfChallan).LastDateOnWhichTaxDeposited = sheetChallan.Cells(i, 26).DisplayText
                Challan(NumberOfChallan).LastChallanOrTransfer = sheetChallan.Cells(i, 27).DisplayText
                ' "Modify" marks a record filled from the 24Q layout; the 27EQ routine sets
                ' "Modify1" instead.
                Challan(NumberOfChallan).Identifier = "Modify"
                ' Columns 46, 47 and 49 sit far past the amount columns and are read from the same
                ' positions in both layouts.
                Challan(NumberOfChallan).MaxDedSlNo = Val(sheetChallan.Cells(i, 49).DisplayText & "")
                Challan(NumberOfChallan).ExptDeducteeSrNo = Val(sheetChallan.Cells(i, 46).DisplayText)
                Challan(NumberOfChallan).ChallanMatchingInd = sheetChallan.Cells(i, 47).DisplayText
                Challan(NumberOfChallan).InterestAmtThisQtr = sheetChallan.Cells(i, 20).DisplayText
                Challan(NumberOfChallan).OtherAmtThisQtr = sheetChallan.Cells(i, 21).DisplayText
                ' Counting the record and then leaving the loop means only the first row with the
                ' chosen serial is taken, even if later rows repeat it.
                NumberOfChallan = NumberOfChallan + 1
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Builds the 27EQ record from a layout where the amounts sit one column further right than in
    ''' 24Q, with the section read from column 25 of the row.
    ''' </summary>
    Private Sub getNILChallanAgainstDeductee27EQ()
        sheetChallan = SpreadsheetControl1.Document.Worksheets("Challan Details")
        Dim rngChallan As Range = sheetChallan.GetDataRange
        NumberOfChallan = 0
        Dim i As Double
        ' The loop runs one row past the data range, so that row reads blank and triggers the
        ' stop. The last data row is then inspected as i - 1, as in 24Q.
        For i = 3 To rngChallan.BottomRowIndex + 1
            If (Trim(sheetChallan.Cells(i, 0).DisplayText) = "" Or Trim(sheetChallan.Cells(i, 1).DisplayText) = "End of Data") Then

                ' Same choice as in 24Q: "Matched" in column 31 of the last row selects that row's
                ' serial, otherwise the row above supplies it.
                If (Trim(sheetChallan.Cells(i - 1, 31).DisplayText) = "Matched") Then
                    ChallanNo = Val(sheetChallan.Cells(i - 1, 0).DisplayText)
                Else
                    ChallanNo = Val(sheetChallan.Cells(i - 2, 0).DisplayText)
                End If
                Exit For
            End If
        Next

        ' Same zero-serial exit as in 24Q; NumberOfChallan is already 0 at this point.
        If ChallanNo = Nothing Then
            Exit Sub
        End If

        For i = 3 To rngChallan.BottomRowIndex
            If (sheetChallan.Cells(i, 1).DisplayText = "") Then
                Exit For
            End If
            ' As in 24Q, only index 0 exists before the match and the exit that follows it.
            ReDim Preserve Challan(NumberOfChallan)
            If Val(sheetChallan.Cells(i, 0).DisplayText) = ChallanNo Then

                Challan(NumberOfChallan).SerialNo = Val(sheetChallan.Cells(i, 0).DisplayText)
                ' The section comes from column 25 and is written again further down from the same
                ' cell.
                Challan(NumberOfChallan).section = sheetChallan.Cells(i, 25).DisplayText
                Challan(NumberOfChallan).TDSInChallan = sheetChallan.Cells(i, 2).DisplayText
                Challan(NumberOfChallan).Surcharge = sheetChallan.Cells(i, 3).DisplayText
                Challan(NumberOfChallan).EducationCess = sheetChallan.Cells(i, 4).DisplayText
                Challan(NumberOfChallan).InterestInChallan = sheetChallan.Cells(i, 5).DisplayText
                Challan(NumberOfChallan).OtherAmountInChallan = sheetChallan.Cells(i, 6).DisplayText
                Challan(NumberOfChallan).Latefee = sheetChallan.Cells(i, 7).DisplayText
                Challan(NumberOfChallan).TotalTAxDepositedInChallan = sheetChallan.Cells(i, 8).DisplayText
                Challan(NumberOfChallan).Cheque_DDNo = sheetChallan.Cells(i, 9).DisplayText
                Challan(NumberOfChallan).BSRCode = sheetChallan.Cells(i, 10).DisplayText
                Challan(NumberOfChallan).DAteOnWhichTAxDeposited = sheetChallan.Cells(i, 11).DisplayText
                Challan(NumberOfChallan).WhetherTdsDepositedbyBookEntry = sheetChallan.Cells(i, 12).DisplayText
                Challan(NumberOfChallan).BankChallanNo = sheetChallan.Cells(i, 13).DisplayText
                Challan(NumberOfChallan).TransferVoucherNo = sheetChallan.Cells(i, 14).DisplayText
                Challan(NumberOfChallan).Remarks = sheetChallan.Cells(i, 15).DisplayText
                Challan(NumberOfChallan).Minorhead = sheetChallan.Cells(i, 16).DisplayText
                Challan(NumberOfChallan).NoOfDeductee = sheetChallan.Cells(i, 17).DisplayText
                Challan(NumberOfChallan).TDSAsPerDeductee = sheetChallan.Cells(i, 18).DisplayText
                Challan(NumberOfChallan).SurchargeAsPerDeductee = sheetChallan.Cells(i, 19).DisplayText
                Challan(NumberOfChallan).EducationCessAsPerDeducteeDetails = sheetChallan.Cells(i, 20).DisplayText
                ' Interest and other amounts are fixed at "0.00" for this layout, while columns 21
                ' and 22 go to the this-quarter fields below.
                Challan(NumberOfChallan).InterestAmount = "0.00"
                Challan(NumberOfChallan).OtherAmount = "0.00"
                Challan(NumberOfChallan).TotalTaxDeductedasPerDeductee = sheetChallan.Cells(i, 23).DisplayText
                Challan(NumberOfChallan).TotalTaxDepositedAsPerDeductee = sheetChallan.Cells(i, 24).DisplayText
                Challan(NumberOfChallan).section = sheetChallan.Cells(i, 25).DisplayText
                Challan(NumberOfChallan).LasttotalTaxDeposited = sheetChallan.Cells(i, 26).DisplayText
                Challan(NumberOfChallan).LastBSRCode = sheetChallan.Cells(i, 27).DisplayText
                Challan(NumberOfChallan).LastDateOnWhichTaxDeposited = sheetChallan.Cells(i, 28).DisplayText
                Challan(NumberOfChallan).LastChallanOrTransfer = sheetChallan.Cells(i, 29).DisplayText
                ' "Modify1" tags records from this layout, setting them apart from the "Modify"
                ' records of 24Q.
                Challan(NumberOfChallan).Identifier = "Modify1"
                ' MaxDedSlNo receives the raw cell text here, whereas 24Q passes it through Val
                ' first.
                Challan(NumberOfChallan).MaxDedSlNo = sheetChallan.Cells(i, 49).DisplayText
                Challan(NumberOfChallan).ExptDeducteeSrNo = Val(sheetChallan.Cells(i, 46).DisplayText)
                Challan(NumberOfChallan).ChallanMatchingInd = sheetChallan.Cells(i, 47).DisplayText
                Challan(NumberOfChallan).InterestAmtThisQtr = sheetChallan.Cells(i, 21).DisplayText
                Challan(NumberOfChallan).OtherAmtThisQtr = sheetChallan.Cells(i, 22).DisplayText
                ' As in 24Q, the first matching row ends the search with NumberOfChallan at 1.
                NumberOfChallan = NumberOfChallan + 1
                Exit For

            End If

        Next

    End Sub
End Class
