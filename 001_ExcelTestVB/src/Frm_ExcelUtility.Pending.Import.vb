' Routines of the import job not written yet, declared with their callers' signatures.
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub Import24Q()
        Throw New NotImplementedException()
    End Sub
    Private Sub Import27EQ()
        Throw New NotImplementedException()
    End Sub
    Private Sub Import2627()
        Throw New NotImplementedException()
    End Sub
    Private Sub getDeductorData24Q()
        Throw New NotImplementedException()
    End Sub
    Private Sub getDeductorData2627Q()
        Throw New NotImplementedException()
    End Sub

End Class
