' Routines of the validate and adp job not written yet, declared with their callers' signatures.
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub ValidateFVU(ByVal TextFile As String, ByVal JarFile As String, ByVal CSIFile As String, ByVal ConsolidatedFile As String)
        Throw New NotImplementedException()
    End Sub
    Private Function MultiuserRegCheck(ByVal ApplicationPath As String) As String
        Throw New NotImplementedException()
    End Function
    Private Function readfromfile(ByVal Key As String, ByVal ApplicationPath As String) As String
        Throw New NotImplementedException()
    End Function
    Private Function GetServer(ByVal ApplicationPath As String) As String
        Throw New NotImplementedException()
    End Function
    Private Sub openConnection(ByVal ServerName As String, ByVal Database As String, ByVal ApplicationPath As String)
        Throw New NotImplementedException()
    End Sub
    Private Function CheckADPRegistration() As Boolean
        Throw New NotImplementedException()
    End Function
    Private Function Getcombodrivename(ByVal ApplicationPath As String) As String
        Throw New NotImplementedException()
    End Function

End Class
