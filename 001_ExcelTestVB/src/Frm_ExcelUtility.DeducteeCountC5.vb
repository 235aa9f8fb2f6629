' Counts rows in DT_DeducteeDetails for one challan whose PAN changed, and turns a date into
' separator-free text.
Imports System.Data.OleDb
Imports Microsoft.Office.Interop
Imports System.Data.SqlClient
Imports ExcelTestVB.Class_Connection

Partial Public Class Frm_ExcelUtility
    Inherits Form

    Private Function getNumberOfDeducteeC5(ChallanNo As Double) As Double
        Dim DV_TestData As New DataView(DT_DeducteeDetails)
        ' A row counts only with a non-empty LastPanOfEmployee and either a PANMODIFY change or a
        ' differing PermanentAccountNumber.
        DV_TestData.RowFilter = "(TypeOfChange = 'PANMODIFY' OR PermanentAccountNumber <> LastPanOfEmployee) AND (LastPanOfEmployee <> '') And (ChallanSerialNo = " & ChallanNo & ")"
        getNumberOfDeducteeC5 = Val(DV_TestData.Count)
    End Function

    Private Function DateToText(INDate As Date) As String
        Dim TempCStr As String = CStr(INDate)
        ' CStr follows the current culture's date format, so the digit order and any time part
        ' vary by machine settings.
        TempCStr = Replace(Replace(CStr(INDate), "/", ""), "-", "")
        DateToText = TempCStr
    End Function


End Class
