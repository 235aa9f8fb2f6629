' Routines of the verify job not written yet, declared with their callers' signatures.
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub VerifyData_Brasatia_ETDS()
        Throw New NotImplementedException()
    End Sub
    Private Function GetNewSection2025_Form27EQ(ByVal R As Double, ByVal Section As String) As Boolean
        Throw New NotImplementedException()
    End Function
    Private Sub CheckSectionDeductee(ByVal r As Double, ByVal c As Double)
        Throw New NotImplementedException()
    End Sub
    Private Sub checkTotalDeductedAmount(ByVal r As Double, ByVal c As Double)
        Throw New NotImplementedException()
    End Sub
    Private Function Checkadddeductee(ByVal ChallanSerialNo As String) As Boolean
        Throw New NotImplementedException()
    End Function

End Class
