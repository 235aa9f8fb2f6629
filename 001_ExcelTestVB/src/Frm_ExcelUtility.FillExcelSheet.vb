' Prepares the Excel data for forms 24Q and 27EQ. CheckWorksheetActive opens the workbook at
' FileName and makes its Deductor Details sheet active and visible. setStateForDeductor turns
' numeric state codes into upper-case state names. Newconsolfile tests the shape of
' amountofpayment. FillExcelSheet fills the deductor sheet between BeginUpdate and EndUpdate.
Imports Ext = WebtelDownload.Ext, System.Text.RegularExpressions
Imports System.Reflection
Imports Microsoft.Office.Interop
Imports System.Math

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "24Q"

#Region "Function"
    ''' <summary>
    ''' Returns True only if every step from opening to closing succeeds; any exception yields
    ''' False.
    ''' </summary>
    Private Function CheckWorksheetActive() As Boolean

        Try
            CheckWorksheetActive = False

            Dim Strworkbook As String = FileName
            Dim strWorksheet As String = "Deductor Details"
            Dim wrkbk As Excel.Workbook
            Dim wrksht As Excel._Worksheet

            ' GetObject with a file path binds to that workbook, opening it in Excel if needed.
            wrkbk = CType(GetObject(Strworkbook), Excel.Workbook)
            wrksht = CType(wrkbk.Sheets(strWorksheet), Excel.Worksheet)

            CType(wrkbk, Excel._Workbook).Unprotect("SHEET_PASSWORD")
            wrksht.Unprotect("SHEET_PASSWORD")

            wrksht.Activate()
            wrksht.Visible = Excel.XlSheetVisibility.xlSheetVisible


            ' Only the sheet is protected again before saving; each Missing.Value keeps Excel's
            ' default for that option.
            wrksht.Protect("SHEET_PASSWORD", Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value)
            wrkbk.Save()
            CType(wrkbk, Excel._Workbook).Close(Missing.Value, Missing.Value, Missing.Value)
            wrkbk = Nothing
            CheckWorksheetActive = True
        Catch ex As Exception
            CheckWorksheetActive = False
        End Try

    End Function
    ''' <summary>
    ''' Each loop swaps a code from 1 to 99 for UCase(StateName(code)), e.g. 7 becomes
    ''' UCase(StateName(7)), after setState runs; a code outside that range stays unchanged.
    ''' </summary>
    Private Sub setStateForDeductor(ByVal Deductordetails As mdlData.DeductorInfo)
        setState()
        Dim cnt As Double = 1
        Do
            If Deductordetails.RespState = cnt Then
                Deductordetails.RespState = UCase(StateName(cnt))
                Exit Do
            End If
            cnt = cnt + 1
        Loop While cnt <= 99
        cnt = 1
        Do
            If Deductordetails.DeductorState = cnt Then
                Deductordetails.DeductorState = UCase(StateName(cnt))
                Exit Do
            End If
            cnt = cnt + 1
        Loop While cnt <= 99
    End Sub
#End Region
#Region "Main Public"


#End Region

#End Region

#Region "27EQ"

#Region "Function"

    Public Function Newconsolfile() As Boolean
        Dim StrTemp As String
        Dim lngfirstdigit As Long

        StrTemp = amountofpayment

        ' True only for 15 characters starting with 0, e.g. "012345678901234"; empty gives False,
        ' and a non-digit first character makes CLng throw.
        If Len(StrTemp) > 0 Then
            lngfirstdigit = CLng(Strings.Left(StrTemp, 1))

            If Len(StrTemp) = 15 And lngfirstdigit = 0 Then
                Newconsolfile = True
            Else
                Newconsolfile = False
            End If
        Else
            Newconsolfile = False
        End If

    End Function

#End Region
#Region "Main Public"

    Public Sub FillExcelSheet()
        ' Pairs with EndUpdate so the control redraws once.
        SpreadsheetControl1.BeginUpdate()
        Select Case FormName
            Case "24Q"

            Case "27EQ"


        End Select
        CreateLog("Step -6 -Start", "FillDeductorDetailSheet", "Revise Excel")
        FillDeductorDetailSheet()
        CreateLog("Step -7 -End", "FillDeductorDetailSheet", "Revise Excel")
        If FormName = "24Q" And UCase(Trim(Deductordetails.Period)) = "Q4" Then
        End If


        SpreadsheetControl1.EndUpdate()

    End Sub
#End Region


#End Region


End Class
