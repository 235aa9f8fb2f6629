' Holds the form's designer-declared controls, its working state, and the Windows helpers it
' calls. The menu items, labels, text box, combo box, background worker and spreadsheet control
' are declared WithEvents, so handler methods can attach to them through Handles clauses. Record
' arrays of mdlData types, counters, paths and many single-string slots live at class level, so
' their values persist between event handlers for the life of the form instance. A managed
' CoWaitForMultipleHandles pumps queued window messages, while FindWindow, SetForegroundWindow and
' SetProcessWorkingSetSize bind to user32 and kernel32 through platform invoke.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports System.Runtime.InteropServices
Imports System.Threading
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet.Commands

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents turns each field into a property: assigning a different control detaches every
    ''' Handles-bound handler from the old instance and attaches it to the new one, so replacing a
    ''' control keeps its handlers.
    ''' </summary>
    Friend WithEvents DeleteAddedChallanMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddEditMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ModifyEditMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteEditMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MarkDeducteeAndDeleteaddSalaryMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PANModifyDeducteeMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txtNewPAN As System.Windows.Forms.TextBox
    Friend WithEvents DeleteAddedRecord_Salary_MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HindiDemoMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EnglishDemoMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents CboDeducteePan As System.Windows.Forms.ComboBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents DeleteBlankAddedRecordMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteBlankAddedRecordMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileMergingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' DoWork for this worker runs on a thread-pool thread, so the controls declared here must not
    ''' be touched from it; ProgressChanged and RunWorkerCompleted are raised on the UI thread when
    ''' the worker is started from that thread.
    ''' </summary>
    Friend WithEvents BkgdworkerBlockCd As System.ComponentModel.BackgroundWorker
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents DeleteAllWithinChallanMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddmultipleRowMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteAllWithinchallanMainMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddMultipleRowMainMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SpreadsheetControl2 As DevExpress.XtraSpreadsheet.SpreadsheetControl
    Friend WithEvents WebLogin As System.Windows.Forms.ToolStripMenuItem

    Public FlagConsolidate As Boolean
    Private txtfilelength As Double
    Private dlTotalNoSalary As Integer
    Public flgExceedPAN As Boolean
    Private IdentifierType As String
    Private countforc5 As Boolean
    Private SD As mdlData.SalaryDetail
    Public ExcelRowLmt35 As Double
    ''' <summary>
    ''' Declared As Object, so member calls on these fields are resolved only at run time and are
    ''' not checked by the compiler.
    ''' </summary>
    Public obj As Object
    Public excelSheet1 As Object
    Private excelApp As Object
    Private SerialSalary As Double
    Private aDeducteeInfo As mdlData.DeducteeInfo()
    Private Deductordetails As mdlData.DeductorInfo
    Private aChallanInfo As mdlData.ChallanInfo()
    Private challandetails As mdlData.taxDeduction()
    Private AutoChallan As mdlData.AutoChallanInfo()
    Private partyCounter As Double
    Private partyArray As mdlData.mstParty()
    Private salaryarray As mdlData.SalaryDetail()
    Private SalaryCounter As Double
    Private ANS As System.Windows.Forms.DialogResult
#If False Then ' The Excel stand-in has no DataTable type: one would rebind this file's bare DataTable fields.
    Private dtSheets As Microsoft.Office.Interop.Excel.DataTable
