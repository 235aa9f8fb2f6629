' Copies one party record from partyArray into a single row of the spreadsheet control's
' worksheet, choosing "Collectee Details" when FormName is "27EQ" and "Deductee Details"
' otherwise. The target row comes from partyCounter, and the record is picked by indx. Amounts are
' converted with Val, dates with CDate, and derived tax totals are written beside the raw values.
' The last steps colour the PAN cell and a flag column red according to PANStatus, Line30 and
' Newconsolfile.
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils.Design
Imports DevExpress.XtraSpreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub FillDeducteeDetailSheet_Test()
        Dim indx As Double
        Dim xcelRowCounter As Double
        Dim xcelRow As Double
        xcelRow = 2
        xcelRowCounter = 0
        ' The workbook and sheet are assigned here, and the rest of the method writes through
        ' them.
        workbook = SpreadsheetControl1.Document
        If FormName = "27EQ" Then sheet = workbook.Worksheets("Collectee Details") Else sheet = workbook.Worksheets("Deductee Details")
        With sheet
            ' Cells uses zero-based row and column indexes, so a partyCounter of 1 lands on the
            ' second visible sheet row.
            xcelRow = xcelRowCounter + partyCounter
            .Cells(xcelRow, 0).SetValue(partyArray(indx).SectionDetail)
            .Cells(xcelRow, 4).SetValue(partyArray(indx).pname)
            .Cells(xcelRow, 28).SetValue(partyArray(indx).block1)
            .Cells(xcelRow, 29).SetValue(partyArray(indx).build2)
            .Cells(xcelRow, 31).SetValue(partyArray(indx).subdivi4)
            .Cells(xcelRow, 32).SetValue(partyArray(indx).district)
            .Cells(xcelRow, 32).SetValue(partyArray(indx).StateName)
            .Cells(xcelRow, 33).SetValue(partyArray(indx).pincode)
            .Cells(xcelRow, 53).SetValue(partyArray(indx).PANREFNO)
            .Cells(xcelRow, 3).SetValue(partyArray(indx).PANREFNO)
            .Cells(xcelRow, 2).SetValue(partyArray(indx).PANNo)
            .Cells(xcelRow, 1).SetValue(partyArray(indx).DeducteeCode)
            .Cells(xcelRow, 4).SetValue(partyArray(indx).pname)
            ' Val reads the leading number from the text, so "12abc" gives 12 and a blank gives 0.
            .Cells(xcelRow, 5).SetValue(Val(partyArray(indx).AmtOfTax))
            .Cells(xcelRow, 6).SetValue(CDate(partyArray(indx).DteAmountPaid))
            .Cells(xcelRow, 7).SetValue(partyArray(indx).PaidbyBookEntry)
            .Cells(xcelRow, 8).SetValue(Val(partyArray(indx).RateOfTax))
            ' When DteOfDeduction is empty, the paid date fills this column. IIf evaluates both
            ' branches before CDate converts the chosen string.
            .Cells(xcelRow, 14).SetValue(CDate(IIf(Len(partyArray(indx).DteOfDeduction) <= 0, partyArray(indx).DteAmountPaid, partyArray(indx).DteOfDeduction)))
            .Cells(xcelRow, 15).SetValue(Val(partyArray(indx).AmountPaid))
            If FormName = "27Q" Then
                ' For 27Q a blank or whitespace-only Line27 is written as "N". Other forms write
                ' GrossUpIndicator here instead.
                .Cells(xcelRow, 9).SetValue((IIf(Len(Trim(partyArray(indx).Line27)) <= 0, "N", partyArray(indx).Line27)))
            Else
                .Cells(xcelRow, 9).SetValue(partyArray(indx).GrossUpIndicator)
            End If
            .Cells(xcelRow, 16).SetValue(partyArray(indx).BankBrCode)
            .Cells(xcelRow, 17).SetValue(partyArray(indx).ChallanNo)
            .Cells(xcelRow, 18).SetValue(Val(partyArray(indx).taxdepno))
            .Cells(xcelRow, 19).SetValue(partyArray(indx).Reason)
            .Cells(xcelRow, 12).SetValue(Val(partyArray(indx).CessAmount))
            .Cells(xcelRow, 11).SetValue(Val(partyArray(indx).SurchargeAmount))
            .Cells(xcelRow, 10).SetValue(Val(partyArray(indx).RateAmount))
            ' Tax Deducted is the sum of the three amounts; for example, cess "10", surcharge "2"
            ' and rate "1" give 13. The same sum is written again in column 24.
            .Cells(xcelRow, 13).SetValue(Val(partyArray(indx).CessAmount) + Val(partyArray(indx).SurchargeAmount) + Val(partyArray(indx).RateAmount)) 'Tax Deducted
            .Cells(xcelRow, 20).SetValue(partyArray(indx).CertificateNo)
            .Cells(xcelRow, 21).SetValue(Val(partyArray(indx).TotalTDS))

            .Cells(xcelRow, 22).SetValue(partyArray(indx).SrNo)
            .Cells(xcelRow, 23).SetValue(partyArray(indx).PANNo)
            .Cells(xcelRow, 24).SetValue((Val(partyArray(indx).CessAmount) + Val(partyArray(indx).SurchargeAmount) + Val(partyArray(indx).RateAmount)))
            .Cells(xcelRow, 25).SetValue(Val(partyArray(indx).AmountPaid))

            .Cells(xcelRow, 54).SetValue(partyArray(indx).TDSCODE)
            .Cells(xcelRow, 55).SetValue(partyArray(indx).Remittancecode)
            .Cells(xcelRow, 56).SetValue(partyArray(indx).AckNoForm15CA)
            .Cells(xcelRow, 57).SetValue(partyArray(indx).CountryCode)


            .Cells(xcelRow, 42).SetValue(partyArray(indx).TDSCODE)
            .Cells(xcelRow, 44).SetValue(partyArray(indx).AckNoForm15CA)

            .Cells(xcelRow, 34).SetValue(partyArray(indx).Email_Id)
            .Cells(xcelRow, 35).SetValue(partyArray(indx).Contact_No)
            .Cells(xcelRow, 30).SetValue(partyArray(indx).AreaLocality)
            .Cells(xcelRow, 36).SetValue(partyArray(indx).TIN_UID)

            .Cells(xcelRow, 37).SetValue(partyArray(indx).RateAmount)
            .Cells(xcelRow, 38).SetValue(partyArray(indx).SurchargeAmount)
            .Cells(xcelRow, 39).SetValue(partyArray(indx).CessAmount)

            .Cells(xcelRow, 49).SetValue(partyArray(indx).SrNo)
            .Cells(xcelRow, 50).SetValue(partyArray(indx).PANStatus)
            .Cells(xcelRow, 27).SetValue("")

            ' A PANStatus of 2 or more puts a red "NO" in column 40. A PANStatus of 0, 1 or
            ' non-numeric text clears that cell.
            If Val(partyArray(indx).PANStatus) > 1 Then
                .Cells(xcelRow, 40).SetValue("NO")
                .Cells(xcelRow, 40).Font.Color = System.Drawing.Color.Red
            Else
                .Cells(xcelRow, 40).SetValue("")
            End If
            ' When Newconsolfile is true and Line30 is "N", the PAN cell turns red and the method
            ' goes on. When Newconsolfile is true and Line30 is anything else, the method returns
            ' here and skips the PANStatus check below.
            If Newconsolfile() = True Then
                If Newconsolfile() = True And partyArray(indx).Line30 = "N" Then
                    .Cells(xcelRow, 2).Font.Color = System.Drawing.Color.Red
                Else
                    Exit Sub
                End If
            End If


            ' A trimmed PANStatus of "0" also marks the PAN in column 2 red.
            If Trim(partyArray(indx).PANStatus) = "0" Then
                .Cells(xcelRow, 2).Font.Color = System.Drawing.Color.Red
            End If
        End With

    End Sub

End Class
