' Turns zero-TDS deductee rows of the shared DT_DeducteeDetails table into delimited "DD" detail
' records and streams them to the shared writer sw_txt. CreateNilDeducteeDetail27EQ filters the
' rows and sets the shared isChallanWithNil flag when any non-MODIFY zero-TDS row exists. It then
' builds one line per row in one of two field layouts, chosen by AccYear. Each line takes its
' number from the shared iLineCount and its batch from CountBatchNumber, and its fields pass
' through the shared D1 to D53 fields before being joined. With Option Strict Off, the late-bound
' Item values are compared directly with strings and numbers and converted at run time.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.DeviceIO
Imports DevExpress.XtraSpreadsheet.Menu.Implementation
Imports System.Data.OleDb
Imports Microsoft.Office.Interop
Imports excel = Microsoft.Office.Interop.Excel
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility
Imports Excel8 = Microsoft.Office.Interop.Excel
Imports System.Data.SqlClient
Imports Scripting
Imports System.Security.Cryptography
Imports Microsoft.VisualBasic.ApplicationServices
Imports GalreRenBase
Imports ConsoleApp2
Imports System.Text
Imports DevExpress.Utils.Text
Imports DevExpress.Utils
Imports Microsoft.SqlServer
Imports Microsoft.Expression.Encoder
Imports NPOI.OpenXmlFormats
Imports DevExpress.Utils.Serializing.Helpers
Imports System.Drawing
Imports DevExpress.Utils.Drawing
Imports System.Linq
Imports System.Timers
Imports ServiceStack
Imports System.Web.UI
Imports DevExpress.CodeParser
Imports System.Data.Sql
Imports BuildExcel.tdsReview.Excel
Imports DevExpress.XtraPrinting.Shape.Native
Imports DevExpress.Utils.Serialization
Imports DevExpress.Export.Xl
Imports GalreRenSoftware.GalreRenGateway
Imports System.Web
Imports BuildExcel.tdsReview.Form
Imports CookComputing.XmlRpc
Imports DevExpress.Services.Implementation
Imports System.Deployment.Internal
Imports Microsoft.Office.Interop.Excel
Imports DocumentFormat.OpenXml.Drawing

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region " Web-e-Tds "

#Region " e-Tds Return Preparation For Financial Year 2011-2012 "

#Region " Form 27Q "

#Region " Annexure-II Deductee Import And Export Begin "

