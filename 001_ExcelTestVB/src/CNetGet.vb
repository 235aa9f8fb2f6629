''' <summary>Fetches a URL into a file (used by Download).</summary>
Public Class CNetGet

    Private Proxy As Net.IWebProxy

    ''' <summary>Prepares the fetch; a proxy may be given, Nothing uses the process default.</summary>
    Public Sub Init(ByVal webProxy As Net.IWebProxy)
        Proxy = webProxy
    End Sub

    ''' <summary>Downloads url into filePath, replacing the file.</summary>
    Public Sub ReadUrl(ByVal url As String, ByVal filePath As String)
        Using client As New Net.WebClient()
            If Proxy IsNot Nothing Then client.Proxy = Proxy
            client.DownloadFile(url, filePath)
        End Using
    End Sub

End Class
