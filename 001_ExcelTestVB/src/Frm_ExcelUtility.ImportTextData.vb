' Imports a text data file into the form and loads the result into the spreadsheet. A click on the
' import button runs ImportTextData, which picks an import routine from the FormName code. Only
' when ImportSuccess is True afterwards does it go on to Excel_Load, set blExcel_Load, close the
' wait indicator and confirm. FormName, ImportSuccess, blExcel_Load and StateName are shared form
' state. setState fills the StateName lookup by numeric code.
Imports System.IO
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports RegistrationCommn.UtilitiesCS


Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Declaration Part "

#End Region

#Region "Document Operations"


    ''' <summary>
    ''' The handler only delegates, since ImportTextData catches exceptions itself and reports them.
    ''' </summary>
    Private Sub BtnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnImport.Click
        ImportTextData()
    End Sub

    Private Sub ImportTextData()
        Try
            ' Form codes decide the import routine. "27EQ" and "143" share one routine, and "27Q",
            ' "26Q" and "140" share another. Any other value, or a file the import refuses, leaves
            ' ImportSuccess False and ends here.
            If FormName = "24Q" Then
                ' Of the three import routes, only the 24Q one is wrapped in start and end log
                ' entries.
                CreateLog("Step -1 start ", Me.Name, "Import24Q")
                Import24Q()
                CreateLog("Step -1 End ", Me.Name, "Import24Q")
            ElseIf FormName = "27EQ" Or FormName = "143" Then
                Import27EQ()
            ElseIf FormName = "27Q" Or FormName = "26Q" Or FormName = "140" Then
                Import2627()
            End If
            ' This check runs after the dispatch, whichever branch ran, so Excel_Load and the
            ' success message depend only on ImportSuccess at this point.
            If ImportSuccess = False Then Exit Sub
            CreateLog("Step -1 start ", "Excel_Load", "ImportTextData")
            Excel_Load()
            ' This is set only when Excel_Load returns without throwing. The Catch below resets
            ' it to False.
            blExcel_Load = True
            CreateLog("Step -2 End ", "Excel_Load", "ImportTextData")

            ' The wait indicator is closed before the modal message box, so it is not left showing
            ' while the box waits to be dismissed.
            FinishWaiting()
            CreateLog("Step -1 start ", "MSG -Excel_Load", "ImportTextData")
            MessageBox.Show("File Imported Successfully", "Web-e-TDS", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            CreateLog("Step -2 End ", "MSG - Excel_Load", "ImportTextData")
        Catch ex As Exception
            ' A failure at any step is logged and reported. The wait indicator is closed and
            ' blExcel_Load is reset to False.
            CreateLog(ex.Message, Me.Name, "ImportTextData")
            blExcel_Load = False
            FinishWaiting()
            MessageBox.Show("File Import Failed: " & ex.Message, "Web-e-TDS", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
        End Try
    End Sub
	
	''' <summary>
	''' Fills StateName by numeric state code, so StateName(19) gives "MAHARASHTRA". Only indices 1
	''' to 35 and 99 are assigned, and other indices keep their earlier contents. The array needs an
	''' upper bound of at least 99, or the last assignment throws.
	''' </summary>
	Private Sub setState()
        StateName(1) = "ANDAMAN AND NICOBAR ISLANDS"
        StateName(2) = "ANDHRA PRADESH"
        StateName(3) = "ARUNACHAL PRADESH"
        StateName(4) = "ASSAM"
        StateName(5) = "BIHAR"
        StateName(6) = "CHANDIGARH"
        StateName(7) = "DADRA & NAGAR HAVELI"
        StateName(8) = "DAMAN & DIU"
        StateName(9) = "DELHI"
        StateName(10) = "GOA"
        StateName(11) = "GUJARAT"
        StateName(12) = "HARYANA"
        StateName(13) = "HIMACHAL PRADESH"
        StateName(14) = "JAMMU & KASHMIR"
        StateName(15) = "KARNATAKA"
        StateName(16) = "KERALA"
        StateName(17) = "LAKHSWADEEP"
        StateName(18) = "MADHYA PRADESH"
        StateName(19) = "MAHARASHTRA"
        StateName(20) = "MANPUR"
        StateName(21) = "MEGHALAYA"
        StateName(22) = "MIZORAM"
        StateName(23) = "NAGALAND"
        StateName(24) = "ODISHA"
        StateName(25) = "PONDICHERRY"
        StateName(26) = "PUNJAB"
        StateName(27) = "RAJASTHAN"
        StateName(28) = "SIKKIM"
        StateName(29) = "TAMILNADU"
        StateName(30) = "TRIPURA"
        StateName(31) = "UTTAR PRADESH"
        StateName(32) = "WEST BENGAL"
        StateName(33) = "CHHATISHGARH"
        StateName(34) = "UTTARAKHAND"
        StateName(35) = "JHARKHAND"
        StateName(99) = "ANY FOREIGN STATE"
    End Sub


#End Region


End Class
