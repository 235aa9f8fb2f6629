Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The connection openConnection opens to the multi-user database.
    ''' </summary>
    Dim ADPConnection As MySqlConnector.MySqlConnection

    ''' <summary>
    ''' Validates the return in-process: runs the file validation utility (the jar, started through
    ''' the shell as FVUtilityValidate starts it) on the return with its challan status and
    ''' consolidated files, waits for it, then reports what it left beside the return: the .err
    ''' error report, or the .fvu of a valid file.
    ''' </summary>
    Private Sub ValidateFVU(ByVal TextFile As String, ByVal JarFile As String, ByVal CSIFile As String, ByVal ConsolidatedFile As String)
        Dim ErrFile As String = IO.Path.ChangeExtension(TextFile, ".err")
        Dim FvuFile As String = IO.Path.ChangeExtension(TextFile, ".fvu")
        Dim procvalidate As New ProcessStartInfo
        StartWaiting("Validating " & TextFile)
        procvalidate.FileName = JarFile
        procvalidate.Arguments = """" & TextFile & """ """ & CSIFile & """ """ & ConsolidatedFile & """"
        procvalidate.WindowStyle = ProcessWindowStyle.Normal
        Dim p As Process = Process.Start(procvalidate)
        Do Until p.WaitForExit(100)
            System.Windows.Forms.Application.DoEvents()
        Loop
        FinishWaiting()
        If IO.File.Exists(ErrFile) Then
            MsgBox("File validation found errors:" & vbCrLf & IO.File.ReadAllText(ErrFile))
        ElseIf IO.File.Exists(FvuFile) Then
            MsgBox("File validated successfully: " & FvuFile)
        Else
            MsgBox("File validation did not complete")
        End If
    End Sub

    ''' <summary>
    ''' The installation type the installer records for this program in the registry, or "".
    ''' </summary>
    Private Function MultiuserRegCheck(ByVal ApplicationPath As String) As String
        Return "" & My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\" & Application.CompanyName & "\" & Application.ProductName, "TYPE", "")
    End Function

    ''' <summary>
    ''' The first line of the install's setting file for Key, e.g. Settings\TDSTYPE.ini for "TYPE"
    ''' ("MULTIUSER" on a multi-user installation), or "" when there is none.
    ''' </summary>
    Private Function readfromfile(ByVal Key As String, ByVal ApplicationPath As String) As String
        If IO.File.Exists(ApplicationPath & "\TDS" & Key & ".ini") Then Return Trim("" & IO.File.ReadLines(ApplicationPath & "\TDS" & Key & ".ini").FirstOrDefault())
        Return ""
    End Function

    ''' <summary>
    ''' The machine of the multi-user database: ServerName in the install's Config\Config.xml.
    ''' </summary>
    Private Function GetServer(ByVal ApplicationPath As String) As String
        Dim doc As New Xml.XmlDocument
        Try
            doc.Load(Replace(ApplicationPath, "Settings", "") & "\Config\Config.xml")
            Return doc.GetElementsByTagName("ServerName").Item(0).InnerText.Trim
        Catch ex As Exception
            CreateLog(ex, Me.Name, "GetServer")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Opens the multi-user database as root, with the password the install keeps in the first line
    ''' of its regGQSettings…BM.ini (the first found, in the order TDSADPFile reads them).
    ''' </summary>
    Private Sub openConnection(ByVal ServerName As String, ByVal Database As String, ByVal ApplicationPath As String)
        Dim Password As String = ""
        For Each Suffix As String In {"EN", "SE", "SS", "FS", "FF", "TF", "TT", "ET", "TE", "NT", ""}
            If IO.File.Exists(ApplicationPath & "\regGQSettings" & Suffix & "BM.ini") Then
                Password = "" & IO.File.ReadLines(ApplicationPath & "\regGQSettings" & Suffix & "BM.ini").FirstOrDefault()
                Exit For
            End If
        Next
        Try
            ADPConnection = New MySqlConnector.MySqlConnection(New MySqlConnector.MySqlConnectionStringBuilder With {.Server = ServerName, .Database = Database, .UserID = "root", .Password = Password}.ConnectionString)
            ADPConnection.Open()
        Catch ex As Exception
            CreateLog(ex, Me.Name, "openConnection")
        End Try
    End Sub

    ''' <summary>
    ''' The Web-TDSADP registration of the multi-user installation is the vendor's, which this
    ''' program cannot read, so the check finds no registration and refuses.
    ''' </summary>
    Private Function CheckADPRegistration() As Boolean
        CreateLog("No Web-TDSADP registration found", "tdsmain: " & If(ADPConnection Is Nothing, "not connected", ADPConnection.State.ToString()), "CheckADPRegistration")
        Return False
    End Function

    ''' <summary>
    ''' The drive letter of the MySQL installation, from the install's Config\MySqlPathDrive.xml.
    ''' </summary>
    Private Function Getcombodrivename(ByVal ApplicationPath As String) As String
        Dim doc As New Xml.XmlDocument
        doc.Load(Replace(ApplicationPath, "Settings", "") & "\Config\MySqlPathDrive.xml")
        Return Strings.Left(Trim(doc.DocumentElement.InnerText), 1)
    End Function

End Class
