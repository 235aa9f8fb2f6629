Imports System.IO

''' <summary>About box: the program's title, version and copyright.</summary>
Public Class FormAbout
    Inherits Form

    Public Sub New()
        Text = "About " & My.Application.Info.Title
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(340, 130)
        Dim lblInfo As New Label With {.Name = "lblInfo", .Location = New Point(12, 12), .Size = New Size(316, 70),
            .Text = My.Application.Info.Title & Environment.NewLine & "Version " & My.Application.Info.Version.ToString() & Environment.NewLine & My.Application.Info.Copyright}
        ' btnOK needs no Click handler: because its DialogResult is OK, clicking it closes a form
        ' shown with ShowDialog.
        Dim btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(253, 95)}
        Controls.AddRange(New Control() {lblInfo, btnOK})
        ' The same button is both the AcceptButton and the CancelButton, so Enter and Esc both
        ' close the box with DialogResult.OK.
        AcceptButton = btnOK
        CancelButton = btnOK
    End Sub
End Class

''' <summary>
''' Web login: takes the web application's address, user name and password and writes them as the
''' three lines of webapp.ini beside the program, which Verify and Generate hand to the web
''' registration check.
''' </summary>
Public Class Frm_WebCore
    Inherits Form

    Friend ReadOnly txtUrl As New TextBox With {.Location = New Point(100, 12), .Width = 260}
    Friend ReadOnly txtUser As New TextBox With {.Location = New Point(100, 40), .Width = 260}
    ''' <summary>
    ''' UseSystemPasswordChar masks the typed password, but the text is still written to webapp.ini
    ''' exactly as typed.
    ''' </summary>
    Friend ReadOnly txtPassword As New TextBox With {.Location = New Point(100, 68), .Width = 260, .UseSystemPasswordChar = True}
    Friend WithEvents btnLogin As New Button With {.Text = "&Login", .Location = New Point(204, 100)}

    Public Sub New()
        Text = "Web Login"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(372, 135)
        ' Cancel closes the dialog through its DialogResult and writes nothing, so an existing
        ' webapp.ini keeps its earlier three lines.
        Dim btnCancel As New Button With {.Text = "&Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(285, 100)}
        Controls.AddRange(New Control() {New Label With {.Text = "Web Address", .Location = New Point(12, 15), .AutoSize = True}, txtUrl,
                                         New Label With {.Text = "User Name", .Location = New Point(12, 43), .AutoSize = True}, txtUser,
                                         New Label With {.Text = "Password", .Location = New Point(12, 71), .AutoSize = True}, txtPassword, btnLogin, btnCancel})
        AcceptButton = btnLogin
        CancelButton = btnCancel
    End Sub

    Private Sub btnLogin_Click(sender As Object, e As EventArgs) Handles btnLogin.Click
        ' The address and user name are checked after trimming, so blanks alone are refused. The
        ' password is only checked for being empty, so a password made of spaces passes.
        If Trim(txtUrl.Text) = "" Or Trim(txtUser.Text) = "" Or txtPassword.Text = "" Then
            MsgBox("Please fill Web Address, User Name and Password")
            Exit Sub
        End If
        ' File.WriteAllLines replaces any existing webapp.ini. The lines are always in this order:
        ' address, user name, password. The address and user name are trimmed; the password keeps
        ' its spaces.
        File.WriteAllLines(Application.StartupPath & "\webapp.ini", New String() {Trim(txtUrl.Text), Trim(txtUser.Text), txtPassword.Text})
        ' Setting DialogResult closes the modal dialog with OK. On the refused path above it is
        ' never set, so the form stays open for correction.
        DialogResult = DialogResult.OK
    End Sub
End Class

''' <summary>
''' Recent files: the workbooks (.xlsm) in the folder of the open one, latest changed first. The one
''' chosen is opened in the utility through FileName, IsOpenfromRecentfile and Excel_Load.
''' </summary>
Public Class RecentFileList
    Inherits Form

    Friend WithEvents lstFiles As New ListBox With {.Location = New Point(12, 12), .Size = New Size(460, 200)}
    Friend WithEvents btnOpen As New Button With {.Text = "&Open", .Location = New Point(316, 222)}

    Public Sub New()
        Text = "Recent Files"
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(484, 257)
        Dim btnClose As New Button With {.Text = "&Close", .DialogResult = DialogResult.Cancel, .Location = New Point(397, 222)}
        Controls.AddRange(New Control() {lstFiles, btnOpen, btnClose})
        CancelButton = btnClose
        ' The list is filled once, in the constructor, from the shared FileName. If that is not an
        ' existing file, the list stays empty. GetFullPath resolves a relative name against the
        ' current directory before its folder is taken.
        If File.Exists(FileName) Then
            ' Files are listed newest first by LastWriteTime. For example, a workbook saved today
            ' is listed above one saved last week. The open workbook itself is in that folder, so
            ' it is listed as well.
            For Each f As FileInfo In New DirectoryInfo(Path.GetDirectoryName(Path.GetFullPath(FileName))).GetFiles("*.xlsm").OrderByDescending(Function(x) x.LastWriteTime)
                lstFiles.Items.Add(f.FullName)
            Next
        End If
    End Sub

    ''' <summary>
    ''' This one handler serves both the Open button and a double-click on the list. With nothing
    ''' selected, it shows a message and leaves the dialog open.
    ''' </summary>
    Private Sub btnOpen_Click(sender As Object, e As EventArgs) Handles btnOpen.Click, lstFiles.DoubleClick
        If lstFiles.SelectedItem Is Nothing Then
            MsgBox("Please Select File Name")
            Exit Sub
        End If
        ' FileName is replaced before loading because Excel_Load opens whatever path FileName
        ' holds.
        FileName = lstFiles.SelectedItem.ToString()
        ' IsOpenfromRecentfile is True only while Excel_Load runs, which lets Excel_Load tell this
        ' path apart from a normal open.
        IsOpenfromRecentfile = True
        ' This expects the main utility form to be open. First() throws InvalidOperationException
        ' when no Frm_ExcelUtility is among the open forms.
        Application.OpenForms.OfType(Of Frm_ExcelUtility)().First().Excel_Load()
        IsOpenfromRecentfile = False
        DialogResult = DialogResult.OK
    End Sub
End Class

''' <summary>File merging: the text files the user picks are written one after another into one file.</summary>
Public Class FrmFileMerger
    Inherits Form

    Friend WithEvents lstFiles As New ListBox With {.Location = New Point(12, 12), .Size = New Size(460, 200)}
    Friend WithEvents btnAdd As New Button With {.Text = "&Add Files", .Location = New Point(235, 222)}
    Friend WithEvents btnMerge As New Button With {.Text = "&Merge", .Location = New Point(316, 222)}

    Public Sub New()
        Text = "File Merging"
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(484, 257)
        Dim btnClose As New Button With {.Text = "&Close", .DialogResult = DialogResult.Cancel, .Location = New Point(397, 222)}
        Controls.AddRange(New Control() {lstFiles, btnAdd, btnMerge, btnClose})
        CancelButton = btnClose
    End Sub

    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        Dim dg As New OpenFileDialog With {.Multiselect = True, .Filter = "Text Files (*.txt)|*.txt|All Files (*.*)|*.*"}
        ' AddRange appends to the list in the order the dialog returns the files. A file picked
        ' twice is listed twice and is merged twice.
        If dg.ShowDialog() = DialogResult.OK Then lstFiles.Items.AddRange(dg.FileNames)
    End Sub

    Private Sub btnMerge_Click(sender As Object, e As EventArgs) Handles btnMerge.Click
        ' One file, or none, is refused because there would be nothing to merge.
        If lstFiles.Items.Count < 2 Then
            MsgBox("Please select atleast two files")
            Exit Sub
        End If
        Dim dg As New SaveFileDialog With {.Filter = "Text Files (*.txt)|*.txt|All Files (*.*)|*.*"}
        ' Cancelling the save dialog ends the merge before anything is read or written.
        If dg.ShowDialog() <> DialogResult.OK Then Exit Sub
        Dim lines As New List(Of String)
        ' Every input file is read completely, in list order, before the output is written.
        ' Choosing an input file as the output therefore still merges its old contents.
        For Each f As String In lstFiles.Items
            lines.AddRange(File.ReadAllLines(f))
        Next
        ' WriteAllLines ends every line with a newline and overwrites the target. For example,
        ' a.txt holding "x","y" and b.txt holding "z" give "x","y","z" on three lines, even when
        ' a.txt had no final newline.
        File.WriteAllLines(dg.FileName, lines)
        MsgBox("File Merged Successfully")
    End Sub
End Class
