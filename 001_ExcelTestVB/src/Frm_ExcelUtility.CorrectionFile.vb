Imports System.IO
Imports Microsoft.Win32
Imports ExcelTestVB.MdlMain
Imports ExcelTestVB.mdlData
Imports ExcelTestVB.mdlExcel
Imports DevExpress.Spreadsheet
Imports System.Text
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Receipt File Generation"

    ''' <summary>
    ''' Runs a chain of gates before anything is written, and each failed gate shows a message and
    ''' returns. The gates are activation, the permitted financial year, the nil-return check and
    ''' the at-least-one-change check. Once they pass, it fills the data arrays and asks for a save
    ''' path. It then copies support files beside the output, optionally fetches the challan status
    ''' file, builds the text through GetTextdata, closes sw_txt and hands over to revalidation. Any
    ''' exception is logged by the outer Catch and its message is shown to the user.
    ''' </summary>
    Private Sub Generatefile(sender As Object, e As EventArgs)
        Try
            Dim fso As New Scripting.FileSystemObject
            Dim startupPath As String
            blFindpath = True
            startupPath = MdlMain.SearchOSDrivePath()

            Dim ProgramFilesFolder As String
            ' Keeps the first three characters of the system drive root, for example "C:\", so
            ' TdsPath.txt and TdsPath.ini are looked for directly at the root of the system drive.
            ProgramFilesFolder = Microsoft.VisualBasic.Left(Path.GetPathRoot(SystemDirectory()), 3)
            Dim fileopenstring As String
            Call CreateLog("Before RegistrationCheckWithDiffDrive.. IsActivated" & IsActivated, "Excel -" & FormName, "File_Generation-Generatefile")
            ' The licence check runs only while IsActivated is False. Because it is shared state,
            ' a successful check on an earlier call skips this whole block on later calls.
            If IsActivated = False Then
                '20250928
                If System.IO.File.Exists(Application.StartupPath & "\webapp.ini") Then
                    Dim Lines As String() = System.IO.File.ReadAllLines(Application.StartupPath & "\webapp.ini")
                    ' The file must have at least three lines: the encrypted URL, user name and
                    ' password in that order. Each line is decrypted on its own, and any lines
                    ' beyond the third are ignored.
                    If Lines.Length >= 3 Then
                        str_Url = EncryptionHelper.Decrypt(Lines(0))
                        username = EncryptionHelper.Decrypt(Lines(1))
                        password = EncryptionHelper.Decrypt(Lines(2))
                    Else
                        MessageBox.Show("webapp.ini does not have enough values.")
                        Exit Sub
                    End If
                    IsActivated = RegistrationCheckWithWebApp(str_Url, username, password)
                Else
                    Call CreateLog("Before RegistrationCheckWithDiffDrive.. IsActivated" & IsActivated, "Excel -" & FormName, "step -1")
                    ' The second argument to RegistrationCheckWithDiffDrive is 0 when the settings
                    ' folder found by SearchOSDrivePath exists and 1 when it does not. Either
                    ' failure clears IsActivated and blFindpath before returning.
                    If fso.FolderExists(startupPath) Then
                        Call CreateLog("Before RegistrationCheckWithDiffDrive.. IsActivated" & IsActivated, "Excel -" & FormName, "step -2")
                        If RegistrationCheckWithDiffDrive(startupPath, 0) = False Then
                            Call CreateLog("After RegistrationCheckWithDiffDrive.. IsActivated" & IsActivated, "Excel -" & FormName, "File_Generation-Generatefile")
                            IsActivated = False
                            MsgBox("You are not authorised to generate your file")
                            blFindpath = False
                            Exit Sub
                        End If
                    Else
                        If fso.FileExists((ProgramFilesFolder & "TdsPath.txt")) Then
                            fileopenstring = ProgramFilesFolder & "TdsPath.txt"
                        Else
                            fileopenstring = ProgramFilesFolder & "TdsPath.ini"
                        End If
                        If RegistrationCheckWithDiffDrive(startupPath, 1) = False Then
                            IsActivated = False
                            Call CreateLog("Before RegistrationCheckWithDiffDrive.. IsActivated" & IsActivated, "Excel -" & FormName, "step -3")
                            MsgBox("You are not authorised to generate your file")
                            blFindpath = False
                            Exit Sub
                        End If
                    End If
                End If

            End If
            ' Logged on every path that reaches here, whether the licence block ran or was
            ' skipped.
            Call CreateLog("After RegistrationCheckWithDiffDrive.. IsActivated" & IsActivated, "Excel -" & FormName, "File_Generation-Generatefile")
            If blFindpath = False Then Exit Sub

            ' Cell positions differ by form. 24Q takes the year from row 30 and the consolidation
            ' flag from (19,4), while 26Q, 27Q and 27EQ use row 29 and (13,5). AccYear keeps the
            ' first four characters, so a cell showing "2025-26" gives "2025". FlagConsolidate is
            ' True only when the trimmed, upper-cased text equals "TRUE".
            If FormName = "24Q" Then
                AccYear = Microsoft.VisualBasic.Left(sheetDeductor.Cells(30, 1).DisplayText.ToString, 4)
                nQuarter = sheetDeductor.Cells(31, 1).DisplayText.ToString
                lblAssessName.Text = sheetDeductor.Cells(2, 1).DisplayText.ToString
                If UCase(Trim(sheetDeductor.Cells(19, 4).DisplayText.ToString)) = "TRUE" Then
                    FlagConsolidate = True
                Else
                    FlagConsolidate = False
                End If
            ElseIf FormName = "26Q" Or FormName = "27Q" Then
                AccYear = Microsoft.VisualBasic.Left(sheetDeductor.Cells(29, 1).DisplayText.ToString, 4)
                nQuarter = sheetDeductor.Cells(31, 1).DisplayText.ToString
                lblAssessName.Text = sheetDeductor.Cells(2, 1).DisplayText.ToString
                If UCase(Trim(sheetDeductor.Cells(13, 5).DisplayText.ToString)) = "TRUE" Then
                    FlagConsolidate = True
                Else
                    FlagConsolidate = False
                End If
            ElseIf FormName = "27EQ" Then
                AccYear = Microsoft.VisualBasic.Left(sheetDeductor.Cells(29, 1).DisplayText.ToString, 4)
                nQuarter = sheetDeductor.Cells(31, 1).DisplayText.ToString
                lblAssessName.Text = sheetDeductor.Cells(2, 1).DisplayText.ToString
                If UCase(Trim(sheetDeductor.Cells(13, 5).DisplayText.ToString)) = "TRUE" Then
                    FlagConsolidate = True
                Else
                    FlagConsolidate = False
                End If
            End If
            Dim _TotalChallan As Double = dlTotalNoDeductee
            Dim savedailog As New SaveFileDialog

            ' fileopenstring becomes the first line of TdsPath.txt, or of TdsPath.ini when the
            ' .txt file is absent. Later paths are built by replacing "Settings" inside this
            ' string, so that line must contain that segment.
            If (fso.FileExists((ProgramFilesFolder & "TdsPath.txt"))) Then
                Dim objReader As StreamReader
                objReader = New StreamReader(ProgramFilesFolder & "TdsPath.txt")
                fileopenstring = objReader.ReadLine
                objReader.Close()
                objReader.Dispose()
            Else
                If (fso.FileExists((ProgramFilesFolder & "TdsPath.ini"))) Then
                    Dim objReader As StreamReader
                    objReader = New StreamReader(ProgramFilesFolder & "TdsPath.ini")
                    fileopenstring = objReader.ReadLine
                    objReader.Close()
                    objReader.Dispose()
                End If
            End If
            Call CreateLog("boolPermit20262027 :" & boolPermit20262027, "Excel -" & FormName, "File_Generation-Generatefile" & "-AccYear:" & AccYear)

            Call CreateLog("boolPermit20252026 :" & boolPermit20252026, "Excel -" & FormName, "File_Generation-Generatefile" & "-AccYear:" & AccYear)
            ' Only the first permit flag that is True is used, checked from the newest year down.
            ' AccYear is refused when it is above that flag's starting year. For example, with
            ' only boolPermit20252026 set, AccYear "2026" gives 2026 > 2025 and is refused, while
            ' "2025" passes. If no flag is set, the request is always refused.
            If boolPermit20262027 = True Then

                ' CDbl throws when AccYear is not numeric, for example when the year cell is
                ' blank. The outer Catch then logs the error and shows its message.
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
            ElseIf boolPermit20082009 = True Then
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
            '21022024
            If dlTotalNoChallan = 0 And dlTotalNoDeductee = 0 Then
                MsgBox("Nil Challan with no deductee records is not allowed.")
                Exit Sub
            End If
            '21022024
            getDeductorType()
            ' At least one challan, deductee, PAN or salary change flag must be set, unless
            ' deductor cell (1,2) reads exactly "Modify without TAN".
            If isChallanModify Or isChallanAdd Or isModify Or isPANModify Or isSalaryC4 Or sheetDeductor.Cells(1, 2).DisplayText = "Modify without TAN" Then

            Else
                MsgBox("Please make atleast one change")
                Exit Sub
            End If

            Dim fileFolderPath As String
            Dim fileName1 As String
            fileFolderPath = Path.GetDirectoryName(MdlMain.FileName)
            fileName1 = ""
            ' When SaveConsilidat exists and a file with the same name also sits in the
            ' spreadsheet's folder, the path is switched to that local copy. For example,
            ' "D:\old\x.tds" becomes "E:\work\x.tds" when the workbook is in E:\work and x.tds
            ' exists there.
            If fso.FileExists(SaveConsilidat) Then
                Dim RetNewPath As String = System.IO.Path.GetDirectoryName(SaveConsilidat)
                fileName1 = System.IO.Path.GetFileName(SaveConsilidat)
                If fso.FileExists(fileFolderPath & "\" & fileName1) Then
                    SaveConsilidat = fileFolderPath & "\" & fileName1
                End If
            End If

            CreateLog("Before Filling data in Array.. start", "Excel -" & FormName, "File_Generation")
            ' Shrinks every challan and deductee array to a single element so that data from an
            ' earlier run is dropped before the loaders fill them again.
            ReDim TmpChallan(0), Challan3(0), ChallanC3(0), DeducteeC3(0), DeducteeC5(0), Deductee(0), TmpDeductee(0), Challan(0)

            If FormName = "24Q" Then
                getDeductorData24Q()
            ElseIf FormName = "26Q" Or FormName = "27Q" Then
                getDeductorData2627Q()
            Else
                getDeductorData2627Q()
            End If

            FinishWaiting()


            ' The receipt yes/no flag and the receipt value come from rows 49 and 50 for 24Q, and
            ' from rows 47 and 48 for the other forms.
            If FormName = "24Q" Then
                strRecYesNo = Trim(sheetDeductor.Cells(49, 1).DisplayText.ToString)
                strReceiptvalue = Trim(CType(sheetDeductor.Cells(50, 1), Range).Value.ToString)

                ' The suggested file name depends only on the year. From 2026 on, the quarter is
                ' appended, so quarter "Q1" gives "138-24Q1.txt". Earlier years get a fixed name.
                ' Other forms follow the same pattern with their own prefixes.
                If nQuarter = ("Q4") Then
                    If CDbl(AccYear) >= 2026 Then
                        savedailog.FileName = "138-24" & nQuarter & ".txt"
                    Else
                        savedailog.FileName = "eTDS24R.txt"
                    End If


                    savedailog.Filter = "Text Files (*.txt) | *.txt"
                Else
                    If CDbl(AccYear) >= 2026 Then
                        savedailog.FileName = "138-24" & nQuarter & ".txt"
                    Else
                        savedailog.FileName = "eTDS24R.txt"
                    End If


                    savedailog.Filter = "Text Files (*.txt) | *.txt"
                End If

            ElseIf FormName = "26Q" Then

                strRecYesNo = Trim(sheetDeductor.Cells(47, 1).DisplayText.ToString)
                strReceiptvalue = Trim(CType(sheetDeductor.Cells(48, 1), Range).Value.ToString)
                If CDbl(AccYear) >= 2026 Then
                    savedailog.FileName = "140-26" & nQuarter & ".txt"
                Else
                    savedailog.FileName = "eTDS26R.txt"
                End If

                savedailog.Filter = "Text Files (*.txt) | *.txt"
            ElseIf FormName = "27Q" Then

                strRecYesNo = Trim(sheetDeductor.Cells(47, 1).DisplayText.ToString)
                strReceiptvalue = Trim(CType(sheetDeductor.Cells(48, 1), Range).Value.ToString)

                If CDbl(AccYear) >= 2026 Then
                    savedailog.FileName = "144-27" & nQuarter & ".txt"
                Else
                    savedailog.FileName = "eTDS27R.txt"
                End If

                savedailog.Filter = "Text Files (*.txt) | *.txt"
            ElseIf FormName = "27EQ" Then

                strRecYesNo = Trim(sheetDeductor.Cells(47, 1).DisplayText.ToString)
                strReceiptvalue = Trim(CType(sheetDeductor.Cells(48, 1), Range).Value.ToString)

                If CDbl(AccYear) >= 2026 Then
                    savedailog.FileName = "143TCS" & nQuarter & ".txt"
                Else
                    savedailog.FileName = "eTCSQR.txt"
                End If
                savedailog.Filter = "Text Files (*.txt) | *.txt"
            End If
            CreateLog("After Filling data in Array.. start", "Excel -" & FormName, "File_Generation")

            ' Cancelling the dialog leaves savewhere empty, and the length check below then stops
            ' generation.
            If savedailog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                savewhere = savedailog.FileName
            Else
                savewhere = ""
            End If
            If Len(savewhere) <= 0 Then
                MsgBox("Please Fill a Name")
                Exit Sub
            End If
            CreateLog("After savedailog.ShowDialog..1 ", "Excel -" & FormName, "File_Generation")
            Dim File1 As String
            ' The certificate and watermark source paths are built by replacing "Settings" in
            ' fileopenstring with the file names.
            File1 = Replace(fileopenstring, "Settings", "e-mudhra.cer")
            Dim File2 As String
            File2 = Replace(fileopenstring, "Settings", "Watermarkimage.pdf")
            Dim filename2 As String
            filename2 = "e-mudhra.cer"
            ' The folder of savewhere: "C:\out" for "C:\out\a.txt", and on Mono "/out" for "/out/a.txt".
            savewhere1 = Path.GetDirectoryName(savewhere)
            Dim folpath
            folpath = Path.GetDirectoryName(savewhere)
            CreateLog("After savedailog.ShowDialog..2 ", "Excel -" & FormName, "File_Generation")
            ' Copy failures are only logged, and generation continues without these files.
            Try
                ' A certificate missing from the install is skipped, and the watermark copy below
                ' still runs.
                If fso.FileExists(File1) Then
                    fso.CopyFile(File1, folpath & "\" & filename2)
                Else
                    File1 = Replace(fileopenstring, "Settings", filename2)
                    If fso.FileExists(File1) Then fso.CopyFile(File1, folpath & "\" & filename2, True)

                End If
                If fso.FileExists(File2) Then
                    fso.CopyFile(File2, folpath & "\" & "Watermarkimage.pdf", True)
                End If
            Catch ex As Exception
                CreateLog(ex, Me.Name, "Generatefile CopyFile error")
            End Try

            CreateLog("After savedailog.ShowDialog..3 ", "Excel -" & FormName, "File_Generation")


            ' &H14 is the Caps Lock virtual key. The key-down then key-up pair toggles it, so Caps
            ' Lock is switched off only when it was on, matching the final message that asks for
            ' Caps Lock off.
            If Console.CapsLock Then
                keybd_event(&H14, &H45, &H1, 0)
                keybd_event(&H14, &H45, &H3, 0)
            End If
            Dim txtdata As New StringBuilder

            Call CreateLog("After savedailog.ShowDialog..3 ", "Excel -" & FormName, "File_Generation")
            Call CreateLog("Before Downloading TDS CSI.. start", "Excel -" & FormName, "File_Generation")
            ' The question is asked only when IsneeddownloadCSI returns True, and the No button is
            ' the default. Declining, or not needing the file, leaves TDSCSIFile empty.
            If IsneeddownloadCSI() = True Then
                Dim IsNeedCSI As DialogResult = MessageBox.Show("For non goverment deductor CSI file is mandatory in file validation utility 9.5 and 2.191." & Environment.NewLine & "Do you want to download challan status enquiry ?. In case of download , internet must be available.", "Web-e-Tds", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                Dim proces As New ProcessStartInfo
                Dim tanno As Object
                ' The TAN is read from deductor cell (0,1) and passed to the utility as its TAN
                ' argument.
                tanno = sheetDeductor.Cells(0, 1).DisplayText.ToString
                TANNoForCSI = sheetDeductor.Cells(0, 1).DisplayText.ToString
                Global_FVUYear = AccYear
                If IsNeedCSI = Windows.Forms.DialogResult.Yes Then
                    fileopenstring = SearchOSDrivePath()
                    Dim CSIConfigFilePath = Replace(fileopenstring, "Settings", "")
                    TDSCSIFile = Path.GetDirectoryName(savewhere)
                    Dim csiFilePathmsg = Replace(fileopenstring, "Settings", "CSIPath.txt")
                    ' Without csiconfig.txt in the settings folder, the frmcsidate dialog asks the
                    ' date range and fetches the file for it through the utility. IsCSINeeded is
                    ' reset first, so generation stops unless that dialog sets it to True.
                    If System.IO.File.Exists(CSIConfigFilePath & "csiconfig.txt") = False Then
                        Threading.Thread.Sleep(2000)
                        IsCSINeeded = False
                        obj_frmcsidate = New frmcsidate()
                        obj_frmcsidate.ShowDialog()
                        If IsCSINeeded = False Then
                            Exit Sub
                        End If
                    Else
                        fileopenstring = SearchOSDrivePath()
                        CSIConfigFilePath = Replace(fileopenstring, "Settings", "")


                        TDSCSIFile = Path.GetDirectoryName(savewhere)
                        csiFilePathmsg = Replace(fileopenstring, "Settings", "CSIPath.txt")
                        Threading.Thread.Sleep(2000)

                        Dim fvu As String = ""

                        fvu = CSIConfigFilePath & "tdscpcutility.exe " & 0 & " " & 2017 & " " & 0 & " " & 10 & " " & 0 & " " & "A " & tanno & " " & ControlChars.Quote & TDSCSIFile & ControlChars.Quote
                        proces.FileName = CSIConfigFilePath & "tdscpcutility.exe"

                        ' Passes fixed numeric arguments, then "A", the TAN and the quoted output
                        ' folder so that the utility writes its result next to the return file.
                        proces.Arguments = 0 & " " & 2017 & " " & 0 & " " & 10 & " " & 0 & " " & "A " & tanno & " " & ControlChars.Quote & TDSCSIFile & ControlChars.Quote
                        proces.WindowStyle = ProcessWindowStyle.Normal
                        Process.Start(proces)
                        TDSCSIFile = TDSCSIFile & "\TDSCSI.csi"

                        ' After a three-second pause, the thread spins until no process with
                        ' either name is running. The UI stays blocked while the utility works.
                        Threading.Thread.Sleep(3000)
                        Do
                        Loop While isRunningExe("tdscpcutility.exe")
                        Do
                        Loop While isRunningExe("tdscpc~1.exe")
                    End If
                    ' Whichever branch ran, after a Yes the expected status file is TDSCSI.csi in
                    ' the chosen output folder.
                    TDSCSIFile = folpath & "\TDSCSI.csi"
                Else
                    TDSCSIFile = ""
                End If
            Else
                TDSCSIFile = ""
            End If
            Call CreateLog("After Downloading TDS CSI.. start", "Excel -" & FormName, "File_Generation")
            Dim collectTextData As New StringBuilder
            StartWaiting("")

            Call CreateLog("Text File Generation.. start", "Excel -" & FormName, "File_Generation")
            ' GetTextdata builds the whole return text and sets boolCreated to report whether
            ' anything was produced.
            collectTextData.Append(GetTextdata())
            Call CreateLog("Text File Generation.. End", "Excel -" & FormName, "File_Generation")
            FinishWaiting()
            CreateLog("Text File Generation.. FinishWaiting", "Generatefile", "File_Generation")
            ' When nothing was produced, the method returns before sw_txt is closed.
            If boolCreated = False Then
                MsgBox("Please make atleast one change")
                Exit Sub
            End If
            ' sw_txt is closed and disposed only on this success path.
            sw_txt.Close()
            sw_txt.Dispose()

            MsgBox("Exported Successfully to " & savewhere & " ! Please Validate Your data. Caps Lock should be off.")

            ' Passes the same sender and event arguments so validation starts right after export.
            btnReValidate_Click(sender, e)
        Catch e1 As Exception
            ' Clears any waiting indicator that StartWaiting may have left open before the error
            ' is logged.
            FinishWaiting()
            CreateLog(e1, Me.Name, "Generatefile")
            MsgBox("File could not be generated: " & e1.Message)
        End Try
    End Sub
#End Region

End Class
