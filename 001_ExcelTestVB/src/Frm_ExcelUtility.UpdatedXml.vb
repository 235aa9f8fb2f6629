Imports System.IO
Imports System.Xml

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Address of the revise-excel settings XML on the update server: the ReviseExcelUrl element of
    ''' Config\WebeTDSExcel.xml, or "" when none is set.
    ''' </summary>
    Private Function UpdatedXmlUrl() As String
        Dim config As String = Application.StartupPath & "\Config\WebeTDSExcel.xml"
        If Not File.Exists(config) Then Return ""
        Dim doc As New XmlDocument()
        doc.Load(config)
        Dim node = doc.GetElementsByTagName("ReviseExcelUrl")
        Return If(node.Count > 0, node(0).InnerText.Trim(), "")
    End Function

    ''' <summary>Whether the update server answers (a connection within a few seconds).</summary>
    Private Function IsInternetAvailable() As Boolean
        Try
            Dim url As String = UpdatedXmlUrl()
            If url = "" Then Return False
            Dim uri As New Uri(url)
            Using client As New Net.Sockets.TcpClient()
                Return client.ConnectAsync(uri.Host, uri.Port).Wait(3000) AndAlso client.Connected
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fetches the settings XML from the update server. var_Temp is the server's ReviseExcel
    ''' version and varsion_config the one in Config; a newer file is left beside the program, where
    ''' Excel_Load moves it into Config.
    ''' </summary>
    Private Sub DownloadUpdatedXML()
        Try
            Dim url As String = UpdatedXmlUrl()
            If url = "" Then Exit Sub
            Dim config As String = Application.StartupPath & "\Config\WebeTDSExcel.xml"
            Dim fetched As String = Application.StartupPath & "\WebeTDSExcel.xml"
            Download(url, fetched)
            If Not File.Exists(fetched) Then Exit Sub
            var_Temp = ReviseExcelVersion(fetched)
            varsion_config = ReviseExcelVersion(config)
            If var_Temp <= varsion_config Then File.Delete(fetched)
        Catch ex As Exception
            CreateLog(ex, Me.Name, "DownloadUpdatedXML")
        End Try
    End Sub

    Private Function ReviseExcelVersion(ByVal xmlFile As String) As Double
        If Not File.Exists(xmlFile) Then Return 0
        Dim doc As New XmlDocument()
        doc.Load(xmlFile)
        Dim node = doc.GetElementsByTagName("ReviseExcel")
        Return If(node.Count > 0, Val(node(0).InnerText), 0)
    End Function

End Class
