' Routines of the edit menus job not written yet, declared with their callers' signatures.
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub AddDeducteeMenu_Click(sender As Object, e As EventArgs)
        Throw New NotImplementedException()
    End Sub
    Private Sub DeleteAddedDeducteeMenuItem1_Click(sender As Object, e As EventArgs)
        Throw New NotImplementedException()
    End Sub
    Private Sub DeleteAdd_MenuItem1_Click(sender As Object, e As EventArgs)
        Throw New NotImplementedException()
    End Sub
    Private Sub PanModifyDeducteeMenuItem1_Click(sender As Object, e As EventArgs)
        Throw New NotImplementedException()
    End Sub
    Private Sub DeleteAddedRecord_Salary_MenuItem_Click(sender As Object, e As EventArgs)
        Throw New NotImplementedException()
    End Sub

End Class