#Region "Annexure-II Deductee Import Cell Value Save Start"

    ''' <summary>
    ''' Returns what is left in the builder after the final flush. That flush clears it, so the
    ''' result is an empty string on success and Nothing after an error, and the records reach the
    ''' file only through sw_txt. RecordNumber is written as the record number of every line, and
    ''' DeducteeSRNo seeds the serial numbers given to ADD rows.
    ''' </summary>
    Private Function CreateNilDeducteeDetail27EQ(ChallanNo As Double, RecordNumber As Double, AccYear As String, DeducteeSRNo As Double) As String
        Dim buildstring As New StringBuilder
        Dim fso As New FileSystemObject
        ' Counts the rows appended since the last flush; it starts at 0 and drives the 10000-row
        ' batching at the end of the loop.
        Dim g As Double
        Dim tmpStr As String
        ' Local copy of DeducteeSRNo, advanced once per ADD row, so the caller's value does not
        ' change. For example, a seed of 5 with two ADD rows writes serials 6 and 7.
        Dim DeducteeSerailNo = DeducteeSRNo
        ' Rows to write: ADD or MODIFY changes with challan serial 0 and zero TDS. The query is
        ' lazy and is evaluated when the Try loop enumerates it, so an exception from Field(Of
        ' Decimal) on a DBNull value is raised there, inside the Try.
        Dim NilChallanRows = From P In DT_DeducteeDetails Where (P.Field(Of String)("TypeofChange") = "MODIFY" Or P.Field(Of String)("TypeofChange") = "ADD") And (P.Field(Of Decimal)("ChallanSerialNo") = 0 And P.Field(Of Decimal)("TDS") = 0) Select P
        ' Non-MODIFY rows with zero TDS, used only to set isChallanWithNil. This query is
        ' enumerated before the Try, so a DBNull TDS here propagates to the caller instead of
        ' reaching the message box.
        Dim NilDeducteeRows = From D In DT_DeducteeDetails Where D.Field(Of String)("TypeofChange") <> "MODIFY" And D.Field(Of Decimal)("TDS") = 0 Select D
        ''Write Nil Challan Deductee Records For Annexure_II
        For Each dw In NilDeducteeRows
            ' The first matching row sets the shared flag and stops the scan; when no row matches,
            ' the flag keeps whatever value it already had.
            If dw.Item("TDS") = 0 Then
                isChallanWithNil = True
                Exit For
            End If
        Next
        ' Any exception, such as an empty required date, ends the loop and is shown to the user;
        ' the function then returns Nothing, and batches already passed to sw_txt stay written.
        Try
            'Skip the record which have more than 0 TDS Value
            For Each Part1Row In NilChallanRows
                ' Concatenating with an empty string turns DBNull into empty text, and Val of that
                ' gives 0, so such rows are not skipped.
                If Val("" & Part1Row.Item("TDS")) > 0 Then
                    Continue For
                End If

                ' Reset for each row; every field of the record is appended to this string in
                ' output order.
                tmpStr = ""
                ' Accounting years 2026 and later use the first layout. Val turns a non-numeric
                ' AccYear into 0, which selects the older layout.
                If Val(AccYear) >= 2026 Then
                    ' This layout advances the shared line counter before use.
                    iLineCount = iLineCount + 1
                    ' The line number runs across the whole output, so records written earlier
                    ' keep the numbering continuous; if iLineCount is 41 on entry, the first
                    ' record here gets 42.
                    D1 = iLineCount
                    tmpStr = tmpStr & D1 & AddDelimiter()

                    D2 = "DD"
                    tmpStr = tmpStr & D2 & AddDelimiter()

                    D3 = CountBatchNumber
                    tmpStr = tmpStr & D3 & AddDelimiter()

                    ' In this layout the deductee serial comes fourth and the record number fifth,
                    ' the reverse of the older layout. ADD rows take the next local serial; other
                    ' rows keep their stored SerialNo.
                    If Part1Row.Item("TypeofChange") = "ADD" Then
                        DeducteeSerailNo = DeducteeSerailNo + 1
                        D4 = DeducteeSerailNo
                    Else
                        D4 = Part1Row.Item("SerialNo")
                    End If
                    tmpStr = tmpStr & D4 & AddDelimiter()

                    D5 = RecordNumber
                    tmpStr = tmpStr & D5 & AddDelimiter()

                    ' The change type is written as U, D or A.
                    If Part1Row.Item("TypeofChange") = "MODIFY" Then
                        D6 = "U"
                        tmpStr = tmpStr & D6 & AddDelimiter()
                    ElseIf Part1Row.Item("TypeofChange") = "DELETE" Then
                        D6 = "D"
                        tmpStr = tmpStr & D6 & AddDelimiter()
                    ElseIf Part1Row.Item("TypeofChange") = "ADD" Then
                        D6 = "A"
                        tmpStr = tmpStr & D6 & AddDelimiter()
                    End If

                    'Permanent Account Number Of Old Deductee Code, It Will Be Blank For Add Record
                    If Part1Row.Item("TypeofChange") = "ADD" Then
                        D7 = ""
                    ElseIf Part1Row.Item("TypeofChange") = "MODIFY" Then
                        ' MODIFY rows report their previous PAN, trimmed and upper-cased.
                        D7 = "" & Part1Row.Item("LastPanOfEmployee").Trim.ToUpper
                    ElseIf PANAvailableinC5(SpaceReplace(Part1Row.Item("PermanentAccountNumber"))) = True Then
                        ' Other change types use the current PAN when PANAvailableinC5 accepts it
                        ' after SpaceReplace, and otherwise the previous PAN.
                        D7 = SpaceReplace(Part1Row.Item("PermanentAccountNumber")).Trim.ToUpper
                    Else
                        D7 = "" & Part1Row.Item("LastPanOfEmployee").Trim.ToUpper
                    End If
                    tmpStr = tmpStr & D7 & AddDelimiter()

                    'PAN ALLOTED BY INCOME TAX DEPARTMENT Of New Deductee Code
                    If PANAvailableinC5(SpaceReplace(Part1Row.Item("PermanentAccountNumber"))) = True Then
                        ' The new PAN falls back to LastPanOfEmployee when PANAvailableinC5 does
                        ' not accept the current value.
                        D8 = SpaceReplace(Part1Row.Item("PermanentAccountNumber")).Trim.ToUpper
                    Else
                        D8 = "" & Part1Row.Item("LastPanOfEmployee").Trim.ToUpper
                    End If
                    tmpStr = tmpStr & D8 & AddDelimiter()

                    'Name Of Deductee
                    If Part1Row.Item("TypeofChange") = "DELETE" Then
                        D9 = ""
                    Else
                        ' ReplaceSplChr is applied to the name before it is written.
                        D9 = ReplaceSplChr("" & Part1Row.Item("NameOfDeductee"))
                    End If
                    tmpStr = tmpStr & D9 & AddDelimiter()


                    'Amount Of Payment Made
                    D10 = ""
                    ' These five columns stay empty in this layout; the payment, deducted and
                    ' deposited amounts are written later in D20, D24 and D25.
                    tmpStr = tmpStr & D10 & AddDelimiter()

                    'Total Tax Deducted
                    D11 = ""
                    tmpStr = tmpStr & D11 & AddDelimiter()

                    'Total Tax Deposited
                    D12 = ""
                    tmpStr = tmpStr & D12 & AddDelimiter()

                    'Sr.No. Of Challan CUm Book Entry Statement
                    D13 = ""
                    tmpStr = tmpStr & D13 & AddDelimiter()

                    'Issuance Of Certificate
                    D14 = ""
                    tmpStr = tmpStr & D14 & AddDelimiter()

                    ' The section goes here in this layout, while the older layout writes it next
                    ' to the certificate number near the end.
                    D15 = Trim(Part1Row.Item("section"))
                    tmpStr = tmpStr & D15 & AddDelimiter()
                    D16 = ""
                    tmpStr = tmpStr & D16 & AddDelimiter()
                    D17 = ""
                    tmpStr = tmpStr & D17 & AddDelimiter()
                    ' The fixed flag Y is written for every record in this layout.
                    D18 = "Y"
                    tmpStr = tmpStr & D18 & AddDelimiter()

                    If Part1Row.Item("TypeofChange") = "DELETE" Then
                        D19 = ""
                        tmpStr = tmpStr & D19 & AddDelimiter()
                    Else
                        ' CDate raises an exception on an empty or non-date value, so non-DELETE
                        ' rows need DateOnWhichAmountPaid; the Catch then ends the run.
                        D19 = DateToText(CDate("" & Part1Row.Item("DateOnWhichAmountPaid")))
                        tmpStr = tmpStr & D19 & AddDelimiter()
                    End If

                    If Part1Row.Item("TypeofChange") = "DELETE" Then
                        D20 = ""
                        tmpStr = tmpStr & D20 & AddDelimiter()
                    Else
                        ' Two decimals with a leading zero, no parentheses and no digit grouping:
                        ' 1234.5 gives 1234.50 and 0.5 gives 0.50; Val turns a blank value into
                        ' 0.00.
                        D20 = FormatNumber(Val("" & Part1Row.Item("AmountofPaymentCredit")), 2, TriState.True, TriState.False, TriState.False)
                        tmpStr = tmpStr & D20 & AddDelimiter()
                    End If

                    D21 = DBNullToStr(Part1Row.Item("GrossingUpIndicator"))
                    tmpStr = tmpStr & D21 & AddDelimiter()
                    D22 = ""
                    tmpStr = tmpStr & D22 & AddDelimiter()
                    D23 = ""
                    tmpStr = tmpStr & D23 & AddDelimiter()
                    D24 = FormatNumber(Val("" & Part1Row.Item("TotalAmountOfTaxDeducted")), 2, TriState.True, TriState.False, TriState.False)
                    tmpStr = tmpStr & D24 & AddDelimiter()

                    If Part1Row.Item("TypeofChange") = "ADD" Then
                        ' ADD rows go through Val, so a blank deposit becomes 0.00.
                        D25 = FormatNumber(Val("" & Part1Row.Item("TotalTaxDeposited")), 2, TriState.True, TriState.False, TriState.False)
                        tmpStr = tmpStr & D25 & AddDelimiter()
                    Else
                        ' Other rows format the raw text, so the value must be numeric; a blank
                        ' raises an exception that the Catch reports.
                        D25 = FormatNumber("" & Part1Row.Item("TotalTaxDeposited"), 2, TriState.True, TriState.False, TriState.False)
                        tmpStr = tmpStr & D25 & AddDelimiter()
                    End If

                    If Part1Row.Item("TypeofChange") = "ADD" Then
                        D26 = ""
                        tmpStr = tmpStr & D26 & AddDelimiter()
                    Else
                        ' The previous tax deducted is written only for changes to existing
                        ' records; ADD rows leave it empty.
                        D26 = FormatNumber(Val("" & Part1Row.Item("LastTotalTaxDeducted")), 2, TriState.True, TriState.False, TriState.False)
                        tmpStr = tmpStr & D26 & AddDelimiter()
                    End If

                    If Part1Row.Item("TypeofChange") = "DELETE" Then
                        D27 = ""
                    Else
                        ' Unlike the payment date, a missing deduction date is allowed here and
                        ' leaves the field empty.
                        If Part1Row.Item("DateOnWhicheTaxDeducted").ToString <> "" Then
                            D27 = DateToText(CDate("" & Part1Row.Item("DateOnWhicheTaxDeducted")))
                        Else
                            D27 = ""
                        End If
                    End If
                    tmpStr = tmpStr & D27 & AddDelimiter()

                    If Part1Row.Item("TypeofChange") = "DELETE" Then
                        D28 = ""
                        tmpStr = tmpStr & D28 & AddDelimiter()
                    Else
                        ' The rate keeps four decimals, so 10 becomes 10.0000.
                        D28 = FormatNumber(Val("" & Part1Row.Item("RateAtWhichTaxDeducted")), 4, TriState.True, TriState.False, TriState.False)
                        tmpStr = tmpStr & D28 & AddDelimiter()
                    End If

                    D29 = ""
                    tmpStr = tmpStr & D29 & AddDelimiter()
                    D30 = ""
                    tmpStr = tmpStr & D30 & AddDelimiter()
                    D31 = ""
                    tmpStr = tmpStr & D31 & AddDelimiter()

                    'Reason ForNon Deduction / Lower Deduction
                    If D6 = "D" Then
                        ' For deletions, reason codes A, B and Y are dropped, compared without
                        ' regard to case; any other code is written as stored.
                        If UCase("" & Part1Row.Item("ReasonForNonDeduction")) = "A" Or UCase("" & Part1Row.Item("ReasonForNonDeduction")) = "B" Or UCase("" & Part1Row.Item("ReasonForNonDeduction")) = "Y" Then
                            D32 = ""
                        Else
                            D32 = "" & Part1Row.Item("ReasonForNonDeduction")
                        End If
                    Else
                        D32 = "" & Part1Row.Item("ReasonForNonDeduction")
                    End If
                    tmpStr = tmpStr & D32 & AddDelimiter()


                    'Certificate No.
                    If AccYear > 2012 Then
                        ' The certificate number is written only when AccYear is above 2012;
                        ' DELETE rows leave it empty.
                        If Part1Row.Item("TypeofChange") = "DELETE" Then
                            D33 = ""
                        Else
                            D33 = Part1Row.Item("CertificateNo")
                        End If
                    Else
                        D33 = ""
                    End If
                    tmpStr = tmpStr & D33 & AddDelimiter()

                    D34 = ""
                    tmpStr = tmpStr & D34 & AddDelimiter()
                    D35 = ""
                    tmpStr = tmpStr & D35 & AddDelimiter()
                    D36 = ""
                    tmpStr = tmpStr & D36 & AddDelimiter()
                    D37 = ""
                    tmpStr = tmpStr & D37 & AddDelimiter()
                    D38 = ""
                    tmpStr = tmpStr & D38 & AddDelimiter()
                    D39 = ""
                    tmpStr = tmpStr & D39 & AddDelimiter()
                    D40 = ""
                    tmpStr = tmpStr & D40 & AddDelimiter()

                    D41 = ""
                    tmpStr = tmpStr & D41 & AddDelimiter()
                    If Part1Row.Item("TypeofChange") = "ADD" Then
                        D42 = ""
                        tmpStr = tmpStr & D42 & AddDelimiter()
                    Else
                        ' The previous deposited tax also formats raw text, so non-ADD rows need a
                        ' numeric LasttotalTaxDeposited.
                        D42 = FormatNumber("" & Part1Row.Item("LasttotalTaxDeposited"), 2, TriState.True, TriState.False, TriState.False)
                        tmpStr = tmpStr & D42 & AddDelimiter()
                    End If
                    D43 = ""
                    tmpStr = tmpStr & D43 & AddDelimiter()
                    D44 = ""
                    tmpStr = tmpStr & D44 & AddDelimiter()

                    D45 = ""
                    ' From D45 on, values are joined without delimiters, so this layout's record
                    ' ends without the trailing delimiter that the older layout writes after D53.
                    tmpStr = tmpStr + D45
                    tmpStr = tmpStr + D46
                    tmpStr = tmpStr + D47
                    tmpStr = tmpStr + D48
                    tmpStr = tmpStr + D49
                    tmpStr = tmpStr + D50
                    tmpStr = tmpStr + D51
                    tmpStr = tmpStr + D52
                    ' xplaceHidetxt is applied to the whole record before the line break is added.
                    tmpStr = xplaceHidetxt(tmpStr) & System.Environment.NewLine
                Else
                    ' Older layout: the line numbering is the same, but the record number comes
                    ' fourth and the deductee serial fifth.
                    iLineCount = iLineCount + 1
                    D1 = iLineCount
                    tmpStr = tmpStr & D1 & AddDelimiter()

                    D2 = "DD"
                    tmpStr = tmpStr & D2 & AddDelimiter()

                    D3 = CountBatchNumber
                    tmpStr = tmpStr & D3 & AddDelimiter()

                    D4 = RecordNumber
                    tmpStr = tmpStr & D4 & AddDelimiter()

                    If Part1Row.Item("ChallanSerialNo") = 8 Or Part1Row.Item("ChallanSerialNo") = 9 Then
                        If Part1Row.Item("TypeofChange") = "ADD" Then
                        End If
                    End If

                    If Part1Row.Item("TypeofChange") = "ADD" Then
                        DeducteeSerailNo = DeducteeSerailNo + 1
                        D5 = DeducteeSerailNo
                    Else
                        D5 = Part1Row.Item("SerialNo")
                    End If


                    tmpStr = tmpStr & D5 & AddDelimiter()

                    If Part1Row.Item("TypeofChange") = "MODIFY" Then
                        D6 = "U"
                        tmpStr = tmpStr & D6 & AddDelimiter()
                    ElseIf Part1Row.Item("TypeofChange") = "DELETE" Then
                        D6 = "D"
                        tmpStr = tmpStr & D6 & AddDelimiter()
                    ElseIf Part1Row.Item("TypeofChange") = "ADD" Then
                        D6 = "A"
                        tmpStr = tmpStr & D6 & AddDelimiter()
                    End If

                    'Flag To Identify Personal Information Change
                    D7 = ""
                    tmpStr = tmpStr & D7 & AddDelimiter()

                    'Deductee Code
                    If Part1Row.Item("TypeofChange") = "DELETE" Then
                        D8 = ""
                        tmpStr = tmpStr & D8 & AddDelimiter()
                    Else
                        ' DeducteeCode is written as stored for non-DELETE rows.
                        D8 = Part1Row.Item("DeducteeCode")
                        tmpStr = tmpStr & D8 & AddDelimiter()
                    End If

                    If Part1Row.Item("TypeofChange") = "ADD" Then
                        D9 = ""
                        tmpStr = tmpStr & D9 & AddDelimiter()
                    Else
                        ' The old PAN is written without the trim and upper-casing that the newer
                        ' layout applies.
                        If PANAvailableinC5(SpaceReplace(Part1Row.Item("PermanentAccountNumber"))) = True Then
                            D9 = SpaceReplace(Part1Row.Item("PermanentAccountNumber"))
                        Else
                            D9 = "" & Part1Row.Item("LastPanOfEmployee")
                        End If
                        tmpStr = tmpStr & D9 & AddDelimiter()
                    End If

                    'PAN ALLOTED BY INCOME TAX DEPARTMENT Of New Deductee Code
                    If Part1Row.Item("TypeofChange") = "ADD" Then
                        ' Both branches write the current PAN after SpaceReplace.
                        D10 = SpaceReplace(Part1Row.Item("PermanentAccountNumber"))
                    Else
                        D10 = SpaceReplace(Part1Row.Item("PermanentAccountNumber"))
                    End If
                    tmpStr = tmpStr & D10 & AddDelimiter()

                    'Last PAN Allotted By Income Tax Department Of Old Deductee Code
                    If Part1Row.Item("TypeofChange") = "ADD" Then
                        D11 = ""
                    Else
                        ' AddZero with width 10 is applied to the previous PAN reference number.
                        D11 = AddZero("" & Part1Row.Item("LstPartyEmpPANRefNo"), 10)
                    End If
                    tmpStr = tmpStr & D11 & AddDelimiter()

                    'Reference Number Issued By Income Tax Department for Deductee PAN CAF Form
                    If Part1Row.Item("TypeofChange") = "ADD" Or Part1Row.Item("TypeofChange") = "MODIFY" Then
                        ' ADD and MODIFY rows write the current PAN reference. DELETE rows write
                        ' the previous one only when it is present. Any other type writes the
                        ' current one only when a previous one exists.
                        D12 = AddZero(Part1Row.Item("PanRefNo"), 10)
                    Else
                        If Part1Row.Item("TypeofChange") = "DELETE" Then
                            If Len("" & Part1Row.Item("LstPartyEmpPANRefNo")) > 0 Then
                                D12 = AddZero("" & Part1Row.Item("LstPartyEmpPANRefNo"), 10)
                            Else
                                D12 = ""
                            End If
                        Else
                            If Len(Trim("" & Part1Row.Item("LstPartyEmpPANRefNo"))) > 0 Then
                                D12 = AddZero(Part1Row.Item("PanRefNo"), 10)
                            Else
                                D12 = ""
                            End If
                        End If
                    End If
                    tmpStr = tmpStr & D12 & AddDelimiter()

                    'Name Of Deductee
                    If Part1Row.Item("TypeofChange") = "DELETE" Then
                        D13 = ""
                        tmpStr = tmpStr & D13 & AddDelimiter()
                    Else
                        D13 = ReplaceSplChr("" & Part1Row.Item("NameOfDeductee"))
                        tmpStr = tmpStr & D13 & AddDelimiter()
                    End If

                    ' TDS is zero for every row the query selects, so this column is written as
                    ' 0.00.
                    D14 = FormatNumber(Val("" & Part1Row.Item("TDS")), 2, TriState.True, TriState.False, TriState.False)
                    tmpStr = tmpStr & D14 & AddDelimiter()

                    'Surcharge
                    'Surcharge Amount In Ready Reckoner
                    D15 = FormatNumber(Val("" & Part1Row.Item("Surcharge")), 2, TriState.True, TriState.False, TriState.False)
                    tmpStr = tmpStr & D15 & AddDelimiter()

                    'Education CESS Amount In Ready Reckoner
                    D16 = FormatNumber(Val("" & Part1Row.Item("EducationCess")), 2, TriState.True, TriState.False, TriState.False)
                    tmpStr = tmpStr & D16 & AddDelimiter()

                    'Total TDS Deposited
                    D17 = FormatNumber(Val("" & Part1Row.Item("TotalAmountOfTaxDeducted")), 2, TriState.True, TriState.False, TriState.False)
                    tmpStr = tmpStr & D17 & AddDelimiter()

                    'Last Total TDS Deposited
                    If Part1Row.Item("TypeofChange") = "ADD" Then
                        D18 = ""
                        tmpStr = tmpStr & D18 & AddDelimiter()
                    Else
                        D18 = FormatNumber(Val("" & Part1Row.Item("LastTotalTaxDeducted")), 2, TriState.True, TriState.False, TriState.False)
                        tmpStr = tmpStr & D18 & AddDelimiter()
                    End If

                    'Total TDS Paid
                    If Part1Row.Item("TypeofChange") = "ADD" Then
                        D19 = FormatNumber(Val("" & Part1Row.Item("TotalTaxDeposited")), 2, TriState.True, TriState.False, TriState.False)
                        tmpStr = tmpStr & D19 & AddDelimiter()
                    Else
                        D19 = FormatNumber("" & Part1Row.Item("TotalTaxDeposited"), 2, TriState.True, TriState.False, TriState.False)
                        tmpStr = tmpStr & D19 & AddDelimiter()
                    End If

                    'Last Total TDS Paid
                    If Part1Row.Item("TypeofChange") = "ADD" Then
                        D20 = ""
                        tmpStr = tmpStr & D20 & AddDelimiter()
                    Else
                        ' This also formats raw text, so non-ADD rows need a numeric
                        ' LasttotalTaxDeposited.
                        D20 = FormatNumber("" & Part1Row.Item("LasttotalTaxDeposited"), 2, TriState.True, TriState.False, TriState.False)
                        tmpStr = tmpStr & D20 & AddDelimiter()
                    End If

                    If Part1Row.Item("TypeofChange") = "DELETE" Then
                        D21 = ""
                    Else
                        D21 = FormatNumber(Val("" & Part1Row.Item("TotalValueofPurchases")), 2, TriState.True, TriState.False, TriState.False)
                    End If
                    tmpStr = tmpStr & D21 & AddDelimiter()

                    If Part1Row.Item("TypeofChange") = "DELETE" Then
                        D22 = ""
                        tmpStr = tmpStr & D22 & AddDelimiter()
                    Else
                        D22 = FormatNumber(Val("" & Part1Row.Item("AmountofPaymentCredit")), 2, TriState.True, TriState.False, TriState.False)
                        tmpStr = tmpStr & D22 & AddDelimiter()
                    End If

                    If Part1Row.Item("TypeofChange") = "DELETE" Then
                        D23 = ""
                        tmpStr = tmpStr & D23 & AddDelimiter()
                    Else
                        ' This date is required for non-DELETE rows; an empty value raises an
                        ' exception that is caught below.
                        D23 = DateToText(CDate("" & Part1Row.Item("DateOnWhichAmountPaid")))
                        tmpStr = tmpStr & D23 & AddDelimiter()
                    End If

                    If Part1Row.Item("TypeofChange") = "DELETE" Then
                        D24 = ""
                        tmpStr = tmpStr & D24 & AddDelimiter()
                    Else
                        ' The deduction date is written only when the formatted total in D17 is
                        ' positive. For example, 0.00 leaves it empty, so the date is then not
                        ' required. Val can read the formatted text back because no digit grouping
                        ' is used.
                        If Val(D17) > 0 Then
                            D24 = DateToText(CDate("" & Part1Row.Item("DateOnWhicheTaxDeducted")))
                        Else
                            D24 = ""
                        End If
                        tmpStr = tmpStr & D24 & AddDelimiter()
                    End If

                    D25 = ""
                    tmpStr = tmpStr & D25 & AddDelimiter()

                    If Part1Row.Item("TypeofChange") = "DELETE" Then
                        D26 = ""
                        tmpStr = tmpStr & D26 & AddDelimiter()
                    Else
                        D26 = FormatNumber(Val("" & Part1Row.Item("RateAtWhichTaxDeducted")), 4, TriState.True, TriState.False, TriState.False)
                        tmpStr = tmpStr & D26 & AddDelimiter()
                    End If

                    D27 = ""
                    tmpStr = tmpStr & D27 & AddDelimiter()

                    'Applicable Only For Constitution Of Deductee Code - 03 In AY 2011-12 And Constitution Of Deductee Code - 09 From AY 2012-13
                    If AccYear > 2012 Then
                        D28 = ""
                        tmpStr = tmpStr & D28 & AddDelimiter()
                    Else
                        If Part1Row.Item("TypeofChange") = "DELETE" Then
                            D28 = ""
                            tmpStr = tmpStr & D28 & AddDelimiter()
                        Else
                            D28 = "" & Part1Row.Item("paidByCashCheque")
                            tmpStr = tmpStr & D28 & AddDelimiter()
                        End If
                    End If

                    D29 = ""
                    tmpStr = tmpStr & D29 & AddDelimiter()

                    'Reason ForNon Deduction / Lower Deduction
                    If D6 = "D" Then
                        If UCase("" & Part1Row.Item("ReasonForNonDeduction")) = "A" Or UCase("" & Part1Row.Item("ReasonForNonDeduction")) = "B" Or UCase("" & Part1Row.Item("ReasonForNonDeduction")) = "Y" Then
                            D30 = ""
                        Else
                            D30 = "" & Part1Row.Item("ReasonForNonDeduction")
                        End If
                    Else
                        D30 = "" & Part1Row.Item("ReasonForNonDeduction")
                    End If

                    tmpStr = tmpStr & D30 & AddDelimiter()

                    'Residental Status Of Deductee
                    If AccYear >= 2017 Then
                        ' From 2017, the residential status is filled in only for the placeholder
                        ' PAN values PANAPPLIED, PANINVALID and PANNOTAVBL; otherwise both columns
                        ' are empty.
                        If Part1Row.Item("PermanentAccountNumber") = "PANAPPLIED" Or Part1Row.Item("PermanentAccountNumber") = "PANINVALID" Or Part1Row.Item("PermanentAccountNumber") = "PANNOTAVBL" Then
                            ' The permanent establishment value is written only for a non-resident
                            ' Y; any other status writes the status with an empty second column.
                            If Trim("" & Part1Row.Item("CollecteeNonResident")) = "Y" Then
                                D31 = Trim("" & Part1Row.Item("CollecteeNonResident"))
                                D32 = Trim("" & Part1Row.Item("Permanent_Establishment_India"))
                                tmpStr = tmpStr & D31 & AddDelimiter()
                                tmpStr = tmpStr & D32 & AddDelimiter()
                            Else
                                D31 = Trim("" & Part1Row.Item("CollecteeNonResident"))
                                D32 = ""
                                tmpStr = tmpStr & D31 & AddDelimiter()
                                tmpStr = tmpStr & D32 & AddDelimiter()
                            End If
                        Else
                            D31 = ""
                            tmpStr = tmpStr & D31 & AddDelimiter()
                            D32 = ""
                            tmpStr = tmpStr & D32 & AddDelimiter()
                        End If
                    Else
                        D31 = ""
                        tmpStr = tmpStr & D31 & AddDelimiter()
                        D32 = ""
                        tmpStr = tmpStr & D32 & AddDelimiter()
                    End If

                    'Certificate No.
                    If AccYear > 2012 Then
                        If Part1Row.Item("TypeofChange") = "DELETE" Then
                            D33 = ""
                            D34 = ""
                        Else
                            ' In this layout the section and certificate number sit together in
                            ' D33 and D34. Both are blank up to 2012 and for deletions.
                            D33 = Trim(Part1Row.Item("section"))
                            D34 = Part1Row.Item("CertificateNo")
                        End If
                    Else
                        D33 = ""
                        D34 = ""
                    End If
                    tmpStr = tmpStr & D33 & AddDelimiter()
                    tmpStr = tmpStr & D34 & AddDelimiter()

                    'Whether TDS Deposited By Deductor
                    If Trim("" & Part1Row.Item("ReasonForNonDeduction")).ToUpper = "F" Or Trim("" & Part1Row.Item("ReasonForNonDeduction")).ToUpper = "G" Then
                        If Trim("" & Part1Row.Item("whetherTDSDeducted")).ToUpper = "YES" Or Trim("" & Part1Row.Item("whetherTDSDeducted")).ToUpper = "Y" Then
                            D35 = "Y"
                        Else
                            D35 = "N"
                        End If
                    Else
                        D35 = ""
                    End If

                    ' The challan number and payment date depend only on whetherTDSDeducted, not
                    ' on the reason code. PreAddZero pads the challan number to width 5, and CDate
                    ' requires a valid DateofPaymentforFG.
                    If Trim("" & Part1Row.Item("whetherTDSDeducted")).ToUpper = "YES" Or Trim("" & Part1Row.Item("whetherTDSDeducted")).ToUpper = "Y" Then
                        D36 = PreAddZero(Trim("" & Part1Row.Item("ChallanNumberforFG")), 5)
                        ' Formats the date as eight digits: day, then month, then the four-digit
                        ' year.
                        Dim DateofPaymentforFG As String = CDate("" & Part1Row.Item("DateofPaymentforFG")).ToString("ddMMyyyy")
                        D37 = Replace(Replace(Replace(DateofPaymentforFG, "/", ""), "\", ""), "-", "")
                    Else
                        D36 = ""
                        D37 = ""

                    End If
                    D38 = ""

                    tmpStr = tmpStr & D35 & AddDelimiter()
                    tmpStr = tmpStr & D36 & AddDelimiter()
                    tmpStr = tmpStr & D37 & AddDelimiter()
                    tmpStr = tmpStr & D38 & AddDelimiter()

                    D39 = ""
                    D40 = ""
                    D41 = ""
                    D42 = ""

                    D43 = ""
                    D44 = ""
                    D45 = ""
                    D46 = ""
                    D47 = ""
                    D48 = ""

                    ' TAXATION_115BAC is written from 2023 on; earlier years leave it empty.
                    If AccYear >= 2023 Then
                        D49 = Trim("" & Part1Row.Item("TAXATION_115BAC"))
                    Else
                        D49 = ""
                    End If


                    D50 = ""
                    D51 = ""
                    D52 = ""
                    D53 = ""
                    tmpStr = tmpStr & D39 & AddDelimiter()
                    tmpStr = tmpStr & D40 & AddDelimiter()
                    tmpStr = tmpStr & D41 & AddDelimiter()
                    tmpStr = tmpStr & D42 & AddDelimiter()
                    tmpStr = tmpStr & D43 & AddDelimiter()
                    tmpStr = tmpStr & D44 & AddDelimiter()
                    tmpStr = tmpStr & D45 & AddDelimiter()
                    tmpStr = tmpStr & D46 & AddDelimiter()
                    tmpStr = tmpStr & D47 & AddDelimiter()
                    tmpStr = tmpStr & D48 & AddDelimiter()
                    tmpStr = tmpStr & D49 & AddDelimiter()
                    tmpStr = tmpStr & D50 & AddDelimiter()
                    tmpStr = tmpStr & D51 & AddDelimiter()
                    tmpStr = tmpStr & D52 & AddDelimiter()

                    ' The last column is followed by a delimiter, then xplaceHidetxt is applied
                    ' and the line break added.
                    tmpStr = xplaceHidetxt(tmpStr & D53 & AddDelimiter()) & System.Environment.NewLine
                End If

                ' The record joins the current batch; nothing reaches sw_txt until a flush.
                buildstring.Append(tmpStr)

                ' The check runs after appending, so the first flush holds 10001 records: g is
                ' 10000 after the 10000th row, and row 10001 is appended before the check. Later
                ' flushes hold 10000 records each.
                If g = 10000 Then
                    g = 0
                    sw_txt.Write(buildstring)
                    buildstring.Clear()
                End If
                g = g + 1
            Next
            ' g stays between 0 and 10000, so this final flush always runs. It writes the
            ' remaining records, or an empty builder when no rows matched, and then clears the
            ' builder.
            If g <= 10000 Then
                g = 0
                sw_txt.Write(buildstring)
                buildstring.Clear()
            End If
            Return buildstring.ToString()
        Catch ex As Exception
            FinishWaiting()
            ' iLineCount was already advanced for the failing row, so the message shows that
            ' record's line number; entering at 41 and failing on the third record reports 44.
            MsgBox("Error in Collectee Details - Line No:" & iLineCount & "  , Error Type : " & ex.Message, MsgBoxStyle.OkOnly)
        End Try
    End Function
#End Region
#End Region
#End Region
#End Region

#End Region

End Class
