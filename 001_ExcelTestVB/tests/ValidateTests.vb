Imports System.Data
Imports System.IO
Imports Xunit

''' <summary>
''' File › Validate text file and File › ADP on a 26Q return, as Generate leaves it (savewhere and the
''' challan table), with an install folder that /TdsPath.txt names.
''' </summary>
Public Class ValidateTests
    Implements IDisposable

    ''' <summary>MySQL root password of the multi-user database that .ci/run sets up.</summary>
    Private Const RootPassword As String = "tdsci"
    ''' <summary>
    ''' A fresh folder for each test object, removed again in Dispose.
    ''' </summary>
    Private ReadOnly Install As String = Path.Combine(Path.GetTempPath(), "tdsinstall-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The first three characters of the system directory's root, followed by the file name. A root
    ''' of "C:\" gives "C:\TdsPath.txt", and a root of "/" gives "/TdsPath.txt".
    ''' </summary>
    Private ReadOnly TdsPath As String = Strings.Left(Path.GetPathRoot(MdlMain.SystemDirectory()), 3) & "TdsPath.txt"
    ''' <summary>
    ''' Holds the earlier file content so Dispose can restore it. It stays Nothing when there was no
    ''' file.
    ''' </summary>
    Private ReadOnly SavedTdsPath As String
    Private ReadOnly AutoValidation As String = Path.Combine(Application.StartupPath, "autovalidation.enc")

    Public Sub New()
        ' The Settings folder is the path written into TdsPath.
        Directory.CreateDirectory(Path.Combine(Install, "Settings"))
        For Each f In {"tdscpcutility.exe", "TDS_FVU_STANDALONENEW.jar", "Web-TDSADP.exe"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, f), Path.Combine(Install, f))
        Next
        If File.Exists(TdsPath) Then SavedTdsPath = File.ReadAllText(TdsPath)
        ' The install's Settings folder, followed by CRLF, becomes the content of TdsPath.
        File.WriteAllText(TdsPath, Install & "\Settings" & vbCrLf)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Restores the earlier TdsPath, or removes the one this test wrote.
        If SavedTdsPath Is Nothing Then File.Delete(TdsPath) Else File.WriteAllText(TdsPath, SavedTdsPath)
        File.Delete(AutoValidation)
        ' savewhere is shared module state, so it is cleared before the next test runs.
        MdlMain.savewhere = ""
        Directory.Delete(Install, True)
    End Sub

    ''' <summary>Opens the 26Q sample with the given return and its consolidated file beside it.</summary>
    Private Function Open(ByVal statement As String) As FormHarness
        Dim h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
        ' The return is copied into the harness folder, so the validation's output files (.fvu,
        ' .err) appear beside the copy.
        MdlMain.savewhere = Path.Combine(h.Folder, statement)
        File.Copy(Path.Combine(FormHarness.DataDir, statement), MdlMain.savewhere)
        MdlMain.SaveConsilidat = Path.Combine(h.Folder, "Validate_26Q.tds")
        File.Copy(Path.Combine(FormHarness.DataDir, "Validate_26Q.tds"), MdlMain.SaveConsilidat)
        ' A challan table with serials 1 and 2 and no book entry ("N"), put into the form's
        ' private field.
        Dim challans As New DataTable
        challans.Columns.Add("SerialNo", GetType(Integer))
        challans.Columns.Add("WhetherTdsDepositedbyBookEntry", GetType(String))
        challans.Rows.Add(1, "N")
        challans.Rows.Add(2, "N")
        h.SetField("DT_ChallanDetails", challans)
        Return h
    End Function

    Private Function UtilityLog() As String
        Dim log = Path.Combine(Install, "tdscpcutility.log")
        ' An empty string means the utility never ran, which is what the "" assertions rely on.
        Return If(File.Exists(log), File.ReadAllText(log), "")
    End Function

    <Fact>
    Public Sub Validate_ValidReturn_InProcess_ReportsTheFvuFile()
        Using h = Open("Validate_26Q.txt")
            h.Form.ValidateTextFileToolStripMenuItem.PerformClick()
            Dim fvu = Path.Combine(h.Folder, "Validate_26Q.fvu")
            Assert.Equal({"File validated successfully: " & fvu}, h.Messages)
            ' The .fvu file written must match the return text exactly.
            Assert.Equal(File.ReadAllText(MdlMain.savewhere), File.ReadAllText(fvu))
        End Using
    End Sub

    <Fact>
    Public Sub Validate_BrokenRecord_ReportsIt_And_ADP_LeavesTheReturn()
        Using h = Open("Validate_26Q_BadPAN.txt")
            h.Form.ValidateTextFileToolStripMenuItem.PerformClick()
            Assert.Single(h.Messages)
            ' The message gives the line, record type and position of the error, and the PAN it
            ' refused.
            Assert.Contains("Line 7 (DD, batch 2, challan 2, deductee 2): invalid PAN BNZPS482L", h.Messages(0))
            Assert.True(File.Exists(Path.Combine(h.Folder, "Validate_26Q_BadPAN.err")))
            Assert.False(File.Exists(Path.Combine(h.Folder, "Validate_26Q_BadPAN.fvu")))
            ' The error report beside the return keeps ADP from taking it.
            h.Form.ADPToolStripMenuItem.PerformClick()
            ' Gives any process started by ADP two seconds to write its log.
            FormHarness.Pump(2000)
            ' ADP adds no message of its own.
            Assert.Single(h.Messages)
            Assert.Equal("", UtilityLog())
        End Using
    End Sub

    <Fact>
    Public Sub Validate_WithAutovalidation_RunsTheUtility_UntilItLeavesTheResult()
        ' The file's presence is what matters, so it is written empty.
        File.WriteAllText(AutoValidation, "")
        Using h = Open("Validate_26Q.txt")
            h.Form.ValidateTextFileToolStripMenuItem.PerformClick()
            Assert.Contains("13 validate " & MdlMain.savewhere, UtilityLog())
            Assert.True(File.Exists(Path.Combine(h.Folder, "Validate_26Q.fvu")))
            ' The utility run leaves no message box.
            Assert.Empty(h.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub ADP_SingleUser_StartsTheUtilityOnTheReturn()
        Using h = Open("Validate_26Q.txt")
            h.Form.ADPToolStripMenuItem.PerformClick()
            ' Pumps messages until the log has content, for at most ten seconds.
            FormHarness.PumpUntil(Function() UtilityLog() <> "", 10000)
            Assert.Contains("14 ADP " & MdlMain.savewhere & " " & Install, UtilityLog())
            Assert.Empty(h.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub ADP_MultiUser_ConnectsToTdsmain_And_IsRefusedByTheRegistration()
        ' These settings switch ADP to the multi-user path: MULTIUSER type, the root password, and
        ' the server in Config.xml.
        File.WriteAllText(Path.Combine(Install, "Settings", "TDSTYPE.ini"), "MULTIUSER" & vbCrLf)
        File.WriteAllText(Path.Combine(Install, "Settings", "regGQSettingsBM.ini"), RootPassword & vbCrLf)
        Directory.CreateDirectory(Path.Combine(Install, "Config"))
        File.WriteAllText(Path.Combine(Install, "Config", "Config.xml"), "<Config><ServerName>127.0.0.1</ServerName></Config>")
        Using h = Open("Validate_26Q.txt")
            h.Form.ADPToolStripMenuItem.PerformClick()
            Assert.Equal({"Web-TDSADP is not registered."}, h.Messages)
            ' Read from the form's private field, so the test can check the connection ADP left
            ' open.
            Dim connection = h.GetField("ADPConnection")
            Assert.Equal("Open", connection.State.ToString())
            Assert.Equal("tdsmain", connection.Database)
            ' Waits a second to confirm that the refused ADP starts no utility.
            FormHarness.Pump(1000)
            Assert.Equal("", UtilityLog())
        End Using
    End Sub

End Class
