' Routines of the templates and save job not written yet, declared with their callers' signatures.
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub ImportDeducteeTemplate()
        Throw New NotImplementedException()
    End Sub
    Private Sub btn_Save_Click(sender As Object, e As EventArgs)
        Throw New NotImplementedException()
    End Sub

End Class
