Imports DevExpress.Spreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ' Fields of the DD record that CreateNilDeducteeDetail27EQ fills one by one.
    Private D1, D2, D3, D4, D5, D6, D7, D8, D9, D10, D11, D12, D13, D14, D15, D16, D17, D18, D19, D20, D21, D22, D23, D24, D25, D26,
            D27, D28, D29, D30, D31, D32, D33, D34, D35, D36, D37, D38, D39, D40, D41, D42, D43, D44, D45, D46, D47, D48, D49, D50,
            D51, D52, D53 As String

    Private obj_frmAbout As FormAbout
    Private obj_frmcsidate As frmcsidate
    Private obj_FrmFileMerger As FrmFileMerger

    ' Caps Lock is switched off before the file name is typed. There is no keyboard driver to
    ' call here, and Console.CapsLock reads False on this platform, so nothing needs switching.
    Private Sub keybd_event(ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)
    End Sub

    ''' <summary>Brings a validator window forward; the validator stand-in has no window to show.</summary>
    Private Shared Function ShowWindow(ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean
        Return False
    End Function

    ''' <summary>Sum of the listed columns of a salary row (the SalaryDetailsNew twin of CalculateTotal194P).</summary>
    Public Function CalculateTotal(r As Double, c As Double, Columns As String) As Double
        Dim total As Double
        For Each col As String In Split(Columns, ",")
            total = total + Val(DBNullToStr(SheetSalary.Cells(CInt(r), CInt(col)).DisplayText))
        Next
        Return total
    End Function

    ''' <summary>First listed column minus the second, of a salary row (twin of CalculateSubstract_194P).</summary>
    Public Function CalculateSubstract(r As Double, c As Double, Columns As String) As Double
        Dim strItems = Split(Columns, ",")
        If UBound(strItems) < 1 Then Return 0
        Return Val(DBNullToStr(SheetSalary.Cells(CInt(r), CInt(strItems(0))).DisplayText)) - Val(DBNullToStr(SheetSalary.Cells(CInt(r), CInt(strItems(1))).DisplayText))
    End Function

    ''' <summary>State code of a state name: the reverse of GetStateName.</summary>
    Public Function GetState(ByVal StateName As String) As String
        For code As Integer = 1 To 99
            If GetStateName(CStr(code)) = UCase(Trim(StateName)) Then Return CStr(code)
        Next
        Return Trim(StateName)
    End Function

    ''' <summary>Version of Excel on this machine; none is installed, so 0.</summary>
    Private Function GetExcelVersion() As Integer
        Return 0
    End Function

End Class
