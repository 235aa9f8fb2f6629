' Responds when a spreadsheet cell starts editing by reading the edited cell's row index as text.
Imports System.Data.SqlClient
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet.Model

Imports DevExpress.Spreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form



    Private Sub SpreadsheetControl1_CellBeginEdit(sender As Object, e As DevExpress.XtraSpreadsheet.SpreadsheetCellCancelEventArgs) Handles SpreadsheetControl1.CellBeginEdit
        ' The integer row index is implicitly converted to its decimal text, so index 4 becomes
        ' "4".
        Dim l_str_row As String = e.RowIndex
    End Sub
End Class
