' Reads collectee rows from the spreadsheet control's worksheet into DT_DeducteeDetails, adding
' one DataRow for each sheet row that has a type-of-change entry. AccYear picks the sheet and a
' column offset (NewSectionColno), and every later cell read adds that offset, so one loop serves
' both layouts. While scanning, it raises the form-level flags isPANModify, isModify and
' isDeducteeAddition and counts MODIFY rows in tmpExptDeducteeSrNo for code elsewhere in the form.
' Between rows it makes a zero-timeout COM wait so pending messages are dispatched during a long
' import. It finishes by checking that at least one deductee exists.
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.XtraSpreadsheet.Utils
Imports System.Text
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Counts every sheet row the loop visits, including rows skipped for a blank type of change,
    ''' and feeds the progress text.
    ''' </summary>
    Dim iDeducteeInfo As Double
    ' Duplicate declaration, left out of the build: the built copy is CoWaitForMultipleHandles in Frm_ExcelUtility.FieldsAndNativeMethods.vb.
#If False Then
    Public Declare Function CoWaitForMultipleHandles Lib "ole32.dll" (ByVal dwFlags As Integer, ByVal dwTimeout As Integer, ByVal cHandles As Integer, ByVal pHandles() As IntPtr, ByRef lpdwindex As Integer) As Integer
#End If

