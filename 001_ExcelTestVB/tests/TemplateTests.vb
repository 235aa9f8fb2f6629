Imports System.IO
Imports System.Reflection
Imports Xunit
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet

''' <summary>Export and import of the added-deductee and salary templates, save and close.</summary>
Public Class TemplateTests

    ''' <summary>Answers the program's open and save file dialogs with the next path, as a user typing it does.</summary>
    Friend NotInheritable Class FileDialogs
        Implements IDisposable
        ''' <summary>
        ''' Holds the answers in the order given: each visible file dialog the timer finds takes the
        ''' next one, and once the queue is empty any further dialog is left open.
        ''' </summary>
        Private ReadOnly Paths As New Queue(Of String)
        ''' <summary>
        ''' Polls every 20 ms on the UI thread. The button's PerformClick blocks while its modal
        ''' dialog is open, so this timer is what answers the dialog.
        ''' </summary>
        Private WithEvents Answerer As New Timer With {.Interval = 20}

        Public Sub New(ParamArray paths() As String)
            For Each p In paths
                Me.Paths.Enqueue(p)
            Next
            ' Started in the constructor, so the object must be created before the click that
            ' opens the dialog.
            Answerer.Start()
        End Sub

        ''' <summary>
        ''' Each tick scans the open forms for the framework's visible dialog form, takes the
        ''' FileDialog it hosts from the private "owner" field, and either cancels it or fills it
        ''' in.
        ''' </summary>
        Private Sub Answerer_Tick(sender As Object, e As EventArgs) Handles Answerer.Tick
            Dim flags = BindingFlags.Instance Or BindingFlags.NonPublic
            ' Copied to a list first, because cancelling or confirming a dialog can close its form
            ' while the loop is still running over the forms.
            For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                If f.GetType().Name = "DialogForm" AndAlso f.Visible AndAlso Paths.Count > 0 Then
                    Dim dialog = f.GetType().GetField("owner", flags).GetValue(f)
                    Dim answer = Paths.Dequeue()
                    ' Nothing answers Cancel.
                    If answer Is Nothing Then f.DialogResult = DialogResult.Cancel : Continue For
                    ' Writes the path into the dialog's private file name box, as typing it would.
                    CType(GetType(FileDialog).GetField("fileNameComboBox", flags).GetValue(dialog), ComboBox).Text = answer
                    ' Clicking the dialog's own Open/Save button lets the dialog handle the path
                    ' the same way it would for a user.
                    CType(GetType(FileDialog).GetField("openSaveButton", flags).GetValue(dialog), Button).PerformClick()
                End If
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Stopping the timer at the end of the Using block keeps it from answering a dialog
            ' that a later step opens.
            Answerer.Stop()
        End Sub
    End Class

    ''' <summary>
    ''' Puts a file of the program's folder (or the given text) beside the running program for as
    ''' long as the test runs: in a test that is the test host's folder (Application.StartupPath)
    ''' and the folder the program's assembly was loaded from (My.Application.Info.DirectoryPath).
    ''' </summary>
    Friend NotInheritable Class BesideProgram
        Implements IDisposable
        ''' <summary>
        ''' Records only the files this object created, so Dispose never deletes a file that was
        ''' already there.
        ''' </summary>
        Private ReadOnly Made As New List(Of String)

        Public Sub New(ByVal name As String, Optional ByVal text As String = Nothing)
            ' The two folders can be the same. In that case the first pass creates the file, the
            ' second finds it through File.Exists and skips it, and Made holds the path once.
            For Each folder In {Application.StartupPath, Path.GetDirectoryName(GetType(Frm_ExcelUtility).Assembly.Location)}
                Dim target = Path.Combine(folder, name)
                ' An existing file is left untouched and is not recorded, so it outlives the test.
                If File.Exists(target) Then Continue For
                ' The name may include subfolders, so its folder is created first.
                Directory.CreateDirectory(Path.GetDirectoryName(target))
                ' With no text given, the file is copied from the test output folder under the
                ' same name.
                If text Is Nothing Then File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name), target) Else File.WriteAllText(target, text)
                Made.Add(target)
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Deletes each created copy, once per recorded path.
            Made.ForEach(AddressOf File.Delete)
        End Sub
    End Class

    ''' <summary>Writes rows (from row index 2) into a sheet of a workbook file, as a user filling the template does.</summary>
    Private Shared Sub Fill(ByVal file As String, ByVal sheetName As String, ParamArray rows()() As Object)
        Using c As New SpreadsheetControl()
            ' A SpreadsheetControl that is never shown loads the workbook and writes into it.
            c.Document.LoadDocument(file, DocumentFormat.Xlsm)
            Dim ws = c.Document.Worksheets(sheetName)
            For r = 0 To rows.Length - 1
                For col = 0 To rows(r).Length - 1
                    ' Row r of the arguments goes to row index 2 + r, column col, counted from
                    ' zero. For example, rows(1)(4) lands in Cells(3, 4), which is E4, and the
                    ' first row starts at A3.
                    ws.Cells(2 + r, col).SetValue(rows(r)(col))
                Next
            Next
            ' Saved back over the same file, so the import that follows reads the filled rows.
            c.Document.SaveDocument(file, DocumentFormat.Xlsm)
        End Using
    End Sub

    Private Shared Function Column(ByVal ws As Worksheet, ByVal c As Integer, ByVal rows As Integer) As String()
        ' Display text of column c for row indexes 2 to rows + 1. For example, Column(ws, 4, 6)
        ' reads E3:E8.
        Return Enumerable.Range(2, rows).Select(Function(r) ws.Cells(r, c).DisplayText).ToArray()
    End Function

    <Fact>
    Public Sub Export_Then_Import_Of_Template_Adds_Two_Deductees_Under_Their_Challans()
        ' b puts the deductee template beside the program for the export to use, and removes it
        ' afterwards.
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q"), b As New BesideProgram("ReviseAddedDeducteeTemplate.xlsm")
            Dim template = Path.Combine(h.Folder, "Added 26Q.xlsm")
            h.ActivateSheet("Deductee Details")
            Using New FileDialogs(template)
                h.Form.btnExportTemplate.PerformClick()
            End Using
            ' The export must show exactly this one message.
            Assert.Equal({"Exported Successfully"}, h.Messages.ToArray())
            Fill(template, "Deductee Details",
                 New Object() {"194C", 2, "ABCPK1234L", "", "RAVI KUMAR", 50000, "20/07/2024", "N", 1, "N", 500, 0, 0, 500, "20/07/2024", 500, "0510308", "00142", 1},
                 New Object() {"194JB", 1, "AAECM4321P", "", "MEERA TRADERS PRIVATE LIMITED", 30000, "20/08/2024", "N", 10, "N", 3000, 0, 0, 3000, "20/08/2024", 3000, "6390340", "00218", 2})

            ' The import's open dialog is answered with the file that was just exported and
            ' filled.
            Using New FileDialogs(template)
                h.Form.btnImportTemplate.PerformClick()
            End Using

            ' Last, because the export's message comes before the import's.
            Assert.Equal("File Imported Successfully", h.Messages.Last())
            Dim ws = h.Sheet("Deductee Details")
            ' The sample's four deductees plus the two added ones. Each added row appears after
            ' the existing rows of its challan, so RAVI KUMAR is third and MEERA TRADERS is sixth.
            Assert.Equal({"BHARAT LOGISTICS PRIVATE LIMITED", "DINESH DHAKA", "RAVI KUMAR", "SEEMA SINGHAL", "TECHNOVA CONSULTANTS PRIVATE LIMITED", "MEERA TRADERS PRIVATE LIMITED"}, Column(ws, 4, 6))
            ' Column index 27 (AB) marks only the imported rows as "Add".
            Assert.Equal({"", "", "Add", "", "", "Add"}, Column(ws, 27, 6))
        End Using
    End Sub

    <Fact>
    Public Sub Import_Of_Template_Without_The_Deductee_Sheet_Is_Refused()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            Dim wrong = Path.Combine(h.Folder, "Salary.xlsm")
            ' The salary template, copied under another name, has no "Deductee Details" sheet.
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ReviseAddedSalaryTemplate.xlsm"), wrong)
            h.ActivateSheet("Deductee Details")
            Using New FileDialogs(wrong)
                h.Form.btnImportTemplate.PerformClick()
            End Using
            ' The only message names the refused file's full path.
            Assert.Equal({"Error in template " & wrong & ". Please correct it and import again."}, h.Messages.ToArray())
            ' E7, the row after the sample's four deductees, stays empty, so nothing was appended.
            Assert.Equal("", h.Sheet("Deductee Details").Cells(6, 4).DisplayText)
        End Using
    End Sub

    <Fact>
    Public Sub Import_Of_Template_With_A_Bad_PAN_Is_Refused_And_Leaves_Other_Programs_Running()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q"), b As New BesideProgram("ReviseAddedDeducteeTemplate.xlsm")
            Dim template = Path.Combine(h.Folder, "Added 26Q.xlsm")
            h.ActivateSheet("Deductee Details")
            Using New FileDialogs(template)
                h.Form.btnExportTemplate.PerformClick()
            End Using
            ' The PAN here has nine characters, one fewer than the PAN used in the first test.
            Fill(template, "Deductee Details",
                 New Object() {"194C", 2, "ABCPK1234", "", "RAVI KUMAR", 50000, "20/07/2024", "N", 1, "N", 500, 0, 0, 500, "20/07/2024", 500, "0510308", "00142", 1})
            ' A spreadsheet program the user has open, which the import did not start.
            Dim excel = Path.Combine(h.Folder, "EXCEL")
            ' The sleep binary is copied under the name EXCEL, so a process with that name runs
            ' while the import fails.
            File.Copy("/bin/sleep", excel)
            ' The copy needs execute permission before it can be started.
            Process.Start("chmod", "+x " & excel).WaitForExit()
            ' With argument 60 the process waits for sixty seconds, which outlasts the import.
            Using other = Process.Start(excel, "60")
                Using New FileDialogs(template)
                    h.Form.btnImportTemplate.PerformClick()
                End Using
                Assert.Equal("Error in template " & template & ". Please correct it and import again.", h.Messages.Last())
                ' The failed import must not have ended the EXCEL process.
                Assert.False(other.HasExited)
                ' Ends the process so it does not outlive the test.
                other.Kill()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub Export_Template_Cancelled_In_The_Save_Dialog_Saves_Nothing()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q"), b As New BesideProgram("ReviseAddedDeducteeTemplate.xlsm")
            h.ActivateSheet("Deductee Details")
            ' Counts the files of this name pattern before the export, to compare with the count
            ' after it.
            Dim before = Directory.GetFiles(Environment.CurrentDirectory, "Template Deductee*").Length
            ' CStr makes Nothing a single ParamArray element that answers Cancel. A bare Nothing
            ' would be bound as the whole array instead.
            Using New FileDialogs(CStr(Nothing))
                h.Form.btnExportTemplate.PerformClick()
            End Using
            ' A cancelled save produces no message at all.
            Assert.Empty(h.Messages)
            Assert.Equal(before, Directory.GetFiles(Environment.CurrentDirectory, "Template Deductee*").Length)
        End Using
    End Sub

    <Fact>
    Public Sub Export_Then_Import_Of_Salary_Template_Saves_The_Added_Employees()
        Using h As New FormHarness("Sample24Q_Q4_2024-25.xlsm", "24Q"), b As New BesideProgram("ReviseAddedSalaryTemplate.xlsm")
            Dim template = Path.Combine(h.Folder, "Salary 24Q.xlsm")
            h.ActivateSheet("SalaryDetailsNew")
            Using New FileDialogs(template)
                h.Form.btnExportTemplate.PerformClick()
            End Using
            Assert.Equal({"Exported Successfully"}, h.Messages.ToArray())
            Fill(template, "SalaryDetailsNew",
                 New Object() {1, "CQRPM1234N", "", "MOHAN LAL", "W", "01/04/2024", "31/03/2025", 600000},
                 New Object() {2, "DSRPK5678Q", "", "KAVITA RAO", "W", "01/04/2024", "31/03/2025", 700000})

            ' The import saves the workbook, shows its message and then ends the program. The test
            ' host must go on, so the message box is left by an exception (the handler's Catch takes
            ' it and shows it; the closer, started again, closes that box) instead of OK, and the file
            ' saved before it is read.
            Dim closer = CType(GetType(FormHarness).GetField("_Closer", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(h), Timer)
            ' The harness's closer is stopped so it cannot dismiss the message box before the
            ' stopper reads its text.
            closer.Stop()
            Dim shown As String = Nothing
            Using stopper As New Timer With {.Interval = 20}
                AddHandler stopper.Tick, Sub()
                                             ' Only a visible message box counts. Until one
                                             ' appears, the tick does nothing.
                                             Dim box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm" AndAlso f.Visible)
                                             If box Is Nothing Then Return
                                             ' Stopped before the throw, so the box is handled
                                             ' only once.
                                             stopper.Stop()
                                             ' The box's private text field holds the message that
                                             ' was shown.
                                             shown = CStr(box.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(box))
                                             box.Hide()
                                             closer.Start()
                                             Throw New OperationCanceledException("left before End")
                                         End Sub
                stopper.Start()
                Using New FileDialogs(template)
                    h.Form.btnImportTemplate.PerformClick()
                End Using
            End Using
            ' Started again in case the stopper never found a box and so never restarted it.
            closer.Start()

            Assert.Equal("File Imported Successfully." & Environment.NewLine & "Please restart revise excel application.", shown)
            Using saved As New SpreadsheetControl()
                ' Reloaded from disk, because the import saved the workbook before it showed its
                ' message.
                saved.Document.LoadDocument(h.WorkbookPath, DocumentFormat.Xlsm)
                Dim ws = saved.Document.Worksheets("SalaryDetailsNew")
                ' Column index 3 (D) holds the names, and column index 94 (CQ) marks the two
                ' imported employees as "Add".
                Assert.Equal({"SUNIL SHARMA", "ANITA GUPTA", "MOHAN LAL", "KAVITA RAO"}, Column(ws, 3, 4))
                Assert.Equal({"", "", "Add", "Add"}, Column(ws, 94, 4))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub Saved_Edit_Is_There_After_Close_And_Reopen()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            ' Cells(14, 1) is B15 of the deductor sheet.
            h.Sheet("Deductor Details").Cells(14, 1).SetValue("Y")
            h.Form.SaveExcelToolStripMenuItem.PerformClick()
            h.Form.btn_close.PerformClick()
            ' The close button must have closed the form.
            Assert.True(h.Form.IsDisposed)
            ' No question was asked, because the edit had already been saved.
            Assert.Empty(h.Messages)
            ' A second harness on the same workbook path shows what reached the disk.
            Using again As New FormHarness(h.WorkbookPath, "26Q")
                Assert.Equal("Y", again.Sheet("Deductor Details").Cells(14, 1).DisplayText)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub Close_With_Unsaved_Changes_Asks_And_Saves()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            h.Sheet("Deductor Details").Cells(14, 1).SetValue("Y")
            ' Sets the form's private unsaved-changes flag, which the SetValue above does not set.
            h.SetField("ExcelUpdated", True)
            ' The queued Yes answers the save question when it is asked.
            h.Answers.Enqueue(DialogResult.Yes)
            h.Form.ExitToolStripMenuItem.PerformClick()
            ' The only message is the save question.
            Assert.Equal({"Do you want to save the changes?"}, h.Messages.ToArray())
            Assert.True(h.Form.IsDisposed)
            Using again As New FormHarness(h.WorkbookPath, "26Q")
                Assert.Equal("Y", again.Sheet("Deductor Details").Cells(14, 1).DisplayText)
            End Using
        End Using
    End Sub

End Class
