' Fills a protected Excel workbook for a deductor's return from in-memory data and two temporary
' CSV files. It writes the deductor and responsible-person fields, computed quarter dates and
' file-header values into "Deductor Details". It then copies each CSV's used rows into "Challan
' Details" and "Deductee Details". Each sheet is unprotected, written and re-protected in turn,
' and the workbook is then saved and closed.
Imports Microsoft.Office.Interop.Excel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Reflection

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Returns True once every sheet is written and the workbook is saved and closed. On any
    ''' exception it shows the message and returns False, leaving whatever was already written
    ''' unsaved.
    ''' </summary>
    Private Function ImportCSVfile() As Boolean
        Try
            Dim CSVfilepath As String
            Dim ExcelSheetName As String = "Deductor Details"

            ' Holds the used-row count of whichever CSV is currently open, which sets the height
            ' of the copy range.
            Dim OpLIne As Double

            ' GetObject binds through COM to the workbook file named by the form-level FileName.
            Dim ObjworkBook As Workbook = GetObject(FileName)
            Dim ObjworkS As Worksheet = ObjworkBook.Sheets(ExcelSheetName)
            ' Both the workbook and the sheet must be unprotected before cells can be written; the
            ' sheet is protected again once its writes are done.
            ObjworkBook.Unprotect("<SHEET-PASSWORD>")
            ObjworkS.Unprotect("<SHEET-PASSWORD>")

            ObjworkS.Activate()
            ObjworkS.Visible = XlSheetVisibility.xlSheetVisible
            With ObjworkS
                ' Fields go to column B in a fixed row layout, with the template's labels
                ' presumably in column A; a few extra values sit in column C on the same rows.
                .Cells(1, 2).Value = Deductordetails.TANNo
                .Cells(2, 2).Value = Deductordetails.PANNo
                .Cells(3, 2).Value = Deductordetails.NameOFDeductor
                .Cells(4, 2).Value = Deductordetails.DeductorBranch
                .Cells(5, 2).Value = Deductordetails.DeductorAdd1
                .Cells(6, 2).Value = Deductordetails.DeductorAdd2
                .Cells(7, 2).Value = Deductordetails.DeductorAdd3
                .Cells(8, 2).Value = Deductordetails.DeductorAdd4
                .Cells(9, 2).Value = Deductordetails.DeductorAdd5
                .Cells(10, 2).Value = Deductordetails.DeductorState
                .Cells(11, 2).Value = Deductordetails.DeductorPinCode
                .Cells(12, 2).Value = Deductordetails.DeductorSTD
                .Cells(13, 2).Value = Deductordetails.DeductorTelePhone
                .Cells(14, 2).Value = Deductordetails.DeductorEmailID
                .Cells(15, 2).Value = Deductordetails.DeductorChAddress
                .Cells(16, 2).Value = Deductordetails.DeductorType
                .Cells(17, 2).Value = Deductordetails.RespName
                .Cells(18, 2).Value = Deductordetails.RespDesig
                .Cells(18, 3).Value = Deductordetails.PANNo_RespPerson
                .Cells(19, 2).Value = Deductordetails.RespAdd1
                .Cells(20, 2).Value = Deductordetails.RespAdd2
                .Cells(21, 2).Value = Deductordetails.RespAdd3
                .Cells(22, 2).Value = Deductordetails.RespAdd4
                .Cells(23, 2).Value = Deductordetails.RespAdd5
                .Cells(24, 2).Value = Deductordetails.RespState
                .Cells(25, 2).Value = Deductordetails.RespPIN
                .Cells(26, 2).Value = Deductordetails.RespSTD
                .Cells(27, 2).Value = Deductordetails.RespTelephone
                .Cells(28, 2).Value = Deductordetails.RespEmail
                .Cells(32, 2).Value = Deductordetails.Period

                ' Joins the first four characters, "-20", and the characters from position 5
                ' onward, so "201516" becomes "2015-2016"; this assumes a six-character year code.
                .Cells(29, 2).Value = Mid(Deductordetails.Assessmentyear, 1, 4) & "-20" & Mid(Deductordetails.Assessmentyear, 5, 6)
                .Cells(30, 2).Value = Mid(Deductordetails.FinancialYear, 1, 4) & "-20" & Mid(Deductordetails.FinancialYear, 5, 6)

                Dim FinancialStartyear As String

                ' The quarter end date goes in B31, and the quarter range is split across E5 and
                ' F5. If Period is not Q1 to Q4, these cells are left as they were.
                FinancialStartyear = Mid(Deductordetails.FinancialYear, 1, 4)
                If Deductordetails.Period = "Q1" Then
                    .Cells(31, 2).Value = "30/06/" & FinancialStartyear
                    .Cells(5, 5).Value = "01/04/" & FinancialStartyear & " To "
                    .Cells(5, 6).Value = "30/06/" & FinancialStartyear
                ElseIf Deductordetails.Period = "Q2" Then
                    .Cells(31, 2).Value = "30/09/" & FinancialStartyear
                    .Cells(5, 5).Value = "01/07/" & FinancialStartyear & " To "
                    .Cells(5, 6).Value = "30/09/" & FinancialStartyear
                ElseIf Deductordetails.Period = "Q3" Then
                    .Cells(31, 2).Value = "31/12/" & FinancialStartyear
                    .Cells(5, 5).Value = "01/10/" & FinancialStartyear & " To "
                    .Cells(5, 6).Value = "31/12/" & FinancialStartyear
                ElseIf Deductordetails.Period = "Q4" Then
                    ' Q4 falls in the next calendar year. Because + binds tighter than &,
                    ' Val("2015") + 1 gives 2016, producing "31/03/2016".
                    .Cells(31, 2).Value = "31/03/" & Val(FinancialStartyear) + 1
                    .Cells(5, 5).Value = "01/01/" & Val(FinancialStartyear) + 1 & " To "
                    .Cells(5, 6).Value = "31/03/" & Val(FinancialStartyear) + 1
                End If

                .Cells(39, 2).Value = Deductordetails.ReceiptNoofOriginalReturn
                .Cells(45, 2).Value = Deductordetails.PreviousReceiptNo
                ' From here on, column E holds a label and column F holds the matching value.
                .Cells(9, 5).Value = "BH>Expected Challan Record No"
                .Cells(9, 6).Value = Deductordetails.ExptChallanNo
                .Cells(15, 3).Value = Deductordetails.ChngAddResp

                ' File header fields
                .Cells(11, 5).Value = "FH>File Type"
                .Cells(11, 6).Value = FHH.f3

                .Cells(12, 5).Value = "FH>Uploader Type"
                .Cells(12, 6).Value = FHH.F7

                .Cells(13, 5).Value = "FH>Count of Line in file"
                .Cells(13, 6).Value = FHH.F10

                .Cells(14, 5).Value = "ConsolidateFlage"
                .Cells(14, 6).Value = FHH.FlagConsolidated.ToString

                .Cells(15, 5).Value = "HashValueConsolidate"
                .Cells(15, 6).Value = FHH.HashValueConsolidated.ToString

                .Cells(16, 5).Value = "ConsolidatePath"
                .Cells(16, 6).Value = SaveConsilidat

                .Cells(43, 2).Value = Deductordetails.Remark
                .Cells(44, 2).Value = Deductordetails.TANNo
                .Cells(47, 2).Value = Deductordetails.PAOCode
                .Cells(48, 2).Value = Deductordetails.DDOCode
                .Cells(49, 2).Value = Deductordetails.Ministry
                ' OtherMinistry is written to B50 only when Ministry is "99"; otherwise B50 keeps
                ' its existing content.
                If Deductordetails.Ministry = "99" Then
                    .Cells(50, 2).Value = Deductordetails.OtherMinistry
                End If
                .Cells(51, 2).Value = Deductordetails.PAORegNo
                .Cells(52, 2).Value = Deductordetails.DDORegNo
            End With

            ' Passing Missing.Value for every optional argument leaves each protection option at
            ' Excel's default.
            ObjworkS.Protect("<SHEET-PASSWORD>", DrawingObjects:=Missing.Value, Contents:=Missing.Value, Scenarios:=Missing.Value,
           AllowFormattingCells:=Missing.Value, AllowFormattingColumns:=Missing.Value, AllowFormattingRows:=Missing.Value,
           AllowInsertingColumns:=Missing.Value, AllowInsertingRows:=Missing.Value, AllowInsertingHyperlinks:=Missing.Value,
           AllowDeletingColumns:=Missing.Value, AllowDeletingRows:=Missing.Value, AllowSorting:=Missing.Value, AllowFiltering:=Missing.Value,
           AllowUsingPivotTables:=Missing.Value)

            ' The challan CSV is expected in the application's startup folder.
            CSVfilepath = System.Windows.Forms.Application.StartupPath & "\TmpCSVExcelCD.csv"
            ExcelSheetName = "Challan Details"

            Dim ObjworkBookCD As Workbook = GetObject(FileName)
            Dim ObjworkSCD As Worksheet = ObjworkBookCD.Sheets(ExcelSheetName)
            ObjworkBookCD.Unprotect("<SHEET-PASSWORD>")
            ObjworkSCD.Unprotect("<SHEET-PASSWORD>")

            ' Opens the CSV as a workbook so its first sheet can be read and copied like any Excel
            ' range.
            Dim ObjCSVwkbook As Workbook = GetObject(CSVfilepath)

            ObjworkSCD.Activate()
            ObjworkSCD.Visible = XlSheetVisibility.xlSheetVisible

            OpLIne = 0

            With ObjCSVwkbook.Sheets(1)
                ' UsedRange.Rows.Count gives the number of CSV rows to copy. Both copy ranges are
                ' built from this number, so it must be set before the copy.
                OpLIne = .UsedRange.Rows.Count
            End With

            ' With 10 used rows, A1:AZ10 is pasted starting at A4, so the data fills rows 4 to 13
            ' of "Challan Details".
            ObjCSVwkbook.Sheets(1).Range("A1:AZ" & OpLIne).Copy(ObjworkSCD.Range("A4"))
            ' Columns Z to AC in the copied area are shaded pink to set them apart.
            ObjworkSCD.Range("Z4:AC" & OpLIne).Interior.Color = RGB(255, 153, 204)
            ObjworkSCD.Protect("<SHEET-PASSWORD>", DrawingObjects:=Missing.Value, Contents:=Missing.Value, Scenarios:=Missing.Value,
            AllowFormattingCells:=Missing.Value, AllowFormattingColumns:=Missing.Value, AllowFormattingRows:=Missing.Value,
            AllowInsertingColumns:=Missing.Value, AllowInsertingRows:=Missing.Value, AllowInsertingHyperlinks:=Missing.Value,
            AllowDeletingColumns:=Missing.Value, AllowDeletingRows:=Missing.Value, AllowSorting:=Missing.Value, AllowFiltering:=Missing.Value,
            AllowUsingPivotTables:=Missing.Value)

            ' The same steps now repeat for the deductee CSV and the "Deductee Details" sheet.
            CSVfilepath = System.Windows.Forms.Application.StartupPath & "\TmpCSVExcel.csv"
            ExcelSheetName = "Deductee Details"

            ' Reuses the already-bound workbook and its sheet variable instead of binding FileName
            ' again.
            ObjworkSCD = ObjworkBookCD.Sheets(ExcelSheetName)
            ObjworkBookCD.Unprotect("<SHEET-PASSWORD>")
            ObjworkSCD.Unprotect("<SHEET-PASSWORD>")

            ' The challan CSV workbook is closed before the variable is rebound, so it isn't left
            ' open.
            ObjCSVwkbook.Close()
            ObjCSVwkbook = GetObject(CSVfilepath)

            ObjworkSCD.Activate()
            ObjworkSCD.Visible = XlSheetVisibility.xlSheetVisible

            OpLIne = 0

            With ObjCSVwkbook.Sheets(1)
                OpLIne = .UsedRange.Rows.Count
            End With

            ' Deductee data is wider (through column BC) and starts one row higher, at A3.
            ObjCSVwkbook.Sheets(1).Range("A1:BC" & OpLIne).Copy(ObjworkSCD.Range("A3"))
            ' Columns V to Z of the deductee area get the same pink shading.
            ObjworkSCD.Range("V3:Z" & OpLIne).Interior.Color = RGB(255, 153, 204)

            ObjworkSCD.Protect("<SHEET-PASSWORD>", DrawingObjects:=Missing.Value, Contents:=Missing.Value, Scenarios:=Missing.Value,
            AllowFormattingCells:=Missing.Value, AllowFormattingColumns:=Missing.Value, AllowFormattingRows:=Missing.Value,
            AllowInsertingColumns:=Missing.Value, AllowInsertingRows:=Missing.Value, AllowInsertingHyperlinks:=Missing.Value,
            AllowDeletingColumns:=Missing.Value, AllowDeletingRows:=Missing.Value, AllowSorting:=Missing.Value, AllowFiltering:=Missing.Value,
            AllowUsingPivotTables:=Missing.Value)

            ' Close order matters: the deductee CSV is closed first, then the target workbook is
            ' saved with its protection reapplied, then closed.
            ObjCSVwkbook.Close()
            ObjworkBookCD.Save()
            ObjworkSCD.Visible = XlSheetVisibility.xlSheetVisible
            ObjworkBookCD.Close()

            ObjworkSCD = Nothing
            Return True
        Catch ex As Exception
            ' Assigning to the function name sets the False return value that is handed back once
            ' the message box is dismissed.
            ImportCSVfile = False
            MsgBox(ex.Message.ToString)
        End Try

    End Function
End Class
