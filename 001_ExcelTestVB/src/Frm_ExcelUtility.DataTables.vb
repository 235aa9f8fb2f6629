' Builds empty in-memory DataTable schemas on the form: two alternative layouts for per-employee
' salary rows and one layout for per-deductee payment and tax rows. Both salary builders write to
' the same DT_SalaryDetails field, so whichever ran last decides which column set other code sees.
' Each builder swaps in a brand-new table, so any rows loaded earlier are dropped from the field
' and the table must be rebuilt before filling it again. No builder adds rows, keys, constraints
' or default values, so every column of a freshly added row starts as DBNull until code fills it.
Imports AxWMPLib
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.Utils
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet.Menu
Imports DevExpress.Utils.Menu
Imports DevExpress.Utils.Commands
Imports Microsoft.VisualBasic.Constants
Imports System.Xml.XPath
Imports Newtonsoft.Json
Imports System.Security.Cryptography
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports MySql.Data.MySqlClient

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Running totals are held as Double, while the matching table columns are Decimal, so moving a
    ''' value between a field and a column goes through a numeric conversion.
    ''' </summary>
    Private TotalTaxDeposited As Double
    Private TotalTaxDeducted As Double
    ''' <summary>
    ''' Set only by CreateDeducteeDetails_table; it stays Nothing until that method has run once.
    ''' </summary>
    Private DT_DeducteeDetails As DataTable
    ''' <summary>
    ''' Shared by CreateSalaryDetails2018_table and CreateSalaryDetails_table. Code that reads it by
    ''' column name must match the builder last called, because the two layouts share only some
    ''' names.
    ''' </summary>
    Private DT_SalaryDetails As DataTable

    ''' <summary>
    ''' Creates the longer salary layout, which keeps each salary component, exemption, deduction
    ''' pair and tax step in its own column. If any Add throws, for example on a repeated column
    ''' name, the empty Catch ends the method quietly and leaves a table holding only the columns
    ''' added before the failure.
    ''' </summary>
    Private Sub CreateSalaryDetails2018_table()
        Try
            ' Reassigning the field does not change objects that already hold the old table, such
            ' as a bound grid or a local variable. Those keep the old columns and rows until they
            ' are pointed at the new table.
            DT_SalaryDetails = Nothing
            DT_SalaryDetails = New DataTable
            ' Ordinals follow the order of the Add calls: EmpSerial is 0, EmpRecordNo is 1 and
            ' EmpPAN is 2. Any code that reads columns by index depends on this order, so a new
            ' column inserted in the middle shifts every later ordinal.
            DT_SalaryDetails.Columns.Add("EmpSerial", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("EmpRecordNo", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("EmpPAN", GetType(String))
            DT_SalaryDetails.Columns.Add("PANRef", GetType(String))
            DT_SalaryDetails.Columns.Add("EmpName", GetType(String))
            DT_SalaryDetails.Columns.Add("EmpCategory", GetType(String))
            DT_SalaryDetails.Columns.Add("EmpFrom", GetType(String))
            DT_SalaryDetails.Columns.Add("EmpTo", GetType(String))
            ' Salary amounts are kept as separate parts here, followed by the total, instead of
            ' the single taxable amount used by the other salary layout.
            DT_SalaryDetails.Columns.Add("GrossSalary_undersection_171", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Valueofperquisites_Us_172", GetType(Decimal)) 'S.No.172
            DT_SalaryDetails.Columns.Add("Profitsinlieuofsalary_US_173_asForm12BA", GetType(Decimal)) 'S.No.173
            DT_SalaryDetails.Columns.Add("TaxableAmount_deducted_by_currentemployer", GetType(Decimal)) 'S.No. 174
            DT_SalaryDetails.Columns.Add("Totalamountofgrosssalary_received_from_current_employer", GetType(Decimal)) 'S.No.175
            DT_SalaryDetails.Columns.Add("ReportedTaxableAmount", GetType(Decimal)) 'S.No. 176
            DT_SalaryDetails.Columns.Add("TotalSalary", GetType(Decimal)) 'S.No. 177
            ' Exemption columns come before the deduction columns. The per-item exemption amounts
            ' and TotalExemption_us_10 are all stored as given, because nothing in the table
            ' computes one from the others.
            DT_SalaryDetails.Columns.Add("TravelConcession_us_105", GetType(Decimal)) 'S.No.104
            DT_SalaryDetails.Columns.Add("Deathcumretirementgratuity_us_1010", GetType(Decimal)) 'S.No.105
            DT_SalaryDetails.Columns.Add("CommutedPension_us_1010A", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Leavesalaryencashment_us_1010AA", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("HouseRentallowance_us_1013A", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("OtherExemption_us_10", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("TotalExemption_us_10", GetType(Decimal))
            ' Deduction16ia_stddeduction comes first in this layout but after Deduction16ii and
            ' Deduction16iii in CreateSalaryDetails_table, so the ordinals of these three columns
            ' differ between the two layouts.
            DT_SalaryDetails.Columns.Add("Deduction16ia_stddeduction", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Deduction16ii", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Deduction16iii", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Total16Deduction", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("IncomeChargeableAmount", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("OtherIncomeandLossfromProperty", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Income_from_othersources", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("GrossTotalIncome", GetType(Decimal))
            ' Each section here has a Deduction and a Deductible column. 80G, 80TTA and the other
            ' chapter VIA entries also have a Qual column between the two, which gives those
            ' groups three columns and the rest two.
            DT_SalaryDetails.Columns.Add("Deduction80C", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Deductible80C", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Deduction80CCC", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Deductible80CCC", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Deduction80CCD_1", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Deductible80CCD_1", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Deduction80CCD_IB", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Deductible80CCD_IB", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Deduction80CCD_2", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Deductible80CCD_2", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Deduction80D", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Deductible80D", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Deduction80E", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Deductible80E", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Deduction80G", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Qual80G", GetType(Decimal)) ' sno.123
            DT_SalaryDetails.Columns.Add("Deductible80G", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Deduction80TTA", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Qual80TTA", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Deductible80TTA", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("OtherDeduction_chapterVIA", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("OtherQual_chapterVIA", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("OtherDeductible_chapterVIA", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("TotalDeduction_chapterVIA", GetType(Decimal))
            ' These tax-computation columns are separate Decimal fields with no Expression set, so
            ' totals such as NetIncomeTax are not derived by the DataTable from the columns before
            ' them.
            DT_SalaryDetails.Columns.Add("TotalTaxableIncome", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("IncomeTax", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Rebateus87A", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Surcharge", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Cess", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Reliefus89", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("NetIncomeTax", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("TotalTaxDeducted", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("ReportedAmountofTDS", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("TotalTaxDeducted_WholeYear", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Shortfall", GetType(Decimal)) 'S.No.202
            ' Flag-like columns are typed String, so any text is accepted and comparing them needs
            ' string matching rather than a Boolean test.
            DT_SalaryDetails.Columns.Add("TaxDeductedatHigherRate", GetType(String))
            DT_SalaryDetails.Columns.Add("Whether_RentPayment_Exceeds_1Lakh", GetType(String))
            ' The count is an Integer that sits beside four fixed PAN and name pairs. A row can
            ' therefore hold details for at most four landlords, whatever the count says.
            DT_SalaryDetails.Columns.Add("PANCount_Landlord", GetType(Integer)) 'S.No.212
            DT_SalaryDetails.Columns.Add("PAN_Landlord1", GetType(String))
            DT_SalaryDetails.Columns.Add("Name_Landlord1", GetType(String)) 'S.No.214
            DT_SalaryDetails.Columns.Add("PAN_Landlord2", GetType(String))
            DT_SalaryDetails.Columns.Add("Name_Landlord2", GetType(String)) 'S.No.216
            DT_SalaryDetails.Columns.Add("PAN_Landlord3", GetType(String))
            DT_SalaryDetails.Columns.Add("Name_Landlord3", GetType(String)) 'S.No.218
            DT_SalaryDetails.Columns.Add("PAN_Landlord4", GetType(String))
            DT_SalaryDetails.Columns.Add("Name_Landlord4", GetType(String)) 'S.No.220
            ' The lender block copies the landlord layout: a flag, an Integer count and four PAN
            ' and name pairs.
            DT_SalaryDetails.Columns.Add("Whether_Interestpaid_to_Lender", GetType(String))
            DT_SalaryDetails.Columns.Add("PANCount_Lender", GetType(Integer))
            DT_SalaryDetails.Columns.Add("PAN_Lender1", GetType(String))
            DT_SalaryDetails.Columns.Add("Name_Lender1", GetType(String))
            DT_SalaryDetails.Columns.Add("PAN_Lender2", GetType(String))
            DT_SalaryDetails.Columns.Add("Name_Lender2", GetType(String))
            DT_SalaryDetails.Columns.Add("PAN_Lender3", GetType(String))
            DT_SalaryDetails.Columns.Add("Name_Lender3", GetType(String))
            DT_SalaryDetails.Columns.Add("PAN_Lender4", GetType(String))
            DT_SalaryDetails.Columns.Add("Name_Lender4", GetType(String))
            DT_SalaryDetails.Columns.Add("Whether_contributions_paid_by_trustees", GetType(String))
            DT_SalaryDetails.Columns.Add("Name_superannuationfund", GetType(String))
            ' The contribution dates are stored as String, so the table does not check them as
            ' dates, and sorting on these columns orders them as text.
            DT_SalaryDetails.Columns.Add("Datefrom_Contributions", GetType(String))
            DT_SalaryDetails.Columns.Add("Dateto_Contributions", GetType(String))
            DT_SalaryDetails.Columns.Add("AmountPaid_Contributions", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("RateofDeduction", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Taxdeducted_superannuationfund", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("GrossTotalIncome_superannuationfund", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Whether_Opting_Taxtion", GetType(String))
            'Two New columns added in ShortCode 1539 
            DT_SalaryDetails.Columns.Add("OtherSplAllow", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Reported_TDS_TCS", GetType(Decimal))
            ' TypeofChange is the last column in all three layouts, so its ordinal is the column
            ' count minus one in each.
            DT_SalaryDetails.Columns.Add("TypeofChange", GetType(String))
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Creates the shorter salary layout in the same field. Many names are shared with the 2018
    ''' layout, but names found in only one of them, such as TaxableSalary here or
    ''' IncomeChargeableAmount there, raise an ArgumentException when a DataRow of the other layout
    ''' is read by that name.
    ''' </summary>
    Private Sub CreateSalaryDetails_table()
        Try
            DT_SalaryDetails = Nothing
            DT_SalaryDetails = New DataTable
            DT_SalaryDetails.Columns.Add("EmpSerial", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("EmpRecordNo", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("EmpPAN", GetType(String))
            DT_SalaryDetails.Columns.Add("PANRef", GetType(String))
            DT_SalaryDetails.Columns.Add("EmpName", GetType(String))
            DT_SalaryDetails.Columns.Add("EmpCategory", GetType(String))
            DT_SalaryDetails.Columns.Add("EmpFrom", GetType(String))
            DT_SalaryDetails.Columns.Add("EmpTo", GetType(String))
            ' A single taxable amount and its reported counterpart stand in for the
            ' component-level salary columns of the 2018 layout.
            DT_SalaryDetails.Columns.Add("TaxableAmtonwhichtaxdeduct", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("ReportedTaxableAmtonwhichtaxdeduct", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("TotalSalary", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Deduction16ii", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Deduction16iii", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Deduction16ia_stddeduction", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Total16Deduction", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("TaxableSalary", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("OtherIncome", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("GrossTotalIncome", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Valueofperquisites_Us_172", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Profitsinlieuofsalary_US_173_asForm12BA", GetType(Decimal))
            ' Deductions are grouped into a few summary columns here, instead of the per-section
            ' Deduction and Deductible pairs of the 2018 layout.
            DT_SalaryDetails.Columns.Add("Ded80CCE", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Ded80CCF", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("OtherDeduction", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("TotalDeduction", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("TotalTax", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("IncomeTax", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Surcharge", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Cess", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Reliefus89", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("NetIncomeTax", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("TotalTaxDeducted", GetType(Decimal))
            ' This TotalTaxDeposited column is a Decimal, while the form field of the same name is
            ' a Double. They are separate storage and are not linked automatically.
            DT_SalaryDetails.Columns.Add("TotalTaxDeposited", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("ReportedAmtofTDSbyPreviousEmployer", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("TotalAmtofTDSbyCurrentEmployer", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Shortfall", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Whethertaxdeducted_at_higher_rate", GetType(String))
            ' PreviousGrossTotal exists only in this layout.
            DT_SalaryDetails.Columns.Add("PreviousGrossTotal", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Whether_RentPayment_Exceeds_1Lakh", GetType(String))
            ' From here to the end, the landlord, lender and superannuation columns match the 2018
            ' layout name for name and type for type. Code limited to these columns works with
            ' either table.
            DT_SalaryDetails.Columns.Add("PANCount_Landlord", GetType(Integer))
            DT_SalaryDetails.Columns.Add("PAN_Landlord1", GetType(String))
            DT_SalaryDetails.Columns.Add("Name_Landlord1", GetType(String))
            DT_SalaryDetails.Columns.Add("PAN_Landlord2", GetType(String))
            DT_SalaryDetails.Columns.Add("Name_Landlord2", GetType(String))
            DT_SalaryDetails.Columns.Add("PAN_Landlord3", GetType(String))
            DT_SalaryDetails.Columns.Add("Name_Landlord3", GetType(String))
            DT_SalaryDetails.Columns.Add("PAN_Landlord4", GetType(String))
            DT_SalaryDetails.Columns.Add("Name_Landlord4", GetType(String))
            DT_SalaryDetails.Columns.Add("Whether_Interestpaid_to_Lender", GetType(String))
            DT_SalaryDetails.Columns.Add("PANCount_Lender", GetType(Integer))
            DT_SalaryDetails.Columns.Add("PAN_Lender1", GetType(String))
            DT_SalaryDetails.Columns.Add("Name_Lender1", GetType(String))
            DT_SalaryDetails.Columns.Add("PAN_Lender2", GetType(String))
            DT_SalaryDetails.Columns.Add("Name_Lender2", GetType(String))
            DT_SalaryDetails.Columns.Add("PAN_Lender3", GetType(String))
            DT_SalaryDetails.Columns.Add("Name_Lender3", GetType(String))
            DT_SalaryDetails.Columns.Add("PAN_Lender4", GetType(String))
            DT_SalaryDetails.Columns.Add("Name_Lender4", GetType(String))
            DT_SalaryDetails.Columns.Add("Whether_contributions_paid_by_trustees", GetType(String))
            DT_SalaryDetails.Columns.Add("Name_superannuationfund", GetType(String))
            DT_SalaryDetails.Columns.Add("Datefrom_Contributions", GetType(String))
            DT_SalaryDetails.Columns.Add("Dateto_Contributions", GetType(String))
            DT_SalaryDetails.Columns.Add("AmountPaid_Contributions", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("RateofDeduction", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("Taxdeducted_superannuationfund", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("GrossTotalIncome_superannuationfund", GetType(Decimal))
            DT_SalaryDetails.Columns.Add("TypeofChange", GetType(String))
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Creates the per-deductee table with one row per entry. The field is replaced on every call,
    ''' and an exception from any Add is caught and discarded, which leaves a partly built table.
    ''' </summary>
    Private Sub CreateDeducteeDetails_table()
        Try
            DT_DeducteeDetails = Nothing
            DT_DeducteeDetails = New DataTable
            ' SerialNo is an Integer, while the later SrNo column is a String. The two are
            ' distinct columns, and only SerialNo accepts numeric values alone.
            DT_DeducteeDetails.Columns.Add("SerialNo", GetType(Integer))
            DT_DeducteeDetails.Columns.Add("section", GetType(String))
            DT_DeducteeDetails.Columns.Add("SectionNewITAct", GetType(String))
            DT_DeducteeDetails.Columns.Add("CodeNewITAct", GetType(String))
            DT_DeducteeDetails.Columns.Add("DeducteeCode", GetType(String))
            DT_DeducteeDetails.Columns.Add("PermanentAccountNumber", GetType(String))
            DT_DeducteeDetails.Columns.Add("PanRefNo", GetType(String))
            DT_DeducteeDetails.Columns.Add("LstPartyEmpPANRefNo", GetType(String))
            DT_DeducteeDetails.Columns.Add("NameOfDeductee", GetType(String))
            DT_DeducteeDetails.Columns.Add("AmountofPaymentCredit", GetType(Decimal))
            DT_DeducteeDetails.Columns.Add("TotalValueofPurchases", GetType(Decimal))
            ' Payment, deduction and deposit dates are kept as String, like the dates in the
            ' salary layouts, so the table does not check or convert them.
            DT_DeducteeDetails.Columns.Add("DateOnWhichAmountPaid", GetType(String))
            DT_DeducteeDetails.Columns.Add("paidByCashCheque", GetType(String))
            DT_DeducteeDetails.Columns.Add("RateAtWhichTaxDeducted", GetType(String))
            DT_DeducteeDetails.Columns.Add("GrossingUpIndicator", GetType(String))
            ' TDS, Surcharge and EducationCess sit next to TotalAmountOfTaxDeducted and TotalTDS
            ' as independent Decimal columns. No Expression ties them together, so any agreement
            ' between these values has to be kept by the code that fills them.
            DT_DeducteeDetails.Columns.Add("TDS", GetType(Decimal))
            DT_DeducteeDetails.Columns.Add("Surcharge", GetType(Decimal))
            DT_DeducteeDetails.Columns.Add("EducationCess", GetType(Decimal))
            DT_DeducteeDetails.Columns.Add("TotalAmountOfTaxDeducted", GetType(Decimal))
            DT_DeducteeDetails.Columns.Add("DateOnWhicheTaxDeducted", GetType(String))
            DT_DeducteeDetails.Columns.Add("DateofDepositOfTax", GetType(String))
            DT_DeducteeDetails.Columns.Add("TotalTaxDeposited", GetType(Decimal))
            DT_DeducteeDetails.Columns.Add("BankBranchCode", GetType(String))
            DT_DeducteeDetails.Columns.Add("ChallanNoGivenByBank", GetType(String))
            ' ChallanSerialNo is a Decimal, while the challan number from the bank is a String, so
            ' the two cannot be compared directly without a conversion.
            DT_DeducteeDetails.Columns.Add("ChallanSerialNo", GetType(Decimal))
            DT_DeducteeDetails.Columns.Add("ReasonForNonDeduction", GetType(String))
            DT_DeducteeDetails.Columns.Add("TotalTDS", GetType(Decimal))
            DT_DeducteeDetails.Columns.Add("SrNo", GetType(String))
            DT_DeducteeDetails.Columns.Add("Form121", GetType(String))
            ' The three cash-withdrawal amounts are separate Decimal columns, each stored as
            ' supplied.
            DT_DeducteeDetails.Columns.Add("AmountCash_Withdrawal", GetType(Decimal))
            DT_DeducteeDetails.Columns.Add("AmountCash_Withdrawal_20Lac", GetType(Decimal))
            DT_DeducteeDetails.Columns.Add("AmountCash_Withdrawal_1Crore", GetType(Decimal))
            ' The Last columns sit beside their current counterparts (PAN, TDS, Surcharge, Cess
            ' and the deducted and deposited totals), so a single row can carry both a current
            ' value and its Last value at once.
            DT_DeducteeDetails.Columns.Add("LastPanOfEmployee", GetType(String))
            DT_DeducteeDetails.Columns.Add("LastTotalTaxDeducted", GetType(Decimal))
            DT_DeducteeDetails.Columns.Add("LasttotalTaxDeposited", GetType(Decimal))
            DT_DeducteeDetails.Columns.Add("TypeofChange", GetType(String))
            ' Identifier is an Integer. Like every other column here, it is not a primary key and
            ' allows duplicates and DBNull.
            DT_DeducteeDetails.Columns.Add("Identifier", GetType(Integer))
            DT_DeducteeDetails.Columns.Add("LastTDS", GetType(Decimal))
            DT_DeducteeDetails.Columns.Add("LastSurcharge", GetType(Decimal))
            DT_DeducteeDetails.Columns.Add("LastCess", GetType(Decimal))
            DT_DeducteeDetails.Columns.Add("CertificateNo", GetType(String))
            DT_DeducteeDetails.Columns.Add("TmpDeletedChallanNo", GetType(String))
            DT_DeducteeDetails.Columns.Add("TDSCODE", GetType(String))
            ' From here on the columns hold remittance and address details as free text, apart
            ' from pin.
            DT_DeducteeDetails.Columns.Add("Remittancecode", GetType(String))
            DT_DeducteeDetails.Columns.Add("AckNoForm15CA", GetType(String))
            DT_DeducteeDetails.Columns.Add("CountryCode", GetType(String))
            DT_DeducteeDetails.Columns.Add("NameOfPremises", GetType(String))
            DT_DeducteeDetails.Columns.Add("RoadStreetLane", GetType(String))
            DT_DeducteeDetails.Columns.Add("AreaLocality", GetType(String))
            DT_DeducteeDetails.Columns.Add("TownDistrictCity", GetType(String))
            DT_DeducteeDetails.Columns.Add("State", GetType(String))
            ' pin is an Integer, so leading zeros are not kept, and assigning text that cannot
            ' convert to a number raises an exception when the value is set.
            DT_DeducteeDetails.Columns.Add("pin", GetType(Integer))
            ' EmailId and ContactNo are typed String, so leading zeros, spaces and symbols are
            ' kept exactly as entered.
            DT_DeducteeDetails.Columns.Add("EmailId", GetType(String))
            DT_DeducteeDetails.Columns.Add("ContactNo", GetType(String))
            DT_DeducteeDetails.Columns.Add("TIN_UID", GetType(String))
            DT_DeducteeDetails.Columns.Add("whetherTDSDeducted", GetType(String))
            DT_DeducteeDetails.Columns.Add("ChallanNumberforFG", GetType(String))
            DT_DeducteeDetails.Columns.Add("DateofPaymentforFG", GetType(String))
            DT_DeducteeDetails.Columns.Add("CollecteeNonResident", GetType(String))
            DT_DeducteeDetails.Columns.Add("Permanent_Establishment_India", GetType(String))
            DT_DeducteeDetails.Columns.Add("TAXATION_115BAC", GetType(String))
            ' Last column of the deductee layout, so new columns appended after it leave all
            ' existing ordinals unchanged.
            DT_DeducteeDetails.Columns.Add("WhetherTotalTaxDeposited", GetType(String))
        Catch ex As Exception
        End Try
    End Sub

End Class
