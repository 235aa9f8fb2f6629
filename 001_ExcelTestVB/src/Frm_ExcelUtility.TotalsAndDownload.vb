' Gathers the form's helper routines for totals, formatting and file retrieval. Salary totals come
' from the DT_SalaryDetails table, and the challan total comes from the "Challan Details"
' worksheet of the spreadsheet control. Download either copies a local path or fetches a URL
' through CNetGet. Before fetching, it applies proxy values that getproxySetting reads from an XML
' file under the application folder.
Imports DevExpress.XtraSpreadsheet

Imports System.IO
Imports System.Net
Imports DevExpress.Spreadsheet
Imports MySql.Data.MySqlClient

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Form Declaration"

    'for salary 
    Private Function getTotalSalary() As Double
        Dim TotalSalary As Double
        ' Only rows whose TypeOfChange is 'A' or 'D' are summed. Val turns the returned text into
        ' a number and yields 0 for text that is not numeric.
        TotalSalary = Val(mdlregistrationcheck.NullCheckString(DT_SalaryDetails.Compute("sum(GrossTotalIncome)", "TypeOfChange ='A' or TypeOfChange ='D'")))
        Return TotalSalary
    End Function

    Private Function getTotalSalary194P() As Double
        Dim TotalSalary As Double

        ' Uses the same filter and column as getTotalSalary, so both return the same total.
        TotalSalary = Val(mdlregistrationcheck.NullCheckString(DT_SalaryDetails.Compute("sum(GrossTotalIncome)", "TypeOfChange ='A' or TypeOfChange ='D'")))
        Return TotalSalary
    End Function

#End Region

    Public Function TotalChallanDepositAmount() As Double
        Dim TotalChallanAmount As Double = 0
        Dim TotalChallanRow As Integer, CntChallanAmount As Integer = 0
        MdlMain.sheetChallan = SpreadsheetControl1.Document.Worksheets("Challan Details")
        ' Stores the sheet and its last data row index in shared MdlMain fields, so other code can
        ' read them after this call.
        MdlMain.dlTotalNoChallan = MdlMain.sheetChallan.GetDataRange.BottomRowIndex

        ' Cells is zero-based, so column index 7 is the eighth column for 24Q and index 8 is the
        ' ninth column otherwise.
        If MdlMain.FormName = "24Q" Then
            CntChallanAmount = 7
        Else
            CntChallanAmount = 8
        End If

        ' Summing starts at row index 3, which skips the first three rows. DisplayText is summed
        ' as shown, so a blank cell adds 0.
        For TotalChallanRow = 3 To MdlMain.dlTotalNoChallan
            TotalChallanAmount = TotalChallanAmount + Val(sheetChallan.Cells(TotalChallanRow, CntChallanAmount).DisplayText)
        Next
        Return TotalChallanAmount
    End Function

    Public Function PreAddZero(str As String, num As Integer) As String
        Dim xCount As Integer, dif As Integer, tmp As String
        Dim i As Integer
        tmp = ""
        ' Hyphens are removed before padding. For example, "12-3" with num 6 becomes "123" and
        ' then "000123". Text already num characters or longer is returned unchanged, not cut.
        str = Trim(Replace(str, "-", ""))
        If Len(str) < num Then
            dif = num - Len(str)
            For i = 1 To dif
                tmp = tmp & "0"
            Next i
            PreAddZero = tmp & str
        Else
            PreAddZero = str
        End If
    End Function

    Private Function isRunningExe(ByVal exeName As String) As Boolean
        On Error Resume Next
        Dim sQuery As String
        Dim objects As Object
        ' Backslashes and quotes are escaped so the name fits inside the quoted WQL literal.
        sQuery = "Select Name FROM Win32_Process WHERE Name='" & Replace(Replace(exeName, "\", "\\"), "'", "\'") & "'"
        objects = GetObject("winmgmts:").execquery(sQuery)
        ' A count of zero becomes False and any positive count becomes True. On an error, Resume
        ' Next leaves the default, False.
        isRunningExe = objects.Count

    End Function

    Private Sub Download(sUrl As String, sFilePath As String)
        Dim ref As CNetGet
        ref = New CNetGet


        ' The check is case-insensitive and matches the scheme anywhere in the text. Anything
        ' without it is treated as a file path and copied with overwrite.
        If Not sUrl.ToLower.Contains("http://") AndAlso Not sUrl.ToLower.Contains("https://") Then
            Try
                File.Copy(sUrl, sFilePath, True)
            Catch ex As Exception

            End Try
            Exit Sub
        End If

        IsDownloadFail = False

        Dim proxyString As String = ""
        Dim portIndex As Integer = 0
        Dim username As String = ""
        Dim password As String = ""

        Try
            Dim p As New BrasatiaDownload.Ext.Protocols.ProxyLAN
            getproxySetting(Application.StartupPath, proxyString, portIndex, username, password)
            ' A proxy is set only when both a host and a positive port were read. Otherwise any
            ' proxy is reset. The password is masked in the log.
            If proxyString.Length > 0 And portIndex > 0 Then
                CreateLog("Start", Me.Name, "proxy = " + proxyString.ToString + vbCrLf + "port = " + portIndex.ToString + vbCrLf + "Uid = " + username + vbCrLf + "Pwd = ****")
                p.setProxy(proxyString, portIndex, username, password)
            Else
                p.ResetProxy()
            End If

        Catch ex As Exception

        End Try

        ' This process-wide setting turns off the 100-Continue handshake for later web requests.
        ServicePointManager.Expect100Continue = False

        Try

            StartWaiting("Downloading File .... ....")
            ref.Init(Nothing)
            ref.ReadUrl(sUrl, sFilePath)

            FinishWaiting()
        Catch ex As Exception
        End Try
    End Sub


    Private Sub getproxySetting(ByVal path As String, ByRef name As String,
               ByRef port As Integer, ByRef uname As String, ByRef pwd As String)
        Dim doc As Xml.XmlDocument
        Dim xnode As Xml.XmlNode
        Dim fileName As String = path & "\Settings\proxySetting.xml"
        Try
            If File.Exists(fileName) Then
                doc = New Xml.XmlDocument
                ' With no resolver, Load does not fetch external entities or DTDs.
                doc.XmlResolver = Nothing
                doc.Load(fileName)

                Try
                    xnode = doc.SelectSingleNode("root/name")
                    ' A missing node makes SelectSingleNode return Nothing. The InnerText access
                    ' then throws, and the catch falls back to an empty value.
                    name = xnode.InnerText
                Catch ex As Exception
                    name = ""
                End Try

                Try
                    xnode = doc.SelectSingleNode("root/port")
                    ' Val reads leading digits, so "8080" gives 8080 and non-numeric text gives 0.
                    port = Val(xnode.InnerXml)
                Catch ex As Exception
                    port = 0
                End Try

                Try
                    xnode = doc.SelectSingleNode("root/username")
                    uname = xnode.InnerText
                Catch ex As Exception
                    uname = ""
                End Try
                Try
                    xnode = doc.SelectSingleNode("root/password")
                    pwd = xnode.InnerText
                Catch ex As Exception
                    pwd = ""
                End Try


            Else
                name = ""
                port = 0
                uname = ""
                pwd = ""
            End If

        Catch ex As Exception

        End Try

    End Sub
End Class
