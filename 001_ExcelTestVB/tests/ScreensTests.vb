Imports System.IO
Imports System.Reflection
Imports Xunit
Imports DevExpress.Spreadsheet

''' <summary>About, web login, recent files, file merging, demo, and the search and filter handlers.</summary>
Public Class ScreensTests

    ''' <summary>Acts on a form of type T as soon as the program shows it (most are modal).</summary>
    Friend NotInheritable Class WhenShown(Of T As Form)
        Implements IDisposable
        ''' <summary>
        ''' Polls every 20 ms. A WinForms Timer ticks on the UI thread, and a modal form runs its
        ''' own message loop, so the tick still fires while the program waits on ShowDialog.
        ''' </summary>
        Private WithEvents Watch As New Timer With {.Interval = 20}
        Private ReadOnly Act As Action(Of T)
        ''' <summary>
        ''' Set once a matching form has been found, so a test can check that the form really
        ''' appeared.
        ''' </summary>
        Public Seen As Boolean

        ''' <summary>
        ''' Polling starts at construction, so the watcher must be created before the action that
        ''' shows the form.
        ''' </summary>
        Public Sub New(ByVal act As Action(Of T))
            Me.Act = act
            Watch.Start()
        End Sub

        ''' <summary>
        ''' Acts on the first visible open form of type T. The timer is stopped before Act runs, so
        ''' Act runs once only, even if Act blocks in a nested dialog or the form stays visible.
        ''' </summary>
        Private Sub Watch_Tick(sender As Object, e As EventArgs) Handles Watch.Tick
            Dim f = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible)
            If f Is Nothing Then Return
            Watch.Stop()
            Seen = True
            Act(f)
        End Sub

        ''' <summary>
        ''' Stops polling if the form never appeared, so a leftover watcher cannot act on a form in
        ''' a later test.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Watch.Stop()
        End Sub
    End Class

    ''' <summary>The rows of a sheet between first and last (0-based) that a filter leaves shown.</summary>
    Private Shared Function ShownRows(ByVal ws As Worksheet, ByVal first As Integer, ByVal last As Integer) As Integer()
        ' Reads the non-public field X of the worksheet through reflection and queries it
        ' late-bound. Row takes r + 1, e.g. first = 2, last = 6 checks Row(3) to Row(7) and
        ' returns the 0-based rows whose IsHidden is False.
        Dim x As Object = GetType(Worksheet).GetField("X", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(ws)
        Return Enumerable.Range(first, last - first + 1).Where(Function(r) Not CBool(x.Row(r + 1).IsHidden)).ToArray()
    End Function

    ''' <summary>
    ''' Returns the same X object, so tests can read AutoFilter and SheetView late-bound.
    ''' </summary>
    Private Shared Function Sheet(ByVal ws As Worksheet) As Object
        Return GetType(Worksheet).GetField("X", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(ws)
    End Function

    <Fact>
    Public Sub Click_On_Form_Shows_About()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            Dim text As String = ""
            Using New WhenShown(Of FormAbout)(Sub(f)
                                                  text = f.Controls("lblInfo").Text
                                                  f.Close()
                                              End Sub)
                ' The click handler is called with the form as sender. The About box opens modally
                ' inside this call, and the watcher reads its label and closes it.
                h.Invoke("Frm_ExcelUtility_Click", h.Form, EventArgs.Empty)
            End Using
            ' The expected version is read from the program's assembly, so the check holds for any
            ' build number.
            Assert.Contains("Version " & GetType(Frm_ExcelUtility).Assembly.GetName().Version.ToString(), text)
        End Using
    End Sub

    <Fact>
    Public Sub Incomplete_WebApp_Ini_Opens_Web_Login_At_Start_Which_Completes_It()
        ' The ini holds only a URL line. The login watcher exists before the harness because the
        ' login form opens during the harness start.
        Using ini As New TemplateTests.BesideProgram("webapp.ini", "https://tds.example/app" & Environment.NewLine),
              login As New WhenShown(Of Frm_WebCore)(Sub(f)
                                                        f.txtUrl.Text = "https://tds.example/app"
                                                        f.txtUser.Text = "DELS12345C"
                                                        f.txtPassword.Text = "secret"
                                                        f.btnLogin.PerformClick()
                                                    End Sub)
            Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
                Assert.True(login.Seen)
                ' Logging in rewrites the ini with three lines: URL, user and password.
                Assert.Equal({"https://tds.example/app", "DELS12345C", "secret"}, File.ReadAllLines(Path.Combine(Application.StartupPath, "webapp.ini")))
                Assert.True(h.Form.WebLogin.Available)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub Recent_Files_Reopens_The_Chosen_Workbook()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            ' A second workbook is copied into the harness folder so the recent-file list can
            ' offer a real file to open.
            Dim other = Path.Combine(h.Folder, "Sample26Q_Q2_2026-27.xlsm")
            File.Copy(Path.Combine(FormHarness.DataDir, "Sample26Q_Q2_2026-27.xlsm"), other)
            Using New WhenShown(Of RecentFileList)(Sub(f)
                                                       f.lstFiles.SelectedItem = other
                                                       f.btnOpen.PerformClick()
                                                   End Sub)
                h.Form.RecentFilesToolStripMenuItem1.PerformClick()
            End Using
            ' Opening from the list changes the module's current file name and caption to the
            ' chosen workbook.
            Assert.Equal(other, MdlMain.FileName)
            Assert.Contains("2026-2027 - 26Q - Q2", h.Form.Text)
            ' The 2026-27 workbook uses the newer deductee sheet, which becomes the current sheet.
            Assert.Equal("New Deductee Details", MdlMain.sheet.Name)
        End Using
    End Sub

    <Fact>
    Public Sub File_Merging_Writes_The_Chosen_Files_Into_One()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            Dim a = Path.Combine(h.Folder, "a.txt"), b = Path.Combine(h.Folder, "b.txt"), merged = Path.Combine(h.Folder, "merged.txt")
            ' Caret-separated record lines, written into two files so the merge has to join them.
            File.WriteAllLines(a, {"1^FH^NS1", "2^BH^1"})
            File.WriteAllLines(b, {"3^CD^1"})
            ' The dialog helper is given the merged path, and the output is later read from that
            ' path. The merger window gets its file list, merges, and is closed inside the
            ' watcher.
            Using d As New TemplateTests.FileDialogs(merged), w As New WhenShown(Of FrmFileMerger)(Sub(f)
                                                                                             f.lstFiles.Items.AddRange({a, b})
                                                                                             f.btnMerge.PerformClick()
                                                                                             f.Close()
                                                                                         End Sub)
                h.Form.FileMergingToolStripMenuItem.PerformClick()
            End Using
            ' Lines come out in list order: all of a, then all of b.
            Assert.Equal({"1^FH^NS1", "2^BH^1", "3^CD^1"}, File.ReadAllLines(merged))
            Assert.Equal({"File Merged Successfully"}, h.Messages.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub English_Demo_Opens_What_Its_Setting_Names()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            Dim demo = Path.Combine(h.Folder, "demo.sh"), played = Path.Combine(h.Folder, "played")
            ' A shell script that only creates a marker file. chmod assumes a Unix-like host that
            ' can run it.
            File.WriteAllText(demo, "#!/bin/sh" & vbLf & "touch '" & played & "'" & vbLf)
            Process.Start("chmod", "+x " & demo).WaitForExit()
            ' The setting file names the script, and the menu item starts whatever it names.
            Using New TemplateTests.BesideProgram("Settings/EnglishDemo.txt", demo)
                h.Form.EnglishDemoMenuItem.PerformClick()
                ' The script runs as a separate process, so the test waits up to 5 s for the
                ' marker file.
                FormHarness.PumpUntil(Function() File.Exists(played), 5000)
            End Using
            Assert.True(File.Exists(played))
            Assert.Empty(h.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub Typing_In_PAN_Box_Selects_PAN_Search()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            h.Form.rdoNameofParty.Checked = True
            ' Typing into the PAN box switches the search mode to PAN, even though the name option
            ' was checked.
            h.Form.txtPAN.Text = "AABCB"
            Assert.True(h.Form.rdoPAN.Checked)
        End Using
    End Sub

    <Fact>
    Public Sub Search_Deductee_By_Name_PAN_And_Challan_Finds_Two_Rows_And_Clears()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            h.ActivateSheet("Deductee Details")
            Dim ws = h.Sheet("Deductee Details")
            ' A second payment to the first deductee, under challan 2.
            For c = 0 To 20
                ws.Cells(6, c).SetValue(ws.Cells(2, c).Value)
            Next
            ws.Cells(6, 18).SetValue(2)

            h.Form.rdoNameofParty.Checked = True
            h.Form.cboDeductee.Text = "BHARAT LOGISTICS PRIVATE LIMITED"
            h.Form.BtnSearch.PerformClick()
            ' A name search shows row 2 and its copy in row 6 and hides rows 3 to 5.
            Assert.Equal({2, 6}, ShownRows(ws, 2, 6))
            h.Form.rdoPAN.Checked = True
            h.Form.txtPAN.Text = "AABCB1234F"
            h.Form.BtnSearch.PerformClick()
            Assert.Equal({2, 6}, ShownRows(ws, 2, 6))
            h.Form.rbochallanno.Checked = True
            h.Form.cboChallanNo.Text = "1"
            h.Form.BtnSearch.PerformClick()
            ' Challan 1 matches rows 2 and 3. Row 6 drops out because its challan is now 2.
            Assert.Equal({2, 3}, ShownRows(ws, 2, 6))
            h.Form.BtnClearSearch.PerformClick()
            ' Clearing the search shows every row from 2 to 6 again.
            Assert.Equal({2, 3, 4, 5, 6}, ShownRows(ws, 2, 6))
            Assert.Empty(h.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub Search_By_Name_On_The_New_Deductee_Sheet_Filters_The_Name_Column()
        Using h As New FormHarness("Sample26Q_Q2_2026-27.xlsm", "26Q")
            h.ActivateSheet("New Deductee Details")
            Dim ws = h.Sheet("New Deductee Details")
            h.Form.rdoNameofParty.Checked = True
            ' The name is taken from G4 of the sample, so the test needs no fixed name and expects
            ' only row 3 to remain.
            h.Form.cboDeductee.Text = ws.Cells(3, 6).DisplayText
            h.Form.BtnSearch.PerformClick()
            Assert.Equal({3}, ShownRows(ws, 2, 5))
            Assert.Empty(h.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub Search_With_Empty_PAN_Box_Asks_For_PAN()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            h.ActivateSheet("Deductee Details")
            h.Form.rdoPAN.Checked = True
            h.Form.BtnSearch.PerformClick()
            ' Searching by PAN with an empty box ends in a prompt instead of filtering.
            Assert.Equal({"Please Fill PAN"}, h.Messages.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub Search_Employee_By_Name_And_PAN_Finds_Two_Rows_And_Clears()
        Using h As New FormHarness("Sample24Q_Q4_2024-25.xlsm", "24Q")
            h.ActivateSheet("SalaryDetailsNew")
            Dim ws = h.Sheet("SalaryDetailsNew")
            ' Copies row 2, columns 0 to 93, into row 4, so one employee appears twice.
            For c = 0 To 93
                ws.Cells(4, c).SetValue(ws.Cells(2, c).Value)
            Next

            h.Form.rdoNameofEmployee.Checked = True
            h.Form.cboEmployee.Text = "SUNIL SHARMA"
            h.Form.BtnSearchEmp.PerformClick()
            Assert.Equal({2, 4}, ShownRows(ws, 2, 4))
            h.Form.rdoemppan.Checked = True
            h.Form.TxtEmpPan.Text = "AMRPS7781K"
            h.Form.BtnSearchEmp.PerformClick()
            Assert.Equal({2, 4}, ShownRows(ws, 2, 4))
            h.Form.BtnClearSearchEmp.PerformClick()
            Assert.Equal({2, 3, 4}, ShownRows(ws, 2, 4))
            Assert.Empty(h.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub Filter_And_Clear_Filter_And_UnFreeze_Panes()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            h.ActivateSheet("Deductee Details")
            Dim deductees = Sheet(h.Sheet("Deductee Details")), challans = Sheet(h.Sheet("Challan Details"))
            h.Form.FilterMenuItem1.PerformClick()
            ' The filter command turns on AutoFilter on both the deductee and challan sheets, and
            ' Clear Filter turns it off on both.
            Assert.True(CBool(deductees.AutoFilter.IsEnabled) And CBool(challans.AutoFilter.IsEnabled))
            h.Form.ClearFilterMenuItem.PerformClick()
            Assert.False(CBool(deductees.AutoFilter.IsEnabled) Or CBool(challans.AutoFilter.IsEnabled))
            h.ActivateSheet("Deductee Details")
            ' Reactivating the sheet runs the handler, which freezes the panes at row 2. Unfreeze
            ' then resets the split to 0.
            Assert.Equal(2, CInt(deductees.SheetView.SplitRow))
            h.Form.UnFreezePanesToolStripMenuItem.PerformClick()
            Assert.Equal(0, CInt(deductees.SheetView.SplitRow))
        End Using
    End Sub

End Class
