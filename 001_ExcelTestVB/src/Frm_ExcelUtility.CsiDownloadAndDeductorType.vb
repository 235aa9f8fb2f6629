' These members of the form validate and inspect a workbook of challan and deductor data, locate a
' window by title and read a delay setting. FormName is shared form state that selects the sheet
' layout: 24Q puts each challan field one column further left than other forms, and 27EQ reads
' from a collector sheet instead of a deductor sheet. sheetChallan must already be assigned before
' IsneeddownloadCSI or CheckBankChallan run. getDeductorType must run before CheckBankChallan,
' because it sets the DeductorType value that the row checks branch on. Validation failures are
' reported by painting cells red and adding AddErrorInList entries rather than by throwing.
Imports System.Drawing.Bitmap
Imports System.Drawing
Imports System.Math
Imports System.Windows.Forms.DataFormats
Imports mshtml
Imports System.Windows.Forms.Clipboard
Imports System.IO
Imports EXCEL = Microsoft.Office.Interop.Excel
Imports System.Threading.Thread
Imports System.Windows.Forms.Keys
Imports System.Windows.Forms.Message
Imports Microsoft.Win32
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ToolBar
Imports System.Runtime.InteropServices.Marshal
Imports System.CodeDom.Compiler
Imports System.Security.Cryptography
Imports WMPLib
Imports System.Web.UI
Imports System.Windows.Forms.ComboBox
Imports System.Dynamic
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Utils
Imports DevExpress.Spreadsheet

