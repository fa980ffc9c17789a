''' <summary>
''' Tests the outpatient and inpatient vitals builders on rows from VitalsRow, where each unset
''' column reads "0". The tests check when a reading turns red against its panic bounds and which
''' cells each builder writes for a given caller value. They also cover what a missing column does
''' and how the hospital's temperature unit picks the value shown. The builders are called directly;
''' only the logging test sets a request context, and WithSettings puts the settings row back after
''' each change.
''' </summary>
Public Class VitalsTests

    <Fact>
    Public Sub OpVitalTurnsRedOnlyOutsideBothLiveBounds()
        Dim sRed As String = EMR_OPConsultation.EMRVitalswithPanicDataColorIndication(VitalsRow("PULSE", "130", "PULSE_PANIC_MIN", "50", "PULSE_PANIC_MAX", "120"))
        Assert.Contains("<td style='color:red;'>  <b> 130/min </b>", sRed)

        ' A pulse of 130 against a maximum of 120 is red, but 120 itself is not, so a reading
        ' equal to a bound stays plain.
        Dim sPlain As String = EMR_OPConsultation.EMRVitalswithPanicDataColorIndication(VitalsRow("PULSE", "120", "PULSE_PANIC_MIN", "50", "PULSE_PANIC_MAX", "120"))
        Assert.Contains("<td>  <b> 120/min </b>", sPlain)

        ' A zero bound switches the check off.
        Dim sOff As String = EMR_OPConsultation.EMRVitalswithPanicDataColorIndication(VitalsRow("PULSE", "130", "PULSE_PANIC_MIN", "0", "PULSE_PANIC_MAX", "120"))
        Assert.Contains("<td>  <b> 130/min </b>", sOff)
        ' No other vital is coloured either, since their values and bounds are all "0".
        Assert.DoesNotContain("red", sOff)

        ' Either side of the blood pressure out of range colours the whole reading.
        Dim sBp As String = EMR_OPConsultation.EMRVitalswithPanicDataColorIndication(VitalsRow("SBP", "120", "SBP_PANIC_MIN", "90", "SBP_PANIC_MAX", "140", "DBP", "95", "DBP_PANIC_MIN", "60", "DBP_PANIC_MAX", "90"))
        ' The systolic 120 lies within 90 to 140, but the diastolic 95 is above 90, so the whole
        ' "120 / 95" cell turns red.
        Assert.Contains("<td style='color:red;'>  <b> 120 / 95 mm Hg </b>", sBp)

        ' A side with no bounds is not compared, in both vitals functions.
        Dim dBp As DataRow = VitalsRow("SBP", "120", "SBP_PANIC_MIN", "90", "SBP_PANIC_MAX", "140", "DBP", "80")
        Assert.Contains("<td>  <b> 120 / 80 mm Hg </b>", EMR_OPConsultation.EMRVitalswithPanicDataColorIndication(dBp))
        ' The inpatient builder writes the same reading in a centred cell without the unit.
        Assert.Contains("style='text-align:center'> 120 / 80</td>", EMR_OPConsultation.EMRIPVitalswithPanicDataColorIndication(dBp))
    End Sub

    <Fact>
    Public Sub OpVitalsDropBsaAndWaistForAnyCaller()
        Dim dRow As DataRow = VitalsRow("BSA", "1.8", "WAISTC", "80", "HIPC", "95")
        Dim sPage As String = EMR_OPConsultation.EMRVitalswithPanicDataColorIndication(dRow)
        Assert.Contains("BSA", sPage)
        Assert.Contains("Waist Circum", sPage)

        ' With a caller value given, here "EMR", the BSA and waist rows are dropped while the hip
        ' row stays.
        Dim sCaller As String = EMR_OPConsultation.EMRVitalswithPanicDataColorIndication(dRow, "EMR")
        Assert.DoesNotContain("BSA", sCaller)
        Assert.DoesNotContain("Waist Circum", sCaller)
        Assert.Contains("Hip Circum", sCaller)
    End Sub

    <Fact>
    Public Sub MissingVitalColumnGivesEmptyAndALogLine()
        ' Each row lacks one column its builder reads: BMI for the outpatient builder and FHS for
        ' the inpatient one.
        Dim dOpRow As DataRow = VitalsRow("PULSE", "80", "BMI", Nothing)
        Dim dIpRow As DataRow = VitalsRow("PULSE", "80", "FHS", Nothing)
        ' Today's log under the test output folder is deleted so the lines checked below come from
        ' this run.
        Dim sLog As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs", "EMR_" & Date.Now.ToString("yyyyMMdd") & ".log")
        If File.Exists(sLog) Then File.Delete(sLog)
        ' The catch logs the request's URL.
        HttpContext.Current = New HttpContext(New HttpRequest("", "http://localhost/EMR/OPConsultation.aspx", "pt_no=7"), New HttpResponse(New StringWriter()))
        Try
            Assert.Equal("", EMR_OPConsultation.EMRVitalswithPanicDataColorIndication(dOpRow))
            Assert.Equal("", EMR_OPConsultation.EMRIPVitalswithPanicDataColorIndication(dIpRow))
        Finally
            ' The context is cleared so no later test sees this request.
            HttpContext.Current = Nothing
        End Try
        Dim sLogged As String = File.ReadAllText(sLog)
        Assert.Contains("Method : EMRVitalswithPanicDataColorIndication , Exception: Column 'BMI' does not belong to table", sLogged)
        Assert.Contains("Method : EMRIPVitalswithPanicDataColorIndication , Exception: Column 'FHS' does not belong to table", sLogged)
        Assert.Contains("Exception Path : /EMR/OPConsultation.aspx?pt_no=7", sLogged)
    End Sub

    <Fact>
    Public Sub IpVitalsCellsDependOnCaller()
        Dim dRow As DataRow = VitalsRow("VTN_HEIGHT", "170", "RBS", "140", "VTN_APGAR", "9", "BowelWash", "Done")
        Dim sPage As String = EMR_OPConsultation.EMRIPVitalswithPanicDataColorIndication(dRow)
        ' With no caller, the inpatient row has 17 cells and shows height and bowel wash but not
        ' RBS; "Nursing" gives 13 cells and shows RBS instead.
        Assert.Equal(17, CountCells(sPage))
        Assert.Contains("170", sPage)
        Assert.Contains("Done", sPage)
        Assert.DoesNotContain("140", sPage)

        Dim sCaller As String = EMR_OPConsultation.EMRIPVitalswithPanicDataColorIndication(dRow, "Nursing")
        Assert.Equal(13, CountCells(sCaller))
        Assert.Contains("140", sCaller)
        Assert.DoesNotContain("170", sCaller)
        Assert.DoesNotContain("Done", sCaller)
    End Sub

    <Fact>
    Public Sub TemperatureFollowsTheHospitalUnit()
        ' The row holds both TEMPERATURE and FarenHeat, so the unit in the settings decides which
        ' one the inpatient builder shows.
        Dim dRow As DataRow = VitalsRow("TEMPERATURE", "38.5", "FarenHeat", "101.3")
        WithSettings("F", True, "http://localhost/pacs?", "Format-4",
                     Sub()
                         Assert.Contains("101.3", EMR_OPConsultation.EMRIPVitalswithPanicDataColorIndication(dRow))
                         Assert.DoesNotContain("38.5", EMR_OPConsultation.EMRIPVitalswithPanicDataColorIndication(dRow))
                         ' The outpatient builder keeps the TEMPERATURE value and changes only its
                         ' unit label.
                         Assert.Contains("38.5<sup> O</sup> F", EMR_OPConsultation.EMRVitalswithPanicDataColorIndication(dRow))
                     End Sub)
        WithSettings("C", True, "http://localhost/pacs?", "Format-4",
                     Sub()
                         Assert.Contains("38.5", EMR_OPConsultation.EMRIPVitalswithPanicDataColorIndication(dRow))
                         Assert.DoesNotContain("101.3", EMR_OPConsultation.EMRIPVitalswithPanicDataColorIndication(dRow))
                         Assert.Contains("38.5<sup> O</sup> C", EMR_OPConsultation.EMRVitalswithPanicDataColorIndication(dRow))
                     End Sub)
    End Sub

    ''' <summary>
    ''' Counts "&lt;td" openings: n of them split the text into n + 1 pieces, so
    ''' "&lt;td&gt;a&lt;/td&gt;&lt;td&gt;b&lt;/td&gt;" gives 3 pieces and a count of 2.
    ''' </summary>
    Private Function CountCells(ByVal sHtml As String) As Integer
        Return sHtml.Split(New String() {"<td"}, StringSplitOptions.None).Length - 1
    End Function

End Class
