''' <summary>
''' Registration and subscription state of the installation, and the writer of the generated
''' statement. The registration data and the vendor's registration service are not part of this
''' program, so every registration check here finds no registration and refuses: the permit flags
''' stay False and IsActivated is never made True by a check.
''' </summary>
Public Module mdlregistrationcheck

    ''' <summary>Writer of the statement text file being generated (savewhere).</summary>
    Public sw_txt As IO.StreamWriter

    Public IsActivated As Boolean
    Public IsPremiumClient As Boolean
    Public blFindpath As Boolean
    Public WebLogin_core As Boolean
    Public Glb_TDSType As String = ""
    Public IsComboSingleUser As Boolean
    ''' <summary>Version of the revise-excel settings XML on this machine (Config\WebeTDSExcel.xml).</summary>
    Public varsion As Double
    Public var_Temp As Double
    Public varsion_config As Double

    Public boolPermit20052006, boolPermit20062007, boolPermit20072008, boolPermit20082009, boolPermit20092010,
           boolPermit20102011, boolPermit20112012, boolPermit20122013, boolPermit20132014, boolPermit20142015,
           boolPermit20152016, boolPermit20162017, boolPermit20172018, boolPermit20182019, boolPermit20192020,
           boolPermit20202021, boolPermit20212022, boolPermit20222023, boolPermit20232024, boolPermit20242025,
           boolPermit20252026, boolPermit20262027 As Boolean

    ''' <summary>"" for a null or DBNull value, else its text.</summary>
    Public Function NullCheckString(ByVal value As Object) As String
        Return UtilityFunction.DBNullToStr(value)
    End Function

    ''' <summary>
    ''' Registration of this machine's installation, read from the registration files under the
    ''' install's Settings folder. No registration can be read here, so it refuses.
    ''' </summary>
    Public Function RegistrationCheckWithDiffDrive(ByVal settingsPath As String, ByVal mode As Integer) As Boolean
        CreateLog("No registration found under " & settingsPath, "mdlregistrationcheck", "RegistrationCheckWithDiffDrive")
        Return False
    End Function

    ''' <summary>Registration through the web application named in webapp.ini: the service refuses.</summary>
    Public Function RegistrationCheckWithWebApp(ByVal url As String, ByVal userName As String, ByVal password As String) As Boolean
        CreateLog("Web application registration refused", "mdlregistrationcheck", "RegistrationCheckWithWebApp")
        Return False
    End Function

    ''' <summary>
    ''' Reports the deductee count of a large return to the vendor's subscription service and
    ''' answers whether the client is premium. The service is not reachable from this program, so
    ''' the answer is "not premium".
    ''' </summary>
    Public Function PostDeducteeDetails(ByVal assesseeName As String, ByVal quarter As String, ByVal form As String, ByVal deducteeCount As Double) As Boolean
        CreateLog("Deductee count " & deducteeCount & " for " & form & " Q" & quarter & ": not premium", "mdlregistrationcheck", "PostDeducteeDetails")
        Return False
    End Function

    ''' <summary>
    ''' Asks the vendor's service whether the CD key is blocked. The service is not reachable from
    ''' this program and no key is installed, so the key is not cleared: it counts as blocked.
    ''' </summary>
    Public Function BlockPiracyByService(ByVal cdKey As String) As Boolean
        Return True
    End Function

    ''' <summary>The installation's CD key: none is installed here.</summary>
    Public Function GetCDKey() As String
        Return ""
    End Function

End Module
