Imports System.Web.Services
Imports System.Web.Script.Serialization
Imports System.Web.UI

Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Web.Configuration
Imports System.Web.HttpCachePolicy
Imports System.IO

Partial Class EMR_OPConsultation
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Builds one visit's ER medications as an HTML table string and returns, through the ByRef
    ''' parameters, the newest EditTime and a user name. A key of zero or less, or a visit with no
    ''' rows, returns an empty string and leaves both ByRef values as they were passed.
    ''' EMR.AddSection drops a section when it receives that empty string.
    ''' </summary>
    Public Shared Function GetERMedicationsTable(ByVal nOpnKey As Long, Optional ByRef _EntryDate As Date = #12:00:00 AM#, Optional ByRef UserName As String = "") As String
        Dim oPrDB As New PrescriptionBLL
        Dim sTable As String
        sTable = ""

        If nOpnKey > 0 Then
            Dim dTb As DataTable
            dTb = oPrDB.LoadERMedications(nOpnKey)
            If dTb.Rows.Count > 0 Then
                ' Compute takes the maximum over all rows, so _EntryDate is the latest edit
                ' whatever the row order. The result is DBNull only when every EditTime is null.
                Dim oMaxEditTime As Object = dTb.Compute("MAX(EditTime)", "")
                If Not IsDBNull(oMaxEditTime) Then _EntryDate = oMaxEditTime
                ' UserName comes from the first row in the query's order (EditTime descending),
                ' not from the row whose time was picked above. DataTable column lookup ignores
                ' case, so USERNAME finds the UserName column.
                If Not IsDBNull(dTb.Rows(0).Item("USERNAME")) Then UserName = dTb.Rows(0).Item("USERNAME").ToString()
                sTable = "<table width='100%' class='TableData FS11 TableDataHover' align='center' cellpadding='0' cellspacing='1'>"
                sTable &= " <tr>"
                ' Header order must match the cell order in the loop below. The Order Time column
                ' shows EditTime, and the Schedule Time column shows OrderTime.
                sTable &= "<th style='text-align: left;' class='TableHead'>Order Time </th>"
                sTable &= "<th style='text-align: left;' class='TableHead'>Medication</th>"
                sTable &= "<th style='text-align: left;' class='TableHead'>Schedule Time </th>"
                sTable &= "<th style='text-align: left;' class='TableHead'>Dose</th>"
                sTable &= "<th style='text-align: left;' class='TableHead'>Unit</th>"
                sTable &= "<th style='text-align: left;' class='TableHead'>Route</th>"
                sTable &= "<th style='text-align: left;' class='TableHead'>Ordered by</th>"
                sTable &= "<th style='text-align: left;' class='TableHead'>Checked by/ ID #</th>"
                sTable &= "<th style='text-align: left;' class='TableHead'>Given by RN/ ID#</th>"
                sTable &= "<th style='text-align: left;' class='TableHead'>Time given</th>"
                sTable &= "</tr>"
                ' Each row writes exactly ten cells and puts a non-breaking space where a value is
                ' null or cannot be resolved, so the columns stay aligned with the ten headers.
                For Each drow As DataRow In dTb.Rows
                    sTable &= "<tr>"
                    If Not IsDBNull(drow("EditTime")) Then
                        ' The invariant culture fixes the text as day/month/year with a 24-hour
                        ' time, whatever the server's culture is.
                        sTable &= "<td style='text-align: left;'>" & CDate(drow("EditTime")).ToString("dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "</td>"
                    Else
                        sTable &= "<td>&nbsp;</td>"
                    End If
                    If Not IsDBNull(drow("FullMedicineName")) Then
                        ' The name is put into proper case before it is encoded. For example,
                        ' PARACETAMOL 500MG becomes Paracetamol 500mg.
                        sTable &= "<td style='text-align: left;'>" & System.Web.HttpUtility.HtmlEncode(StrConv(drow("FullMedicineName").ToString(), VbStrConv.ProperCase)) & "</td>"
                    Else
                        sTable &= "<td>&nbsp;</td>"
                    End If

                    If Not IsDBNull(drow("OrderTime")) Then
                        sTable &= "<td style='text-align: left;'>" & System.Web.HttpUtility.HtmlEncode(drow("OrderTime").ToString()) & "</td>"
                    Else
                        sTable &= "<td>&nbsp;</td>"
                    End If

                    If Not IsDBNull(drow("Dosage")) Then
                        sTable &= "<td style='text-align: left;'>" & System.Web.HttpUtility.HtmlEncode(drow("Dosage").ToString()) & "</td>"
                    Else
                        sTable &= "<td>&nbsp;</td>"
                    End If
                    If Not IsDBNull(drow("UOM")) Then
                        sTable &= "<td style='text-align: left;'>" & System.Web.HttpUtility.HtmlEncode(drow("UOM").ToString()) & "</td>"
                    Else
                        sTable &= "<td>&nbsp;</td>"
                    End If

                    If Not IsDBNull(drow("Route")) Then
                        sTable &= "<td style='text-align: left;'>" & System.Web.HttpUtility.HtmlEncode(drow("Route").ToString()) & "</td>"
                    Else
                        sTable &= "<td>&nbsp;</td>"
                    End If
                    If Not IsDBNull(drow("OrderedDoc")) Then
                        sTable &= "<td style='text-align: left;'>" & System.Web.HttpUtility.HtmlEncode(StrConv(drow("OrderedDoc").ToString(), VbStrConv.ProperCase)) & "</td>"
                    Else
                        sTable &= "<td>&nbsp;</td>"
                    End If
                    ' CheckedBy and GivenBy hold user codes, and each one is looked up in
                    ' USER_PROFILE to show the user's name. A table of n rows therefore runs up to
                    ' 2n extra queries.
                    Dim oUserProfileBLL = New UserProfileBLL
                    Dim tbData As DataTable
                    If Not IsDBNull(drow("CheckedBy")) Then
                        ' The code is trimmed and each single quote is doubled before it goes into
                        ' the condition as an SQL string literal. For example, O'NEIL becomes
                        ' 'O''NEIL'.
                        tbData = oUserProfileBLL.GetDatatable("A.US_CODE = '" & drow("CheckedBy").Trim().Replace("'", "''") & "'")
                        ' A code with no matching profile gives an empty cell, not the raw code.
                        If tbData.Rows.Count > 0 Then
                            sTable &= "<td style='text-align: left;'>" & System.Web.HttpUtility.HtmlEncode(tbData.Rows(0).Item("UserName").ToString()) & "</td>"
                        Else
                            sTable &= "<td>&nbsp;</td>"
                        End If
                    Else
                        sTable &= "<td>&nbsp;</td>"
                    End If
                    If Not IsDBNull(drow("GivenBy")) Then
                        tbData = oUserProfileBLL.GetDatatable("A.US_CODE = '" & drow("GivenBy").Trim().Replace("'", "''") & "'")
                        If tbData.Rows.Count > 0 Then
                            sTable &= "<td style='text-align: left;'>" & System.Web.HttpUtility.HtmlEncode(tbData.Rows(0).Item("UserName").ToString()) & "</td>"
                        Else
                            sTable &= "<td>&nbsp;</td>"
                        End If
                    Else
                        sTable &= "<td>&nbsp;</td>"
                    End If
                    If Not IsDBNull(drow("GivenTime")) Then
                        sTable &= "<td style='text-align: left;'>" & System.Web.HttpUtility.HtmlEncode(drow("GivenTime").ToString()) & "</td>"
                    Else
                        sTable &= "<td>&nbsp;</td>"
                    End If

                    sTable &= "</tr>"

                Next
                sTable &= "</table>"
            End If
        End If
        Return sTable
    End Function
    ''' <summary>
    ''' Builds the ER infusions table in the same way as the medications table, with the same
    ''' empty-string rules. Unlike that method, it never assigns _EntryDate or UserName, so the
    ''' caller gets back the values it passed. Because EMR.GetPageData resets the date before this
    ''' call, the infusion section's EntryDate comes out empty.
    ''' </summary>
    Public Shared Function GetERInfusionTable(ByVal nOpnKey As Long, Optional ByRef _EntryDate As Date = #12:00:00 AM#, Optional ByRef UserName As String = "") As String
        Dim oPrDB As New PrescriptionBLL
        Dim sTable As String
        sTable = ""
        If nOpnKey > 0 Then
            Dim dTb As DataTable
            dTb = oPrDB.LoadERInfusions(nOpnKey)
            If dTb.Rows.Count > 0 Then


                sTable = "<table width='100%' class='TableData FS11 TableDataHover' align='center' cellpadding='0' cellspacing='1'>"
                sTable &= " <tr>"
                ' As in the medications table, Order Time shows EditTime and Schedule Time shows
                ' OrderTime. The ten headers match the ten cells written for each row.
                sTable &= "<th style='text-align: left;' class='TableHead'>Order Time</th>"
                sTable &= "<th style='text-align: left;' class='TableHead'>Fluid Type</th>"
                sTable &= "<th style='text-align: left;' class='TableHead'>Schedule Time</th>"
                sTable &= "<th style='text-align: left;' class='TableHead'>INF. Time</th>"
                sTable &= "<th style='text-align: left;' class='TableHead'>Additives</th>"
                sTable &= "<th style='text-align: left;' class='TableHead'>Doctor</th>"
                sTable &= "<th style='text-align: left;' class='TableHead'>Start Time</th>"
                sTable &= "<th style='text-align: left;' class='TableHead'>End Time</th>"
                sTable &= "<th style='text-align: left;' class='TableHead'>Given by</th>"
                sTable &= "<th style='text-align: left;' class='TableHead'>Reviewed By</th>"
                sTable &= "</tr>"
                For Each drow As DataRow In dTb.Rows
                    sTable &= "<tr>"
                    If Not IsDBNull(drow("EditTime")) Then
                        sTable &= "<td style='text-align: left;'>" & CDate(drow("EditTime")).ToString("dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "</td>"
                    Else
                        sTable &= "<td>&nbsp;</td>"
                    End If
                    ' The infusion columns are encoded exactly as stored, without the proper-case
                    ' step the medications table applies.
                    If Not IsDBNull(drow("FluidName")) Then
                        sTable &= "<td style='text-align: left;'>" & System.Web.HttpUtility.HtmlEncode(drow("FluidName").ToString()) & "</td>"
                    Else
                        sTable &= "<td>&nbsp;</td>"
                    End If

                    If Not IsDBNull(drow("OrderTime")) Then
                        sTable &= "<td style='text-align: left;'>" & System.Web.HttpUtility.HtmlEncode(drow("OrderTime").ToString()) & "</td>"
                    Else
                        sTable &= "<td>&nbsp;</td>"
                    End If

                    If Not IsDBNull(drow("InfTime")) Then
                        sTable &= "<td style='text-align: left;'>" & System.Web.HttpUtility.HtmlEncode(drow("InfTime").ToString()) & "</td>"
                    Else
                        sTable &= "<td>&nbsp;</td>"
                    End If


                    If Not IsDBNull(drow("Additives")) Then
                        sTable &= "<td style='text-align: left;'>" & System.Web.HttpUtility.HtmlEncode(drow("Additives").ToString()) & "</td>"
                    Else
                        sTable &= "<td>&nbsp;</td>"
                    End If

                    If Not IsDBNull(drow("OrderedDRName")) Then
                        sTable &= "<td style='text-align: left;'>" & System.Web.HttpUtility.HtmlEncode(drow("OrderedDRName").ToString()) & "</td>"
                    Else
                        sTable &= "<td>&nbsp;</td>"
                    End If
                    If Not IsDBNull(drow("StartTime")) Then
                        sTable &= "<td style='text-align: left;'>" & System.Web.HttpUtility.HtmlEncode(drow("StartTime").ToString()) & "</td>"
                    Else
                        sTable &= "<td>&nbsp;</td>"
                    End If

                    If Not IsDBNull(drow("EndTime")) Then
                        sTable &= "<td style='text-align: left;'>" & System.Web.HttpUtility.HtmlEncode(drow("EndTime").ToString()) & "</td>"
                    Else
                        sTable &= "<td>&nbsp;</td>"
                    End If
                    Dim oUserProfileBLL = New UserProfileBLL
                    Dim tbData As DataTable
                    ' GivenBy comes before CheckedBy here, the reverse of the medications table,
                    ' to match the Given by and Reviewed By headers.
                    If Not IsDBNull(drow("GivenBy")) Then
                        tbData = oUserProfileBLL.GetDatatable("A.US_CODE = '" & drow("GivenBy").Trim().Replace("'", "''") & "'")
                        If tbData.Rows.Count > 0 Then
                            sTable &= "<td style='text-align: left;'>" & System.Web.HttpUtility.HtmlEncode(tbData.Rows(0).Item("UserName").ToString()) & "</td>"
                        Else
                            sTable &= "<td>&nbsp;</td>"
                        End If
                    Else
                        sTable &= "<td>&nbsp;</td>"
                    End If

                    If Not IsDBNull(drow("CheckedBy")) Then
                        tbData = oUserProfileBLL.GetDatatable("A.US_CODE = '" & drow("CheckedBy").Trim().Replace("'", "''") & "'")
                        If tbData.Rows.Count > 0 Then
                            sTable &= "<td style='text-align: left;'>" & System.Web.HttpUtility.HtmlEncode(tbData.Rows(0).Item("UserName").ToString()) & "</td>"
                        Else
                            sTable &= "<td>&nbsp;</td>"
                        End If
                    Else
                        sTable &= "<td>&nbsp;</td>"
                    End If
                    sTable &= "</tr>"

                Next
                sTable &= "</table>"
            End If
        End If
        Return sTable
    End Function

    ''' <summary>
    ''' Returns a script block that renders a FusionCharts chart into the element sDivId with the
    ''' JavaScript renderer. Any chart already registered under the fixed id ChartId_flash is
    ''' disposed first, so a second call replaces the first chart instead of clashing with its id.
    ''' </summary>
    Public Shared Function GetChart(sChartType As String, sWidth As String, sHeight As String, sDivId As String, sXml As String) As String
        Dim strChart As String = ""

        strChart = "<script type='text/javascript'>  "
        strChart = strChart & "FusionCharts.setCurrentRenderer('javascript');"
        strChart = strChart & "if (FusionCharts('ChartId_flash')) FusionCharts('ChartId_flash').dispose();"
        ' The type, width and height are inserted as they are into single-quoted JavaScript
        ' strings, so they must contain no single quote.
        strChart = strChart & "var chart = new FusionCharts('" & sChartType & "', 'ChartId_flash', '" & sWidth & "', '" & sHeight & "', '0', '1');"

        ' sXml sits between double quotes in the script, so the XML must use single quotes for its
        ' attributes and must not contain an unescaped double quote.
        strChart = strChart & "chart.setXMLData( """ & sXml & """ );"
        strChart = strChart & "chart.render('" & sDivId & "');"
        strChart = strChart & "</script>"
        Return strChart

    End Function

    ''' <summary>
    ''' Registers Script on the page through the ScriptManager, so it is also emitted during partial
    ''' postbacks. The key joins the current time, to the second, with a random number. Two calls in
    ''' the same second therefore get different keys, and the second call is not dropped as a
    ''' duplicate of the first.
    ''' </summary>
    Private Sub RunScript(Script As String, Optional addScriptTag As Boolean = False)
        ' 1. scriptTag Or Not
        If addScriptTag Then
            ' addScriptTag only defers the code to jQuery's document-ready handler. The
            ' surrounding script element always comes from the True passed to
            ' RegisterClientScriptBlock.
            Script = "$(document).ready(function() {   " + Script + "});"
        End If
        ' Show it on front end
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), Date.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)

    End Sub
    ''' <summary>
    ''' Page method called from the client with a dictionary holding pt_no. It returns "N" when the
    ''' PACS button is off, nobody is signed in, or anything throws, including a missing pt_no key.
    ''' It returns an empty string when PacsLink is blank, and otherwise the HTML of an anchor
    ''' styled as a button.
    ''' </summary>
    <WebMethod(EnableSession:=True)>
    Public Shared Function CallPacsLink(ByVal paramdata As Dictionary(Of String, String)) As String
        Dim settingsBll As New SettingsBLL
        Dim oSettingValue As HospitalSettingsDto
        Dim sPacs As String = ""
        Dim sPacsResult As String = ""

        Try
            ' The settings are read from the database again on every call, so a changed link takes
            ' effect without a restart.
            oSettingValue = settingsBll.GetHospitalSettings
            ' The link can carry the PACS user and password, so only a signed-in session gets it.
            If oSettingValue.EnablePACSButton = True AndAlso Convert.ToString(HttpContext.Current.Session("UserCode")) <> "" Then
                If oSettingValue.PacsLink.Trim.Length > 0 Then


                    If oSettingValue.PacsLinkFormat = "Format-4" Then
                        ' Format-4 appends query parameters straight onto PacsLink, so the stored
                        ' link has to end ready for them, for example with ? or &. Val keeps only
                        ' the leading number of pt_no: 00123 gives 123, and a value that starts
                        ' with a letter gives 0.
                        sPacs = oSettingValue.PacsLink & "PatientID=" & Val(paramdata("pt_no")) & "&Username=" & oSettingValue.PacsUserName & "&Password=" & oSettingValue.PacsPassword
                        ' The whole URL is attribute-encoded for the href. A link starting with
                        ' http, in any letter case, opens in a new tab, and any other link opens
                        ' in place.
                        sPacsResult = "<a href='" + System.Web.HttpUtility.HtmlAttributeEncode(sPacs) & "' " & IIf(Strings.Left(sPacs, 4).ToLower = "http", " target='_blank' ", "") & " class='NewButton' style='color: black;text-decoration: none;padding: 4px;'>" & "PACS Result View" & "</a>"
                    Else
                        ' Every other format appends the trimmed patient number, percent-encoded.
                        ' For example, AB 12 becomes AB%2012.
                        sPacs = oSettingValue.PacsLink + Uri.EscapeDataString(paramdata("pt_no").ToString.Trim)
                        sPacsResult = "<a href='" + System.Web.HttpUtility.HtmlAttributeEncode(sPacs) & "' " & IIf(Strings.Left(sPacs, 4).ToLower = "http", " target='_blank' ", "") & " class='NewButton' style='color: black;text-decoration: none;padding: 4px;'>" & "PACS Result View" & "</a>"
                    End If

                End If
            Else
                Return "N"
            End If
            ' sPacsResult is still empty here when PacsLink was blank, so the client gets no link
            ' rather than "N".
            Return sPacsResult
        Catch ex As Exception
            Dim oGenFunction As New GenFunction
            ' The log text includes the request URL from HttpContext.Current. If the logging call
            ' itself throws, that exception leaves this method instead of producing "N".
            oGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex)
            Return "N"
        End Try
    End Function

    ''' <summary>
    ''' Page method that records a doctor's signature through OpConsultBLL.SaveSign, passing pt_no,
    ''' VisitNo, DoCode, CvSlNo and password from paramData in that order. It returns "Y" only when
    ''' a row was inserted. A password that does not match the DoCode profile gives "N", and so does
    ''' any exception, such as a missing key, once it has been logged.
    ''' </summary>
    <WebMethod()>
    Public Shared Function SaveSign(ByVal paramData As Dictionary(Of String, String)) As String
        Dim oBll As New OpConsultBLL
        ' sResult starts as "N" so that the catch block still returns "N" when the call fails
        ' before sResult is assigned.
        Dim sResult As String = "N"
        Try
            sResult = oBll.SaveSign(paramData("pt_no"), paramData("VisitNo"),
                                    paramData("DoCode"), paramData("CvSlNo"), paramData("password"))
            Return sResult
        Catch ex As Exception
            Dim oGenFunction As New GenFunction
            oGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex)
            Return sResult
        End Try
    End Function

End Class
