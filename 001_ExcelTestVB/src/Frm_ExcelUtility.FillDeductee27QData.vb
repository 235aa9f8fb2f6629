' Copies deductee rows from the spreadsheet control's document into DT_DeducteeDetails, one
' DataRow for each sheet row that has an entry in its type-of-change column. The sheet is chosen
' from FinYear, and NewSectionColno shifts almost every column index by 2 on the newer sheet.
' While reading, it sets the shared flags isPANModify, isModify and isDeducteeAddition and the
' counters iDeducteeInfo and tmpExptDeducteeSrNo. BeginUpdate and EndUpdate are kept paired
' through isUpdating, and each row ends with a zero-timeout wait call.
Imports System.IO
Imports RegistrationCommn
Imports WatiN.Core
Imports System.Threading
Imports Newtonsoft.Json
Imports System.Data.SqlClient
Imports DevExpress.Spreadsheet
Imports ExtExpress


Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub FillDeductee27Q_Data()
        ' This runs before the loop because every row is built with DT_DeducteeDetails.NewRow and
        ' so takes that table's columns.
        CreateDeducteeDetails_table()

        Dim bufferstr As New System.Text.StringBuilder
        Dim i As Integer
        ' Set only between BeginUpdate and EndUpdate, so the Catch block ends the update only when
        ' one was actually begun.
        Dim isUpdating As Boolean = False
        i = 0
        Try
            iDeducteeInfo = 0

            workbook = Me.SpreadsheetControl1.Document
            ' For example, a FinYear of "2026" selects "New Deductee Details" with offset 2, so
            ' the PAN column becomes 4 instead of 2.
            If Val(FinYear) >= 2026 Then
                sheet = workbook.Worksheets("New Deductee Details")
                NewSectionColno = 2
                strSheetname = "New Deductee Details"
            Else
                sheet = workbook.Worksheets("Deductee Details")
                NewSectionColno = 0
                strSheetname = "Deductee Details"
            End If
            Dim r As Range = sheet.GetDataRange

            Dim last As Integer
            ' This is only an upper bound. If the data range ends at row index 10, the loop may
            ' run to 110, but it normally stops at the first blank row.
            last = (sheet.GetDataRange.BottomRowIndex) + 100

            StartWaiting("Please Wait ..............")

            workbook.BeginUpdate()
            isUpdating = True
            Dim iSerialNumber As Integer = 0
            ' The event is never set, so the zero-timeout wait at the end of each row returns at
            ' once instead of blocking.
            Dim mevent As New ManualResetEvent(False)
            Dim [handles](0) As System.IntPtr
            [handles](0) = mevent.SafeWaitHandle.DangerousGetHandle()
            Dim Result As Integer = 0
            tmpExptDeducteeSrNo = 0

            CreateLog("Filling in Deductee27Q_Datatable.. Start", "Excel 27Q", "CreateDeductee27Q_Data")

            ' Row indexes are zero-based, so reading starts at the third sheet row.
            For i = 2 To last
                ' The scan ends at the first row whose section, name and PAN cells are all blank,
                ' even if later rows hold data.
                If Trim(sheet.Cells(i, 0).DisplayText.ToString()) = "" And Trim(sheet.Cells(i, 4 + NewSectionColno).DisplayText.ToString()) = "" And Trim(sheet.Cells(i, 2 + NewSectionColno).DisplayText.ToString()) = "" Then
                    Exit For
                End If

                ' The "total" shown is the loop bound last, not the number of deductee rows.
                StartWaiting("Generating file - Total Deductee Row Is:" & last & " Current Row Is:" & iDeducteeInfo)

                ' Rows with a blank task are not added to the table, but they still advance
                ' iDeducteeInfo.
                Dim task As String = sheet.Cells(i, 27 + NewSectionColno).DisplayText.ToString().Trim().ToUpper()
                If Trim(task) <> "" Then
                    ' These flags are only ever set here, never cleared, so one matching row
                    ' leaves them true for the rest of the run.
                    If isPANModify = False AndAlso UCase(Trim(task)) = UCase("PAN Modify") Then
                        isPANModify = True
                    End If

                    If isModify = False AndAlso UCase(Trim(task)) = UCase("MODIFY") Then
                        isModify = True
                    End If

                    ' An ADD row also sets isModify.
                    If isDeducteeAddition = False AndAlso UCase(Trim(task)) = UCase("ADD") Then
                        isDeducteeAddition = True
                        isModify = True
                    End If

                    Dim DD_row As DataRow = DT_DeducteeDetails.NewRow()

                    iSerialNumber = 0
                    ' Val of a blank or non-numeric cell is 0, so the serial falls back to column
                    ' 22 unless column 49 holds a positive number.
                    iSerialNumber = CInt(Val(sheet.Cells(i, 49 + NewSectionColno).DisplayText))
                    If iSerialNumber > 0 Then
                        DD_row("SerialNo") = iSerialNumber
                    Else
                        DD_row("SerialNo") = Val(sheet.Cells(i, 22 + NewSectionColno).DisplayText)
                    End If

                    DD_row("section") = sheet.Cells(i, 0).DisplayText

                    ' This test uses AccYear, not FinYear. Columns 1, 2 and 50 are read without
                    ' the offset, and WhetherTotalTaxDeposited is only filled in this branch.
                    If AccYear >= 2026 Then
                        DD_row("SectionNewITAct") = sheet.Cells(i, 1).DisplayText
                        DD_row("CodeNewITAct") = sheet.Cells(i, 2).DisplayText
                        If sheet.Cells(i, 50).DisplayText.Trim().ToUpper = "YES" Then
                            DD_row("WhetherTotalTaxDeposited") = "Y"
                        Else
                            DD_row("WhetherTotalTaxDeposited") = "N"
                        End If
                    Else
                        DD_row("SectionNewITAct") = ""
                        DD_row("CodeNewITAct") = ""
                    End If

                    DD_row("SrNo") = Val(sheet.Cells(i, 22 + NewSectionColno).DisplayText)
                    DD_row("DeducteeCode") = Val(sheet.Cells(i, 1 + NewSectionColno).DisplayText)
                    DD_row("PermanentAccountNumber") = sheet.Cells(i, 2 + NewSectionColno).DisplayText.ToUpper()
                    DD_row("PanRefNo") = sheet.Cells(i, 3 + NewSectionColno).DisplayText
                    DD_row("LastPanOfEmployee") = sheet.Cells(i, 23 + NewSectionColno).DisplayText
                    DD_row("LastTotalTaxDeducted") = Val(sheet.Cells(i, 24 + NewSectionColno).DisplayText)
                    DD_row("LasttotalTaxDeposited") = Val(sheet.Cells(i, 25 + NewSectionColno).DisplayText)
                    ' Spaces are removed, so "PAN Modify" is stored as "PANMODIFY".
                    DD_row("TypeofChange") = sheet.Cells(i, 27 + NewSectionColno).DisplayText.ToUpper().Replace(" ", "")
                    DD_row("LastTDS") = Val(sheet.Cells(i, 37 + NewSectionColno).DisplayText)
                    DD_row("LastSurcharge") = Val(sheet.Cells(i, 38 + NewSectionColno).DisplayText)
                    DD_row("LastCess") = Val(sheet.Cells(i, 39 + NewSectionColno).DisplayText)
                    DD_row("LstPartyEmpPANRefNo") = sheet.Cells(i, 53 + NewSectionColno).DisplayText

                    DD_row("NameOfPremises") = sheet.Cells(i, 28 + NewSectionColno).DisplayText
                    DD_row("RoadStreetLane") = sheet.Cells(i, 29 + NewSectionColno).DisplayText
                    DD_row("AreaLocality") = sheet.Cells(i, 30 + NewSectionColno).DisplayText
                    DD_row("TownDistrictCity") = sheet.Cells(i, 31 + NewSectionColno).DisplayText
                    DD_row("State") = sheet.Cells(i, 32 + NewSectionColno).DisplayText
                    DD_row("pin") = Val(sheet.Cells(i, 33 + NewSectionColno).DisplayText)
                    DD_row("EmailId") = sheet.Cells(i, 34 + NewSectionColno).DisplayText
                    ' These cells use Value.ToString, the raw cell value, rather than the
                    ' formatted DisplayText. CountryCode set here is replaced further down by the
                    ' DisplayText read.
                    DD_row("ContactNo") = DirectCast(sheet.Cells(i, 35 + NewSectionColno), Range).Value.ToString()
                    DD_row("TIN_UID") = CType(DirectCast(sheet.Cells(i, 36 + NewSectionColno), Range).Value.ToString(), String)
                    DD_row("CountryCode") = DirectCast(sheet.Cells(i, 45 + NewSectionColno), Range).Value.ToString()

                    ' ADD maps to 2 and MODIFY to 1. Any other task, such as "PANMODIFY", maps to
                    ' 3.
                    If DD_row("TypeofChange").ToString().Trim().ToUpper() = "ADD" Then
                        DD_row("Identifier") = 2
                    ElseIf DD_row("TypeofChange").ToString().Trim().ToUpper() = "MODIFY" Then
                        DD_row("Identifier") = 1
                    Else
                        DD_row("Identifier") = 3
                    End If

                    ' A blank cell is stored as "-1".
                    If Trim(sheet.Cells(i, 70 + NewSectionColno).DisplayText) = "" Then
                        DD_row("TmpDeletedChallanNo") = "-1"
                    Else
                        DD_row("TmpDeletedChallanNo") = sheet.Cells(i, 70 + NewSectionColno).DisplayText
                    End If

                    ' Only exact "MODIFY" after space removal is counted here, so PAN Modify rows
                    ' do not raise tmpExptDeducteeSrNo.
                    If sheet.Cells(i, 27 + NewSectionColno).DisplayText.ToUpper().Replace(" ", "") = "MODIFY" Then
                        tmpExptDeducteeSrNo = tmpExptDeducteeSrNo + 1
                    End If

                    DD_row("NameOfDeductee") = sheet.Cells(i, 4 + NewSectionColno).DisplayText
                    DD_row("AmountofPaymentCredit") = Val(sheet.Cells(i, 5 + NewSectionColno).DisplayText)
                    DD_row("DateOnWhichAmountPaid") = sheet.Cells(i, 6 + NewSectionColno).DisplayText
                    DD_row("paidByCashCheque") = sheet.Cells(i, 7 + NewSectionColno).DisplayText.Trim()
                    DD_row("RateAtWhichTaxDeducted") = Val(sheet.Cells(i, 8 + NewSectionColno).DisplayText)
                    DD_row("GrossingUpIndicator") = sheet.Cells(i, 9 + NewSectionColno).DisplayText.ToString()
                    DD_row("TDS") = Val(sheet.Cells(i, 10 + NewSectionColno).DisplayText)
                    DD_row("Surcharge") = Val(sheet.Cells(i, 11 + NewSectionColno).DisplayText)
                    DD_row("EducationCess") = Val(sheet.Cells(i, 12 + NewSectionColno).DisplayText)
                    DD_row("TotalAmountOfTaxDeducted") = Val(sheet.Cells(i, 13 + NewSectionColno).DisplayText)
                    DD_row("DateOnWhicheTaxDeducted") = sheet.Cells(i, 14 + NewSectionColno).DisplayText
                    DD_row("TotalTaxDeposited") = Val(sheet.Cells(i, 15 + NewSectionColno).DisplayText)

                    DD_row("BankBranchCode") = sheet.Cells(i, 16 + NewSectionColno).DisplayText
                    DD_row("ChallanNoGivenByBank") = sheet.Cells(i, 17 + NewSectionColno).DisplayText
                    DD_row("ChallanSerialNo") = Val(sheet.Cells(i, 18 + NewSectionColno).DisplayText)

                    ' When both the payment amount and the challan serial are 0 but a bank challan
                    ' number is present, the serial is looked up with GetChallanSrNo. VB's And
                    ' evaluates all three tests.
                    If Val(DD_row("AmountofPaymentCredit")) = 0 And Val(DD_row("ChallanSerialNo")) = 0 And sheet.Cells(i, 17 + NewSectionColno).DisplayText <> "" Then
                        DD_row("ChallanSerialNo") = GetChallanSrNo(Val(DD_row("ChallanNoGivenByBank")))
                    End If

                    DD_row("ReasonForNonDeduction") = sheet.Cells(i, 19 + NewSectionColno).DisplayText
                    DD_row("CertificateNo") = sheet.Cells(i, 20 + NewSectionColno).DisplayText
                    DD_row("TotalTDS") = Val(sheet.Cells(i, 21 + NewSectionColno).DisplayText)
                    DD_row("SrNo") = Val(sheet.Cells(i, 22 + NewSectionColno).DisplayText)
                    DD_row("LastPanOfEmployee") = sheet.Cells(i, 23 + NewSectionColno).DisplayText
                    DD_row("LastTotalTaxDeducted") = Val(sheet.Cells(i, 24 + NewSectionColno).DisplayText)
                    DD_row("LasttotalTaxDeposited") = Val(sheet.Cells(i, 25 + NewSectionColno).DisplayText)
                    DD_row("TDSCODE") = sheet.Cells(i, 42 + NewSectionColno).DisplayText

                    ' Columns 42 to 45 each fall back to the cell twelve columns further right (54
                    ' to 57) when blank.
                    If NullCheckString(DD_row("TDSCODE")) = "" Then
                        DD_row("TDSCODE") = sheet.Cells(i, 54 + NewSectionColno).DisplayText
                    End If

                    DD_row("Remittancecode") = sheet.Cells(i, 43 + NewSectionColno).DisplayText

                    If NullCheckString(DD_row("Remittancecode")) = "" Then
                        DD_row("Remittancecode") = sheet.Cells(i, 55 + NewSectionColno).DisplayText
                    End If

                    DD_row("AckNoForm15CA") = sheet.Cells(i, 44 + NewSectionColno).DisplayText.ToString()

                    If NullCheckString(DD_row("AckNoForm15CA")) = "" Then
                        DD_row("AckNoForm15CA") = sheet.Cells(i, 56 + NewSectionColno).DisplayText.ToString()
                    End If

                    DD_row("CountryCode") = sheet.Cells(i, 45 + NewSectionColno).DisplayText

                    If NullCheckString(DD_row("CountryCode")) = "" Then
                        DD_row("CountryCode") = sheet.Cells(i, 57 + NewSectionColno).DisplayText
                    End If

                    DD_row("AmountCash_Withdrawal") = Val(sheet.Cells(i, 46 + NewSectionColno).DisplayText)
                    DD_row("AmountCash_Withdrawal_20Lac") = Val(sheet.Cells(i, 47 + NewSectionColno).DisplayText)
                    DD_row("AmountCash_Withdrawal_1Crore") = Val(sheet.Cells(i, 48 + NewSectionColno).DisplayText)

                    ' Only "YES" or "Y", ignoring case and surrounding spaces, gives "Y";
                    ' everything else, including blank, gives "N".
                    If sheet.Cells(i, 51 + NewSectionColno).DisplayText.Trim().ToUpper() = "YES" Or sheet.Cells(i, 51 + NewSectionColno).DisplayText.Trim().ToUpper() = "Y" Then
                        DD_row("TAXATION_115BAC") = "Y"
                    Else
                        DD_row("TAXATION_115BAC") = "N"
                    End If

                    DT_DeducteeDetails.Rows.Add(DD_row)
                End If

                ' This counter counts every scanned row, not just the rows that were added.
                iDeducteeInfo = iDeducteeInfo + 1

                ' The call passes the never-set event's handle with a zero timeout once per row,
                ' so it does not hold up the loop.
                CoWaitForMultipleHandles(0, 0, [handles].Length, [handles], Result)
            Next

            If last > 0 Then
                ' AcceptChanges marks the added rows Unchanged, so later code that checks RowState
                ' will not see them as pending additions.
                DT_DeducteeDetails.AcceptChanges()
            End If
            CreateLog("Filling in Deductee27Q_Datatable.. End", "Excel 27Q", "FillDeductee27Q_Data")

            ' dlTotalNoDeductee is not changed in this method; a value below 1 only adds one to
            ' TotalError here.
            If dlTotalNoDeductee < 1 Then
                TotalError = TotalError + 1
            End If

            workbook.EndUpdate()
            isUpdating = False
        Catch ex As Exception
            ' The exception is logged and shown, not rethrown, so the caller carries on with
            ' whatever rows were already added.
            If isUpdating Then workbook.EndUpdate()
            FinishWaiting()
            CreateLog(ex, Me.Name, "FillDeductee27Q_Data")
            MsgBox(ex.Message.ToString)
        End Try

    End Sub

End Class
