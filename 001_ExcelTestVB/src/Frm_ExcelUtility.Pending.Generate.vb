' Routines of the generate job not written yet, declared with their callers' signatures.
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub FillChallanDetails24Q_DT()
        Throw New NotImplementedException()
    End Sub
    Private Sub CreateChallan26Q_Data()
        Throw New NotImplementedException()
    End Sub
    Private Function CreateFileheader() As String
        Throw New NotImplementedException()
    End Function
    Private Function CreateChallanDetails_C5(ByVal AccYear As String) As String
        Throw New NotImplementedException()
    End Function
    Private Function CreateChallanDetailC3(ByVal AccYear As String) As String
        Throw New NotImplementedException()
    End Function
    Private Function CreateChallanDetailC9(ByVal AccYear As String) As String
        Throw New NotImplementedException()
    End Function
    Private Function getCountChallanC3() As Integer
        Throw New NotImplementedException()
    End Function
    Private Function CountofGrossIncomeForC4() As Double
        Throw New NotImplementedException()
    End Function
    Private Function CountofGrossIncomeForC5() As Double
        Throw New NotImplementedException()
    End Function
    Private Function setDeductionDetails(ByVal iLineno As Double, ByVal BH3 As String, ByVal SD4 As String, ByVal savewhere As String, ByVal Currentindex As Double) As String
        Throw New NotImplementedException()
    End Function
    Private Sub Insertintoarray(ByVal line As String)
        Throw New NotImplementedException()
    End Sub
    Private Function getMaxDeducteeRecord(ByVal ChallanSerialNo As Double) As Double
        Throw New NotImplementedException()
    End Function
    Private Function PANAvailableinC5(ByVal PAN As String) As Boolean
        Throw New NotImplementedException()
    End Function
    Private Function TotalNochallan() As Double
        Throw New NotImplementedException()
    End Function
    Private Function getNumberOfChallan() As Double
        Throw New NotImplementedException()
    End Function
    Private Function getNumberOfChallanC9() As Double
        Throw New NotImplementedException()
    End Function
    Private Function getNumberOfDeductee(ByVal ChallanNo As Double) As Double
        Throw New NotImplementedException()
    End Function
    Private Function getTotalDepositedAmount() As Double
        Throw New NotImplementedException()
    End Function
    Private Function getTotalDepositedAmountC2() As Double
        Throw New NotImplementedException()
    End Function
    Private Function getTotalDepositedAmountC9() As Double
        Throw New NotImplementedException()
    End Function
    Private Function getTotalDeducteeforChallan(ByVal section As String) As Double
        Throw New NotImplementedException()
    End Function
    Private Function getSectionCode(ByVal section As String) As String
        Throw New NotImplementedException()
    End Function
    Private Function getSectionCodeFY2013(ByVal section As String) As String
        Throw New NotImplementedException()
    End Function
    Private Function getNoChapterVIA(ByVal row As DataRow) As Double
        Throw New NotImplementedException()
    End Function
    Private Function getNoDeduction16(ByVal row As Double) As Double
        Throw New NotImplementedException()
    End Function
    Private Function GetTotalDeducteeWithNilRecord(ByVal ChallanRow As Double) As Double
        Throw New NotImplementedException()
    End Function
    Private Sub FillChallanAgainstDeductee(ByVal SerialNo As Double)
        Throw New NotImplementedException()
    End Sub
    Private Function gettotalTaxDeposited(ByVal ChallanSerialNo As Double) As Double
        Throw New NotImplementedException()
    End Function
    Private Function getRevisedTDS(ByVal ChallanSerialNo As Double) As Double
        Throw New NotImplementedException()
    End Function
    Private Function getRevisedSURCHARGE(ByVal ChallanSerialNo As Double) As Double
        Throw New NotImplementedException()
    End Function
    Private Function getRevisedCess(ByVal ChallanSerialNo As Double) As Double
        Throw New NotImplementedException()
    End Function
    Private Function getRevisedDeducted(ByVal ChallanSerialNo As Double) As Double
        Throw New NotImplementedException()
    End Function
    Private Function GetInterestAmtThisQtr(ByVal ChallanSerialNo As Double) As Double
        Throw New NotImplementedException()
    End Function
    Private Function GetOtherAmtThisQtr(ByVal ChallanSerialNo As Double) As Double
        Throw New NotImplementedException()
    End Function
    Private Function CheckModifyDeductee(ByVal ChallanSerialNo As Double) As Boolean
        Throw New NotImplementedException()
    End Function
    Private Function CheckInterestAmtforModifyFlag(ByVal ChallanSerialNo As Double) As Double
        Throw New NotImplementedException()
    End Function
    Private Function CheckOtherAmtforModifyFlag(ByVal ChallanSerialNo As Double) As Double
        Throw New NotImplementedException()
    End Function
    Private Function getRemittanceCode(ByVal value As String) As String
        Throw New NotImplementedException()
    End Function
    Private Function makeTenDigit(ByVal value As String) As String
        Throw New NotImplementedException()
    End Function
    Private Function getPANREFNoPAN(ByVal PAN As String) As String
        Throw New NotImplementedException()
    End Function
    Private Function getPANREFNoName(ByVal Name As String) As String
        Throw New NotImplementedException()
    End Function
    Private Function getSerialNoName(ByVal Name As String) As String
        Throw New NotImplementedException()
    End Function
    Private Function getSerialNoPAN(ByVal PAN As String) As String
        Throw New NotImplementedException()
    End Function

End Class
