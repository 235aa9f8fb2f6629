' Builds a block of delimited text with one salary-detail line, record type "SD", for every
' SalaryInf row whose change type is "A" or "D", and adds the lines returned by set16Details and
' setDeductionDetails after each "A" row. Each line is put together in the 79 variables SD1 to
' SD79, which are declared outside this method and reused from row to row; each holds a value
' followed by UtilityFunction.AddDelimiter, and a field not reassigned for a row keeps its earlier
' content. Which fields are filled depends on the change type and on whether AccYear is above
' 2012, at least 2013 or above 2015. The serial number iLineCount is passed by reference and
' refreshed from salaryiLineCount, while NewEmpSalaryRecordNo and boolCreated are shared counters
' and flags updated along the way.
Option Explicit On

Imports System.Data.OleDb
Imports System.Web

Imports ExcelHelper

Imports ADOX
Imports System.Text

Imports MySql.Data.MySqlClient
Imports System
Imports System.Web.Services.Metadata
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports WatiN.Core
Imports System.Net.Mail
Imports System.Data.SqlClient
Imports System.Web.UI.HtmlControls
Imports WMPLib
Imports System.Windows.Forms
Imports Scripting

Imports System.Text.RegularExpressions.Regex



Imports System.Reflection.Assembly
Imports DevExpress.XtraEditors
Imports DevExpress.Spreadsheet
Imports DevExpress.Spreadsheet.Functions
Imports Newtonsoft.Json
Imports Newtonsoft.Json.JsonConvert


Imports System.Net.Http

