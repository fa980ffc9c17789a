''' <summary>
''' Calls the consultation page's shared functions directly, without the host. The tests cover the
''' ER medication and infusion tables built from rows that AddErVisit seeds, the password check in
''' SaveSign and the row it stores, the period-type names and the chart script. User codes in the
''' seeded rows become profile names, stored names are capitalised, and stored text is HTML-encoded
''' before it reaches a cell. Each test rewrites its own rows first, so the shared database gives
''' the same input on each run.
''' </summary>
Public Class PageTests

    <Fact>
    Public Sub ErMedicationsTableLooksUpUsers()
        AddErVisit(990001)
        Dim dEntry As Date
        Dim sUser As String = ""
        ' dEntry and sUser come back through ByRef arguments, set from the later of the visit's
        ' two medication rows.
        Dim sTable As String = EMR_OPConsultation.GetERMedicationsTable(990001, dEntry, sUser)
        Assert.Equal(New Date(2026, 12, 1, 9, 30, 0), dEntry)
        Assert.Equal("Later Nurse", sUser)
        Assert.Contains("<td style='text-align: left;'>01/12/2026 08:00:00</td><td style='text-align: left;'>Paracetamol Tablet</td>", sTable)
        ' The ordering doctor's stored lower-case name appears capitalised, and the checker and
        ' giver codes are replaced by their profile names.
        Assert.Contains("<td style='text-align: left;'>Dr First</td><td style='text-align: left;'>Checker Nurse</td><td style='text-align: left;'>Giver Nurse</td>", sTable)
        ' An unknown checker gives an empty cell.
        Assert.Contains("<td>&nbsp;</td><td style='text-align: left;'>Giver Nurse</td>", sTable)
        ' Stored text is encoded.
        Assert.Contains("<td style='text-align: left;'>Sodium Chloride &lt; 1%</td>", sTable)
        ' A visit with no rows gives an empty string; the two output arguments can be left out.
        Assert.Equal("", EMR_OPConsultation.GetERMedicationsTable(990002))
    End Sub

    <Fact>
    Public Sub ErInfusionTableLooksUpUsers()
        AddErVisit(990003)
        Dim sTable As String = EMR_OPConsultation.GetERInfusionTable(990003)
        Assert.Contains("<td style='text-align: left;'>01/12/2026 10:00:00</td><td style='text-align: left;'>Normal Saline</td>", sTable)
        ' Infusion rows put the giver before the checker, the reverse of the medication table.
        Assert.Contains("<td style='text-align: left;'>Giver Nurse</td><td style='text-align: left;'>Checker Nurse</td></tr>", sTable)
        Assert.Contains("<td style='text-align: left;'>KCl &lt; 20 mmol</td>", sTable)
        Assert.Equal("", EMR_OPConsultation.GetERInfusionTable(990004))
    End Sub

    <Fact>
    Public Sub SaveSignChecksTheDoctorsPassword()
        AddUser("TDOC", "Test Doctor", "right")
        Dim oParams As New Dictionary(Of String, String) From {{"pt_no", "P1"}, {"VisitNo", "V1"}, {"DoCode", "TDOC"}, {"CvSlNo", "3"}, {"password", "wrong"}}
        Assert.Equal("N", EMR_OPConsultation.SaveSign(oParams))
        oParams("password") = "right"
        Assert.Equal("Y", EMR_OPConsultation.SaveSign(oParams))
        Dim dTb As DataTable = Db.GetDataTable("SELECT PT_NO, VISIT_NO, CV_SL_NO FROM CONSULTATION_SIGN WHERE DO_CODE = 'TDOC'")
        ' Only the call with the right password stored a row.
        Assert.Equal(1, dTb.Rows.Count)
        Assert.Equal({"P1", "V1", "3"}, dTb.Rows(0).ItemArray)
    End Sub

    <Fact>
    Public Sub PeriodTypeNames()
        Assert.Equal("Days", EMR_OPConsultation.GetPeriodType(Cylaza.Mediware.CAS.Core.EMRItemDto.PeriodTypes.Days))
        Assert.Equal("Weeks", EMR_OPConsultation.GetPeriodType(Cylaza.Mediware.CAS.Core.EMRItemDto.PeriodTypes.Weeks))
        Assert.Equal("Hours", EMR_OPConsultation.GetPeriodType(Cylaza.Mediware.CAS.Core.EMRItemDto.PeriodTypes.Hours))
        Assert.Equal("Months", EMR_OPConsultation.GetPeriodType(Cylaza.Mediware.CAS.Core.EMRItemDto.PeriodTypes.Months))
        Assert.Equal("Years", EMR_OPConsultation.GetPeriodType(Cylaza.Mediware.CAS.Core.EMRItemDto.PeriodTypes.Years))
        ' A value outside the enum gives an empty name.
        Assert.Equal("", EMR_OPConsultation.GetPeriodType(CType(99, Cylaza.Mediware.CAS.Core.EMRItemDto.PeriodTypes)))
    End Sub

    <Fact>
    Public Sub ChartScriptRendersIntoTheDiv()
        Dim sChart As String = EMR_OPConsultation.GetChart("Line", "400", "300", "divChart", "<chart/>")
        Assert.Contains("new FusionCharts('Line', 'ChartId_flash', '400', '300', '0', '1');", sChart)
        Assert.Contains("chart.setXMLData( ""<chart/>"" );chart.render('divChart');", sChart)
    End Sub

End Class
