Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "ALL Variable Or Public Type Used"

#End Region

    '-----------------------------------------
    Public Sub InitiateSalaryType()
        ' Resets only the element at SalaryRows; SalaryInf must already hold at least SalaryRows +
        ' 1 elements, or the index throws.
        Me.SalaryInf(Me.SalaryRows).EmpSerial = 0

        ' EmpPAN and the other identity fields below are set to the number 0 as well, so what they
        ' hold after a reset depends on their declared types.
        Me.SalaryInf(Me.SalaryRows).EmpPAN = 0

        Me.SalaryInf(Me.SalaryRows).PANRef = 0
        Me.SalaryInf(Me.SalaryRows).EmpName = 0
        Me.SalaryInf(Me.SalaryRows).EmpCategory = 0
        Me.SalaryInf(Me.SalaryRows).EmpFrom = 0
        Me.SalaryInf(Me.SalaryRows).EmpTo = 0

        ' From here on, every amount field of the record is set to zero, so none keeps a figure
        ' from whatever record earlier occupied this index.
        Me.SalaryInf(Me.SalaryRows).TotalSalary = 0
        Me.SalaryInf(Me.SalaryRows).Total16Deduction = 0
        Me.SalaryInf(Me.SalaryRows).TaxableSalary = 0
        Me.SalaryInf(Me.SalaryRows).OtherIncome = 0
        Me.SalaryInf(Me.SalaryRows).GrossTotalIncome = 0
        Me.SalaryInf(Me.SalaryRows).Ded80CCE = 0
        Me.SalaryInf(Me.SalaryRows).OtherDeduction = 0
        Me.SalaryInf(Me.SalaryRows).TotalDeduction = 0
        ' The tax figures are cleared along with the income and deduction fields above, so no
        ' stale tax value stays beside zeroed inputs.
        Me.SalaryInf(Me.SalaryRows).TotalTax = 0
        Me.SalaryInf(Me.SalaryRows).IncomeTax = 0
        Me.SalaryInf(Me.SalaryRows).Surcharge = 0
        Me.SalaryInf(Me.SalaryRows).Cess = 0
        Me.SalaryInf(Me.SalaryRows).Reliefus89 = 0
        Me.SalaryInf(Me.SalaryRows).NetIncomeTax = 0
        ' Clears this record's deposit only; the form-level TotalTaxDeposited keeps its value.
        Me.SalaryInf(Me.SalaryRows).TotalTaxDeposited = 0
        ' Shortfall is the last field reset; any field added to the record type keeps its old
        ' value unless a line is added here.
        Me.SalaryInf(Me.SalaryRows).Shortfall = 0
    End Sub

    '----------------------------------------------


End Class
