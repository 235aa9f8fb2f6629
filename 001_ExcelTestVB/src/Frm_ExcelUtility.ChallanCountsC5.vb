' Three checks read the form's shared DT_ChallanDetails and DT_DeducteeDetails tables to classify
' challan changes: how many challans are tied to deductees whose PAN changed, whether any challan
' is being added, and whether some modified challans have no deductee rows. Any exception is
' caught and the function returns its type's default, 0 or False.
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Function getNumberOfChallanC5() As Double
        Try
            Dim ChallanCnt As Integer = 0
            Dim lastChallanCount As Integer = 0
            ' Keeps deductees marked PANMODIFY or whose PAN differs from the previous one, skips
            ' rows with an empty previous PAN, then reduces them to distinct challan serial
            ' numbers.
            Dim DeducteeDetails As DataTable = New DataView(DT_DeducteeDetails) With {.RowFilter = "(TypeOfChange = 'PANMODIFY' OR PermanentAccountNumber <> LastPanOfEmployee) AND LastPanOfEmployee <> ''"}.ToTable(True, "ChallanSerialNo")
            For Each ChallanRow As DataRow In DeducteeDetails.Rows
                For Each Row As DataRow In DT_ChallanDetails.Rows
                    ' lastChallanCount lets each serial count once even when several challan rows
                    ' carry it, so the result is the number of filtered serials found in the
                    ' challan table.
                    If Row("SerialNo") = ChallanRow("ChallanSerialNo") AndAlso ChallanRow("ChallanSerialNo") <> lastChallanCount Then
                        lastChallanCount = ChallanRow("ChallanSerialNo")
                        ChallanCnt = ChallanCnt + 1
                    End If
                Next
            Next
            Return ChallanCnt
        Catch ex As Exception

        End Try
    End Function

    Private Function IsChallanAddition() As Boolean
        Try
            If (From C9 In DT_ChallanDetails
                Where C9.Field(Of String)("TypeofChange") = "ADD"
                Select C9).Count() > 0 Then Return True
            Return False
        Catch ex As Exception

        End Try
    End Function

    Private Function IsChallanEdit() As Boolean
        Try
            Dim modifyDeducteeCount As Integer = 0
            Dim getModifyChallan = From C2 In DT_ChallanDetails
                                   Where C2.Field(Of String)("TypeofChange") = "MODIFY"
                                   Select C2
            For Each ix In getModifyChallan
                Dim DistinctDeductees = (From P In DT_DeducteeDetails
                                         Where P.Field(Of Decimal)("ChallanSerialNo") = Val(ix("SerialNo"))
                                         Select P).Distinct
                If DistinctDeductees IsNot Nothing Then
                    If DistinctDeductees.Count > 0 Then
                        For Each Row In DistinctDeductees
                            If Val(Row("ChallanSerialNo")) = Val(ix("SerialNo")) Then
                                modifyDeducteeCount = modifyDeducteeCount + 1
                                Exit For
                            End If
                        Next
                    End If
                End If
            Next

            ' A modified challan with no deductee row leaves modifyDeducteeCount below the MODIFY
            ' total, e.g. three modified challans with deductees on two gives True.
            If getModifyChallan.Count > modifyDeducteeCount Then Return True
            Return False
        Catch ex As Exception

        End Try
    End Function

End Class