Partial Public Class Frm_ExcelUtility
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the handle of the last process whose main window title contains wName. The match is
    ''' a case-sensitive substring match, and the loop does not stop at the first hit. If nothing
    ''' matches, the result is IntPtr.Zero. A process whose title cannot be read is logged and
    ''' skipped.
    ''' </summary>
    Public Function GetWindowHandleByTitle(wName As String) As IntPtr
        Dim hwnd As IntPtr = IntPtr.Zero
        Try
            Dim LocalByName As Process()
            LocalByName = Process.GetProcesses()

            For Each p As Process In LocalByName
                Try
                    If p.MainWindowTitle.Contains(wName) Then
                        hwnd = p.MainWindowHandle
                    End If
                    ' Every inspected process title is logged under the caller label
                    ' "cmdExport_click", so one call writes one log line per process with a
                    ' readable title.
                    CreateLog("running For Each = " & p.MainWindowTitle.ToString, "GetWindowHandleByTitle", "cmdExport_click")
                Catch ex As Exception
                    CreateLog(ex, Me.Name, "GetWindowHandleByTitle")
                End Try
            Next

        Catch ex As Exception
            CreateLog(ex, Me.Name, "GetWindowHandleByTitle")
        End Try
        Return hwnd
    End Function
    ''' <summary>
    ''' Returns the whole-number delay stored in Settings\Delay.txt under the startup folder, or 1
    ''' when the file is absent. Text that CLng cannot convert, such as an empty file, throws and
    ''' falls into the handler, which also returns 1. CLng rounds half to even, so "2.5" gives 2 and
    ''' "3.5" gives 4.
    ''' </summary>
    Public Function GetDelayTimeFromFile() As Long
        Try
            Dim filepath As String = Application.StartupPath & "\Settings\Delay.txt"
            Dim Delay As Long = 1
            If File.Exists(filepath) Then
                ' The file's entire content, including any trailing newline, is handed to CLng.
                Delay = CLng(File.ReadAllText(filepath))

            End If
            Return Delay
        Catch ex As Exception
            CreateLog(ex, Me.Name, "GetDelayTimeFromFile")
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Scans challan rows from zero-based row 2 downward and returns True at the first row whose
    ''' book-entry cell, trimmed and upper-cased, is "N" or "C". It returns False at the first row
    ''' whose column 0 shows empty text. For example, if row 2 shows "Y" and row 3 shows "n", it
    ''' returns True at row 3. If row 2 column 0 is blank, it returns False at once. Any exception
    ''' is logged and yields False, because bIsDownload is never True before a return.
    ''' </summary>
    Public Function IsneeddownloadCSI() As Boolean
        Dim BlankCount As Integer
        Dim bIsDownload As Boolean
        ' The scan stops at the first blank key cell, so the extra 100 rows past the used range
        ' only cap a sheet that has no blank row.
        Dim RowNumber As Integer = sheetChallan.GetDataRange.BottomRowIndex + 100
        CreateLog("Before Check Challan details book entry", "Excel -" & FormName, "IsneeddownloadCSI")
        Try
            ' The book-entry flag is in column 11 for 24Q and in column 12 for other forms,
            ' matching the column offsets used in CheckBankChallan.
            If FormName = "24Q" Then
                For BlankCount = 2 To RowNumber
                    ' DisplayText compares what the cell shows, so a formula showing an empty
                    ' result also ends the scan.
                    If sheetChallan.Cells(BlankCount, 0).DisplayText = "" Then
                        bIsDownload = False
                        Return bIsDownload
                    ElseIf Trim(sheetChallan.Cells(BlankCount, 11).DisplayText.ToString.ToUpper) = "N" Or _
                        Trim(sheetChallan.Cells(BlankCount, 11).DisplayText.ToString.ToUpper) = "C" Then
                        bIsDownload = True
                        Return bIsDownload
                    Else
                        bIsDownload = False
                    End If
                Next

            Else
                For BlankCount = 2 To RowNumber
                    If sheetChallan.Cells(BlankCount, 0).DisplayText = "" Then
                        bIsDownload = False
                        Return bIsDownload
                    ElseIf Trim(sheetChallan.Cells(BlankCount, 12).DisplayText.ToString.ToUpper) = "N" Or _
                        Trim(sheetChallan.Cells(BlankCount, 12).DisplayText.ToString.ToUpper) = "C" Then
                        bIsDownload = True
                        Return bIsDownload
                    Else
                        bIsDownload = False
                    End If
                Next

            End If
            ' This is reached only when the loop runs to its cap without returning, so early
            ' returns skip the "After" log line.
            CreateLog("After Check Challan details book entry", "Excel -" & FormName, "IsneeddownloadCSI")
        Catch ex As Exception
            CreateLog(ex, Me.Name, "IsneeddownloadCSI")
        End Try
        Return bIsDownload
    End Function

    ''' <summary>
    ''' Selects "Collector Details" for 27EQ and "Deductor Details" for every other form, then
    ''' caches the deductor type and the upper-cased quarter in form fields. There is no Try block,
    ''' so a missing sheet or an empty cell's exception reaches the caller.
    ''' </summary>
    Private Sub getDeductorType()
        Dim workbook As DevExpress.Spreadsheet.IWorkbook
        workbook = SpreadsheetControl1.Document

        If FormName = "27EQ" Then
            sheetDeductor = workbook.Worksheets("Collector Details")
        Else
            sheetDeductor = workbook.Worksheets("Deductor Details")
        End If
        ' Cells indexes are zero-based, so (15, 1) is cell B16 and (31, 1) below is B32. The type
        ' is taken as displayed text, while the quarter comes from the raw value.
        DeductorType = sheetDeductor.Cells(15, 1).DisplayText
        nQuarter = UCase(sheetDeductor.Cells(31, 1).Value.ToString)
    End Sub


    ''' <summary>
    ''' Checks the bank fields of one challan row r against rules chosen by DeductorType. Each rule
    ''' group is an ElseIf chain, so at most one problem is flagged per row per call. Comparisons
    ''' are case-sensitive on trimmed text, so "y" is not treated as "Y". A DeductorType outside
    ''' both listed groups leaves the row unmarked.
    ''' </summary>
    Private Sub CheckBankChallan(r As Double, c As Double)
        Dim ChallanNumber As String
        Dim BSRCode As String
        Dim Transfervoucher As String
        Dim TransferAmount As String
        Dim bookentry As String
        ' For 24Q the columns are: voucher 8, BSR 9, book entry 11, challan 12, amount 13.
        If FormName = "24Q" Then
            ChallanNumber = Trim(sheetChallan.Cells(r, 12).DisplayText.ToString)
            BSRCode = Trim(sheetChallan.Cells(r, 9).DisplayText.ToString)
            Transfervoucher = Trim(sheetChallan.Cells(r, 8).DisplayText.ToString)
            TransferAmount = Trim(sheetChallan.Cells(r, 13).DisplayText.ToString)
            bookentry = Trim(sheetChallan.Cells(r, 11).DisplayText.ToString)

            ' For this group, the book entry must be filled and not "Y", the challan number must
            ' be 1 to 5 characters, and BSR must be present. When a transfer voucher is filled, a
            ' non-blank amount cell is flagged. For example, book entry "N" with challan "123456"
            ' fails the length rule and marks column 12.
            If DeductorType = "K" Or DeductorType = "M" Or DeductorType = "P" Or DeductorType = "T" Or _
                DeductorType = "J" Or DeductorType = "B" Or DeductorType = "Q" Or DeductorType = "F" Then
                If bookentry = "" Or bookentry = "Y" Then
                    ' Each failure paints the offending cell red and records the sheet name, row,
                    ' cell text, message and A1 address through AddErrorInList.
                    sheetChallan.Cells(r, 11).FillColor = Color.Red
                    AddErrorInList("Challan Details", r, sheetChallan.Cells(r, 11).DisplayText.ToString, "Invalid Book entry. .", sheetChallan.Cells(r, 11).GetReferenceA1.ToString, "0")
                ElseIf Len(ChallanNumber) <= 0 Then
                    sheetChallan.Cells(r, 12).FillColor = Color.Red
                    AddErrorInList("Challan Details", r, sheetChallan.Cells(r, 12).DisplayText.ToString, "Invalid Bank challan no. .", sheetChallan.Cells(r, 12).GetReferenceA1.ToString, "0")
                ElseIf Len(ChallanNumber) > 5 Then
                    sheetChallan.Cells(r, 12).FillColor = Color.Red
                    AddErrorInList("Challan Details", r, sheetChallan.Cells(r, 12).DisplayText.ToString, "Invalid Bank challan no. .", sheetChallan.Cells(r, 12).GetReferenceA1.ToString, "0")
                ElseIf BSRCode = "" Then
                    sheetChallan.Cells(r, 9).FillColor = Color.Red
                    AddErrorInList("Challan Details", r, sheetChallan.Cells(r, 9).DisplayText.ToString, "Invalid BSRCode .", sheetChallan.Cells(r, 9).GetReferenceA1.ToString, "0")
                ElseIf Transfervoucher <> "" Then
                    If TransferAmount <> "" Then
                        sheetChallan.Cells(r, 13).FillColor = Color.Red
                        AddErrorInList("Challan Details", r, sheetChallan.Cells(r, 13).DisplayText.ToString, "Invalid Transfer Voucher no .", sheetChallan.Cells(r, 13).GetReferenceA1.ToString, "0")
                    End If
                End If
            ElseIf DeductorType = "A" Or DeductorType = "S" Or DeductorType = "D" Or DeductorType = "E" Or _
                    DeductorType = "G" Or DeductorType = "H" Or DeductorType = "L" Or DeductorType = "N" Then
                If bookentry = "" Then
                    sheetChallan.Cells(r, 11).FillColor = Color.Red
                    AddErrorInList("Challan Details", r, sheetChallan.Cells(r, 11).DisplayText.ToString, "Invalid Book entry. .", sheetChallan.Cells(r, 11).GetReferenceA1.ToString, "0")
                ElseIf bookentry = "N" Then
                    If ChallanNumber = "" Then
                        sheetChallan.Cells(r, 12).FillColor = Color.Red
                        AddErrorInList("Challan Details", r, sheetChallan.Cells(r, 12).DisplayText.ToString, "Invalid Bank challan no. .", sheetChallan.Cells(r, 12).GetReferenceA1.ToString, "0")
                    ElseIf BSRCode = "" Then
                        sheetChallan.Cells(r, 9).FillColor = Color.Red
                        AddErrorInList("Challan Details", r, sheetChallan.Cells(r, 9).DisplayText.ToString, "Invalid BSRCode .", sheetChallan.Cells(r, 9).GetReferenceA1.ToString, "0")
                    ElseIf Transfervoucher <> "" Then

                    End If
                ElseIf bookentry = "Y" Then
                    If BSRCode <> "" Then
                        ' This is the only place in the method that resets a fill, turning the BSR
                        ' cell white without adding an error.
                        sheetChallan.Cells(r, 9).FillColor = Color.White

                    ElseIf ChallanNumber <> "" Then
                        sheetChallan.Cells(r, 12).FillColor = Color.Red
                        AddErrorInList("Challan Details", r, sheetChallan.Cells(r, 12).DisplayText.ToString, "Invalid Bank challan no. .", sheetChallan.Cells(r, 12).GetReferenceA1.ToString, "0")
                    End If
                End If
            End If
        Else
            ' Other forms use the same fields one column to the right: voucher 9, BSR 10, book
            ' entry 12, challan 13, amount 14.
            ChallanNumber = Trim(sheetChallan.Cells(r, 13).DisplayText.ToString)
            BSRCode = Trim(sheetChallan.Cells(r, 10).DisplayText.ToString)
            Transfervoucher = Trim(sheetChallan.Cells(r, 9).DisplayText.ToString)
            TransferAmount = Trim(sheetChallan.Cells(r, 14).DisplayText.ToString)
            bookentry = Trim(sheetChallan.Cells(r, 12).DisplayText.ToString)

            ' These are the same rules as the 24Q branch above, applied at the shifted columns.
            If DeductorType = "K" Or DeductorType = "M" Or DeductorType = "P" Or DeductorType = "T" Or _
                DeductorType = "J" Or DeductorType = "B" Or DeductorType = "Q" Or DeductorType = "F" Then
                If bookentry = "" Or bookentry = "Y" Then
                    sheetChallan.Cells(r, 12).FillColor = Color.Red
                    AddErrorInList("Challan Details", r, sheetChallan.Cells(r, 12).DisplayText.ToString, "Invalid Book entry. .", sheetChallan.Cells(r, 12).GetReferenceA1.ToString, "0")
                ElseIf Len(ChallanNumber) <= 0 Then
                    sheetChallan.Cells(r, 13).FillColor = Color.Red
                    AddErrorInList("Challan Details", r, sheetChallan.Cells(r, 13).DisplayText.ToString, "Invalid Bank challan no. .", sheetChallan.Cells(r, 13).GetReferenceA1.ToString, "0")
                ElseIf Len(ChallanNumber) > 5 Then
                    sheetChallan.Cells(r, 13).FillColor = Color.Red
                    AddErrorInList("Challan Details", r, sheetChallan.Cells(r, 13).DisplayText.ToString, "Invalid Bank challan no. .", sheetChallan.Cells(r, 13).GetReferenceA1.ToString, "0")
                ElseIf BSRCode = "" Then
                    sheetChallan.Cells(r, 10).FillColor = Color.Red
                    AddErrorInList("Challan Details", r, sheetChallan.Cells(r, 10).DisplayText.ToString, "Invalid BSRCode .", sheetChallan.Cells(r, 10).GetReferenceA1.ToString, "0")
                ElseIf Transfervoucher <> "" Then
                    If TransferAmount <> "" Then
                        sheetChallan.Cells(r, 14).FillColor = Color.Red
                        AddErrorInList("Challan Details", r, sheetChallan.Cells(r, 14).DisplayText.ToString, "Invalid Transfer Voucher no .", sheetChallan.Cells(r, 14).GetReferenceA1.ToString, "0")
                    End If
                End If
            ElseIf DeductorType = "A" Or DeductorType = "S" Or DeductorType = "D" Or DeductorType = "E" Or _
                    DeductorType = "G" Or DeductorType = "H" Or DeductorType = "L" Or DeductorType = "N" Then
                If bookentry = "" Then
                    sheetChallan.Cells(r, 12).FillColor = Color.Red
                    AddErrorInList("Challan Details", r, sheetChallan.Cells(r, 12).DisplayText.ToString, "Invalid Book entry. .", sheetChallan.Cells(r, 12).GetReferenceA1.ToString, "0")
                ElseIf bookentry = "N" Then
                    If ChallanNumber = "" Then
                        sheetChallan.Cells(r, 13).FillColor = Color.Red
                        AddErrorInList("Challan Details", r, sheetChallan.Cells(r, 13).DisplayText.ToString, "Invalid Bank challan no. .", sheetChallan.Cells(r, 13).GetReferenceA1.ToString, "0")
                    ElseIf BSRCode = "" Then
                        sheetChallan.Cells(r, 10).FillColor = Color.Red
                        AddErrorInList("Challan Details", r, sheetChallan.Cells(r, 10).DisplayText.ToString, "Invalid BSRCode .", sheetChallan.Cells(r, 10).GetReferenceA1.ToString, "0")
                    ElseIf Transfervoucher <> "" Then

                    End If
                ElseIf bookentry = "Y" Then
                    If BSRCode <> "" Then
                        ' A filled BSR code under book entry "Y" clears the highlight on column
                        ' 10, mirroring the 24Q case.
                        sheetChallan.Cells(r, 10).FillColor = Color.White

                    ElseIf ChallanNumber <> "" Then
                        sheetChallan.Cells(r, 13).FillColor = Color.Red
                        AddErrorInList("Challan Details", r, sheetChallan.Cells(r, 13).DisplayText.ToString, "Invalid Bank challan no. .", sheetChallan.Cells(r, 13).GetReferenceA1.ToString, "0")
                    End If
                End If
            End If
        End If


    End Sub



End Class
