Imports DevExpress.Spreadsheet

''' <summary>
''' State shared by every piece of Frm_ExcelUtility: the open workbook and its sheets, the return
''' being revised and the record arrays read from the sheets.
''' </summary>
Public Module MdlMain

    Public workbook As IWorkbook
    Public tmpworkbook As IWorkbook
    Public sheet As Worksheet
    Public sheetDeductor As Worksheet
    Public sheetChallan As Worksheet
    Public SheetSalary As Worksheet
    Public SheetSalary194P As Worksheet
    Public Tmpsheet As Worksheet
    Public Tmpsheet1 As Worksheet

    ''' <summary>"24Q", "26Q", "27Q" or "27EQ" (set by SendOption).</summary>
    Public FormName As String = ""
    ''' <summary>The revise workbook (.xlsm) shown in the spreadsheet control.</summary>
    Public FileName As String = ""
    ''' <summary>The consolidated statement (.tds/.fvu) to import, or "".</summary>
    Public SaveConsilidat As String = ""
    Public GlobalConsolPath As String = ""
    ''' <summary>The correction text file generated last.</summary>
    Public savewhere As String = ""
    Public IsOpenfromRecentfile As Boolean

    ''' <summary>First year of the financial year of the open return, e.g. "2024".</summary>
    Public AccYear As String = ""
    Public Global_FVUYear As String = ""
    Public Global_TAN As String = ""
    Public Global_TANNo As String = ""
    Public TANNoForCSI As String = ""
    Public TDSCSIFile As String = ""
    Public IsCSINeeded As Boolean

    Public dlTotalNoChallan As Integer
    Public dlTotalNoDeductee As Integer
    Public dlDeducteeNo As Integer
    Public dlDeducteeTotal As Double
    Public TotalError As Integer
    Public ChallanNo As Double
    Public NewEmpSalaryRecordNo As Integer

    Public govsec As Boolean
    Public DeductorType As String = ""
    Public isModify As Boolean
    Public isPANModify As Boolean
    Public isDeducteeAddition As Boolean
    Public isChallanAdd As Boolean
    Public isChallanModify As Boolean
    Public isSalaryC4 As Boolean
    Public strRecYesNo As String = ""
    Public strReceiptvalue As String = ""

    Public Deductor As mdlData.DeductorInfo
    Public DeductorForC1 As mdlData.DeductorInfo
    Public DeductorForC2 As mdlData.DeductorInfo
    Public DeductorForC3 As mdlData.DeductorInfo
    Public Deductee() As mdlData.DeducteeInfo
    Public TmpDeductee() As mdlData.DeducteeInfo
    Public DeducteeC3() As mdlData.DeducteeInfo
    Public DeducteeC5() As mdlData.DeducteeInfo
    Public DeducteeC9() As mdlData.DeducteeInfo
    Public Challan() As mdlData.ChallanInfo
    Public Challan3() As mdlData.ChallanInfo
    Public TmpChallan() As mdlData.ChallanInfo
    Public ChallanC2() As mdlData.ChallanInfo
    Public ChallanC3() As mdlData.ChallanInfo
    Public ChallanC5() As mdlData.ChallanInfo
    Public ChallanC9() As mdlData.ChallanInfo

    Private WaitForm As Form

    ''' <summary>Pads a value on the left with zeros to the given width; longer text is kept whole.</summary>
    Public Function AddZero(ByVal str As Object, ByVal num As Integer) As String
        Dim s As String = Trim("" & str)
        If Len(s) < num Then s = New String("0"c, num - Len(s)) & s
        Return s
    End Function

    Public Function AddZero15(ByVal str As Object, ByVal num As Integer) As String
        Return AddZero(str, num)
    End Function

    ''' <summary>Replaces every occurrence of a text, as Replace does, tolerating empty input.</summary>
    Public Function xplace(ByVal str As Object, ByVal find As String, ByVal replaceWith As String) As String
        Dim s As String = "" & str
        If s = "" OrElse find = "" Then Return s
        Return Replace(s, find, replaceWith)
    End Function

    ''' <summary>Shows a small topmost "please wait" window until FinishWaiting.</summary>
    Public Sub StartWaiting(Optional ByVal msg As String = "")
        If msg = "" Then msg = "Please Wait ..."
        If WaitForm Is Nothing OrElse WaitForm.IsDisposed Then
            WaitForm = New Form With {.FormBorderStyle = FormBorderStyle.FixedToolWindow, .StartPosition = FormStartPosition.CenterScreen,
                                      .Size = New Size(420, 90), .TopMost = True, .ShowInTaskbar = False, .ControlBox = False}
            WaitForm.Controls.Add(New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
            WaitForm.Show()
        End If
        WaitForm.Controls(0).Text = msg
        Application.DoEvents()
    End Sub

    Public Sub FinishWaiting()
        If WaitForm IsNot Nothing Then
            WaitForm.Close()
            WaitForm = Nothing
        End If
    End Sub

    ''' <summary>The Windows system folder; where there is none (Linux), the file-system root.</summary>
    Public Function SystemDirectory() As String
        Return If(Environment.SystemDirectory <> "", Environment.SystemDirectory, IO.Path.DirectorySeparatorChar.ToString())
    End Function

    ''' <summary>
    ''' The install's Settings folder: the first line of TdsPath.txt (or TdsPath.ini) at the root of
    ''' the system drive, "" when neither file is there.
    ''' </summary>
    Public Function SearchOSDrivePath() As String
        Dim root As String = Strings.Left(IO.Path.GetPathRoot(SystemDirectory()), 3)
        For Each f As String In {"TdsPath.txt", "TdsPath.ini"}
            If IO.File.Exists(root & f) Then
                Using sr As New IO.StreamReader(root & f)
                    Return Trim("" & sr.ReadLine())
                End Using
            End If
        Next
        Return ""
    End Function

End Module