#Region "Generate DataTable for Deductee"
    ''' <summary>
    ''' CreateDeducteeDetails_table runs first so the table is rebuilt before this fill adds rows.
    ''' Errors are caught, logged and shown in a message box rather than rethrown, so callers must
    ''' check TotalError and the table instead of relying on an exception.
    ''' </summary>
    Private Sub FillDeductee27EQ_Data()
        CreateDeducteeDetails_table()

        Dim Message As String
        Dim sb As New StringBuilder
        Dim i As Integer = 0
        Dim isUpdating As Boolean = False

        Try
            iDeducteeInfo = 0

            workbook = SpreadsheetControl1.Document
            ' From 2026 the sheet has two extra leading columns (read below as SectionNewITAct and
            ' CodeNewITAct), so the layout shifts right by two. For example, PAN is read from
            ' column 2 on the old sheet and column 4 on the new one.
            If Val(AccYear) >= 2026 Then
                sheet = workbook.Worksheets.Item("New Collectee Details")
                NewSectionColno = 2
                strSheetname = "New Collectee Details"
            Else
                sheet = workbook.Worksheets.Item("Collectee Details")
                NewSectionColno = 0
                strSheetname = "Collectee Details"
            End If

            Dim range1 As Range = sheet.GetDataRange()
            ' BeginUpdate batches changes to the document during the scan. isUpdating records that
            ' it ran, so the Catch block calls EndUpdate only when it is owed.
            workbook.BeginUpdate()
            isUpdating = True
            Dim MaxRowCount As Integer = 0
            ' Gives an upper bound 100 rows past the used range. If data ends at row index 250,
            ' the loop may run to 350, but it normally stops earlier at the first blank row.
            MaxRowCount = sheet.GetDataRange().BottomRowIndex + 100
            StartWaiting("Please Wait ..............")
            Dim pos As Integer = 0
            ' This event is never set, so the CoWaitForMultipleHandles call in the loop always
            ' times out immediately. Its only effect is to let ole32 pump pending messages between
            ' rows.
            Dim Hndl As New Threading.ManualResetEvent(False)
            Dim waitHandles(0) As IntPtr
            Dim jobindex As Integer = 0
            waitHandles(0) = Hndl.SafeWaitHandle.DangerousGetHandle()
            Dim nRow = 0
            ' Reset here and incremented once per MODIFY row below.
            tmpExptDeducteeSrNo = 0
            CreateLog("Filling in Deductee27EQ_Datatable.. Start", "Excel 27EQ", "FillDeductee27EQ_Data")
            ' Data starts at row index 2, so the first two sheet rows are never read.
            For i = 2 To MaxRowCount
                ' A row ends the scan only when section, name and PAN are all blank. A row with
                ' any one of them filled is still processed.
                If Trim(sheet.Cells(i, 0).DisplayText.ToString) = "" And Trim(sheet.Cells(i, 4 + NewSectionColno).DisplayText.ToString) = "" And Trim(sheet.Cells(i, 2 + NewSectionColno).DisplayText.ToString) = "" Then
                    Exit For
                End If
                StartWaiting("Generating file - Total Collectee Row Is:" & MaxRowCount & " Current Row Is:" & iDeducteeInfo)
                Dim TypeOfChange As String = sheet.Cells(i, 28 + NewSectionColno).DisplayText.ToString.ToUpper
                ' Rows with a blank type of change add no DataRow but still advance iDeducteeInfo.
                If Trim(TypeOfChange) <> "" Then
                    ' These flags only change from False to True and are never reset in this
                    ' method, so their values carry over from earlier calls. ADD also sets
                    ' isModify.
                    If isPANModify = False Then
                        If UCase(Trim(TypeOfChange)) = UCase("PAN Modify") Then
                            isPANModify = True
                        End If
                    End If
                    If isModify = False Then
                        If UCase(Trim(TypeOfChange)) = UCase("MODIFY") Then
                            isModify = True
                        End If
                    End If
                    If isDeducteeAddition = False Then
                        If UCase(Trim(TypeOfChange)) = UCase("ADD") Then
                            isDeducteeAddition = True
                            isModify = True
                        End If
                    End If
                    Dim dr As DataRow
                    dr = DT_DeducteeDetails.NewRow

                    Dim sSrNo As Integer = 0
                    ' The serial in column 49 takes precedence. If it is blank, Val gives 0 and
                    ' the serial from column 23 is used instead.
                    sSrNo = Val(sheet.Cells(i, 49 + NewSectionColno).DisplayText)
                    If sSrNo > 0 Then
                        dr.Item("SerialNo") = sSrNo
                    Else
                        dr.Item("SerialNo") = Val(sheet.Cells(i, 23 + NewSectionColno).DisplayText)
                    End If

                    dr.Item("section") = sheet.Cells(i, 0).DisplayText
                    ' Columns 1 and 2 are read without the offset because they exist only on the
                    ' new sheet. The old layout stores empty strings.
                    If AccYear >= 2026 Then
                        dr.Item("SectionNewITAct") = sheet.Cells(i, 1).Value.ToString
                        dr.Item("CodeNewITAct") = sheet.Cells(i, 2).Value.ToString
                    Else
                        dr.Item("SectionNewITAct") = ""
                        dr.Item("CodeNewITAct") = ""
                    End If
                    dr.Item("SrNo") = Val(sheet.Cells(i, 23 + NewSectionColno).DisplayText)
                    dr.Item("DeducteeCode") = Val(sheet.Cells(i, 1 + NewSectionColno).DisplayText)  'code
                    dr.Item("PermanentAccountNumber") = sheet.Cells(i, 2 + NewSectionColno).DisplayText.ToUpper 'PAN
                    dr.Item("PanRefNo") = sheet.Cells(i, 3 + NewSectionColno).DisplayText 'pan ref
                    ' Spaces are removed before storing, so "PAN Modify" becomes "PANMODIFY" and
                    ' falls through to Identifier 3. Only ADD (2) and MODIFY (1) get their own
                    ' codes.
                    dr.Item("TypeofChange") = sheet.Cells(i, 28 + NewSectionColno).DisplayText.ToUpper.Replace(" ", "") 'typeofchange
                    If dr.Item("TypeofChange").ToString.Trim.ToUpper = "ADD" Then
                        dr.Item("Identifier") = 2
                    ElseIf dr.Item("TypeofChange").ToString.Trim.ToUpper = "MODIFY" Then
                        dr.Item("Identifier") = 1
                    Else
                        dr.Item("Identifier") = 3
                    End If
                    dr.Item("LastTDS") = Val(sheet.Cells(i, 38 + NewSectionColno).DisplayText)
                    dr.Item("LastSurcharge") = Val(sheet.Cells(i, 39 + NewSectionColno).DisplayText)
                    dr.Item("LastCess") = Val(sheet.Cells(i, 40 + NewSectionColno).DisplayText)
                    dr.Item("LstPartyEmpPANRefNo") = sheet.Cells(i, 53 + NewSectionColno).DisplayText
                    ' A blank deleted-challan cell is stored as "-1" rather than as an empty
                    ' string.
                    If Trim(sheet.Cells(i, 70 + NewSectionColno).DisplayText) = "" Then
                        dr.Item("TmpDeletedChallanNo") = "-1"
                    Else
                        dr.Item("TmpDeletedChallanNo") = sheet.Cells(i, 70 + NewSectionColno).DisplayText
                    End If

                    ' Uses the same space-stripped, uppercased text as TypeofChange, so "Modify"
                    ' and "MO DIFY" both count.
                    If sheet.Cells(i, 28 + NewSectionColno).DisplayText.ToUpper.Replace(" ", "") = "MODIFY" Then
                        tmpExptDeducteeSrNo = tmpExptDeducteeSrNo + 1
                    End If

                    dr.Item("NameOfDeductee") = sheet.Cells(i, 4 + NewSectionColno).DisplayText 'nameofdeductee
                    dr.Item("TotalValueofPurchases") = Val(sheet.Cells(i, 5 + NewSectionColno).DisplayText) 'totalvaluetcs
                    dr.Item("AmountofPaymentCredit") = Val(sheet.Cells(i, 6 + NewSectionColno).DisplayText) 'amtpayment
                    dr.Item("DateOnWhichAmountPaid") = sheet.Cells(i, 7 + NewSectionColno).DisplayText 'datepayment
                    dr.Item("paidByCashCheque") = sheet.Cells(i, 8 + NewSectionColno).DisplayText 'paidbycc
                    dr.Item("RateAtWhichTaxDeducted") = Val(sheet.Cells(i, 9 + NewSectionColno).DisplayText) 'rate
                    dr.Item("GrossingUpIndicator") = sheet.Cells(i, 10 + NewSectionColno).DisplayText.ToString 'grossing
                    dr.Item("TDS") = Val(sheet.Cells(i, 11 + NewSectionColno).DisplayText) 'Tds
                    ' The new layout has no surcharge or cess columns. Both are set to 0, and the
                    ' total deducted is copied from the TDS cell, so columns 12–14 are not read
                    ' for it.
                    If AccYear >= 2026 Then
                        dr.Item("Surcharge") = 0 'Surcharge 
                        dr.Item("EducationCess") = 0 'Education Cess
                        dr.Item("TotalAmountOfTaxDeducted") = Val(sheet.Cells(i, 11 + NewSectionColno).DisplayText)
                    Else
                        dr.Item("Surcharge") = Val(sheet.Cells(i, 12 + NewSectionColno).DisplayText) 'Surcharge 
                        dr.Item("EducationCess") = Val(sheet.Cells(i, 13 + NewSectionColno).DisplayText) 'Education Cess
                        dr.Item("TotalAmountOfTaxDeducted") = Val(sheet.Cells(i, 14 + NewSectionColno).DisplayText)
                    End If
                    dr.Item("DateOnWhicheTaxDeducted") = sheet.Cells(i, 15 + NewSectionColno).DisplayText 'datetcs
                    dr.Item("TotalTaxDeposited") = Val(sheet.Cells(i, 16 + NewSectionColno).DisplayText) 'ttal tax deposit
                    dr.Item("BankBranchCode") = sheet.Cells(i, 17 + NewSectionColno).DisplayText 'Bank branch
                    dr.Item("ChallanNoGivenByBank") = sheet.Cells(i, 18 + NewSectionColno).DisplayText 'challan
                    dr.Item("ChallanSerialNo") = Val(sheet.Cells(i, 19 + NewSectionColno).DisplayText) ' Challan serial 
                    dr.Item("ReasonForNonDeduction") = sheet.Cells(i, 20 + NewSectionColno).DisplayText ' reason
                    ' The challan serial is looked up from the challan number only when payment
                    ' and serial are both zero and a challan number is present. In every other
                    ' case the sheet value stays.
                    If Val(dr.Item("AmountofPaymentCredit")) = 0 And Val(dr.Item("ChallanSerialNo")) = 0 And sheet.Cells(i, 18 + NewSectionColno).DisplayText <> "" Then
                        dr.Item("ChallanSerialNo") = GetChallanSrNo(Val(dr.Item("ChallanNoGivenByBank")))
                    End If
                    ' Column 42 serves as a fallback certificate number when column 21 is blank.
                    If Trim(sheet.Cells(i, 21 + NewSectionColno).DisplayText) <> "" Then
                        dr.Item("CertificateNo") = sheet.Cells(i, 21 + NewSectionColno).DisplayText
                    Else
                        dr.Item("CertificateNo") = sheet.Cells(i, 42 + NewSectionColno).DisplayText
                    End If
                    dr.Item("TotalTDS") = Val(sheet.Cells(i, 22 + NewSectionColno).DisplayText)
                    dr.Item("LastPanOfEmployee") = sheet.Cells(i, 24 + NewSectionColno).DisplayText
                    dr.Item("LastTotalTaxDeducted") = Val(sheet.Cells(i, 25 + NewSectionColno).DisplayText)
                    dr.Item("LasttotalTaxDeposited") = Val(sheet.Cells(i, 26 + NewSectionColno).DisplayText)

                    ' Yes/Y and No/N, in any case, are normalised to Y and N. Anything else is
                    ' stored as an empty string.
                    If UCase(Trim(sheet.Cells(i, 34 + NewSectionColno).DisplayText)) = "YES" Or UCase(Trim(sheet.Cells(i, 34 + NewSectionColno).DisplayText)) = "Y" Then
                        dr.Item("whetherTDSDeducted") = "Y"
                    ElseIf UCase(Trim(sheet.Cells(i, 34 + NewSectionColno).DisplayText)) = "NO" Or UCase(Trim(sheet.Cells(i, 34 + NewSectionColno).DisplayText)) = "N" Then
                        dr.Item("whetherTDSDeducted") = "N"
                    Else
                        dr.Item("whetherTDSDeducted") = ""
                    End If
                    dr.Item("ChallanNumberforFG") = sheet.Cells(i, 35 + NewSectionColno).DisplayText
                    dr.Item("DateofPaymentforFG") = sheet.Cells(i, 36 + NewSectionColno).DisplayText
                    ' Non-resident status prefers column 43 and falls back to column 42 only when
                    ' column 43 is neither yes nor no. Column 42 is also the certificate fallback
                    ' above.
                    If UCase(Trim(sheet.Cells(i, 43 + NewSectionColno).DisplayText)) = "YES" Or UCase(Trim(sheet.Cells(i, 43 + NewSectionColno).DisplayText)) = "Y" Then
                        dr.Item("CollecteeNonResident") = "Y"
                    ElseIf UCase(Trim(sheet.Cells(i, 43 + NewSectionColno).DisplayText)) = "NO" Or UCase(Trim(sheet.Cells(i, 43 + NewSectionColno).DisplayText)) = "N" Then
                        dr.Item("CollecteeNonResident") = "N"
                    ElseIf UCase(Trim(sheet.Cells(i, 42 + NewSectionColno).DisplayText)) = "YES" Or UCase(Trim(sheet.Cells(i, 42 + NewSectionColno).DisplayText)) = "Y" Then
                        dr.Item("CollecteeNonResident") = "Y"
                    ElseIf UCase(Trim(sheet.Cells(i, 42 + NewSectionColno).DisplayText)) = "NO" Or UCase(Trim(sheet.Cells(i, 42 + NewSectionColno).DisplayText)) = "N" Then
                        dr.Item("CollecteeNonResident") = "N"
                    Else
                        dr.Item("CollecteeNonResident") = ""
                    End If
                    If UCase(Trim(sheet.Cells(i, 44 + NewSectionColno).DisplayText)) = "YES" Or UCase(Trim(sheet.Cells(i, 44 + NewSectionColno).DisplayText)) = "Y" Then
                        dr.Item("Permanent_Establishment_India") = "Y"
                    ElseIf UCase(Trim(sheet.Cells(i, 44 + NewSectionColno).DisplayText)) = "NO" Or UCase(Trim(sheet.Cells(i, 44 + NewSectionColno).DisplayText)) = "N" Then
                        dr.Item("Permanent_Establishment_India") = "N"
                    Else
                        dr.Item("Permanent_Establishment_India") = ""
                    End If
                    ' Unlike the other yes/no fields, 115BAC defaults to N rather than blank when
                    ' the cell is empty or unrecognised.
                    If sheet.Cells(i, 45 + NewSectionColno).DisplayText.Trim.ToUpper = "YES" Or sheet.Cells(i, 45 + NewSectionColno).DisplayText.Trim.ToUpper = "Y" Then
                        dr.Item("TAXATION_115BAC") = "Y"
                    Else
                        dr.Item("TAXATION_115BAC") = "N"
                    End If

                    DT_DeducteeDetails.Rows.Add(dr)

                End If

                iDeducteeInfo = iDeducteeInfo + 1
                ' Runs for every visited row, so the UI stays responsive even across runs of
                ' skipped rows.
                CoWaitForMultipleHandles(0, 0, 1, waitHandles, jobindex)
            Next

            ' BottomRowIndex is never negative, so MaxRowCount is at least 100 and AcceptChanges
            ' always runs here. It marks every added row as Unchanged.
            If MaxRowCount > 0 Then
                DT_DeducteeDetails.AcceptChanges()
            End If
            workbook.EndUpdate()
            isUpdating = False

            ' dlTotalNoDeductee comes from elsewhere in the form. If it is still zero but the
            ' first data row has section, name and PAN filled, at least one deductee is counted.
            If dlTotalNoDeductee = 0 AndAlso (Trim(sheet.Cells(2, 0).DisplayText.ToString) <> "" And Trim(sheet.Cells(2, 4 + NewSectionColno).DisplayText.ToString) <> "" And Trim(sheet.Cells(2, 2 + NewSectionColno).DisplayText.ToString) <> "") Then
                dlTotalNoDeductee = 1
            End If
            Dim dv As New DataView(DT_DeducteeDetails)
            CreateLog("Filling in Deductee27EQ_Datatable.. End", "Excel 27EQ", "FillDeductee27EQ_Data")
            ' A missing deductee does not stop processing. It raises TotalError and shows a
            ' message, leaving the caller to decide.
            If dlTotalNoDeductee < 1 Then
                TotalError = TotalError + 1
                MsgBox(" Their should be atleast one Deductee ", MsgBoxStyle.Information, " No Data Available ")
            End If
        Catch ex As Exception
            ' FinishWaiting is called only on this error path. On the normal path the wait display
            ' is still showing when the method returns.
            If isUpdating Then workbook.EndUpdate()
            FinishWaiting()
            CreateLog(ex, Me.Name, "FillDeductee27EQ_Data")
            MsgBox(ex.Message.ToString)
        End Try
    End Sub
#End Region

End Class