#End If
    Private iNilChallan As Double
    Private isNilChallan As Boolean
    Private FHH As mdlData.FileHeader
    Private savewhere1 As String
    Private ospath As String
    Private TdsFilePath As String
    Private T_ospath As String
    Private iTotalChallan As Double
    Private DDlen As Integer
    Private CDlen As Integer
    Private amountofpayment, Panidentification As String
    ''' <summary>
    ''' Fully qualified because the Imports of Microsoft.Office.Interop.Excel also bring a DataTable
    ''' name into scope; an unqualified DataTable here could bind to the Excel type instead of the
    ''' ADO.NET table.
    ''' </summary>
    Private DT As System.Data.DataTable
    Private DRChallanAdd_C9 As System.Data.DataRow()
    Private excelApplication As Object
    ''' <summary>
    ''' A class-level Dim is Private, so these behave like the Private fields above.
    ''' </summary>
    Dim SD1 As String
    Dim SD2 As String
    Dim SD3 As String
    Dim SD5 As String
    Dim SD6 As String
    Dim SD7 As String
    Dim SD8 As String
    Dim SD9 As String
    ''' <summary>
    ''' In VB.NET the trailing As String applies to every name in the list, so each of these is a
    ''' String and starts as Nothing.
    ''' </summary>
    Dim SD10, SD11, SD12, SD13, SD14, SD15, SD16, SD17, SD18, SD19 As String
    Dim SD20, SD21, SD22, SD23, SD24, SD25, SD26, SD27, SD28, SD29 As String
    Dim SD30, SD31, SD32, SD33, SD34, SD35, SD36, SD37, SD38, SD39 As String
    Dim SD40, SD41, SD42, SD43, SD44, SD45, SD46, SD47, SD48, SD49 As String
    Dim SD50, SD51, SD52, SD53, SD54, SD55, SD56, SD57, SD58, SD59 As String
    Dim SD60, SD61, SD62, SD63, SD64, SD65, SD66, SD67, SD68, SD69 As String
    Dim SD70, SD71, SD72, SD73, SD74, SD75, SD76, SD77, SD78, SD79 As String
    Dim SD80, SD81, SD82, SD83, SD84, SD85, SD86, SD87, SD88 As String
    Dim FH1, FH2, FH3, FH4, FH5, FH6, FH7, FH8, FH9, FH10 As String
    Dim FH11, FH12 As String
    Dim BH1 As String
    Dim BH2 As String
    Dim BH4 As String
    Dim BH5 As String
    Dim BH6 As String
    Dim BH7 As String
    Dim BH8 As String
    Dim BH9 As String
    Dim BH10 As String
    Dim BH11, BH12, BH13, BH14, BH15, BH16, BH17, BH18, BH19, BH20 As String
    Dim BH21, BH22, BH23, BH24, BH25, BH26, BH27, BH28, BH29, BH30 As String
    Dim BH31, BH32, BH33, BH34, BH35, BH36, BH37, BH38, BH39, BH40 As String
    Dim BH41, BH42, BH43, BH44, BH45, BH46, BH47, BH48, BH49, BH50 As String
    Dim BH51, BH52, BH53, BH54, BH55, BH56, BH57, BH58, BH59, BH60 As String
    Dim BH61, BH62, BH63, BH64, BH65, BH66, BH67, BH68, BH69, BH70 As String
    Dim BH71 As String
    Dim CD1, CD2, CD3, CD4, CD5, CD6, CD7, CD8, CD9, CD10 As String
    Dim CD11, CD12, CD13, CD14, CD15, CD16, CD17, CD18, CD19, CD20 As String
    Dim CD21, CD22, CD23, CD24, CD25, CD26, CD27, CD28, CD29, CD30 As String
    Dim CD31 As String
    Dim CD32 As String
    Dim CD33 As String
    Dim CD34 As String
    Dim CD35 As String
    Dim CD41 As String
    Dim DD43 As String
    Dim DD45 As String
    Dim DD46 As String
    Dim DD47 As String
    Private stopwatch As System.Diagnostics.Stopwatch
    ''' <summary>
    ''' Passing -1 for both sizes asks Windows to remove as many pages as possible from the process
    ''' working set; a nonzero return means success.
    ''' </summary>
    Private Declare Function SetProcessWorkingSetSize Lib "kernel32.dll" (ByVal hProcess As IntPtr, ByVal dwMinimumWorkingSetSize As Int32, ByVal dwMaximumWorkingSetSize As Int32) As Int32
    ''' <summary>
    ''' Lets the window messages through inside a long loop (the callers wait 0 ms on a handle that
    ''' is never signalled). Managed here: ole32 is not to be had under Mono.
    ''' </summary>
    Public Shared Function CoWaitForMultipleHandles(ByVal dwFlags As Integer, ByVal dwTimeout As Integer, ByVal cHandles As Integer, ByVal pHandles() As IntPtr, ByRef lpdwindex As Integer) As Integer
        ' Arguments are ignored, lpdwindex is left unchanged and 0 comes back regardless of the
        ' timeout; while DoEvents runs, any queued event, including clicks on this form's menu
        ' items, can execute and change the fields above before the caller resumes.
        System.Windows.Forms.Application.DoEvents()
        Return 0
    End Function
    ''' <summary>
    ''' The DllImport attribute makes the runtime call the native function, so the empty body never
    ''' runs; Unicode binds the wide-character entry point, Nothing for either argument matches any
    ''' value, and IntPtr.Zero comes back when no top-level window matches.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("USER32.DLL", CharSet:=System.Runtime.InteropServices.CharSet.Unicode)> Public Shared Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr

    End Function
    ''' <summary>
    ''' Returns False when the window was not brought forward; Windows can refuse the request when
    ''' the calling process does not currently own the foreground.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("USER32.DLL")> Public Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean

    End Function
End Class
