' Part of a Windows Forms class that maps remittance codes to display names and handles a few menu
' and search actions. GetRemittanceName compares the form-level FinYear field with 2026 to pick
' one of two code tables. It returns the matching name in upper case, or an empty string when the
' code is not in the chosen table. The search button reads which radio option is checked,
' validates the matching input control, and passes its text with a mode keyword to
' SearchDeducteebyFilter. SendOption copies its three arguments into form-level fields and writes
' two log entries, so those fields hold the caller's values only after it runs.
#Region "Imports"
Imports WebControlCS
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Net.Http
Imports System.Data.OleDb
Imports WebtelDownload.Ext
Imports WebtelDownload
Imports Express
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Localization
Imports System.ComponentModel
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Office.History

#End Region

Partial Public Class Frm_ExcelUtility

    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Financial year that decides which code table GetRemittanceName uses. As an Integer it is 0
    ''' until assigned, so until then every lookup falls to the older table.
    ''' </summary>
    Dim FinYear As Integer
#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Holds the PAN typed for a PAN search. The click handler rewrites its text in upper case
    ''' before searching.
    ''' </summary>
    Friend WithEvents TxtEmpPan As System.Windows.Forms.TextBox

#End Region


#Region "Regarding Bank"

    '*******************************************************************************
    'Function   : GetRemittanceName
    'Purpose    : This Function is used to get the remittance name for a remittance code
    '*******************************************************************************

    Function GetRemittanceName(CODE As String) As String
        ' With errors suppressed, a runtime fault in the body moves execution on to the next
        ' statement instead of raising to the caller.
        On Error Resume Next

        ' Val converts FinYear through its string form to a number. 2026 and later use the newer,
        ' shorter table, and every earlier value, including 0, takes the else branch. The same
        ' code can map differently: "27" gives INTEREST INCOME when FinYear is 2026 but INTEREST
        ' PAYMENT when it is 2025.
        If Val(FinYear) >= 2026 Then
            ' Codes are compared as exact strings, so "016" or " 16" does not match "16" and ends
            ' at the empty-string result.
            If CODE = "16" Then
                GetRemittanceName = UCase("Dividend income referred to in the section 207(1) [Table: Sl. No.2]")
            ElseIf CODE = "21" Then
                GetRemittanceName = UCase("Fees for Technical Services/ Fees for included services where the agreement is made after the 31st March, 1976")
            ElseIf CODE = "27" Then
                GetRemittanceName = UCase("Interest income")
            ElseIf CODE = "28" Then
                GetRemittanceName = UCase("Investment income")
            ElseIf CODE = "49" Then
                GetRemittanceName = UCase("Royalty where the agreement is made after the 31st March, 1976")
            ElseIf CODE = "66" Then
                GetRemittanceName = UCase("Long term capital gains referred to in section 214 [Table: Sl. No. 2]")
            ElseIf CODE = "67" Then
                GetRemittanceName = UCase("Long term capital gains referred to in section 197(1)")
            ElseIf CODE = "68" Then
                GetRemittanceName = UCase("LTCG  other than those specifically listed under Schedule II, Sl. No. 14 and Sl. No. 17 [related to section 10(36) of IT ACT-1961]")
            ElseIf CODE = "69" Then
                GetRemittanceName = UCase("Long term capital gains referred to in section 198 exceeding one lakh twenty-five thousand rupees,")
            ElseIf CODE = "70" Then
                GetRemittanceName = UCase("Short term capital gains referred to in section 196")
            ElseIf CODE = "71" Then
                GetRemittanceName = UCase("Long Term Capital Gains arising from transfer Transfer of Units reffered to in Section 208")
            ElseIf CODE = "72" Then
                GetRemittanceName = UCase("Long-term capital gains arising from the transfer of bonds or Global Depository Receipts referred to in section 209")
            ElseIf CODE = "73" Then
                GetRemittanceName = UCase("Dividend income referred to in the in the section 207(1) [Table: Sl. No.1]")
            ElseIf CODE = "74" Then
                GetRemittanceName = UCase("Fees for Technical Services/ Fees for included services where the agreement is made after the 29th February, 1964 but before the 1st April, 1976")
            ElseIf CODE = "75" Then
                GetRemittanceName = UCase("Royalty where the agreement is made after the 31st March, 1961 but before the 1st April, 1976")
            ElseIf CODE = "99" Then
                GetRemittanceName = UCase("Other income")
            Else
                ' Codes outside the newer table, such as "1" through "15", return an empty string
                ' here even though the older table defines them.
                GetRemittanceName = ""
            End If
        Else
            ' The older table covers "1" to "65" plus "99". Each name is already upper case, so
            ' UCase leaves it unchanged.
            If CODE = "1" Then
                GetRemittanceName = UCase("ADVERTISEMENT FEE")
            ElseIf CODE = "2" Then
                GetRemittanceName = UCase("AMC CHARGES")
            ElseIf CODE = "3" Then
                GetRemittanceName = UCase("ARCHITECTURAL SERVICES")
            ElseIf CODE = "4" Then
                GetRemittanceName = UCase("BANDWIDTH CHARGES")
            ElseIf CODE = "5" Then
                GetRemittanceName = UCase("BROKEREAGE CHARGES")
            ElseIf CODE = "6" Then
                GetRemittanceName = UCase("BUSINESS INCOME OTHER THAN THAT COVERED BY CATEGORIES ABOVE")
            ElseIf CODE = "7" Then
                GetRemittanceName = UCase("CARGO HANDLING SERVICES INSPECTION & LOGISTICS SERVICES")
            ElseIf CODE = "8" Then
                GetRemittanceName = UCase("CELLULAR ROAMING CHARGES")
            ElseIf CODE = "9" Then
                GetRemittanceName = UCase("CHARTER HIRE CHARGES (SHIPPING)")
            ElseIf CODE = "10" Then
                GetRemittanceName = UCase("CLEARING & FORWARDING CHARGES")
            ElseIf CODE = "11" Then
                GetRemittanceName = UCase("COMMISSION")
            ElseIf CODE = "12" Then
                GetRemittanceName = UCase("COMMUNICATION CHARGES")
            ElseIf CODE = "13" Then
                GetRemittanceName = UCase("CONSULTING SERVICES")
            ElseIf CODE = "14" Then
                GetRemittanceName = UCase("DESIGNING FEE")
            ElseIf CODE = "15" Then
                GetRemittanceName = UCase("DIRECTORS FEES")
            ElseIf CODE = "16" Then
                GetRemittanceName = UCase("DIVIDEND")
            ElseIf CODE = "17" Then
                GetRemittanceName = UCase("DRILLING")
            ElseIf CODE = "18" Then
                GetRemittanceName = UCase("ENGINEERING SERVICES")
            ElseIf CODE = "19" Then
                GetRemittanceName = UCase("EQUIPMENT RENTAL CHARGES")
            ElseIf CODE = "20" Then
                GetRemittanceName = UCase("FABRICATION SERVICES")
            ElseIf CODE = "21" Then
                GetRemittanceName = UCase("FEES FOR TECHNICAL SERVICES/ FEES FOR INCLUDED SERVICES")
            ElseIf CODE = "22" Then
                GetRemittanceName = UCase("FREIGHT CHARGES")
            ElseIf CODE = "23" Then
                GetRemittanceName = UCase("INCOME FROM IMMOVEABLE PROPERTY")
            ElseIf CODE = "24" Then
                GetRemittanceName = UCase("INCOME FROM SHIPPING, INLAND WATERWAYS OR AIR TRANSPORT")
            ElseIf CODE = "25" Then
                GetRemittanceName = UCase("INSTALLATION & COMMISSIONING SERVICES")
            ElseIf CODE = "26" Then
                GetRemittanceName = UCase("INSURANCE COMMISSIONS")
            ElseIf CODE = "27" Then
                GetRemittanceName = UCase("INTEREST PAYMENT")
            ElseIf CODE = "28" Then
                GetRemittanceName = UCase("INVESTMENT INCOME")
            ElseIf CODE = "29" Then
                GetRemittanceName = UCase("LEASE PAYMENT")
            ElseIf CODE = "30" Then
                GetRemittanceName = UCase("LICENSING FEE")
            ElseIf CODE = "31" Then
                GetRemittanceName = UCase("LONG TERM CAPITAL GAINS")
            ElseIf CODE = "32" Then
                GetRemittanceName = UCase("MEMBERSHIP FEE")
            ElseIf CODE = "33" Then
                GetRemittanceName = UCase("MOBILESTATION CHARGES")
            ElseIf CODE = "34" Then
                GetRemittanceName = UCase("PAYMENTS FOR SOFTWARE BUNDLED WITH HARDWARE")
            ElseIf CODE = "35" Then
                GetRemittanceName = UCase("PAYMENTS FOR SOFTWARE BUNDLED WITH HARDWARE")
            ElseIf CODE = "36" Then
                GetRemittanceName = UCase("PAYMENTS TO PROFESSORS, TEACHERS OR RESEARCH SCHOLARS")
            ElseIf CODE = "37" Then
                GetRemittanceName = UCase("PAYMENTS TO SPORTS PERSON & ARTISTS")
            ElseIf CODE = "38" Then
                GetRemittanceName = UCase("PAYMENTS TO STUDENTS OR BUSINESS APPRENTICE")
            ElseIf CODE = "39" Then
                GetRemittanceName = UCase("PENSIONS(OTHER THAN THOSE RELATED TO PAST EMPLOYMENT)")
            ElseIf CODE = "40" Then
                GetRemittanceName = UCase("PROCESSING CHARGES")
            ElseIf CODE = "41" Then
                GetRemittanceName = UCase("PROFESSIONAL SERVICES")
            ElseIf CODE = "42" Then
                GetRemittanceName = UCase("PURCHASE OF SOFTWARE")
            ElseIf CODE = "43" Then
                GetRemittanceName = UCase("R&D CHARGES")
            ElseIf CODE = "44" Then
                GetRemittanceName = UCase("REGISTRATION CHARGES")
            ElseIf CODE = "45" Then
                GetRemittanceName = UCase("REIMBURSEMENT OF EXPENSES")
            ElseIf CODE = "46" Then
                GetRemittanceName = UCase("REPATRIATION OF SURPLUS FUNDS")
            ElseIf CODE = "47" Then
                GetRemittanceName = UCase("RETAINERSHIP FEES")
            ElseIf CODE = "48" Then
                GetRemittanceName = UCase("RETENTION FEES")
            ElseIf CODE = "49" Then
                GetRemittanceName = UCase("ROYALTY")
            ElseIf CODE = "50" Then
                GetRemittanceName = UCase("SALES AND MARKETING SERVICES")
            ElseIf CODE = "51" Then
                GetRemittanceName = UCase("SEISMIC DATA PROCESSING")
            ElseIf CODE = "52" Then
                GetRemittanceName = UCase("SHORT TERM CAPITAL GAINS")
            ElseIf CODE = "53" Then
                GetRemittanceName = UCase("SOFTWARE LICENCES")
            ElseIf CODE = "54" Then
                GetRemittanceName = UCase("SPONSORSHIP FEES")
            ElseIf CODE = "55" Then
                GetRemittanceName = UCase("SUBSCRIPTION FEES")
            ElseIf CODE = "56" Then
                GetRemittanceName = UCase("SUPERVISION CHARGES")
            ElseIf CODE = "57" Then
                GetRemittanceName = UCase("SURVEY FEES")
            ElseIf CODE = "58" Then
                GetRemittanceName = UCase("TELECASTING SERVICES")
            ElseIf CODE = "59" Then
                GetRemittanceName = UCase("TENDER FEES")
            ElseIf CODE = "60" Then
                GetRemittanceName = UCase("TESTING CHARGES")
            ElseIf CODE = "61" Then
                GetRemittanceName = UCase("TRAINING")
            ElseIf CODE = "62" Then
                GetRemittanceName = UCase("WARRANTY SERVICES")
            ElseIf CODE = "63" Then
                GetRemittanceName = UCase("WINNING FROM HORSE RACES.")
            ElseIf CODE = "64" Then
                GetRemittanceName = UCase("WINNING FROM LOTTERIES, CROSSWORD PUZZLES, CARD GAMES AND OTHER GAMES OF ANY SORT.")
            ElseIf CODE = "65" Then
                GetRemittanceName = UCase("CONSULAR RECEIPTS")
            ElseIf CODE = "99" Then
                GetRemittanceName = UCase("OTHER INCOME / OTHER (NOT IN THE NATURE OF INCOME)")
            Else
                ' Any code above "65" other than "99", such as "66", returns empty here even
                ' though the newer table defines it.
                GetRemittanceName = ""
            End If
        End If
    End Function

    ''' <summary>
    ''' Each validation failure shows a message and exits early, so SearchDeducteebyFilter is called
    ''' at most once per click.
    ''' </summary>
    Private Sub BtnSearchEmp_Click(sender As Object, e As EventArgs) Handles BtnSearchEmp.Click
