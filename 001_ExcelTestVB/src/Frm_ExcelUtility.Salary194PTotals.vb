' Sums, validates and subtracts amounts read as display text from cells of SheetSalary194P, taking
' each column list as one comma-separated string.
Imports System.Data.SqlClient
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet
Imports ExcelTestVB.UtilityFunction

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form



    Public Function CalculateTotal194P(r As Double, c As Double, Columns As String) As Double
        ' Errors are skipped, so a failing cell read drops that term and the partial sum is still
        ' returned.
        On Error Resume Next
        Dim total As Double

        Dim strItems
        Dim i As Double
        strItems = Split(Columns, ",")
        For i = 0 To UBound(strItems)
            ' Val takes only the leading number, so "1,200" adds 1 and blank or non-numeric text
            ' adds 0.
            total = total + Val(DBNullToStr(SheetSalary194P.Cells(CInt(r), strItems(i)).DisplayText))
        Next

        CalculateTotal194P = total

    End Function
    Public Sub CheckAmountSalary_194P(r As Double, c As Double)
        CurrentVal = DBNullToStr(SheetSalary194P.Cells(CInt(r), CInt(c)).DisplayText)
        ' Empty, non-numeric or negative cells turn red; valid cells keep their existing fill.
        If Len(CurrentVal) > 0 Then
            If IsNumeric(CurrentVal) Then CurrentVal = Val(CurrentVal)
            If Not IsNumeric(CurrentVal) Then

                SheetSalary194P.Cells(CInt(r), CInt(c)).FillColor = Color.Red
                Exit Sub

            End If
            If Val(CurrentVal) < 0 Then
                SheetSalary194P.Cells(CInt(r), CInt(c)).FillColor = Color.Red
                Exit Sub
            End If

        Else
            SheetSalary194P.Cells(CInt(r), CInt(c)).FillColor = Color.Red
        End If

    End Sub


    Public Function CalculateSubstract_194P(r As Double, c As Double, Columns As String) As Double
        On Error Resume Next

        Dim strItems
        strItems = Split(Columns, ",")


        ' Returns the first listed column minus the second; with fewer than two entries the error
        ' is skipped and 0 is returned.
        CalculateSubstract_194P = Val(DBNullToStr(SheetSalary194P.Cells(r, strItems(0)).DisplayText)) - Val(DBNullToStr(SheetSalary194P.Cells(r, strItems(1)).DisplayText))

    End Function
End Class
