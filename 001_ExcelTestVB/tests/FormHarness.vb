Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports DevExpress.Spreadsheet
Imports ExcelTestVB

''' <summary>
''' Starts Frm_ExcelUtility as the program does (SendOption, then Show, then its Timer1 load) on a
''' copy of a workbook, pumps its events, and answers the message boxes it raises.
''' </summary>
Public NotInheritable Class FormHarness
    Implements IDisposable

    Public ReadOnly Form As Frm_ExcelUtility
    Public ReadOnly Folder As String
    Public ReadOnly WorkbookPath As String
    ''' <summary>Texts of the message boxes shown so far.</summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>Answers given to the next message boxes; OK/Yes-less boxes get their default.</summary>
    Public ReadOnly Answers As New Queue(Of DialogResult)
    Private WithEvents Closer As New Timer With {.Interval = 20}

    Public Shared ReadOnly Property DataDir As String
        Get
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")
        End Get
    End Property

    ''' <summary>Copies the workbook (a file of tests/Data or a full path) to a new folder and opens it.</summary>
    Public Sub New(ByVal workbook As String, ByVal formName As String, Optional ByVal consolidated As String = "")
        Folder = Path.Combine(Path.GetTempPath(), "exceltest-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Dim source = If(Path.IsPathRooted(workbook), workbook, Path.Combine(DataDir, workbook))
        WorkbookPath = Path.Combine(Folder, Path.GetFileName(source))
        File.Copy(source, WorkbookPath)
        If consolidated <> "" AndAlso Not Path.IsPathRooted(consolidated) Then consolidated = Path.Combine(DataDir, consolidated)
        Closer.Start()
        Form = New Frm_ExcelUtility()
        Form.SendOption(WorkbookPath, consolidated, formName)
        Form.Show()
        PumpUntil(Function() Not Form.Timer1.Enabled AndAlso MdlMain.workbook IsNot Nothing, 20000)
        Pump(300)
    End Sub

    Public ReadOnly Property Book As IWorkbook
        Get
            Return Form.SpreadsheetControl1.Document
        End Get
    End Property

    Public Function Sheet(ByVal name As String) As Worksheet
        Return Book.Worksheets(name)
    End Function

    ''' <summary>Makes a sheet active as a click on its tab does, and runs the form's handler.</summary>
    Public Sub ActivateSheet(ByVal name As String)
        Book.Worksheets.ActiveWorksheet = Sheet(name)
        Invoke("SpreadsheetControl1_ActiveSheetChanged", Form.SpreadsheetControl1, New ActiveSheetChangedEventArgs())
        Pump(50)
    End Sub

    ''' <summary>Runs the form's events for the given time.</summary>
    Public Shared Sub Pump(ByVal milliseconds As Integer)
        Dim sw = Stopwatch.StartNew()
        Do While sw.ElapsedMilliseconds < milliseconds
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop
    End Sub

    Public Shared Sub PumpUntil(ByVal condition As Func(Of Boolean), ByVal timeoutMs As Integer)
        Dim sw = Stopwatch.StartNew()
        Do Until condition() OrElse sw.ElapsedMilliseconds > timeoutMs
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop
    End Sub

    ''' <summary>Calls a member of the form by name (most of the form's routines are Private).</summary>
    Public Function Invoke(ByVal name As String, ParamArray args() As Object) As Object
        Dim m = GetType(Frm_ExcelUtility).GetMethods(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).
            First(Function(x) x.Name = name AndAlso x.GetParameters().Length = args.Length)
        Try
            Return m.Invoke(Form, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    Public Function GetField(ByVal name As String) As Object
        Return GetType(Frm_ExcelUtility).GetField(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(Form)
    End Function

    Public Sub SetField(ByVal name As String, ByVal value As Object)
        GetType(Frm_ExcelUtility).GetField(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).SetValue(Form, value)
    End Sub

    Private Sub Closer_Tick(sender As Object, e As EventArgs) Handles Closer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible Then
                Dim text = CStr(f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f))
                Messages.Add(text)
                Dim buttons = CType(f.GetType().GetField("msgbox_buttons", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f), MessageBoxButtons)
                If Answers.Count > 0 Then
                    f.DialogResult = Answers.Dequeue()
                ElseIf buttons = MessageBoxButtons.YesNo OrElse buttons = MessageBoxButtons.YesNoCancel Then
                    f.DialogResult = DialogResult.No
                Else
                    f.DialogResult = DialogResult.OK
                End If
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Closer.Stop()
        Form.Dispose()
        Pump(50)
        Try
            Directory.Delete(Folder, True)
        Catch
        End Try
    End Sub

End Class