' Any exception in the search is caught and its message is shown.
Try

        ' The checked radio option chooses the filter. Each branch passes the chosen text and a
        ' mode keyword, "EMPLOYEE", "EMPPAN" or "CHALLANNO", to SearchDeducteebyFilter.
        If rdoNameofEmployee.Checked = True Then

            ' The placeholder text means no employee has been picked, so the handler stops before
            ' any search.
            If (cboEmployee.Text = "Select Employee") Then
                MsgBox("Please Select Employee Name")
                Exit Sub
            Else
                ' Substring from 0 for the full length passes the whole combo text unchanged.
                SearchDeducteebyFilter(cboEmployee.Text.Substring(0, Len(cboEmployee.Text)), "EMPLOYEE")
            End If

        ElseIf rdoemppan.Checked = True Then
            ' Only an empty box is rejected. Text made of spaces passes this check and reaches the
            ' Substring call below.
            If TxtEmpPan.Text = "" Then
                MsgBox("Please Fill PAN")
                Exit Sub
            Else
                ' Writing the upper-cased value back shows the user the form of the PAN that is
                ' searched.
                TxtEmpPan.Text = TxtEmpPan.Text.ToUpper
                ' Only the first five characters of the PAN are searched. For example,
                ' "ABCDE1234F" searches "ABCDE". Text shorter than five characters throws in
                ' Substring, and the Catch below shows its message.
                SearchDeducteebyFilter(TxtEmpPan.Text.ToUpper.Substring(0, 5), "EMPPAN")
            End If

        ElseIf rbochallanno.Checked = True Then
            If (cboChallanNo.Text = "Select Challan no") Then
                MsgBox("Please Select Challan no")
                Exit Sub
            Else
                ' As with the employee branch, the full challan text is passed unchanged, here
                ' with the challan mode keyword.
                SearchDeducteebyFilter(cboChallanNo.Text.Substring(0, Len(cboChallanNo.Text)), "CHALLANNO")
            End If

        Else
            ' When no option is checked, the message asks for an employee name and no search runs.
            MsgBox("Please Select Employee Name")
        End If
Catch ex As Exception
            ' Errors thrown by validation or by SearchDeducteebyFilter are reported in a message
            ' box instead of propagating out of the event handler.
            MsgBox(ex.Message)
End Try

    End Sub
    ''' <summary>
    ''' Menu handler that delegates to UnFreezePanes with no checks of its own.
    ''' </summary>
    Private Sub UnFreezePanesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UnFreezePanesToolStripMenuItem.Click
        UnFreezePanes()
    End Sub
    ''' <summary>
    ''' Stores the caller's file name, form name and path in form fields. The path goes into both
    ''' SaveConsilidat and GlobalConsolPath, so after this call they hold the same value.
    ''' </summary>
    Sub SendOption(_FileName As String, _Path As String, _FormName As String)
        ' The start entry is logged before any field is assigned.
        UtilityFunction.WriteErrorLog("Process Start", "\Log.txt")
        FileName = _FileName
        FormName = _FormName
        SaveConsilidat = _Path
        GlobalConsolPath = _Path
        ' CreateLog runs last, after all four fields are set, and tags the entry with this class
        ' and method name.
        CreateLog("Step 5", "Frm_ExcelUtility", "SendOption")
    End Sub

#End Region


End Class
