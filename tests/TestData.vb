' Test helpers: rows in the database, the hospital settings row, vital-sign rows.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module TestData

    Public ReadOnly Db As New ClassDbFunctions

    Public ReadOnly Property SiteUrl As String
        Get
            Return System.Configuration.ConfigurationManager.AppSettings("SiteUrl")
        End Get
    End Property

    ''' <summary>
    ''' Marks this domain as a Mono ASP.NET site on the tests' folder before any setting is read:
    ''' once System.Web is used (HttpUtility, HttpContext), settings are read as a site's, from
    ''' its web.config, which is also this assembly's configuration.
    ''' </summary>
    Sub New()
        AppDomain.CurrentDomain.SetData(".appPath", Path.GetDirectoryName(AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)) & "/")
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        AppDomain.CurrentDomain.SetData(".:!MonoAspNetHostedApp!:.", "yes")
    End Sub

    ''' <summary>Runs oAction with the settings row changed, then puts the row back.</summary>
    Public Sub WithSettings(ByVal sUnit As String, ByVal bPacs As Boolean, ByVal sLink As String, ByVal sFormat As String, ByVal oAction As Action)
        Dim aOld() As Object = Db.GetDataTable("SELECT DefaultUnitOfTemp, EnablePACSButton, PacsLink, PacsLinkFormat, PacsUserName, PacsPassword FROM HOSPITAL_SETTINGS").Rows(0).ItemArray
        Const sUpdate As String = "UPDATE HOSPITAL_SETTINGS SET DefaultUnitOfTemp = @p0, EnablePACSButton = @p1, PacsLink = @p2, PacsLinkFormat = @p3, PacsUserName = @p4, PacsPassword = @p5"
        Db.ExecuteNonQuery(sUpdate, sUnit, bPacs, sLink, sFormat, "viewer", "secret")
        Try
            oAction()
        Finally
            Db.ExecuteNonQuery(sUpdate, aOld)
        End Try
    End Sub

    Public Sub AddUser(ByVal sCode As String, ByVal sName As String, ByVal sPassword As String)
        Db.ExecuteNonQuery("DELETE FROM CONSULTATION_SIGN WHERE DO_CODE = @p0", sCode)
        Db.ExecuteNonQuery("DELETE FROM USER_PROFILE WHERE US_CODE = @p0", sCode)
        Db.ExecuteNonQuery("INSERT INTO USER_PROFILE (US_CODE, UserName, US_PASSWORD) VALUES (@p0, @p1, @p2)", sCode, sName, sPassword)
    End Sub

    ''' <summary>A visit with two ER medications and one ER infusion, given and checked by two users.</summary>
    Public Sub AddErVisit(ByVal nOpnKey As Long)
        AddUser("TGIV", "Giver Nurse", "pw")
        AddUser("TCHK", "Checker Nurse", "pw")
        Db.ExecuteNonQuery("DELETE FROM ER_MEDICATION WHERE OPN_KEY = @p0", nOpnKey)
        Db.ExecuteNonQuery("DELETE FROM ER_INFUSION WHERE OPN_KEY = @p0", nOpnKey)
        Const sMedication As String = "INSERT INTO ER_MEDICATION (OPN_KEY, EditTime, UserName, FullMedicineName, OrderTime, Dosage, UOM, Route, OrderedDoc, CheckedBy, GivenBy, GivenTime) " &
                                      "VALUES (@p0, @p1, @p2, @p3, '08:00', '500', 'mg', 'Oral', 'dr first', @p4, 'TGIV', '08:15')"
        Db.ExecuteNonQuery(sMedication, nOpnKey, New Date(2026, 12, 1, 8, 0, 0), "Entry Nurse", "PARACETAMOL TABLET", "TCHK")
        Db.ExecuteNonQuery(sMedication, nOpnKey, New Date(2026, 12, 1, 9, 30, 0), "Later Nurse", "sodium chloride < 1%", "NOBODY")
        Db.ExecuteNonQuery("INSERT INTO ER_INFUSION (OPN_KEY, EditTime, FluidName, OrderTime, InfTime, Additives, OrderedDRName, StartTime, EndTime, GivenBy, CheckedBy) " &
                           "VALUES (@p0, @p1, 'Normal Saline', '10:00', '2 hrs', 'KCl < 20 mmol', 'Dr Second', '10:05', '12:05', 'TGIV', 'TCHK')", nOpnKey, New Date(2026, 12, 1, 10, 0, 0))
    End Sub

    Private ReadOnly VitalColumns() As String = (
        "TEMPERATURE TEMP_PANIC_MIN TEMP_PANIC_MAX PULSE PULSE_PANIC_MIN PULSE_PANIC_MAX RESPIRATION RESP_PANIC_MIN RESP_PANIC_MAX " &
        "SBP SBP_PANIC_MIN SBP_PANIC_MAX DBP DBP_PANIC_MIN DBP_PANIC_MAX WEIGHT WEIGHT_PANIC_MIN WEIGHT_PANIC_MAX HEIGHT HEIGHT_PANIC_MIN HEIGHT_PANIC_MAX " &
        "BMI BSA HR HR_PANIC_MIN HR_PANIC_MAX HEADC HEADC_PANIC_MIN HEADC_PANIC_MAX BIRTHWEIGHT BIRTHWEIGHT_PANIC_MIN BIRTHWEIGHT_PANIC_MAX " &
        "WAISTC WAISTC_PANIC_MIN WAISTC_PANIC_MAX HIPC HIPC_PANIC_MIN HIPC_PANIC_MAX MIDARMC MIDARM_PANIC_MIN MIDARM_PANIC_MAX " &
        "HEADNECKC HEADNECKC_PANIC_MIN HEADNECKC_PANIC_MAX SPO2 SPO2_PANIC_MIN SPO2_PANIC_MAX CRT CRT_PANIC_MIN CRT_PANIC_MAX " &
        "BGLEVEL BLOODGLUCOSE_PANIC_MIN BLOODGLUCOSE_PANIC_MAX PAINSCORE PAINSCORE_PANIC_MIN PAINSCORE_PANIC_MAX EWS VNN_EWSPANIC_MIN VNN_EWSPANIC_MAX " &
        "FarenHeat VTN_WEIGHT VTN_HEIGHT PCO2 CVP ETCO2 HCO3 PH FHS VTN_HC RBS VTN_APGAR VNN_APGAR_PANIC_MIN VNN_APGAR_PANIC_MAX " &
        "VTN_ABDOMGIRTH VNN_ABDOMGIRTH_PANIC_MIN VNN_ABDOMGIRTH_PANIC_MAX BowelWash").Split(" "c)

    ''' <summary>
    ''' A vitals row with every column that the two vitals functions read, all "0" but the given
    ''' name/value pairs; a name given as Nothing value removes that column.
    ''' </summary>
    Public Function VitalsRow(ByVal ParamArray aPairs() As String) As DataRow
        Dim dTb As New DataTable
        For Each sColumn As String In VitalColumns
            dTb.Columns.Add(sColumn).DefaultValue = "0"
        Next
        For nIndex As Integer = 0 To aPairs.Length - 1 Step 2
            If aPairs(nIndex + 1) Is Nothing Then dTb.Columns.Remove(aPairs(nIndex)) Else dTb.Columns(aPairs(nIndex)).DefaultValue = aPairs(nIndex + 1)
        Next
        Return dTb.Rows.Add()
    End Function

End Module
