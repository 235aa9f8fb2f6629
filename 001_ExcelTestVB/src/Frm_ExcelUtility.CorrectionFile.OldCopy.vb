' Exports the deductor, challan and deductee data held in the form's spreadsheet to a quarterly
' text file, after activation and financial-year checks. Generatefile is the only entry point
' here. It first confirms registration through a web app named in webapp.ini or through a
' drive-based check, then reads the year, quarter and consolidation flag from fixed cells of
' sheetDeductor and stops unless some change flag is set. It then resets the shared challan and
' deductee arrays, refills them through getDeductorData24Q or getDeductorData2627Q, asks for a
' save path and copies support files beside it. It can optionally run an external utility to
' produce TDSCSI.csi, builds the text through GetTextdata, closes sw_txt and hands off to
' btnReValidate_Click, with most state kept in form fields shared with those methods.
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraSpreadsheet
Imports System.Text
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet.Layout
Imports DevExpress.Office
Imports System.Math
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Windows.Forms
Imports System.Threading
Imports System.Net.Mail
Imports System.Web
Imports BrasatiaUtility

Imports mshtml
Imports WatiN
Imports WatiN.Core
Imports WatiN.Core.Native.Windows
Imports System.Diagnostics
Imports Scripting
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports Newtonsoft.Json

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the whole export. It checks activation and the permitted financial year, reads the
    ''' deductor sheet and prompts for a save path. It copies the certificate and watermark beside
    ''' the output, can fetch the challan status file, then writes the text file and revalidates.
    ''' Any exception closes the wait screen, is logged and is reported to the user.
    ''' </summary>
    Private Sub Generatefile(sender As Object, e As EventArgs)
        Try
            Dim fsoGen As New Scripting.FileSystemObject
            Dim expfilepath As String
            Dim TDSCPCfilepath As String
            ' blFindpath starts True, and every refused registration below clears it before
            ' leaving; it is tested again after the whole activation block.
            blFindpath = True '2.36
            ' expfilepath is used twice below: whether its folder exists picks mode 0 or mode 1 of
            ' RegistrationCheckWithDiffDrive, and it is passed to that check in both modes.
            expfilepath = SearchOSDrivePath()
            Dim DriveName As String
            ' DriveName is the root of the system directory, cut to three characters. For example,
            ' "C:\Windows\System32" gives "C:\", and the TdsPath marker files are looked for
            ' there.
            DriveName = Strings.Left(System.IO.Path.GetPathRoot(Environment.SystemDirectory), 3)
            CreateLog("Before RegistrationCheckWithDiffDrive.. IsActivated" & IsActivated, "Excel -" & FormName, "File_Generation-Generatefile")
            ' Registration is checked only while IsActivated is False, so once a check sets it
            ' True, later exports on this form skip this block.
            If IsActivated = False Then
                ' webapp.ini beside the executable takes priority over the drive check. Its first
                ' three lines are decrypted, in order, as the URL, the user name and the password,
                ' and a file with fewer than three lines ends the export.
                If System.IO.File.Exists(Application.StartupPath & "\webapp.ini") = True Then
                    Dim asText() As String = System.IO.File.ReadAllLines(Application.StartupPath & "\webapp.ini")
                    If asText.Length >= 3 Then
                        str_Url = EncryptionHelper.Decrypt(asText(0))
                        username = EncryptionHelper.Decrypt(asText(1))
                        password = EncryptionHelper.Decrypt(asText(2))
                    Else
                        MessageBox.Show("webapp.ini does not have enough values.")
                        Return
                    End If
                    IsActivated = RegistrationCheckWithWebApp(str_Url, username, password)
                Else
                    CreateLog("Before RegistrationCheckWithDiffDrive.. IsActivated" & IsActivated, "Excel -" & FormName, "step -1")
                    ' An existing expfilepath folder uses mode 0. Otherwise the TdsPath marker is
                    ' chosen, .txt before .ini, and mode 1 is used.
                    If fsoGen.FolderExists(expfilepath) Then
                        CreateLog("Before RegistrationCheckWithDiffDrive.. IsActivated" & IsActivated, "Excel -" & FormName, "step -2")
                        If RegistrationCheckWithDiffDrive(expfilepath, 0) = False Then
                            CreateLog("After RegistrationCheckWithDiffDrive.. IsActivated" & IsActivated, "Excel -" & FormName, "File_Generation-Generatefile")
                            IsActivated = False
                            MsgBox("You are not authorised to generate your file")
                            blFindpath = False
                            Exit Sub
                        End If
                    Else
                        If fsoGen.FileExists(DriveName & "TdsPath.txt") Then
                            TDSCPCfilepath = DriveName & "TdsPath.txt"
                        Else
                            TDSCPCfilepath = DriveName & "TdsPath.ini"
                        End If
                        If RegistrationCheckWithDiffDrive(expfilepath, 1) = False Then
                            IsActivated = False
                            CreateLog("Before RegistrationCheckWithDiffDrive.. IsActivated" & IsActivated, "Excel -" & FormName, "step -3")
                            MsgBox("You are not authorised to generate your file")
                            blFindpath = False
                            Exit Sub
                        End If
                    End If
                End If
            End If
            CreateLog("After RegistrationCheckWithDiffDrive.. IsActivated" & IsActivated, "Excel -" & FormName, "File_Generation-Generatefile")
            If blFindpath = False Then
                Exit Sub
            End If

            ' Cell positions differ by form, and Cells is indexed from zero by row and column. 24Q
            ' takes the year from row 30 and the consolidation flag from (19,4), while 26Q, 27Q
            ' and 27EQ take the year from row 29 and the flag from (13,5). AccYear keeps the first
            ' four characters, so "2024-25" becomes "2024". The flag is True only when the
            ' trimmed, upper-cased text is "TRUE". Any other FormName leaves these fields as they
            ' were.
            If FormName = "24Q" Then
                AccYear = Strings.Left(sheetDeductor.Cells(30, 1).DisplayText.ToString, 4)
                nQuarter = sheetDeductor.Cells(31, 1).DisplayText.ToString
                lblAssessName.Text = sheetDeductor.Cells(2, 1).DisplayText.ToString
                If UCase(Trim(sheetDeductor.Cells(19, 4).DisplayText.ToString)) = "TRUE" Then
                    FlagConsolidate = True
                Else
                    FlagConsolidate = False
                End If
            ElseIf FormName = "26Q" Or FormName = "27Q" Then
                AccYear = Strings.Left(sheetDeductor.Cells(29, 1).DisplayText.ToString, 4)
                nQuarter = sheetDeductor.Cells(31, 1).DisplayText.ToString
                lblAssessName.Text = sheetDeductor.Cells(2, 1).DisplayText.ToString
                If UCase(Trim(sheetDeductor.Cells(13, 5).DisplayText.ToString)) = "TRUE" Then
                    FlagConsolidate = True
                Else
                    FlagConsolidate = False
                End If
            ElseIf FormName = "27EQ" Then   ''+TCS
                AccYear = Strings.Left(sheetDeductor.Cells(29, 1).DisplayText.ToString, 4)
                nQuarter = sheetDeductor.Cells(31, 1).DisplayText.ToString
                lblAssessName.Text = sheetDeductor.Cells(2, 1).DisplayText.ToString
                If UCase(Trim(sheetDeductor.Cells(13, 5).DisplayText.ToString)) = "TRUE" Then
                    FlagConsolidate = True
                Else
                    FlagConsolidate = False
                End If
            End If
            Dim ii As Double
            ii = dlTotalNoDeductee
            Dim fsoGen1 As New Scripting.FileSystemObject
            Dim savedailog As New SaveFileDialog

            ' The first line of TdsPath.txt, or of TdsPath.ini if there is no .txt, becomes
            ' TDSCPCfilepath. The certificate and watermark paths below are built from it by
            ' replacing "Settings".
            If fsoGen1.FileExists(DriveName & "TdsPath.txt") Then
                Dim rd As New System.IO.StreamReader(DriveName & "TdsPath.txt")
                TDSCPCfilepath = rd.ReadLine()
                rd.Close()
                rd.Dispose()
            ElseIf fsoGen1.FileExists(DriveName & "TdsPath.ini") Then
                Dim objSReader As New System.IO.StreamReader(DriveName & "TdsPath.ini")
                TDSCPCfilepath = objSReader.ReadLine()
                objSReader.Close()
                objSReader.Dispose()
            End If

            CreateLog("boolPermit20262027 :" & boolPermit20262027, "Excel -" & FormName, "File_Generation-Generatefile" & "-AccYear:" & AccYear)
            CreateLog("boolPermit20252026 :" & boolPermit20252026, "Excel -" & FormName, "File_Generation-Generatefile" & "-AccYear:" & AccYear)
            ' Only the first True permit flag, newest year first, decides the outcome, and AccYear
            ' must not exceed that flag's starting year. For example, with boolPermit20242025
            ' True, AccYear "2024" passes and "2025" is refused. If no flag is True, every year is
            ' refused.
            If boolPermit20262027 = True Then
                ' CDbl throws on a non-numeric AccYear, such as an empty year cell. The outer
                ' Catch then logs it and shows the user a message.
                If CDbl(AccYear) > 2026 Then
                    MsgBox("You are not authorised to generate your file for F.Y. 2027-2028")
                    Exit Sub
                End If
            ElseIf boolPermit20252026 = True Then
                If CDbl(AccYear) > 2025 Then
                    MsgBox("You are not authorised to generate your file for F.Y. 2026-2027")
                    Exit Sub
                End If
            ElseIf boolPermit20242025 = True Then
                If CDbl(AccYear) > 2024 Then
                    MsgBox("You are not authorised to generate your file for F.Y. 2025-2026")
                    Exit Sub
                End If
            ElseIf boolPermit20232024 = True Then
                If CDbl(AccYear) > 2023 Then
                    MsgBox("You are not authorised to generate your file for F.Y. 2024-2025")
                    Exit Sub
                End If
            ElseIf boolPermit20222023 = True Then
                If CDbl(AccYear) > 2022 Then
                    MsgBox("You are not authorised to generate your file for F.Y. 2022-2023")
                    Exit Sub
                End If
            ElseIf boolPermit20212022 = True Then
                If CDbl(AccYear) > 2021 Then
                    MsgBox("You are not authorised to generate your file for F.Y. 2021-2022")
                    Exit Sub
                End If
            ElseIf boolPermit20202021 = True Then
                If CDbl(AccYear) > 2020 Then
                    MsgBox("You are not authorised to generate your file for F.Y. 2020-2021")
                    Exit Sub
                End If
            ElseIf boolPermit20192020 = True Then
                If CDbl(AccYear) > 2019 Then
                    MsgBox("You are not authorised to generate your file for F.Y. 2019-2020")
                    Exit Sub
                End If
            ElseIf boolPermit20182019 = True Then
                If CDbl(AccYear) > 2018 Then
                    MsgBox("You are not authorised to generate your file for F.Y. 2018-2019 ")
                    Exit Sub
                End If
            ElseIf boolPermit20172018 = True Then
                If CDbl(AccYear) > 2017 Then
                    MsgBox("You are not authorised to generate your file for F.Y. 2017-2018")
                    Exit Sub
                End If
            ElseIf boolPermit20162017 = True Then
                If CDbl(AccYear) > 2016 Then
                    MsgBox("You are not authorised to generate your file")
                    Exit Sub
                End If
            ElseIf boolPermit20152016 = True Then
                If CDbl(AccYear) > 2015 Then
                    MsgBox("You are not authorised to generate your file")
                    Exit Sub
                End If
            ElseIf boolPermit20142015 = True Then
                If CDbl(AccYear) > 2014 Then
                    MsgBox("You are not authorised to generate your file")
                    Exit Sub
                End If
            ElseIf boolPermit20132014 = True Then
                If CDbl(AccYear) > 2013 Then
                    MsgBox("You are not authorised to generate your file")
                    Exit Sub
                End If
            ElseIf boolPermit20122013 = True Then
                If CDbl(AccYear) > 2012 Then
                    MsgBox("You are not authorised to generate your file")
                    Exit Sub
                End If
            ElseIf boolPermit20112012 = True Then
                If CDbl(AccYear) > 2011 Then
                    MsgBox("You are not authorised to generate your file")
                    Exit Sub
                End If
            ElseIf boolPermit20102011 = True Then
                If CDbl(AccYear) > 2010 Then
                    MsgBox("You are not authorised to generate your file")
                    Exit Sub
                End If
            ElseIf boolPermit20092010 = True Then
                If CDbl(AccYear) > 2009 Then
                    MsgBox("You are not authorised to generate your file")
                    Exit Sub
                End If
            ElseIf boolPermit20082009 = True Then  '' 28 may
                If CDbl(AccYear) > 2008 Then
                    MsgBox("You are not authorised to generate your file")
                    Exit Sub
                End If
            ElseIf boolPermit20072008 = True Then
                If CDbl(AccYear) > 2007 Then
                    MsgBox("You are not authorised to generate your file")
                    Exit Sub
                End If
            ElseIf boolPermit20062007 = True Then
                If CDbl(AccYear) > 2006 Then
                    MsgBox("You are not authorised to generate your file")
                    Exit Sub
                End If
            ElseIf boolPermit20052006 = True Then
                If CDbl(AccYear) > 2005 Then
                    MsgBox("You are not authorised to generate your file")
                    Exit Sub
                End If
            Else
                MsgBox("You are not authorised to generate your file")
                Exit Sub
            End If

            ' The export is refused only when both the challan and the deductee totals are zero. A
            ' challan count above zero with no deductees still goes ahead.
            If dlTotalNoChallan = 0 And dlTotalNoDeductee = 0 Then
                MsgBox("Nil Challan with no deductee records is not allowed.")
                Exit Sub
            End If

            getDeductorType()

            ' At least one change flag must be set, unless cell (1,2) shows exactly "Modify
            ' without TAN". The comparison is case-sensitive and untrimmed.
            If isChallanModify = False And isChallanAdd = False And isModify = False And isPANModify = False And isSalaryC4 = False _
                        And sheetDeductor.Cells(1, 2).DisplayText <> "Modify without TAN" Then
                MsgBox("Please make atleast one change")
                Exit Sub
            End If

            ' If the consolidated file in SaveConsilidat still exists and a file of the same name
            ' sits in the workbook's folder, that local copy is used instead. For example,
            ' SaveConsilidat "D:\old\a.tds" with FileName "E:\work\x.xlsx" becomes "E:\work\a.tds"
            ' when that file exists.
            Dim FileLocation = Path.GetDirectoryName(FileName)
            Dim FileName1 As String = ""

            If fsoGen.FileExists(SaveConsilidat) Then
                Dim NewloacationConsilidate As String
                NewloacationConsilidate = Path.GetDirectoryName(SaveConsilidat)
                FileName1 = Path.GetFileName(SaveConsilidat)
                If fsoGen.FileExists(FileLocation & "\" & FileName1) Then
                    SaveConsilidat = FileLocation & "\" & FileName1
                End If
            End If

            CreateLog("Before Filling data in Array.. start", "Excel -" & FormName, "File_Generation")
            ' ReDim without Preserve throws away the arrays' earlier contents and leaves one
            ' element each, so a repeated export does not carry over entries from a previous run
            ' before the deductor readers fill them again.
            ReDim TmpChallan(0 To 0)
            ReDim Challan3(0 To 0)
            ReDim ChallanC3(0 To 0)
            ReDim DeducteeC3(0 To 0)
            ReDim DeducteeC5(0 To 0)
            ReDim Deductee(0 To 0)
            ReDim TmpDeductee(0 To 0)
            ReDim Challan(0 To 0)
            ' 27EQ, and any other form name, is filled by the same reader as 26Q and 27Q.
            If FormName = "24Q" Then
                getDeductorData24Q()
            ElseIf FormName = "26Q" Or FormName = "27Q" Then
                getDeductorData2627Q()
            Else
                getDeductorData2627Q()
            End If

            ' FinishWaiting runs before the save dialog appears. StartWaiting is called again
            ' later, only around text generation.
            FinishWaiting()
            If FormName = "24Q" Then
                ' The receipt fields come from rows 49 and 50 for 24Q and from rows 47 and 48 for
                ' the other forms. The receipt value uses the cell's Value rather than its display
                ' text. Each form gets its own default file name.
                strRecYesNo = Trim(sheetDeductor.Cells(49, 1).DisplayText.ToString)
                strReceiptvalue = Trim(sheetDeductor.Cells(50, 1).Value.ToString)
                savedailog.FileName = "eTDS24R.txt"
                savedailog.Filter = "Text Files (*.txt) | *.txt"
            ElseIf FormName = "26Q" Then
                strRecYesNo = Trim(sheetDeductor.Cells(47, 1).DisplayText.ToString)
                strReceiptvalue = Trim(sheetDeductor.Cells(48, 1).Value.ToString)
                savedailog.FileName = "eTDS26R.txt"
                savedailog.Filter = "Text Files (*.txt) | *.txt"
            ElseIf FormName = "27Q" Then
                strRecYesNo = Trim(sheetDeductor.Cells(47, 1).DisplayText.ToString)
                strReceiptvalue = Trim(sheetDeductor.Cells(48, 1).Value.ToString)
                savedailog.FileName = "eTDS27R.txt"
                savedailog.Filter = "Text Files (*.txt) | *.txt"
            ElseIf FormName = "27EQ" Then
                strRecYesNo = Trim(sheetDeductor.Cells(47, 1).DisplayText.ToString)
                strReceiptvalue = Trim(sheetDeductor.Cells(48, 1).Value.ToString)
                savedailog.FileName = "eTCSQR.txt"
                savedailog.Filter = "Text Files (*.txt) | *.txt"
            End If

            CreateLog("After Filling data in Array.. start", "Excel -" & FormName, "File_Generation")




            Dim strby As String = ""

            If savedailog.ShowDialog = DialogResult.OK Then

                savewhere = savedailog.FileName

            Else
                savewhere = ""
            End If

            ' savewhere is a form field. A cancelled dialog clears it, so this check stops the
            ' export when no name was chosen.
            If Len(savewhere) > 0 Then

            Else
                MsgBox("Please Fill a Name")

                Exit Sub
            End If
            CreateLog("After savedailog.ShowDialog..1 ", "Excel -" & FormName, "File_Generation")
            ' Both support-file paths swap the case-sensitive word "Settings" in TDSCPCfilepath
            ' for the file name. For example, "C:\App\Settings" gives "C:\App\e-mudhra.cer".
            Dim cerfilepath As String = Replace(TDSCPCfilepath, "Settings", "e-mudhra.cer", 1, -1, CompareMethod.Binary)
            Dim wartermarkpdfpath As String = Replace(TDSCPCfilepath, "Settings", "Watermarkimage.pdf", 1, -1, CompareMethod.Binary)
            Dim cername As String = "e-mudhra.cer"
            ' The folder of the chosen file is found by locating the first backslash in the
            ' reversed path. For "D:\Out\eTDS26R.txt" (18 characters) that backslash is at
            ' position 12, and 18 - 12 = 6 gives "D:\Out". A path with no backslash yields the
            ' whole string.
            savewhere1 = Strings.Left(savewhere, Len(savewhere) - InStr(1, StrReverse(savewhere), "\", CompareMethod.Binary))
            Dim copypath
            copypath = Strings.Left(savewhere, Len(savewhere) - InStr(1, StrReverse(savewhere), "\", CompareMethod.Binary))
            CreateLog("After savedailog.ShowDialog..2 ", "Excel -" & FormName, "File_Generation")
            ' A failed copy of the certificate or watermark is only logged, and the export carries
            ' on without that file.
            Try
                If fsoGen1.FileExists(cerfilepath) Then
                    fsoGen1.CopyFile(cerfilepath, copypath & "\" & cername, True)
                Else
                    cerfilepath = Replace(TDSCPCfilepath, "Settings", cername, 1, -1, CompareMethod.Binary)
                    If fsoGen1.FileExists(cerfilepath) Then fsoGen1.CopyFile(cerfilepath, copypath & "\" & cername, True)
                End If

                If fsoGen1.FileExists(wartermarkpdfpath) Then
                    fsoGen1.CopyFile(wartermarkpdfpath, copypath & "\Watermarkimage.pdf", True)
                End If
            Catch ex As Exception
                CreateLog(ex, Me.Name, "Generatefile CopyFile error")

            End Try
            CreateLog("After savedailog.ShowDialog..3 ", "Excel -" & FormName, "File_Generation")
            ' When Caps Lock is on, a synthetic press and release of the Caps Lock key is sent,
            ' which toggles it off before the text is generated. The closing message repeats that
            ' Caps Lock should be off.
            If Console.CapsLock = True Then
                keybd_event(VK_CAPSLOCK, &H45, KEYEVENTF_EXTENDEDKEY Or 0, 0)
                keybd_event(VK_CAPSLOCK, &H45, KEYEVENTF_EXTENDEDKEY Or KEYEVENTF_KEYUP, 0)
            End If
            Dim sbtodaybook As New StringBuilder
            CreateLog("After savedailog.ShowDialog..3 ", "Excel -" & FormName, "File_Generation")
            CreateLog("Before Downloading TDS CSI.. start", "Excel -" & FormName, "File_Generation")

            ' The challan status download is offered only when IsneeddownloadCSI is set, and the
            ' dialog defaults to No.
            If IsneeddownloadCSI = True Then

                Dim diaResult As DialogResult = MessageBox.Show("For non goverment deductor CSI file is mandatory in file validation utility 9.5 and 2.191." & Environment.NewLine & "Do you want to download challan status enquiry ?. In case of download , internet must be available.", "Web-e-Tds", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

                Dim starter As New ProcessStartInfo

                ' The TAN from cell (0,1) and the year in Global_FVUYear are stored before the
                ' user answers, so they hold this sheet's values even when the download is
                ' declined.
                Dim strTAN As Object = sheetDeductor.Cells(0, 1).DisplayText.ToString
                TANNoForCSI = sheetDeductor.Cells(0, 1).DisplayText.ToString
                Global_FVUYear = AccYear '' TDSCSI
                If diaResult = DialogResult.Yes Then
                    'download csi
                    TDSCPCfilepath = SearchOSDrivePath()
                    strby = Replace(TDSCPCfilepath, "Settings", "", 1, -1, CompareMethod.Binary)
                    TDSCSIFile = Strings.Left(savewhere, Len(savewhere) - InStr(1, StrReverse(savewhere), "\", CompareMethod.Binary))
                    Dim TDSCSIPath1 As String = Replace(TDSCPCfilepath, "Settings", "CSIPath.txt", 1, -1, CompareMethod.Binary)
                    ' If there is no csiconfig.txt in the folder taken from the settings path,
                    ' frmcsidate is shown instead. IsCSINeeded is cleared first, so the export
                    ' stops unless that dialog sets it True again.
                    If System.IO.File.Exists(strby & "csiconfig.txt") = False Then
                        System.Threading.Thread.Sleep(2000)
                        IsCSINeeded = False
                        obj_frmcsidate = New frmcsidate
                        obj_frmcsidate.ShowDialog()
                        If IsCSINeeded = False Then
                            Exit Sub
                        End If
                    Else
                        TDSCPCfilepath = SearchOSDrivePath()
                        strby = Replace(TDSCPCfilepath, "Settings", "", 1, -1, CompareMethod.Binary)
                        TDSCSIFile = Strings.Left(savewhere, Len(savewhere) - InStr(1, StrReverse(savewhere), "\", CompareMethod.Binary))
                        TDSCSIPath1 = Replace(TDSCPCfilepath, "Settings", "CSIPath.txt", 1, -1, CompareMethod.Binary)
                        System.Threading.Thread.Sleep(2000)
                        Dim tdscpchow As String = strby & "tdscpcutility.exe" & " " & 0 & " " & 2017 & " " & 0 & " 10 " & 0 & " A " & strTAN & " " & """" & TDSCSIFile & """"
                        ' The utility gets fixed leading arguments, then the TAN, then the quoted
                        ' output folder. That folder is the save folder, so the CSI file lands
                        ' beside the text file.
                        starter.FileName = strby & "tdscpcutility.exe"
                        starter.Arguments = 0 & " " & 2017 & " " & 0 & " 10 " & 0 & " A " & strTAN & " " & """" & TDSCSIFile & """"
                        starter.WindowStyle = ProcessWindowStyle.Normal
                        System.Diagnostics.Process.Start(starter)
                        TDSCSIFile = TDSCSIFile & "\TDSCSI.csi"
                        ' The three-second pause gives the utility time to start. The two loops
                        ' then block this thread until no process under either name is still
                        ' running.
                        System.Threading.Thread.Sleep(3000)
                        Do Until isRunningExe("tdscpcutility.exe") = False
                        Loop
                        Do Until isRunningExe("tdscpc~1.exe") = False
                        Loop
                    End If
                    ' Every Yes path ends with the CSI path set to TDSCSI.csi in the save folder.
                    ' Declining, or not needing the download, leaves TDSCSIFile empty.
                    TDSCSIFile = copypath & "\TDSCSI.csi"

                Else
                    TDSCSIFile = ""
                End If
            Else
                TDSCSIFile = ""
            End If
            CreateLog("After Downloading TDS CSI.. start", "Excel -" & FormName, "File_Generation")
            Dim sbCollection As New StringBuilder

            ' The wait screen covers only the text generation, and it is closed again before any
            ' message box below.
            StartWaiting("")

            CreateLog("Text File Generation.. start", "Excel -" & FormName, "File_Generation")
            sbCollection.Append(GetTextdata)

            CreateLog("Text File Generation.. End", "Excel -" & FormName, "File_Generation")
            FinishWaiting()
            CreateLog("Text File Generation.. FinishWaiting", "Generatefile", "File_Generation")
            ' A False boolCreated after generation ends the export with the same "make a change"
            ' message used by the earlier check.
            If boolCreated = False Then
                MsgBox("Please make atleast one change")
                Exit Sub
            End If

            ' sw_txt is closed and disposed before the success message and before revalidation, so
            ' the written text is flushed to the chosen file first.
            sw_txt.Close()
            sw_txt.Dispose()
            MsgBox("Exported Successfully to " & savewhere & " ! Please Validate Your data. Caps Lock should be off.")


            ' Revalidation runs straight after a successful export and reuses this handler's
            ' sender and event arguments.
            btnReValidate_Click(sender, e)
        Catch ex As Exception
            FinishWaiting()
            CreateLog(ex, Me.Name, "Generatefile")
            MsgBox("File generation failed: " & ex.Message)
        End Try
    End Sub

End Class
