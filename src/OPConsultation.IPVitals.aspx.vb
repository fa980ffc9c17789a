' Turns one data row of inpatient vital readings into a run of HTML table cells for a vitals grid.
' A reading is colored red when it lies outside the panic range stored beside it in the same row.
' The single shared function reads hospital settings to choose the temperature column, then
' appends cells in a fixed column order to one StringBuilder and returns the joined markup. The
' optional caller tag changes which columns are emitted, so the surrounding table header has to
' follow the same order and the same choice. Any exception is logged and makes the whole result an
' empty string.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Web
Imports System.IO
Imports System.Web.Services
Imports System.Text
Imports System.Web.HttpContext
Imports System.Web.Script.Serialization
Imports System.Web.Script.Services
Imports System.Reflection

Partial Class EMR_OPConsultation

    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Returns only the cells for one row, with no enclosing tr, so the caller wraps them. Every
    ''' named column must exist in the row's table, including each PANIC_MIN and PANIC_MAX pair. A
    ''' missing one raises inside the Try and yields an empty string. With callFrom empty the row
    ''' gets height, head circumference, Apgar, abdominal girth and bowel wash cells. With any other
    ''' value it gets a single RBS cell instead of those.
    ''' </summary>
    Public Shared Function EMRIPVitalswithPanicDataColorIndication(ByVal dtRow As DataRow, Optional ByVal callFrom As String = "") As String
        ' Used only by the Catch block, for logging.
        Dim gn As New GenFunction
        ' Collects every cell in order; AppendLine adds a line break after each fragment, which is
        ' only whitespace in the rendered table.
        Dim strData As New StringBuilder("")
        Try
            Dim _HospitalSetting As Cylaza.Mediware.CAS.Core.HospitalSettingsDto
            Dim objSettingBLL As New Cylaza.Mediware.CAS.Domain.SettingsBLL
            ' Settings are fetched on every call, before the null-row check, so a grid of N rows
            ' fetches them N times; only DefaultUnitOfTemp is read from them.
            _HospitalSetting = objSettingBLL.GetHospitalSettings

            ' A Nothing row produces no cells and returns an empty string instead of raising.
            If Not dtRow Is Nothing Then

                'Blood Pressure Start'
                Dim sbpFound As Integer = If((Not IsDBNull(dtRow("SBP"))) AndAlso Val(dtRow("SBP")) > 0 AndAlso Val(dtRow("SBP_PANIC_MIN")) > 0 AndAlso Val(dtRow("SBP_PANIC_MAX")) > 0, 1, 0)
                ' Either reading passing its own check turns on the combined test below. That test
                ' compares each reading that passed against its own limits in a single condition.
                Dim dbpFound As Integer = If((Not IsDBNull(dtRow("DBP"))) AndAlso Val(dtRow("DBP")) > 0 AndAlso Val(dtRow("DBP_PANIC_MIN")) > 0 AndAlso Val(dtRow("DBP_PANIC_MAX")) > 0, 1, 0)

                ' sbpFound and dbpFound are 0 or 1, so the bitwise Or is nonzero, and therefore
                ' True, when at least one reading has a positive value and both of its limits are
                ' positive.
                If (sbpFound Or dbpFound) Then
                    ' Comparisons are strict, so a reading equal to a limit stays uncolored.
                    ' Example: SBP 190 with limits 90 and 180, and DBP 80 with limits 60 and 110,
                    ' makes the cell red and shows 190 / 80, because SBP alone is above its
                    ' maximum.
                    If ((sbpFound = 1 AndAlso ((Val(dtRow("SBP")) < Val(dtRow("SBP_PANIC_MIN"))) Or (Val(dtRow("SBP")) > Val(dtRow("SBP_PANIC_MAX"))))) Or (dbpFound = 1 AndAlso ((Val(dtRow("DBP")) < Val(dtRow("DBP_PANIC_MIN"))) Or (Val(dtRow("DBP")) > Val(dtRow("DBP_PANIC_MAX")))))) Then
                        ' The cell text is SBP and DBP joined by a slash, and it is filled only
                        ' when SBP is nonzero; a row with DBP but no SBP therefore shows no
                        ' pressure.
                        strData.AppendLine("<td class='TableData Hidevitalcol flagclass' style='text-align:center;color:red;'> " & If(Val(dtRow("SBP")) <> 0, dtRow("SBP") & " / " & dtRow("DBP") & "</td>", ""))
                    Else
                        strData.AppendLine("<td class='TableData Hidevitalcol flagclass' style='text-align:center'> " & If(Val(dtRow("SBP")) <> 0, dtRow("SBP") & " / " & dtRow("DBP") & "</td>", ""))
                    End If
                Else
                    ' Reached when neither reading qualifies for the check, for example when a
                    ' limit is zero, so the pressure is shown without color.
                    strData.AppendLine("<td class='TableData Hidevitalcol flagclass' style='text-align:center'> " & If(Val(dtRow("SBP")) <> 0, dtRow("SBP") & " / " & dtRow("DBP") & "</td>", ""))
                End If
                'Blood Pressure End'

                'Pulse Start'
                If Not IsDBNull(dtRow("Pulse")) AndAlso Val(dtRow("Pulse")) > 0 AndAlso Val(dtRow("PULSE_PANIC_MIN")) > 0 AndAlso Val(dtRow("PULSE_PANIC_MAX")) > 0 Then
                    ' Val turns text it cannot read as a number into 0, so a non-numeric pulse or
                    ' limit fails the guard above and falls into the uncolored branch. Example:
                    ' pulse 130 with limits 50 and 120 is red, while pulse 120 with the same
                    ' limits is not.
                    If ((Val(dtRow("Pulse")) < Val(dtRow("PULSE_PANIC_MIN"))) Or (Val(dtRow("Pulse")) > Val(dtRow("PULSE_PANIC_MAX")))) Then
                        strData.AppendLine("<td class='TableData' style='text-align:center;color:red;'> " & If(Val(dtRow("Pulse")) <> 0, dtRow("Pulse") & "</td>", ""))
                    Else
                        strData.AppendLine("<td class='TableData' style='text-align:center'> " & If(Val(dtRow("Pulse")) <> 0, dtRow("Pulse") & "</td>", ""))
                    End If
                Else
                    ' A PULSE_PANIC_MIN or PULSE_PANIC_MAX of 0 turns off coloring for pulse,
                    ' however extreme the reading.
                    strData.AppendLine("<td class='TableData' style='text-align:center'> " & If(Val(dtRow("Pulse")) <> 0, dtRow("Pulse") & "</td>", ""))
                End If
                'Pulse End'

                'Temperature Start'
                If _HospitalSetting.DefaultUnitOfTemp = "F" Then
                    ' When the hospital's default unit is F, the FarenHeat column is shown and
                    ' checked; any other unit value uses the Temperature column. Both branches
                    ' compare against the same TEMP_PANIC_MIN and TEMP_PANIC_MAX with no
                    ' conversion, so the limits are used as they are stored for whichever column
                    ' is shown.
                    If (Not IsDBNull(dtRow("FarenHeat"))) AndAlso Val(dtRow("FarenHeat")) > 0 AndAlso Val(dtRow("TEMP_PANIC_MIN")) > 0 AndAlso Val(dtRow("TEMP_PANIC_MAX")) > 0 Then
                        If ((Val(dtRow("FarenHeat")) < Val(dtRow("TEMP_PANIC_MIN"))) Or (Val(dtRow("FarenHeat")) > Val(dtRow("TEMP_PANIC_MAX")))) Then
                            strData.AppendLine("<td class='TableData' style='text-align:center;color:red;'> " & If(Val(dtRow("FarenHeat")) <> 0, dtRow("FarenHeat") & "</td>", ""))
                        Else
                            strData.AppendLine("<td class='TableData' style='text-align:center'> " & If(Val(dtRow("FarenHeat")) <> 0, dtRow("FarenHeat") & "</td>", ""))
                        End If
                    Else
                        strData.AppendLine("<td class='TableData' style='text-align:center'> " & If(Val(dtRow("FarenHeat")) <> 0, dtRow("FarenHeat") & "</td>", ""))
                    End If
                Else
                    ' Same rule as the F branch, applied to the Temperature column; a reading of 0
                    ' leaves the cell text empty.
                    If (Not IsDBNull(dtRow("Temperature"))) AndAlso Val(dtRow("Temperature")) > 0 AndAlso Val(dtRow("TEMP_PANIC_MIN")) > 0 AndAlso Val(dtRow("TEMP_PANIC_MAX")) > 0 Then
                        If (Val(dtRow("Temperature")) < Val(dtRow("TEMP_PANIC_MIN"))) Or (Val(dtRow("Temperature")) > Val(dtRow("TEMP_PANIC_MAX"))) Then
                            strData.AppendLine("<td class='TableData' style='text-align:center;color:red;'> " & If(Val(dtRow("Temperature")) <> 0, dtRow("Temperature") & "</td>", ""))
                        Else
                            strData.AppendLine("<td class='TableData' style='text-align:center'> " & If(Val(dtRow("Temperature")) <> 0, dtRow("Temperature") & "</td>", ""))
                        End If
                    Else
                        strData.AppendLine("<td class='TableData' style='text-align:center'> " & If(Val(dtRow("Temperature")) <> 0, dtRow("Temperature") & "</td>", ""))
                    End If
                End If
                'Temperature End'

                'Respiration Start'
                If (Not IsDBNull(dtRow("Respiration"))) AndAlso Val(dtRow("Respiration")) > 0 AndAlso Val(dtRow("RESP_PANIC_MIN")) > 0 AndAlso Val(dtRow("RESP_PANIC_MAX")) > 0 Then
                    ' Respiration follows the pulse pattern: it is red only when it lies strictly
                    ' outside a range whose two limits are both positive.
                    If (Val(dtRow("Respiration")) < Val(dtRow("RESP_PANIC_MIN"))) Or (Val(dtRow("Respiration")) > Val(dtRow("RESP_PANIC_MAX"))) Then
                        strData.AppendLine("<td class='TableData' style='text-align:center;color:red;'> " & If(Val(dtRow("Respiration")) <> 0, dtRow("Respiration") & "</td>", ""))
                    Else
                        strData.AppendLine("<td class='TableData' style='text-align:center'> " & If(Val(dtRow("Respiration")) <> 0, dtRow("Respiration") & "</td>", ""))
                    End If
                Else
                    strData.AppendLine("<td class='TableData' style='text-align:center'> " & If(Val(dtRow("Respiration")) <> 0, dtRow("Respiration") & "</td>", ""))
                End If
                'Respiration End'

                'Weight Start'
                If (Not IsDBNull(dtRow("VTN_WEIGHT"))) AndAlso Val(dtRow("VTN_WEIGHT")) > 0 AndAlso Val(dtRow("WEIGHT_PANIC_MIN")) > 0 AndAlso Val(dtRow("WEIGHT_PANIC_MAX")) > 0 Then
                    ' Weight uses the same pattern with the WEIGHT_PANIC limits; for example, 150
                    ' against a maximum of 140 is red.
                    If (Val(dtRow("VTN_WEIGHT")) < Val(dtRow("WEIGHT_PANIC_MIN"))) Or (Val(dtRow("VTN_WEIGHT")) > Val(dtRow("WEIGHT_PANIC_MAX"))) Then
                        strData.AppendLine("<td class='TableData' style='text-align:center;color:red;'> " & If(Val(dtRow("VTN_WEIGHT")) <> 0, dtRow("VTN_WEIGHT") & "</td>", ""))
                    Else
                        strData.AppendLine("<td class='TableData' style='text-align:center'> " & If(Val(dtRow("VTN_WEIGHT")) <> 0, dtRow("VTN_WEIGHT") & "</td>", ""))
                    End If
                Else
                    strData.AppendLine("<td class='TableData' style='text-align:center'> " & If(Val(dtRow("VTN_WEIGHT")) <> 0, dtRow("VTN_WEIGHT") & "</td>", ""))
                End If
                'Weight End'

                'HEIGHT Start'
                If callFrom = "" Then
                    ' Height is emitted only for the default caller. A caller that passes callFrom
                    ' gets no height cell, which moves every later column one place left.
                    If Not IsDBNull(dtRow("VTN_HEIGHT")) AndAlso Val(dtRow("VTN_HEIGHT")) > 0 AndAlso Val(dtRow("HEIGHT_PANIC_MIN")) > 0 AndAlso Val(dtRow("HEIGHT_PANIC_MAX")) > 0 Then
                        If (Val(dtRow("VTN_HEIGHT")) < Val(dtRow("HEIGHT_PANIC_MIN"))) Or (Val(dtRow("VTN_HEIGHT")) > Val(dtRow("HEIGHT_PANIC_MAX"))) Then
                            strData.AppendLine("<td class='TableData' style='text-align:center;color:red;'> " & If(Val(dtRow("VTN_HEIGHT")) <> 0, dtRow("VTN_HEIGHT") & "</td>", ""))
                        Else
                            strData.AppendLine("<td class='TableData' style='text-align:center'> " & If(Val(dtRow("VTN_HEIGHT")) <> 0, dtRow("VTN_HEIGHT") & "</td>", ""))
                        End If
                    Else
                        strData.AppendLine("<td class='TableData' style='text-align:center'> " & If(Val(dtRow("VTN_HEIGHT")) <> 0, dtRow("VTN_HEIGHT") & "</td>", ""))
                    End If
                End If
                'HEIGHT End'

                'Spo2 Start'
                If (Not IsDBNull(dtRow("SPO2"))) AndAlso Val(dtRow("SPO2")) > 0 AndAlso Val(dtRow("SPO2_PANIC_MIN")) > 0 AndAlso Val(dtRow("SPO2_PANIC_MAX")) > 0 Then
                    If (Val(dtRow("SPO2")) < Val(dtRow("SPO2_PANIC_MIN"))) Or (Val(dtRow("SPO2")) > Val(dtRow("SPO2_PANIC_MAX"))) Then
                        ' SpO2 carries the Hidevitalcol and flagclass classes, as the pressure
                        ' cell does, whereas pulse through height use only TableData. For example,
                        ' a reading of 88 against a minimum of 92 is red.
                        strData.AppendLine("<td class='TableData  Hidevitalcol flagclass' style='text-align:center;color:red;'> " & If(Val(dtRow("SPO2")) <> 0, dtRow("SPO2") & "</td>", ""))
                    Else
                        strData.AppendLine("<td class='TableData  Hidevitalcol flagclass' style='text-align:center'> " & If(Val(dtRow("SPO2")) <> 0, dtRow("SPO2") & "</td>", ""))
                    End If
                Else
                    strData.AppendLine("<td class='TableData  Hidevitalcol flagclass' style='text-align:center'> " & If(Val(dtRow("SPO2")) <> 0, dtRow("SPO2") & "</td>", ""))
                End If
                'Spo2 End'

                'PCO2 Start'
                strData.AppendLine("<td class='TableData Hidevitalcol flagclass'style='text-align:center'>")
                If Not IsDBNull(dtRow("PCO2")) Then
                    ' The value is appended as stored, with no numeric check, so any text in the
                    ' column appears unchanged.
                    strData.AppendLine(dtRow("PCO2"))
                End If
                strData.AppendLine("</td>")
                'PCO2 End'

                'CVP Start'
                strData.AppendLine("<td class='TableData Hidevitalcol flagclass' style='text-align:center'>")
                If Not IsDBNull(dtRow("CVP")) Then
                    strData.AppendLine(dtRow("CVP"))
                End If
                strData.AppendLine("</td>")
                'CVP End'

                'ETCO2 Start'
                strData.AppendLine("<td class='TableData Hidevitalcol flagclass' style='text-align:center'>")
                If Not IsDBNull(dtRow("ETCO2")) Then
                    strData.AppendLine(dtRow("ETCO2"))
                End If
                strData.AppendLine("</td>")
                'ETCO2 End'

                'HCO3 Start'
                strData.AppendLine("<td class='TableData Hidevitalcol flagclass' style='text-align:center'>")
                If Not IsDBNull(dtRow("HCO3")) Then
                    strData.AppendLine(dtRow("HCO3"))
                End If
                strData.AppendLine("</td>")
                'HCO3 End'

                'PH Start'
                strData.AppendLine("<td class='TableData Hidevitalcol flagclass' style='text-align:center'>")
                If Not IsDBNull(dtRow("PH")) Then
                    strData.AppendLine(dtRow("PH"))
                End If
                strData.AppendLine("</td>")
                'PH End'

                'FHS Start'
                strData.AppendLine("<td class='TableData Hidevitalcol flagclass' style='text-align:center'>")
                ' FHS is the last unchecked column that both callers share; the columns after it
                ' depend on callFrom.
                If Not IsDBNull(dtRow("FHS")) Then
                    strData.AppendLine(dtRow("FHS"))
                End If
                strData.AppendLine("</td>")
                'FHS End'

                'hc Start'
                If callFrom = "" Then
                    ' Head circumference is checked against the HEADC_PANIC limits and is emitted
                    ' only for the default caller.
                    If Not IsDBNull(dtRow("VTN_HC")) AndAlso Val(dtRow("VTN_HC")) > 0 AndAlso Val(dtRow("HEADC_PANIC_MIN")) > 0 AndAlso Val(dtRow("HEADC_PANIC_MAX")) > 0 Then
                        If (Val(dtRow("VTN_HC")) < Val(dtRow("HEADC_PANIC_MIN"))) Or (Val(dtRow("VTN_HC")) > Val(dtRow("HEADC_PANIC_MAX"))) Then
                            strData.AppendLine("<td class='TableData  Hidevitalcol flagclass' style='text-align:center;color:red;'> " & If(Val(dtRow("VTN_HC")) <> 0, dtRow("VTN_HC") & "</td>", ""))
                        Else
                            strData.AppendLine("<td class='TableData  Hidevitalcol flagclass' style='text-align:center'> " & If(Val(dtRow("VTN_HC")) <> 0, dtRow("VTN_HC") & "</td>", ""))
                        End If
                    Else
                        strData.AppendLine("<td class='TableData  Hidevitalcol flagclass' style='text-align:center'> " & If(Val(dtRow("VTN_HC")) <> 0, dtRow("VTN_HC") & "</td>", ""))
                    End If
                End If
                'hc End'

                'rbs Start'
                If callFrom <> "" Then
                    ' Only callers that pass callFrom get the RBS cell, which ends their row. It
                    ' is written like the unchecked columns, with no color.
                    strData.AppendLine("<td class='TableData Hidevitalcol flagclass' style='text-align:center;'>")

                    If Not IsDBNull(dtRow("RBS")) Then
                        strData.AppendLine(dtRow("RBS"))
                    End If
                    strData.AppendLine("</td>")
                End If
                'rbs End'

                'Apgar Start'
                If callFrom = "" Then
                    ' The reading column is VTN_APGAR, but its limits come from
                    ' VNN_APGAR_PANIC_MIN and VNN_APGAR_PANIC_MAX; the row must carry these exact
                    ' names or the Catch path is taken.
                    If Not IsDBNull(dtRow("VTN_APGAR")) AndAlso Val(dtRow("VTN_APGAR")) > 0 AndAlso Val(dtRow("VNN_APGAR_PANIC_MIN")) > 0 AndAlso Val(dtRow("VNN_APGAR_PANIC_MAX")) > 0 Then
                        If (Val(dtRow("VTN_APGAR")) < Val(dtRow("VNN_APGAR_PANIC_MIN"))) Or (Val(dtRow("VTN_APGAR")) > Val(dtRow("VNN_APGAR_PANIC_MAX"))) Then
                            strData.AppendLine("<td class='TableData  Hidevitalcol flagclass' style='text-align:center;color:red;'> " & If(Val(dtRow("VTN_APGAR")) <> 0, dtRow("VTN_APGAR") & "</td>", ""))
                        Else
                            strData.AppendLine("<td class='TableData  Hidevitalcol flagclass' style='text-align:center'> " & If(Val(dtRow("VTN_APGAR")) <> 0, dtRow("VTN_APGAR") & "</td>", ""))
                        End If
                    Else
                        strData.AppendLine("<td class='TableData  Hidevitalcol flagclass' style='text-align:center'> " & If(Val(dtRow("VTN_APGAR")) <> 0, dtRow("VTN_APGAR") & "</td>", ""))
                    End If
                    'Apgar End'

                    'Wc Start'
                    If Not IsDBNull(dtRow("VTN_ABDOMGIRTH")) AndAlso Val(dtRow("VTN_ABDOMGIRTH")) > 0 AndAlso Val(dtRow("VNN_ABDOMGIRTH_PANIC_MIN")) > 0 AndAlso Val(dtRow("VNN_ABDOMGIRTH_PANIC_MAX")) > 0 Then
                        ' VTN_ABDOMGIRTH is compared with the VNN_ABDOMGIRTH limits. This block
                        ' and bowel wash sit inside the same callFrom check as Apgar.
                        If (Val(dtRow("VTN_ABDOMGIRTH")) < Val(dtRow("VNN_ABDOMGIRTH_PANIC_MIN"))) Or (Val(dtRow("VTN_ABDOMGIRTH")) > Val(dtRow("VNN_ABDOMGIRTH_PANIC_MAX"))) Then
                            strData.AppendLine("<td class='TableData  Hidevitalcol flagclass' style='text-align:center;color:red;'> " & If(Val(dtRow("VTN_ABDOMGIRTH")) <> 0, dtRow("VTN_ABDOMGIRTH") & "</td>", ""))
                        Else
                            strData.AppendLine("<td class='TableData  Hidevitalcol flagclass' style='text-align:center'> " & If(Val(dtRow("VTN_ABDOMGIRTH")) <> 0, dtRow("VTN_ABDOMGIRTH") & "</td>", ""))
                        End If
                    Else
                        strData.AppendLine("<td class='TableData  Hidevitalcol flagclass' style='text-align:center'> " & If(Val(dtRow("VTN_ABDOMGIRTH")) <> 0, dtRow("VTN_ABDOMGIRTH") & "</td>", ""))
                    End If
                    'WC End'

                    'BowelWash Start'
                    strData.AppendLine("<td class='TableData Hidevitalcol flagclass' style='text-align:center'>")
                    ' Bowel wash is written raw, and it ends the default caller's row of cells.
                    If Not IsDBNull(dtRow("BowelWash")) Then
                        strData.AppendLine(dtRow("BowelWash"))
                    End If
                    strData.AppendLine("</td>")
                    'BowelWash End'

                End If
            Else
                Return ""
            End If
        Catch ex As Exception
            ' The log entry records the method name found through reflection, the exception
            ' message and the request's raw URL. Current resolves to HttpContext.Current through
            ' the Imports, so this line relies on a live request.
            gn.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
            ' Cells built before the failure are discarded, so the caller gets an empty string
            ' instead of a partial row.
            Return ""
        End Try
        ' Reached only for a non-null row that was built without error.
        Return strData.ToString
    End Function


End Class