Imports DevExpress.Utils.Drawing

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Takes the caller's running serial number by reference and the filer value BH3, which is
    ''' copied into the third field of every line. After the call iLineCount holds the last serial
    ''' number used, including lines added by the child-record calls, so the caller can keep
    ''' numbering. For example, if iLineCount enters as 5 and the first qualifying row is "D", that
    ''' row's line starts with serial 6.
    ''' </summary>
    Private Function setSalaryDetailForC4(ByRef iLineCount As Double, ByVal BH3 As String) As String

        ' Collects every generated line and becomes the return value only after the loop ends, so
        ' nothing built is returned if an exception occurs part way through.
        Dim FileContents As New System.Text.StringBuilder
        Dim myFile As New FileSystemObject
        Dim iRowCount As Double
        Dim STRR As Date
        Dim ssdate As String = ""
        Dim setdate As String = ""


        Try

            ' Walks the whole SalaryInf array by index. An array whose upper bound is -1 gives no
            ' iterations and an empty result, while an unset array makes UBound throw, which lands
            ' in the Catch.
            For iRowCount = 0 To UBound(SalaryInf)
                ' Only "A" and "D" rows produce output. Any other change type, including blank, is
                ' skipped without using up a serial number or a record number.
                If SalaryInf(iRowCount).TypeOfChange = "D" Or SalaryInf(iRowCount).TypeOfChange = "A" Then
                    ' The serial number is incremented before use, so numbering continues from the
                    ' value the caller passed in.
                    iLineCount = iLineCount + 1
                    ' Field 1 is the running serial number, shared by the SD lines and the child
                    ' lines added after "A" rows.
                    SD1 = CStr(iLineCount) & UtilityFunction.AddDelimiter                     'SerialNoofFormrecord
                    SD2 = "SD" & UtilityFunction.AddDelimiter                                 'RecordType
                    ' BH3 is repeated unchanged in every line.
                    SD3 = BH3 & UtilityFunction.AddDelimiter                            ''FilerRecord  
                    ' This row-index value is only a placeholder. Both branches below replace it,
                    ' because only A and D rows get here.
                    SD4 = CStr(iRowCount) & UtilityFunction.AddDelimiter                ''RecordNo  
                    If SalaryInf(iRowCount).TypeOfChange = "A" Then
                        ' NewEmpSalaryRecordNo is shared state and is not reset in this method.
                        ' Each "A" row takes the next number, so if it is 3 before the call, the
                        ' first two added employees get record numbers 4 and 5.
                        NewEmpSalaryRecordNo = NewEmpSalaryRecordNo + 1
                        SD4 = CStr(NewEmpSalaryRecordNo) & UtilityFunction.AddDelimiter     ''RecordNo
                    ElseIf SalaryInf(iRowCount).TypeOfChange = "D" Then
                        ' A "D" row reuses the record number already stored on the employee row
                        ' instead of taking a new one.
                        SD4 = SalaryInf(iRowCount).EmpRecordNo & UtilityFunction.AddDelimiter     ''RecordNo
                    End If
                    ' The fifth field repeats the change type letter of the row.
                    If SalaryInf(iRowCount).TypeOfChange = "D" Then
                        SD5 = "D" & UtilityFunction.AddDelimiter
                    ElseIf SalaryInf(iRowCount).TypeOfChange = "A" Then
                        SD5 = "A" & UtilityFunction.AddDelimiter  ''ChangeType
                    ElseIf SalaryInf(iRowCount).TypeOfChange = "M" Then
                        SD5 = "M" & UtilityFunction.AddDelimiter
                    ElseIf SalaryInf(iRowCount).TypeOfChange = "PM" Then
                        SD5 = "" & UtilityFunction.AddDelimiter

                    End If

                    ' The sixth field is always blank but keeps its delimiter, so later fields
                    ' stay at their fixed positions.
                    SD6 = "" & UtilityFunction.AddDelimiter

                    ' Only added employees carry the employee PAN; deleted rows leave it blank.
                    If SalaryInf(iRowCount).TypeOfChange = "A" Then
                        SD7 = SalaryInf(iRowCount).EmpPAN & UtilityFunction.AddDelimiter                   ''Empployee PAN
                    Else
                        SD7 = "" & UtilityFunction.AddDelimiter
                    End If

                    If SalaryInf(iRowCount).TypeOfChange = "D" Then
                        SD8 = "" & UtilityFunction.AddDelimiter
                    ElseIf SalaryInf(iRowCount).TypeOfChange = "A" Then

                        ' For an added employee whose PAN field holds one of the three placeholder
                        ' words, the PANRef value is written instead. The comparison is made after
                        ' trimming and upper-casing, so " panapplied " matches. A real PAN leaves
                        ' this field blank.
                        If UCase(Trim(SalaryInf(iRowCount).EmpPAN)) = "PANNOTAVBL" Or UCase(Trim(SalaryInf(iRowCount).EmpPAN)) = "PANAPPLIED" Or UCase(Trim(SalaryInf(iRowCount).EmpPAN)) = "PANINVALID" Then
                            ' Val reads only the leading digits. "00123" gives 123 and qualifies,
                            ' while "ABC" or a blank gives 0 and the field stays empty.
                            If Val(Trim(SalaryInf(iRowCount).PANRef)) > 0 Then
                                ' The trimmed, upper-cased reference is passed through AddZero
                                ' with a length of 10 before the delimiter is added.
                                SD8 = AddZero(UCase(Trim(SalaryInf(iRowCount).PANRef)) & "", 10) & UtilityFunction.AddDelimiter
                            Else
                                SD8 = "" & UtilityFunction.AddDelimiter
                            End If
                        Else
                            SD8 = "" & UtilityFunction.AddDelimiter

                        End If
                    End If

                    If SalaryInf(iRowCount).TypeOfChange = "A" Then
                        ' The employee name is trimmed of surrounding spaces. A tab or carriage
                        ' return inside it is removed later, when the whole line is assembled.
                        SD9 = SalaryInf(iRowCount).EmpName.Trim & UtilityFunction.AddDelimiter ''Employee Name
                    ElseIf SalaryInf(iRowCount).TypeOfChange = "D" Then
                        SD9 = "" & UtilityFunction.AddDelimiter
                    End If

                    If SalaryInf(iRowCount).TypeOfChange = "A" Then
                        SD10 = SalaryInf(iRowCount).EmpCategory & UtilityFunction.AddDelimiter
                    ElseIf SalaryInf(iRowCount).TypeOfChange = "D" Then
                        SD10 = "" & UtilityFunction.AddDelimiter
                    End If

                    If SalaryInf(iRowCount).TypeOfChange = "A" Then
                        ' CDate parses using the current culture, so the same text can mean
                        ' different days on machines with different settings. A blank or
                        ' unparseable date throws, which aborts the whole method through the
                        ' Catch.
                        STRR = CDate(Trim(SalaryInf(iRowCount).EmpFrom))
                        ssdate = STRR.ToString("ddMMyyyy")
                        ' The ddMMyyyy format already gives eight digits: 1 April 2015 becomes
                        ' 01042015, and the slash, backslash and hyphen removals leave it
                        ' unchanged.
                        SD11 = xplace(xplace(xplace(ssdate, "/", ""), "\", ""), "-", "") & UtilityFunction.AddDelimiter
                        STRR = CDate(Trim(SalaryInf(iRowCount).EmpTo))
                        ssdate = STRR.ToString("ddMMyyyy")
                        SD12 = xplace(xplace(xplace(ssdate, "/", ""), "\", ""), "-", "") & UtilityFunction.AddDelimiter
                    ElseIf SalaryInf(iRowCount).TypeOfChange = "D" Then
                        SD11 = "" & UtilityFunction.AddDelimiter
                        SD12 = "" & UtilityFunction.AddDelimiter
                    End If

                    If SalaryInf(iRowCount).TypeOfChange = "A" Then
                        ' TotalSalary goes through Val, so a blank or non-numeric value is written
                        ' as 0.00.
                        SD13 = FormatNumber(Val(SalaryInf(iRowCount).TotalSalary) & "", 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter
                    ElseIf SalaryInf(iRowCount).TypeOfChange = "D" Then
                        SD13 = "" & UtilityFunction.AddDelimiter
                    End If


                    SD14 = "" & UtilityFunction.AddDelimiter

                    If SalaryInf(iRowCount).TypeOfChange = "A" Then
                        ' The value from getNoDeduction16 for this row index is written as
                        ' returned, without number formatting.
                        SD15 = getNoDeduction16(iRowCount) & UtilityFunction.AddDelimiter
                    ElseIf SalaryInf(iRowCount).TypeOfChange = "D" Then
                        SD15 = "" & UtilityFunction.AddDelimiter
                    End If

                    If SalaryInf(iRowCount).TypeOfChange = "A" Then
                        ' Amounts use FormatNumber with two decimals, a leading zero, a plain
                        ' minus sign and no digit grouping. Val("1234.5") gives 1234.50 and
                        ' Val("-12") gives -12.00. Val stops at the first character it cannot
                        ' read, so a value stored as "1,234" is written as 1.00.
                        SD16 = FormatNumber(Val(SalaryInf(iRowCount).Total16Deduction), 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter
                    ElseIf SalaryInf(iRowCount).TypeOfChange = "D" Then
                        SD16 = "" & UtilityFunction.AddDelimiter
                    End If

                    If SalaryInf(iRowCount).TypeOfChange = "A" Then
                        SD17 = FormatNumber(Val(SalaryInf(iRowCount).TaxableSalary), 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter
                    ElseIf SalaryInf(iRowCount).TypeOfChange = "D" Then
                        SD17 = "" & UtilityFunction.AddDelimiter
                    End If

                    If SalaryInf(iRowCount).TypeOfChange = "A" Then
                        SD18 = FormatNumber(CStr(Val(SalaryInf(iRowCount).OtherIncome)) & "", 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter
                    ElseIf SalaryInf(iRowCount).TypeOfChange = "D" Then
                        SD18 = "" & UtilityFunction.AddDelimiter
                    End If

                    ' Gross total income is the only amount filled for both added and deleted
                    ' rows.
                    If SalaryInf(iRowCount).TypeOfChange = "A" Or SalaryInf(iRowCount).TypeOfChange = "D" Then
                        SD19 = FormatNumber(CStr(Val(SalaryInf(iRowCount).GrossTotalIncome)) & "", 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter
                    End If


                    If SalaryInf(iRowCount).TypeOfChange = "A" Then
                        SD20 = "" & UtilityFunction.AddDelimiter
                    ElseIf SalaryInf(iRowCount).TypeOfChange = "D" Then
                        ' For deleted rows the twentieth field comes from GrossTotalIncome when
                        ' AccYear is above 2012, and from PreviousGrossTotal otherwise.
                        If AccYear > 2012 Then
                            SD20 = FormatNumber(CStr(Val(SalaryInf(iRowCount).GrossTotalIncome)) & "", 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter
                        Else
                            SD20 = FormatNumber(CStr(Val(SalaryInf(iRowCount).PreviousGrossTotal)) & "", 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter
                        End If

                    End If


                    If SalaryInf(iRowCount).TypeOfChange <> "A" Then
                        If SalaryInf(iRowCount).TypeOfChange = "D" Then
                            SD21 = "" & UtilityFunction.AddDelimiter
                        End If
                    End If

                    If SalaryInf(iRowCount).TypeOfChange = "A" Then
                        ' For added employees the tax amounts SD22 to SD30 all pass through Val
                        ' and the same two-decimal format, so a blank or non-numeric amount
                        ' appears as 0.00.
                        SD22 = FormatNumber(CStr(Val(SalaryInf(iRowCount).TotalDeduction)) & "", 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter
                        SD23 = FormatNumber(CStr(Val(SalaryInf(iRowCount).TotalTax)) & "", 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter
                        SD24 = FormatNumber(CStr(Val(SalaryInf(iRowCount).IncomeTax)) & "", 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter
                        SD25 = FormatNumber(CStr(Val(SalaryInf(iRowCount).Surcharge)) & "", 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter
                        SD26 = FormatNumber(CStr(Val(SalaryInf(iRowCount).Cess)) & "", 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter
                        SD27 = FormatNumber(CStr(Val(SalaryInf(iRowCount).Reliefus89)) & "", 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter
                        SD28 = FormatNumber(CStr(Val(SalaryInf(iRowCount).NetIncomeTax)) & "", 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter
                        ' Tax deposited comes from TotalAmtofTDSbyCurrentEmployer when AccYear is
                        ' above 2012, otherwise from TotalTaxDeposited.
                        If AccYear > 2012 Then
                            SD29 = FormatNumber(CStr(Val(SalaryInf(iRowCount).TotalAmtofTDSbyCurrentEmployer)) & "", 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter
                        Else
                            SD29 = FormatNumber(CStr(Val(SalaryInf(iRowCount).TotalTaxDeposited)) & "", 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter
                        End If
                        SD30 = FormatNumber(CStr(Val(SalaryInf(iRowCount).Shortfall)) & "", 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter
                        SD31 = "" & UtilityFunction.AddDelimiter
                    ElseIf SalaryInf(iRowCount).TypeOfChange = "D" Then

                        ' A deleted row blanks every tax amount but still emits each delimiter, so
                        ' the field count stays fixed.
                        SD22 = "" & UtilityFunction.AddDelimiter
                        SD23 = "" & UtilityFunction.AddDelimiter
                        SD24 = "" & UtilityFunction.AddDelimiter
                        SD25 = "" & UtilityFunction.AddDelimiter
                        SD26 = "" & UtilityFunction.AddDelimiter
                        SD27 = "" & UtilityFunction.AddDelimiter
                        SD28 = "" & UtilityFunction.AddDelimiter
                        SD29 = "" & UtilityFunction.AddDelimiter
                        SD30 = "" & UtilityFunction.AddDelimiter
                        SD31 = "" & UtilityFunction.AddDelimiter
                    End If

                    ' SD32 and SD33 are always blank positional fields.
                    SD32 = "" & UtilityFunction.AddDelimiter
                    SD33 = "" & UtilityFunction.AddDelimiter

                    ' Fields from SD34 onward depend on AccYear. Above 2012 they carry the extra
                    ' taxable-amount, previous-employer and flag columns; at 2012 or below, the
                    ' Else at the end blanks them all.
                    If AccYear > 2012 Then
                        If SalaryInf(iRowCount).TypeOfChange = "A" Then
                            ' The first extra amount is the sum of three values, each read with
                            ' Val so a blank counts as 0. For example, 500000 + 20000 + 0 is
                            ' written as 520000.00.
                            SD34 = FormatNumber(CStr(Val(SalaryInf(iRowCount).TaxableAmtonwhichtaxdeduct) + Val(SalaryInf(iRowCount).Valueofperquisites_Us_172) + Val(SalaryInf(iRowCount).Profitsinlieuofsalary_US_173_asForm12BA)) & "", 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter
                            SD35 = FormatNumber(CStr(Val(SalaryInf(iRowCount).ReportedTaxableAmtonwhichtaxdeduct)) & "", 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter
                            SD36 = FormatNumber(CStr(Val(SalaryInf(iRowCount).TotalTaxDeducted)) & "", 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter
                            SD37 = FormatNumber(CStr(Val(SalaryInf(iRowCount).ReportedAmtofTDSbyPreviousEmployer)) & "", 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter
                            ' The higher-rate flag is copied as stored, without trimming or case
                            ' change.
                            SD38 = SalaryInf(iRowCount).Whethertaxdeducted_at_higher_rate & UtilityFunction.AddDelimiter
                        ElseIf SalaryInf(iRowCount).TypeOfChange = "D" Then
                            SD34 = "" & UtilityFunction.AddDelimiter
                            SD35 = "" & UtilityFunction.AddDelimiter
                            SD36 = "" & UtilityFunction.AddDelimiter
                            SD37 = "" & UtilityFunction.AddDelimiter
                            SD38 = "" & UtilityFunction.AddDelimiter
                        End If
                        ' Landlord and lender details are written only when AccYear is above 2015.
                        ' For earlier years these twenty positions are blank.
                        If AccYear > 2015 Then
                            If SalaryInf(iRowCount).TypeOfChange = "A" Then
                                SD39 = SalaryInf(iRowCount).Whether_RentPayment_Exceeds_1Lakh & UtilityFunction.AddDelimiter
                                ' The comparison is trimmed but case-sensitive, so only an
                                ' upper-case "N" forces a count of 0. Any other value, including
                                ' "n" or blank, writes Val of PANCount_Landlord: a blank count
                                ' gives 0 and "2" gives 2.
                                If Trim(SalaryInf(iRowCount).Whether_RentPayment_Exceeds_1Lakh) = "N" Then
                                    SD40 = "0" & UtilityFunction.AddDelimiter
                                Else
                                    SD40 = Val(SalaryInf(iRowCount).PANCount_Landlord) & UtilityFunction.AddDelimiter
                                End If

                                ' The four landlord PAN and name pairs are copied as stored,
                                ' whatever the count field says.
                                SD41 = SalaryInf(iRowCount).PAN_Landlord1 & UtilityFunction.AddDelimiter
                                SD42 = SalaryInf(iRowCount).Name_Landlord1 & UtilityFunction.AddDelimiter
                                SD43 = SalaryInf(iRowCount).PAN_Landlord2 & UtilityFunction.AddDelimiter
                                SD44 = SalaryInf(iRowCount).Name_Landlord2 & UtilityFunction.AddDelimiter
                                SD45 = SalaryInf(iRowCount).PAN_Landlord3 & UtilityFunction.AddDelimiter
                                SD46 = SalaryInf(iRowCount).Name_Landlord3 & UtilityFunction.AddDelimiter
                                SD47 = SalaryInf(iRowCount).PAN_Landlord4 & UtilityFunction.AddDelimiter
                                SD48 = SalaryInf(iRowCount).Name_Landlord4 & UtilityFunction.AddDelimiter
                                SD49 = SalaryInf(iRowCount).Whether_Interestpaid_to_Lender & UtilityFunction.AddDelimiter
                                ' Uses the same rule as the rent flag: only a trimmed upper-case
                                ' "N" writes 0; otherwise the lender PAN count is read with Val.
                                If Trim(SalaryInf(iRowCount).Whether_Interestpaid_to_Lender) = "N" Then
                                    SD50 = "0" & UtilityFunction.AddDelimiter
                                Else
                                    SD50 = Val(SalaryInf(iRowCount).PANCount_Lender) & UtilityFunction.AddDelimiter
                                End If
                                SD51 = SalaryInf(iRowCount).PAN_Lender1 & UtilityFunction.AddDelimiter
                                SD52 = SalaryInf(iRowCount).Name_Lender1 & UtilityFunction.AddDelimiter
                                SD53 = SalaryInf(iRowCount).PAN_Lender2 & UtilityFunction.AddDelimiter
                                SD54 = SalaryInf(iRowCount).Name_Lender2 & UtilityFunction.AddDelimiter
                                SD55 = SalaryInf(iRowCount).PAN_Lender3 & UtilityFunction.AddDelimiter
                                SD56 = SalaryInf(iRowCount).Name_Lender3 & UtilityFunction.AddDelimiter
                                SD57 = SalaryInf(iRowCount).PAN_Lender4 & UtilityFunction.AddDelimiter
                                SD58 = SalaryInf(iRowCount).Name_Lender4 & UtilityFunction.AddDelimiter
                                ' This flag is copied raw. Its first character is tested below to
                                ' decide whether the superannuation fields are filled.
                                SD59 = SalaryInf(iRowCount).Whether_contributions_paid_by_trustees & UtilityFunction.AddDelimiter
                            ElseIf SalaryInf(iRowCount).TypeOfChange = "D" Then
                                SD39 = "" & UtilityFunction.AddDelimiter
                                SD40 = "" & UtilityFunction.AddDelimiter
                                SD41 = "" & UtilityFunction.AddDelimiter
                                SD42 = "" & UtilityFunction.AddDelimiter
                                SD43 = "" & UtilityFunction.AddDelimiter
                                SD44 = "" & UtilityFunction.AddDelimiter
                                SD45 = "" & UtilityFunction.AddDelimiter
                                SD46 = "" & UtilityFunction.AddDelimiter
                                SD47 = "" & UtilityFunction.AddDelimiter
                                SD48 = "" & UtilityFunction.AddDelimiter
                                SD49 = "" & UtilityFunction.AddDelimiter
                                SD50 = "" & UtilityFunction.AddDelimiter
                                SD51 = "" & UtilityFunction.AddDelimiter
                                SD52 = "" & UtilityFunction.AddDelimiter
                                SD53 = "" & UtilityFunction.AddDelimiter
                                SD54 = "" & UtilityFunction.AddDelimiter
                                SD55 = "" & UtilityFunction.AddDelimiter
                                SD56 = "" & UtilityFunction.AddDelimiter
                                SD57 = "" & UtilityFunction.AddDelimiter
                                SD58 = "" & UtilityFunction.AddDelimiter
                                SD59 = "" & UtilityFunction.AddDelimiter
                            End If
                        Else
                            ' When AccYear is above 2012 but not above 2015, the landlord and
                            ' lender positions are empty. The trustee-contribution flag is set to
                            ' "N" for added employees, so the superannuation fields below stay
                            ' blank.
                            SD39 = "" & UtilityFunction.AddDelimiter
                            SD40 = "" & UtilityFunction.AddDelimiter
                            SD41 = "" & UtilityFunction.AddDelimiter
                            SD42 = "" & UtilityFunction.AddDelimiter
                            SD43 = "" & UtilityFunction.AddDelimiter
                            SD44 = "" & UtilityFunction.AddDelimiter
                            SD45 = "" & UtilityFunction.AddDelimiter
                            SD46 = "" & UtilityFunction.AddDelimiter
                            SD47 = "" & UtilityFunction.AddDelimiter
                            SD48 = "" & UtilityFunction.AddDelimiter
                            SD49 = "" & UtilityFunction.AddDelimiter
                            SD50 = "" & UtilityFunction.AddDelimiter
                            SD51 = "" & UtilityFunction.AddDelimiter
                            SD52 = "" & UtilityFunction.AddDelimiter
                            SD53 = "" & UtilityFunction.AddDelimiter
                            SD54 = "" & UtilityFunction.AddDelimiter
                            SD55 = "" & UtilityFunction.AddDelimiter
                            SD56 = "" & UtilityFunction.AddDelimiter
                            SD57 = "" & UtilityFunction.AddDelimiter
                            SD58 = "" & UtilityFunction.AddDelimiter
                            If AccYear > 2012 Then
                                If SalaryInf(iRowCount).TypeOfChange = "A" Then
                                    SD59 = "N" & UtilityFunction.AddDelimiter
                                Else
                                    SD59 = "" & UtilityFunction.AddDelimiter
                                End If
                            Else
                                SD59 = "" & UtilityFunction.AddDelimiter
                            End If
                        End If

                        If AccYear >= 2013 Then
                            ' SD59 already ends with the delimiter, so Left takes the flag's first
                            ' character, and an empty flag yields the delimiter itself, which
                            ' fails the test. Both "Y" and "y" pass because the character is
                            ' upper-cased.
                            If UCase(Strings.Left(SD59, 1)) = "Y" Then
                                If SalaryInf(iRowCount).TypeOfChange = "A" Then
                                    SD60 = SalaryInf(iRowCount).Name_superannuationfund & UtilityFunction.AddDelimiter
                                    ' As with the employment period, these contribution dates must
                                    ' parse with CDate, or the whole method aborts.
                                    STRR = CDate(Trim(SalaryInf(iRowCount).Datefrom_Contributions))
                                    setdate = STRR.ToString("ddMMyyyy")
                                    SD61 = xplace(xplace(xplace(setdate, "/", ""), "\", ""), "-", "") & UtilityFunction.AddDelimiter
                                    STRR = CDate(Trim(SalaryInf(iRowCount).Dateto_Contributions))
                                    setdate = STRR.ToString("ddMMyyyy")
                                    SD62 = xplace(xplace(xplace(setdate, "/", ""), "\", ""), "-", "") & UtilityFunction.AddDelimiter
                                    SD63 = FormatNumber(CStr(Val(SalaryInf(iRowCount).AmountPaid_Contributions)) & "", 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter
                                    ' The rate is the only amount written with four decimals:
                                    ' Val("10.5") is written as 10.5000.
                                    SD64 = FormatNumber(CStr(Val(SalaryInf(iRowCount).RateofDeduction)) & "", 4, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter
                                    SD65 = FormatNumber(CStr(Val(SalaryInf(iRowCount).Taxdeducted_superannuationfund)) & "", 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter
                                    SD66 = FormatNumber(CStr(Val(SalaryInf(iRowCount).GrossTotalIncome_superannuationfund)) & "", 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter
                                Else
                                    SD60 = "" & UtilityFunction.AddDelimiter
                                    SD61 = "" & UtilityFunction.AddDelimiter
                                    SD62 = "" & UtilityFunction.AddDelimiter
                                    SD63 = "" & UtilityFunction.AddDelimiter
                                    SD64 = "" & UtilityFunction.AddDelimiter
                                    SD65 = "" & UtilityFunction.AddDelimiter
                                    SD66 = "" & UtilityFunction.AddDelimiter
                                End If
                            Else
                                SD60 = "" & UtilityFunction.AddDelimiter
                                SD61 = "" & UtilityFunction.AddDelimiter
                                SD62 = "" & UtilityFunction.AddDelimiter
                                SD63 = "" & UtilityFunction.AddDelimiter
                                SD64 = "" & UtilityFunction.AddDelimiter
                                SD65 = "" & UtilityFunction.AddDelimiter
                                SD66 = "" & UtilityFunction.AddDelimiter
                            End If
                        Else
                            SD60 = "" & UtilityFunction.AddDelimiter
                            SD61 = "" & UtilityFunction.AddDelimiter
                            SD62 = "" & UtilityFunction.AddDelimiter
                            SD63 = "" & UtilityFunction.AddDelimiter
                            SD64 = "" & UtilityFunction.AddDelimiter
                            SD65 = "" & UtilityFunction.AddDelimiter
                            SD66 = "" & UtilityFunction.AddDelimiter
                            SD67 = ""
                        End If


                        ' The last thirteen positions, SD67 to SD79, are blank for both change
                        ' types, which keeps every line at 79 fields.
                        If SalaryInf(iRowCount).TypeOfChange = "A" Then
                            SD67 = "" & UtilityFunction.AddDelimiter
                            SD68 = "" & UtilityFunction.AddDelimiter
                            SD69 = "" & UtilityFunction.AddDelimiter
                            SD70 = "" & UtilityFunction.AddDelimiter
                            SD71 = "" & UtilityFunction.AddDelimiter
                            SD72 = "" & UtilityFunction.AddDelimiter
                            SD73 = "" & UtilityFunction.AddDelimiter
                            SD74 = "" & UtilityFunction.AddDelimiter
                            SD75 = "" & UtilityFunction.AddDelimiter
                            SD76 = "" & UtilityFunction.AddDelimiter
                            SD77 = "" & UtilityFunction.AddDelimiter
                            SD78 = "" & UtilityFunction.AddDelimiter
                            SD79 = "" & UtilityFunction.AddDelimiter
                        ElseIf SalaryInf(iRowCount).TypeOfChange = "D" Then
                            SD67 = "" & UtilityFunction.AddDelimiter
                            SD68 = "" & UtilityFunction.AddDelimiter
                            SD69 = "" & UtilityFunction.AddDelimiter
                            SD70 = "" & UtilityFunction.AddDelimiter
                            SD71 = "" & UtilityFunction.AddDelimiter
                            SD72 = "" & UtilityFunction.AddDelimiter
                            SD73 = "" & UtilityFunction.AddDelimiter
                            SD74 = "" & UtilityFunction.AddDelimiter
                            SD75 = "" & UtilityFunction.AddDelimiter
                            SD76 = "" & UtilityFunction.AddDelimiter
                            SD77 = "" & UtilityFunction.AddDelimiter
                            SD78 = "" & UtilityFunction.AddDelimiter
                            SD79 = "" & UtilityFunction.AddDelimiter
                        End If
                    Else
                        ' For AccYear of 2012 or below, the positions from SD31 to SD79 are filled
                        ' only with blanks and delimiters, while the SD22 to SD30 amounts set
                        ' earlier in this row are kept.
                        SD31 = "" & UtilityFunction.AddDelimiter
                        SD32 = "" & UtilityFunction.AddDelimiter
                        SD33 = "" & UtilityFunction.AddDelimiter
                        SD34 = "" & UtilityFunction.AddDelimiter
                        SD35 = "" & UtilityFunction.AddDelimiter
                        SD36 = "" & UtilityFunction.AddDelimiter
                        SD37 = "" & UtilityFunction.AddDelimiter
                        SD38 = "" & UtilityFunction.AddDelimiter
                        SD39 = "" & UtilityFunction.AddDelimiter
                        SD40 = "" & UtilityFunction.AddDelimiter
                        SD41 = "" & UtilityFunction.AddDelimiter
                        SD42 = "" & UtilityFunction.AddDelimiter
                        SD43 = "" & UtilityFunction.AddDelimiter
                        SD44 = "" & UtilityFunction.AddDelimiter
                        SD45 = "" & UtilityFunction.AddDelimiter
                        SD46 = "" & UtilityFunction.AddDelimiter
                        SD47 = "" & UtilityFunction.AddDelimiter
                        SD48 = "" & UtilityFunction.AddDelimiter
                        SD49 = "" & UtilityFunction.AddDelimiter
                        SD50 = "" & UtilityFunction.AddDelimiter
                        SD51 = "" & UtilityFunction.AddDelimiter
                        SD52 = "" & UtilityFunction.AddDelimiter
                        SD53 = "" & UtilityFunction.AddDelimiter
                        SD54 = "" & UtilityFunction.AddDelimiter
                        SD55 = "" & UtilityFunction.AddDelimiter
                        SD56 = "" & UtilityFunction.AddDelimiter
                        SD57 = "" & UtilityFunction.AddDelimiter
                        SD58 = "" & UtilityFunction.AddDelimiter
                        SD59 = "" & UtilityFunction.AddDelimiter
                        If AccYear > 2013 Then
                            SD60 = "N" & UtilityFunction.AddDelimiter
                        Else
                            SD60 = "" & UtilityFunction.AddDelimiter
                        End If
                        SD61 = "" & UtilityFunction.AddDelimiter
                        SD62 = "" & UtilityFunction.AddDelimiter
                        SD63 = "" & UtilityFunction.AddDelimiter
                        SD64 = "" & UtilityFunction.AddDelimiter
                        SD65 = "" & UtilityFunction.AddDelimiter
                        SD66 = "" & UtilityFunction.AddDelimiter
                        SD67 = "" & UtilityFunction.AddDelimiter
                        SD68 = "" & UtilityFunction.AddDelimiter
                        SD69 = "" & UtilityFunction.AddDelimiter
                        SD70 = "" & UtilityFunction.AddDelimiter
                        SD71 = "" & UtilityFunction.AddDelimiter
                        SD72 = "" & UtilityFunction.AddDelimiter
                        SD73 = "" & UtilityFunction.AddDelimiter
                        SD74 = "" & UtilityFunction.AddDelimiter
                        SD75 = "" & UtilityFunction.AddDelimiter
                        SD76 = "" & UtilityFunction.AddDelimiter
                        SD77 = "" & UtilityFunction.AddDelimiter
                        SD78 = "" & UtilityFunction.AddDelimiter
                        SD79 = "" & UtilityFunction.AddDelimiter
                    End If

                    ' Every field ends with the delimiter, so the line ends with one after SD79.
                    ' Tabs and carriage returns are stripped from the whole line, so text
                    ' containing them cannot add stray whitespace or breaks inside the record; the
                    ' only line break is the Environment.NewLine appended afterwards.
                    FileContents.Append((xplace(xplace(SD1 & SD2 & SD3 & SD4 & SD5 & SD6 & SD7 & SD8 & SD9 & SD10 & SD11 & SD12 & SD13 & SD14 & SD15 & SD16 & SD17 & SD18 & SD19 & SD20 & SD21 & SD22 & SD23 & SD24 & SD25 & SD26 & SD27 & SD28 & SD29 & SD30 & SD31 & SD32 & SD33 & SD34 & SD35 & SD36 & SD37 & SD38 & SD39 & SD40 & SD41 & SD42 & SD43 & SD44 & SD45 & SD46 & SD47 & SD48 & SD49 & SD50 & SD51 & SD52 & SD53 & SD54 & SD55 & SD56 & SD57 & SD58 & SD59 & SD60 & SD61 & SD62 & SD63 & SD64 & SD65 & SD66 & SD67 & SD68 & SD69 & SD70 & SD71 & SD72 & SD73 & SD74 & SD75 & SD76 & SD77 & SD78 & SD79, Chr(9), ""), vbCr, "")) & System.Environment.NewLine)

                    If SalaryInf(iRowCount).TypeOfChange = "A" Then
                        ' Added employees are followed by their child records, set16Details first
                        ' and then setDeductionDetails. Each call gets the current serial number,
                        ' BH3, the record number with its trailing delimiter in SD4, savewhere and
                        ' the row index. After each call iLineCount is replaced by
                        ' salaryiLineCount, so numbering continues from the value those calls
                        ' leave there. Swapping the calls or dropping the reassignment would
                        ' change the serial numbers.
                        FileContents.Append(set16Details(iLineCount, BH3, SD4, savewhere, iRowCount)) : iLineCount = salaryiLineCount
                        FileContents.Append(setDeductionDetails(iLineCount, BH3, SD4, savewhere, iRowCount)) : iLineCount = salaryiLineCount
                    End If

                    ' boolCreated latches to True at the first row that reaches this point and is
                    ' not cleared here. Since only A and D rows get this far, it stays False only
                    ' if no such row exists and it was not already True.
                    If boolCreated = False Then
                        If SalaryInf(iRowCount).TypeOfChange <> "" Then
                            boolCreated = True
                        Else
                            boolCreated = False
                        End If
                    End If
                End If
            Next
            ' The function name is assigned only here, so an exception anywhere above returns
            ' Nothing rather than the lines built so far.
            setSalaryDetailForC4 = FileContents.ToString
        Catch ex As Exception
            ' Any failure, such as an unparseable date, is shown in a message box and swallowed.
            ' The caller then receives Nothing, and iLineCount keeps whatever increments happened
            ' before the failure.
            MsgBox(ex.Message.ToString)
        End Try
    End Function

End Class
