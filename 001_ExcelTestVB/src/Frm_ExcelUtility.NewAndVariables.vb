Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        InitializeComponent()
    End Sub

    'Required by the Windows Form Designer

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are released only on an explicit Dispose, not on the finalizer path.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Runs in Finally so the base form is disposed even if releasing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

#End Region

    Dim ChallanNoList As New Dictionary(Of Integer, Integer)


    'variable for checking number of messages displaying for PAN Validation
    Private intmsg As Integer = 0

    Dim txtfileImportlength As Double = 0.0

    Dim tmpExptDeducteeSrNo As Integer = 0

    Dim NewSectionColno As Integer = 0

#Region " Variables Declaration"

    Private strSheetname As String = ""
    Private ExcelUpdated As Boolean = False    'this flag is used to decide that save prompt is to be shonw or not 
    Private IsDownloadFail As Boolean = False    'this flag is used to decide that if  files is download then only file is open
    Private CommonPath As String = String.Empty
    Private ExcelVersion As Integer = 0

    Private blExcel_Load As Boolean = False

    Private intCSIflg As Integer = 0


    Private AddEditMenu As Boolean = False

    Private MarkDeducteeAndDeleteaddSalary As Boolean = False


    Private PANModifyDeducteeDeleteAddSalary As Boolean = False


    Private DeleteAddedDeductee As Boolean = False
    Private IsCDBlock As Boolean = False

    Private BatchForC1 As Boolean = False
    Private IsClickonExportbutton As Boolean = False
    Private VerifySuccessfully As Boolean = False
    Private totalrows As Integer = 3
    Private totalCol As Integer = 31
    Private bAbondon As Boolean = False
    Private username As String = ""
    Private password As String = ""
    Private str_Url As String = ""
    ''' <summary>
    ''' Two-decimal amount format, e.g. 1234.5 shows as "1234.50" and 0.5 as "0.50".
    ''' </summary>
    Private dectwo As String = "#0.00"

    ''' <summary>
    ''' VB array bounds are inclusive, so this holds 51 slots, indexes 0 to 50.
    ''' </summary>
    Private FH(50) As String

    Dim dlChallanTotal As Double = 0.0
    Dim iChallanInfo As Double = 0.0
    ''' <summary>
    ''' Holds 101 entries, indexes 0 to 100.
    ''' </summary>
    Private StateName(100) As String

#End Region

End Class
