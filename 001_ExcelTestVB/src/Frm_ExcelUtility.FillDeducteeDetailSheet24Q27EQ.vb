' Copies the first partyCounter entries of partyArray into a DevExpress spreadsheet, one row per
' entry, for either the "Deductee Details" or the "Collectee Details" sheet. Both fill routines
' load the form-level workbook and sheet fields from SpreadsheetControl1.Document, start at
' zero-based row 2, convert amounts with Val and dates with CDate, and mark PAN problems in red.
' ClearDeducteeDetail works on whatever sheet currently holds, so it only reaches the intended
' sheet after that field has been set.
Imports ExcelTestVB.WebControl
Imports System.Net.Http
Imports Newtonsoft

Imports ExcelTestVB.Registration
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.Data.Filtering
Imports DevExpress.Spreadsheet.Functions
Imports System.Windows
Imports DevExpress.Utils.Extensions
Imports MySql.Data.MySqlClient
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Blanks columns 1 to 22 of each row from the given row downward. Column 0 and any column past
    ''' 22 keep their values. If the starting row already has columns 1 and 2 empty, nothing is
    ''' changed.
    ''' </summary>
    Private Sub ClearDeducteeDetail(ByVal row As Double)
        With sheet
            ' Clearing stops at the first row where both column 1 and column 2 are blank, so rows
            ' below such a gap are left as they are.
            While .Cells(row, 1).Value <> "" Or .Cells(row, 2).Value <> ""
                .Cells(row, 1).SetValue("")

                .Cells(row, 2).SetValue("")
                .Cells(row, 3).SetValue("")
                .Cells(row, 4).SetValue("")
                .Cells(row, 5).SetValue("")
                .Cells(row, 6).SetValue("")
                .Cells(row, 7).SetValue("")
                .Cells(row, 8).SetValue("")
                .Cells(row, 9).SetValue("")
                .Cells(row, 10).SetValue("")
                .Cells(row, 11).SetValue("")
                .Cells(row, 12).SetValue("")
                .Cells(row, 13).SetValue("")
                .Cells(row, 14).SetValue("")
                .Cells(row, 15).SetValue("")
                .Cells(row, 16).SetValue("")
                .Cells(row, 17).SetValue("")
                .Cells(row, 18).SetValue("")
                .Cells(row, 19).SetValue("")
                .Cells(row, 20).SetValue("")
                .Cells(row, 21).SetValue("")
                .Cells(row, 22).SetValue("")
                row += 1

            End While


        End With
    End Sub

    ''' <summary>
    ''' Nothing here clears rows beyond the last record, so data left over from a longer earlier
    ''' fill remains unless the rows were cleared first.
    ''' </summary>
    Private Sub FillDeducteeDetailSheet24Q()
        ' Fill Deductee Details
        Dim i As Double
        i = 0
        Dim r As Double
        r = 2
        workbook = SpreadsheetControl1.Document
        sheet = workbook.Worksheets("Deductee Details")
        With sheet
            ' If partyCounter is 0 the loop body never runs and the sheet is left unchanged.
            For j = 0 To partyCounter - 1
                StartWaiting("Filling Deductee details  Row No :" & j)
                ' Sr No is counted from 1, so entry j = 0 is numbered 1, even though the progress
                ' text uses the zero-based j.
                .Cells(r, 0).SetValue(j + 1) 'Sr No
                .Cells(r, 1).SetValue(partyArray(j).SrNo)
                .Cells(r, 2).SetValue(partyArray(j).Line7)
                .Cells(r, 53).SetValue(partyArray(j).PANREFNO)
                .Cells(r, 3).SetValue(partyArray(j).PANNo)  'PAN NUMBER
                .Cells(r, 4).SetValue(partyArray(j).pname)
                ' CDate raises an exception on an empty or unparseable date, which ends the fill
                ' at that row.
                .Cells(r, 5).SetValue(CDate(partyArray(j).DteAmountPaid))
                ' Val reads only the leading numeric part, so "12.5x" gives 12.5 and text with no
                ' leading number gives 0.
                .Cells(r, 6).SetValue(Val(partyArray(j).AmtOfTax))
                .Cells(r, 7).SetValue(Val(partyArray(j).RateAmount))
                .Cells(r, 8).SetValue(Val(partyArray(j).SurchargeAmount))
                .Cells(r, 9).SetValue(Val(partyArray(j).CessAmount))
                ' Total tax is rate amount plus cess plus surcharge. For example, 1000 + 40 + 0
                ' gives 1040. Column 19 receives the same sum.
                .Cells(r, 10).SetValue(Val(partyArray(j).RateAmount) + Val(partyArray(j).CessAmount) + Val(partyArray(j).SurchargeAmount))
                .Cells(r, 11).SetValue(partyArray(j).taxdepno)
                .Cells(r, 12).SetValue(Val(partyArray(j).AmountPaid))
                ' When DteOfDeduction is empty or Nothing, the paid date is used as the deduction
                ' date instead.
                .Cells(r, 13).SetValue(CDate(IIf(Len(partyArray(j).DteOfDeduction) <= 0, partyArray(j).DteAmountPaid, partyArray(j).DteOfDeduction)))
                ' With no deposit date, column 14 is not written and keeps any earlier value.
                If Len(partyArray(j).dteofdeposit) > 0 Then
                    .Cells(r, 14).SetValue(CDate(partyArray(j).dteofdeposit))
                End If

                .Cells(r, 15).SetValue(partyArray(j).Line29)
                .Cells(r, 16).SetValue((Val(partyArray(j).TotalTDS)))
                .Cells(r, 17).SetValue(partyArray(j).SrNo)
                .Cells(r, 18).SetValue(partyArray(j).PANNo)
                .Cells(r, 19).SetValue(Val(partyArray(j).CessAmount) + Val(partyArray(j).SurchargeAmount) + Val(partyArray(j).RateAmount))
                .Cells(r, 20).SetValue(Val(partyArray(j).AmountPaid))
                .Cells(r, 23).SetValue(Val(partyArray(j).RateAmount))
                .Cells(r, 24).SetValue(Val(partyArray(j).SurchargeAmount))
                .Cells(r, 25).SetValue(Val(partyArray(j).CessAmount))
                .Cells(r, 49).SetValue(Val(partyArray(j).DDSerialNum))
                .Cells(r, 21).SetValue("")
                .Cells(r, 50).SetValue(partyArray(j).PANStatus)
                ' A PANStatus that Val reads as 2 or more writes a red "NO". Status "0", "1" or
                ' blank writes an empty string, and the font colour is not reset.
                If Val(partyArray(j).PANStatus) > 1 Then ' Check PAN error
                    .Cells(r, 26).SetValue("NO")
                    .Cells(r, 26).Font.Color = Color.Red
                Else
                    .Cells(r, 26).SetValue("")
                End If
                ' In a new consolidated file, only Line30 = "N" turns the PAN cell red and
                ' PANStatus is ignored. Otherwise a trimmed PANStatus of "0" turns it red.
                If Newconsolfile() = True Then
                    If Newconsolfile() = True And partyArray(j).Line30 = "N" Then
                        .Cells(r, 3).Font.Color = Color.Red
                    End If
                ElseIf Trim(partyArray(j).PANStatus) = "0" Then
                    .Cells(r, 3).Font.Color = Color.Red
                End If

                r += 1
            Next
        End With

    End Sub

    ''' <summary>
    ''' Same row-per-entry fill for the collectee sheet, with a different column layout and extra
    ''' address, section and residency fields.
    ''' </summary>
    Private Sub FillDeducteeDetailSheet27EQ()
        ' Fill Deductee Details
        Dim i As Double
        i = 0
        Dim r As Double
        r = 2
        workbook = SpreadsheetControl1.Document
        sheet = workbook.Worksheets("Collectee Details")
        ' BeginUpdate batches the cell writes. EndUpdate sits in the Finally block, so the
        ' workbook is released even if a CDate conversion throws partway through.
        workbook.BeginUpdate()
        Try
        With sheet
            For i = 0 To partyCounter - 1
                ' Before FinYear 2013 every row gets section "206C". From 2013 on, each entry's
                ' own SectionDetail is written.
                If FinYear < 2013 Then
                    .Cells(r, 0).SetValue("206C")
                Else
                    .Cells(r, 0).SetValue(partyArray(i).SectionDetail)
                End If

                .Cells(r, 4).SetValue(partyArray(i).pname)

                .Cells(r, 28).SetValue(partyArray(i).block1)
                .Cells(r, 29).SetValue(partyArray(i).build2)
                .Cells(r, 31).SetValue(partyArray(i).subdivi4)
                .Cells(r, 32).SetValue(partyArray(i).district)
                .Cells(r, 33).SetValue(partyArray(i).StateName)
                .Cells(r, 34).SetValue(partyArray(i).pincode)
                .Cells(r, 53).SetValue(partyArray(i).PANREFNO)
                ' Column 3 receives PANREFNO, and column 53 is written with the same value twice
                ' more in this iteration.
                .Cells(r, 3).SetValue(partyArray(i).PANREFNO)

                .Cells(r, 2).SetValue(partyArray(i).PANNo)  'P.A.N'
                .Cells(r, 1).SetValue(partyArray(i).status)  'Status
                .Cells(r, 53).SetValue(partyArray(i).PANREFNO)
                .Cells(r, 6).SetValue(Val(partyArray(i).AmtOfTax))  'taxSum
                .Cells(r, 7).SetValue(CDate(partyArray(i).DteAmountPaid))  'dateCredit  
                .Cells(r, 9).SetValue(Val(partyArray(i).RateOfTax))  'rate          
                .Cells(r, 15).SetValue(CDate(IIf(Len(partyArray(i).DteOfDeduction) <= 0, partyArray(i).DteAmountPaid, partyArray(i).DteOfDeduction)))  'dateDed
                .Cells(r, 16).SetValue(Val(partyArray(i).AmountPaid))  'amtPaid
                .Cells(r, 10).SetValue(partyArray(i).Line27)  'T1
                .Cells(r, 17).SetValue(partyArray(i).BankBrCode)
                .Cells(r, 18).SetValue(partyArray(i).ChallanNo)
                .Cells(r, 19).SetValue(partyArray(i).taxdepno)
                .Cells(r, 20).SetValue(partyArray(i).Reason)  'Reason
                .Cells(r, 13).SetValue(Val(partyArray(i).CessAmount))
                .Cells(r, 12).SetValue(Val(partyArray(i).SurchargeAmount))
                .Cells(r, 11).SetValue(Val(partyArray(i).RateAmount))
                ' An empty or Nothing PaidbyBookEntry is written as "N". Any other value is copied
                ' unchanged.
                If partyArray(i).PaidbyBookEntry = "" Then
                    .Cells(r, 8).SetValue("N")
                Else
                    .Cells(r, 8).SetValue(partyArray(i).PaidbyBookEntry)
                End If

                ' Columns 14 and 25 both hold rate amount plus surcharge plus cess.
                .Cells(r, 14).SetValue(Val(partyArray(i).CessAmount) + Val(partyArray(i).SurchargeAmount) + Val(partyArray(i).RateAmount))
                .Cells(r, 22).SetValue(Val(partyArray(i).TotalTDS))
                .Cells(r, 23).SetValue(partyArray(i).SrNo)
                .Cells(r, 24).SetValue(partyArray(i).PANNo)
                .Cells(r, 25).SetValue(Val(partyArray(i).CessAmount) + Val(partyArray(i).SurchargeAmount) + Val(partyArray(i).RateAmount))
                .Cells(r, 26).SetValue(Val(partyArray(i).AmountPaid))
                .Cells(r, 38).SetValue(Val(partyArray(i).RateAmount))
                .Cells(r, 39).SetValue(Val(partyArray(i).SurchargeAmount))
                .Cells(r, 40).SetValue(Val(partyArray(i).CessAmount))
                .Cells(r, 42).SetValue(partyArray(i).CertificateNo)
                ' Columns 43 and 44 are only written from FinYear 2017 on. For earlier years they
                ' keep any prior content.
                If FinYear >= 2017 Then
                    ' Only "Y" gives "Yes". Any other value, including blank, gives "No".
                    If partyArray(i).CollecteeNonResident = "Y" Then
                        .Cells(r, 43).SetValue("Yes")
                    Else
                        .Cells(r, 43).SetValue("No")
                    End If
                    ' Unlike the non-resident flag, a value other than "Y" or "N" leaves the
                    ' permanent-establishment cell blank.
                    If partyArray(i).Permanent_Establishment_India = "Y" Then
                        .Cells(r, 44).SetValue("Yes")
                    ElseIf partyArray(i).Permanent_Establishment_India = "N" Then
                        .Cells(r, 44).SetValue("No")
                    Else
                        .Cells(r, 44).SetValue("")
                    End If

                End If
                .Cells(r, 49).SetValue(partyArray(i).DDSerialNum)
                .Cells(r, 50).SetValue(partyArray(i).PANStatus)
                .Cells(r, 51).SetValue(partyArray(i).SectionDetail)
                ' This overwrites the block1 value written to column 28 earlier in the same
                ' iteration, so column 28 ends blank on every row.
                .Cells(r, 28).SetValue("")
                If Val(partyArray(i).PANStatus) > 1 Then
                    .Cells(r, 41).Value = "NO"
                    ' The cell is cast to Formatting to reach its Font. A PANStatus that Val reads
                    ' as 2 or more gets a red "NO" in column 41.
                    DirectCast(sheet.Cells(r, 41), DevExpress.Spreadsheet.Formatting).Font.Color = Color.Red
                Else
                    .Cells(r, 41).Value = ""
                End If



                ' This is the same PAN highlighting rule as the 24Q sheet, except that the PAN
                ' sits in column 2 on this sheet.
                If Newconsolfile() = True Then
                    If Newconsolfile() = True And partyArray(i).Line30 = "N" Then
                        DirectCast(sheet.Cells(r, 2), DevExpress.Spreadsheet.Formatting).Font.Color = Color.Red
                    End If
                ElseIf Trim(partyArray(i).PANStatus) = "0" Then
                    DirectCast(sheet.Cells(r, 2), DevExpress.Spreadsheet.Formatting).Font.Color = Color.Red
                End If
                ' Advances to the next sheet row. Rows are written contiguously from row 2 with no
                ' gaps.
                r += 1
            Next
        End With
        Finally
            workbook.EndUpdate()
        End Try

    End Sub
End Class
