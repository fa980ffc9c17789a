' Builds the HTML table rows that show one patient's recorded vital signs, with any reading
' outside its configured panic range shown in red. A single shared function reads each measurement
' and its paired panic minimum and maximum from one data row. It appends one table row per nonzero
' measurement in a fixed order and returns them joined as one string for the caller to place
' inside a table. The hospital settings are read on every call to pick the temperature unit. Any
' exception is logged, and the call then returns an empty string.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.HttpContext
Imports System.IO
Imports System.Data
Imports System.Text
Imports System.Drawing.Color
Imports System.Web.Script.Serialization
Imports System.Web.Script.Services
Imports System.Web.Services
Imports System.Math
Imports System.Xml.XPath
Imports System.Web.UI.DataVisualization.Charting
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core


Partial Class EMR_OPConsultation
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Vital Sign with panic Data Color Change"

    ''' <summary>
    ''' Returns an HTML fragment of table rows, with no surrounding table tag, or an empty string
    ''' when dtRow is Nothing or anything fails. Each measurement follows the same three-way rule.
    ''' If the value is not DBNull, the value is above 0, and both its panic bounds are above 0, the
    ''' value is compared strictly against those bounds. If it falls outside them, the value cell
    ''' gets color:red. In every other case the plain cell is written. Any nonempty callFrom leaves
    ''' out the BSA and waist circumference rows.
    ''' </summary>
    Public Shared Function EMRVitalswithPanicDataColorIndication(ByVal dtRow As DataRow, Optional ByVal callFrom As String = "") As String
        ' Used only for logging in the Catch block.
        Dim _GenFun As New GenFunction
        ' Each AppendLine adds a line break after its row, so the result has one row per line.
        Dim sb As New System.Text.StringBuilder
        Try
            Dim _HospitalSetting As HospitalSettingsDto
            Dim objSettingBLL As SettingsBLL = New SettingsBLL()
            ' Fetched before the Nothing check, so this runs even for a Nothing row, and a failure
            ' here ends in the Catch block.
            _HospitalSetting = objSettingBLL.GetHospitalSettings()
            If dtRow Is Nothing = False Then

                ' A bound of 0 switches colouring off for this measurement, because the range
                ' check only runs when both bounds are above 0. For example, TEMPERATURE 39 with
                ' TEMP_PANIC_MIN 36 and TEMP_PANIC_MAX 38 is red, but the same value with
                ' TEMP_PANIC_MAX 0 is plain.
                If IsDBNull(dtRow("TEMPERATURE")) = False AndAlso Val(dtRow("TEMPERATURE")) > 0 _
                            AndAlso Val(dtRow("TEMP_PANIC_MIN")) > 0 AndAlso Val(dtRow("TEMP_PANIC_MAX")) > 0 Then
                    ' Both comparisons are strict, so a value equal to a bound is treated as in
                    ' range. With bounds 36 and 38, a reading of 38 stays plain and 38.1 turns
                    ' red.
                    If (Val(dtRow("TEMPERATURE")) < Val(dtRow("TEMP_PANIC_MIN"))) Or (Val(dtRow("TEMPERATURE")) > Val(dtRow("TEMP_PANIC_MAX"))) Then
                        ' The unit letter comes only from the hospital setting: it is F when
                        ' DefaultUnitOfTemp is exactly "F" and C for any other value. The stored
                        ' number is printed as it stands and is not converted.
                        sb.AppendLine(If(Val(dtRow("TEMPERATURE")) <> 0, "<tr ><td style='background-color: #E7E4E4;'>Temperature</td><td  style='color:red;'> <b> " & dtRow("TEMPERATURE") & "<sup> O</sup> " & IIf((_HospitalSetting.DefaultUnitOfTemp = "F"), "F", "C") & "</b></td></tr>", ""))
                    Else
                        sb.AppendLine(If(Val(dtRow("TEMPERATURE")) <> 0, "<tr ><td style='background-color: #E7E4E4;'>Temperature</td><td> <b> " & dtRow("TEMPERATURE") & "<sup> O</sup> " & IIf((_HospitalSetting.DefaultUnitOfTemp = "F"), "F", "C") & "</b></td></tr>", ""))
                    End If
                Else
                    ' Reached when the value is missing or 0, or when a bound is not set. The
                    ' inner nonzero test still hides the row when the value is 0.
                    sb.AppendLine(If(Val(dtRow("TEMPERATURE")) <> 0, "<tr ><td style='background-color: #E7E4E4;'>Temperature</td><td> <b> " & dtRow("TEMPERATURE") & "<sup> O</sup> " & IIf((_HospitalSetting.DefaultUnitOfTemp = "F"), "F", "C") & "</b></td></tr>", ""))
                End If

                ' Same rule as temperature, using PULSE_PANIC_MIN and PULSE_PANIC_MAX. A pulse of
                ' 45 against bounds 50 to 120 is shown red as "45/min".
                If IsDBNull(dtRow("PULSE")) = False AndAlso Val(dtRow("PULSE")) > 0 _
                    AndAlso Val(dtRow("PULSE_PANIC_MIN")) > 0 AndAlso Val(dtRow("PULSE_PANIC_MAX")) > 0 Then
                    If (Val(dtRow("PULSE")) < Val(dtRow("PULSE_PANIC_MIN"))) Or (Val(dtRow("PULSE")) > Val(dtRow("PULSE_PANIC_MAX"))) Then
                        sb.AppendLine(If(Val(dtRow("PULSE")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Pulse</td><td style='color:red;'>  <b> " & dtRow("PULSE") & "/min </b></td></tr>", ""))
                    Else
                        sb.AppendLine(If(Val(dtRow("PULSE")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Pulse</td><td>  <b> " & dtRow("PULSE") & "/min </b></td></tr>", ""))
                    End If
                Else
                    sb.AppendLine(If(Val(dtRow("PULSE")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Pulse</td><td>  <b> " & dtRow("PULSE") & "/min </b></td></tr>", ""))
                End If

                ' Respiration uses RESP_PANIC_MIN and RESP_PANIC_MAX, with the same strict
                ' comparison and the same zero-disables rule.
                If IsDBNull(dtRow("RESPIRATION")) = False AndAlso Val(dtRow("RESPIRATION")) > 0 _
                            AndAlso Val(dtRow("RESP_PANIC_MIN")) > 0 AndAlso Val(dtRow("RESP_PANIC_MAX")) > 0 Then
                    If (Val(dtRow("RESPIRATION")) < Val(dtRow("RESP_PANIC_MIN"))) Or (Val(dtRow("RESPIRATION")) > Val(dtRow("RESP_PANIC_MAX"))) Then
                        sb.AppendLine(If(Val(dtRow("RESPIRATION")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Respiration</td><td style='color:red;'>  <b> " & dtRow("RESPIRATION") & "/min </b></td></tr>", ""))
                    Else
                        sb.AppendLine(If(Val(dtRow("RESPIRATION")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Respiration</td><td>  <b> " & dtRow("RESPIRATION") & "/min </b></td></tr>", ""))
                    End If
                Else
                    sb.AppendLine(If(Val(dtRow("RESPIRATION")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Respiration</td><td>  <b> " & dtRow("RESPIRATION") & "/min </b></td></tr>", ""))
                End If


                ' Set to 1 when SBP is present and positive and both SBP bounds are above 0;
                ' otherwise 0. The value is kept as an Integer so the If below can combine it with
                ' dbp_check.
                Dim sbp_check As Integer = If(Not IsDBNull(dtRow("SBP")) AndAlso (Val(dtRow("SBP")) > 0 _
                             AndAlso (Val(dtRow("SBP_PANIC_MIN")) > 0 AndAlso Val(dtRow("SBP_PANIC_MAX")) > 0)), 1, 0)

                ' The same test for the diastolic value, so each half of the reading can be
                ' checked on its own.
                Dim dbp_check As Integer = If(Not IsDBNull(dtRow("DBP")) AndAlso (Val(dtRow("DBP")) > 0) _
                                AndAlso (Val(dtRow("DBP_PANIC_MIN")) > 0 AndAlso Val(dtRow("DBP_PANIC_MAX")) > 0), 1, 0)

                ' Integer Or makes the block run when either side qualifies. Once inside, each
                ' qualifying side is compared with its own bounds, and either one out of range
                ' colours the whole reading red. For example, SBP 150 against a range of 90 to
                ' 140, with DBP 80 in range, still shows "150 / 80" in red.
                If (sbp_check Or dbp_check) Then
                    ' Each side is compared only when its own check flag is 1. An unset DBP range
                    ' therefore never makes a reading red, even if DBP is far off.
                    If ((sbp_check = 1 AndAlso ((Val(dtRow("SBP")) < Val(dtRow("SBP_PANIC_MIN"))) Or (Val(dtRow("SBP")) > Val(dtRow("SBP_PANIC_MAX"))))) _
                        Or (dbp_check = 1 AndAlso ((Val(dtRow("DBP")) < Val(dtRow("DBP_PANIC_MIN"))) Or (Val(dtRow("DBP")) > Val(dtRow("DBP_PANIC_MAX")))))) Then

                        ' The whole row depends on SBP being nonzero. A record with only a
                        ' diastolic value produces no blood pressure row, even when that value
                        ' would be out of range.
                        sb.AppendLine(If(Val(dtRow("SBP")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Blood Pressure</td><td style='color:red;'>  <b> " & dtRow("SBP") & " / " & dtRow("DBP") & " mm Hg </b></td></tr>", ""))
                    Else
                        sb.AppendLine(If(Val(dtRow("SBP")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Blood Pressure</td><td>  <b> " & dtRow("SBP") & " / " & dtRow("DBP") & " mm Hg </b></td></tr>", ""))
                    End If
                Else
                    ' Reached when neither side has a usable range. The reading is still shown in
                    ' the plain style whenever SBP is nonzero.
                    sb.AppendLine(If(Val(dtRow("SBP")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Blood Pressure</td><td>  <b> " & dtRow("SBP") & " / " & dtRow("DBP") & " mm Hg </b></td></tr>", ""))
                End If

                ' Weight is compared against WEIGHT_PANIC_MIN and WEIGHT_PANIC_MAX and printed
                ' with a fixed kg suffix.
                If IsDBNull(dtRow("WEIGHT")) = False AndAlso Val(dtRow("WEIGHT")) > 0 _
                           AndAlso Val(dtRow("WEIGHT_PANIC_MIN")) > 0 AndAlso Val(dtRow("WEIGHT_PANIC_MAX")) > 0 Then
                    If ((Val(dtRow("WEIGHT")) < Val(dtRow("WEIGHT_PANIC_MIN"))) Or (Val(dtRow("WEIGHT")) > Val(dtRow("WEIGHT_PANIC_MAX")))) Then
                        sb.AppendLine(If(Val(dtRow("WEIGHT")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Weight</td><td style='color:red;'>  <b> " & dtRow("WEIGHT") & " kg </b></td></tr>", ""))
                    Else
                        sb.AppendLine(If(Val(dtRow("WEIGHT")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Weight</td><td>  <b> " & dtRow("WEIGHT") & " kg </b></td></tr>", ""))
                    End If
                Else
                    sb.AppendLine(If(Val(dtRow("WEIGHT")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Weight</td><td>  <b> " & dtRow("WEIGHT") & " kg </b></td></tr>", ""))
                End If

                ' Height uses HEIGHT_PANIC_MIN and HEIGHT_PANIC_MAX and is printed with a cm
                ' suffix.
                If IsDBNull(dtRow("HEIGHT")) = False AndAlso Val(dtRow("HEIGHT")) > 0 _
                    AndAlso Val(dtRow("HEIGHT_PANIC_MIN")) > 0 AndAlso Val(dtRow("HEIGHT_PANIC_MAX")) > 0 Then
                    If ((Val(dtRow("HEIGHT")) < Val(dtRow("HEIGHT_PANIC_MIN"))) Or (Val(dtRow("HEIGHT")) > Val(dtRow("HEIGHT_PANIC_MAX")))) Then
                        sb.AppendLine(If(Val(dtRow("HEIGHT")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Height</td><td style='color:red;'>  <b> " & dtRow("HEIGHT") & " cm </b></td></tr>", ""))
                    Else
                        sb.AppendLine(If(Val(dtRow("HEIGHT")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Height</td><td>  <b> " & dtRow("HEIGHT") & " cm </b></td></tr>", ""))
                    End If
                Else
                    sb.AppendLine(If(Val(dtRow("HEIGHT")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Height</td><td>  <b> " & dtRow("HEIGHT") & " cm </b></td></tr>", ""))
                End If

                ' No panic columns are read for BMI, so it is never coloured. It is shown whenever
                ' Val of the value is nonzero.
                sb.AppendLine(If(Val(dtRow("BMI")) <> 0, "<tr><td style='background-color: #E7E4E4;'>BMI</td><td>  <b> " & dtRow("BMI") & " kg/m<sup>2</sup> </b></td></tr>", ""))

                ' Only the default empty callFrom shows BSA. Any other value passed by a caller
                ' drops this row.
                If callFrom = "" Then 'At EMR remove bsa 
                    sb.AppendLine(If(Val(dtRow("BSA")) <> 0, "<tr><td style='background-color: #E7E4E4;'>BSA</td><td>  <b> " & dtRow("BSA") & " m<sup>2</sup> </b></td></tr>", ""))
                End If


                ' HR has its own bounds, HR_PANIC_MIN and HR_PANIC_MAX, kept apart from the pulse
                ' bounds above, so the two can be coloured differently for the same visit.
                If IsDBNull(dtRow("HR")) = False AndAlso Val(dtRow("HR")) > 0 _
                   AndAlso Val(dtRow("HR_PANIC_MIN")) > 0 AndAlso Val(dtRow("HR_PANIC_MAX")) > 0 Then
                    If ((Val(dtRow("HR")) < Val(dtRow("HR_PANIC_MIN"))) Or (Val(dtRow("HR")) > Val(dtRow("HR_PANIC_MAX")))) Then
                        sb.AppendLine(If(Val(dtRow("HR")) <> 0, "<tr><td style='background-color: #E7E4E4;'>HR</td><td style='color:red;'>  <b> " & dtRow("HR") & "/min </b></td></tr>", ""))
                    Else
                        sb.AppendLine(If(Val(dtRow("HR")) <> 0, "<tr><td style='background-color: #E7E4E4;'>HR</td><td>  <b> " & dtRow("HR") & "/min </b></td></tr>", ""))
                    End If
                Else
                    sb.AppendLine(If(Val(dtRow("HR")) <> 0, "<tr><td style='background-color: #E7E4E4;'>HR</td><td>  <b> " & dtRow("HR") & "/min </b></td></tr>", ""))
                End If


                ' Head circumference uses HEADC_PANIC_MIN and HEADC_PANIC_MAX and is printed in
                ' cm.
                If IsDBNull(dtRow("HEADC")) = False AndAlso Val(dtRow("HEADC")) > 0 _
                    AndAlso Val(dtRow("HEADC_PANIC_MIN")) > 0 AndAlso Val(dtRow("HEADC_PANIC_MAX")) > 0 Then
                    If ((Val(dtRow("HEADC")) < Val(dtRow("HEADC_PANIC_MIN"))) Or (Val(dtRow("HEADC")) > Val(dtRow("HEADC_PANIC_MAX")))) Then
                        sb.AppendLine(If(Val(dtRow("HEADC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Head Circum</td><td style='color:red;'>  <b> " & dtRow("HEADC") & " cm </b></td></tr>", ""))
                    Else
                        sb.AppendLine(If(Val(dtRow("HEADC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Head Circum</td><td>  <b> " & dtRow("HEADC") & " cm </b></td></tr>", ""))
                    End If
                Else
                    sb.AppendLine(If(Val(dtRow("HEADC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Head Circum</td><td>  <b> " & dtRow("HEADC") & " cm </b></td></tr>", ""))
                End If

                ' Birth weight is compared against BIRTHWEIGHT_PANIC_MIN and BIRTHWEIGHT_PANIC_MAX
                ' and is printed in kg, the same unit as weight.
                If IsDBNull(dtRow("BIRTHWEIGHT")) = False AndAlso Val(dtRow("BIRTHWEIGHT")) > 0 _
                    AndAlso Val(dtRow("BIRTHWEIGHT_PANIC_MIN")) > 0 AndAlso Val(dtRow("BIRTHWEIGHT_PANIC_MAX")) > 0 Then
                    If ((Val(dtRow("BIRTHWEIGHT")) < Val(dtRow("BIRTHWEIGHT_PANIC_MIN"))) Or (Val(dtRow("BIRTHWEIGHT")) > Val(dtRow("BIRTHWEIGHT_PANIC_MAX")))) Then
                        sb.AppendLine(If(Val(dtRow("BIRTHWEIGHT")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Birth Weight</td><td style='color:red;'>  <b> " & dtRow("BIRTHWEIGHT") & " kg </b></td></tr>", ""))
                    Else
                        sb.AppendLine(If(Val(dtRow("BIRTHWEIGHT")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Birth Weight</td><td>  <b> " & dtRow("BIRTHWEIGHT") & " kg </b></td></tr>", ""))
                    End If
                Else
                    sb.AppendLine(If(Val(dtRow("BIRTHWEIGHT")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Birth Weight</td><td>  <b> " & dtRow("BIRTHWEIGHT") & " kg </b></td></tr>", ""))
                End If

                ' With a nonempty callFrom the whole waist block is skipped, so neither the value
                ' nor its panic columns are read.
                If callFrom = "" Then 'At EMR remove waistc 
                    If IsDBNull(dtRow("WAISTC")) = False AndAlso Val(dtRow("WAISTC")) > 0 _
                                AndAlso Val(dtRow("WAISTC_PANIC_MIN")) > 0 AndAlso Val(dtRow("WAISTC_PANIC_MAX")) > 0 Then
                        If ((Val(dtRow("WAISTC")) < Val(dtRow("WAISTC_PANIC_MIN"))) Or (Val(dtRow("WAISTC")) > Val(dtRow("WAISTC_PANIC_MAX")))) Then
                            sb.AppendLine(If(Val(dtRow("WAISTC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Waist Circum</td><td style='color:red;'>  <b> " & dtRow("WAISTC") & " cm </b></td></tr>", ""))
                        Else
                            sb.AppendLine(If(Val(dtRow("WAISTC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Waist Circum</td><td>  <b> " & dtRow("WAISTC") & " cm </b></td></tr>", ""))
                        End If
                    Else
                        sb.AppendLine(If(Val(dtRow("WAISTC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Waist Circum</td><td>  <b> " & dtRow("WAISTC") & " cm </b></td></tr>", ""))
                    End If
                End If


                ' Hip circumference follows the same pattern, using HIPC_PANIC_MIN and
                ' HIPC_PANIC_MAX.
                If IsDBNull(dtRow("HIPC")) = False AndAlso Val(dtRow("HIPC")) > 0 _
                    AndAlso Val(dtRow("HIPC_PANIC_MIN")) > 0 AndAlso Val(dtRow("HIPC_PANIC_MAX")) > 0 Then
                    If ((Val(dtRow("HIPC")) < Val(dtRow("HIPC_PANIC_MIN"))) Or (Val(dtRow("HIPC")) > Val(dtRow("HIPC_PANIC_MAX")))) Then
                        sb.AppendLine(If(Val(dtRow("HIPC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Hip Circum</td><td style='color:red;'>  <b> " & dtRow("HIPC") & " cm </b></td></tr>", ""))
                    Else
                        sb.AppendLine(If(Val(dtRow("HIPC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Hip Circum</td><td>  <b> " & dtRow("HIPC") & " cm </b></td></tr>", ""))
                    End If
                Else
                    sb.AppendLine(If(Val(dtRow("HIPC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Hip Circum</td><td>  <b> " & dtRow("HIPC") & " cm </b></td></tr>", ""))
                End If

                ' The value column is MIDARMC, but its bounds are read from MIDARM_PANIC_MIN and
                ' MIDARM_PANIC_MAX. Any rename has to keep both names in step with the data
                ' source.
                If IsDBNull(dtRow("MIDARMC")) = False AndAlso Val(dtRow("MIDARMC")) > 0 _
                    AndAlso Val(dtRow("MIDARM_PANIC_MIN")) > 0 AndAlso Val(dtRow("MIDARM_PANIC_MAX")) > 0 Then
                    If ((Val(dtRow("MIDARMC")) < Val(dtRow("MIDARM_PANIC_MIN"))) Or (Val(dtRow("MIDARMC")) > Val(dtRow("MIDARM_PANIC_MAX")))) Then
                        sb.AppendLine(If(Val(dtRow("MIDARMC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Mid-Arm Circum</td><td style='color:red;'>  <b> " & dtRow("MIDARMC") & " cm </b></td></tr>", ""))
                    Else
                        sb.AppendLine(If(Val(dtRow("MIDARMC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Mid-Arm Circum</td><td>  <b> " & dtRow("MIDARMC") & " cm </b></td></tr>", ""))
                    End If
                Else
                    sb.AppendLine(If(Val(dtRow("MIDARMC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Mid-Arm Circum</td><td>  <b> " & dtRow("MIDARMC") & " cm </b></td></tr>", ""))
                End If

                ' Head and neck circumference uses HEADNECKC_PANIC_MIN and HEADNECKC_PANIC_MAX and
                ' is printed in cm.
                If IsDBNull(dtRow("HEADNECKC")) = False AndAlso Val(dtRow("HEADNECKC")) > 0 _
                    AndAlso Val(dtRow("HEADNECKC_PANIC_MIN")) > 0 AndAlso Val(dtRow("HEADNECKC_PANIC_MAX")) > 0 Then
                    If ((Val(dtRow("HEADNECKC")) < Val(dtRow("HEADNECKC_PANIC_MIN"))) Or (Val(dtRow("HEADNECKC")) > Val(dtRow("HEADNECKC_PANIC_MAX")))) Then
                        sb.AppendLine(If(Val(dtRow("HEADNECKC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Head Neck Circum</td><td style='color:red;'>  <b> " & dtRow("HEADNECKC") & " cm </b></td></tr>", ""))
                    Else
                        sb.AppendLine(If(Val(dtRow("HEADNECKC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Head Neck Circum</td><td>  <b> " & dtRow("HEADNECKC") & " cm </b></td></tr>", ""))
                    End If
                Else
                    sb.AppendLine(If(Val(dtRow("HEADNECKC")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Head Neck Circum</td><td>  <b> " & dtRow("HEADNECKC") & " cm </b></td></tr>", ""))
                End If


                ' SpO2 is checked against both ends. A reading of 88 with bounds 92 to 100 is
                ' shown red as "88 %", while 100 itself stays plain because the comparison is
                ' strict.
                If IsDBNull(dtRow("SPO2")) = False AndAlso Val(dtRow("SPO2")) > 0 _
                    AndAlso Val(dtRow("SPO2_PANIC_MIN")) > 0 AndAlso Val(dtRow("SPO2_PANIC_MAX")) > 0 Then
                    If ((Val(dtRow("SPO2")) < Val(dtRow("SPO2_PANIC_MIN"))) Or (Val(dtRow("SPO2")) > Val(dtRow("SPO2_PANIC_MAX")))) Then
                        sb.AppendLine(If(Val(dtRow("SPO2")) <> 0, "<tr><td style='background-color: #E7E4E4;'>SpO<sub>2</sub></td><td style='color:red;'>  <b> " & dtRow("SPO2") & " % </b></td></tr>", ""))
                    Else
                        sb.AppendLine(If(Val(dtRow("SPO2")) <> 0, "<tr><td style='background-color: #E7E4E4;'>SpO<sub>2</sub></td><td>  <b> " & dtRow("SPO2") & " % </b></td></tr>", ""))
                    End If
                Else
                    sb.AppendLine(If(Val(dtRow("SPO2")) <> 0, "<tr><td style='background-color: #E7E4E4;'>SpO<sub>2</sub></td><td>  <b> " & dtRow("SPO2") & " % </b></td></tr>", ""))
                End If

                ' CRT is printed with a sec suffix and has no space between the opening bold tag
                ' and the value, unlike most rows above.
                If IsDBNull(dtRow("CRT")) = False AndAlso Val(dtRow("CRT")) > 0 _
                    AndAlso Val(dtRow("CRT_PANIC_MIN")) > 0 AndAlso Val(dtRow("CRT_PANIC_MAX")) > 0 Then
                    If ((Val(dtRow("CRT")) < Val(dtRow("CRT_PANIC_MIN"))) Or (Val(dtRow("CRT")) > Val(dtRow("CRT_PANIC_MAX")))) Then
                        sb.AppendLine(If(Val(dtRow("CRT")) <> 0, "<tr><td style='background-color: #E7E4E4;'>CRT</td><td style='color:red;'>  <b>" & dtRow("CRT") & " sec </b></td></tr>", ""))
                    Else
                        sb.AppendLine(If(Val(dtRow("CRT")) <> 0, "<tr><td style='background-color: #E7E4E4;'>CRT</td><td>  <b>" & dtRow("CRT") & " sec </b></td></tr>", ""))
                    End If
                Else
                    sb.AppendLine(If(Val(dtRow("CRT")) <> 0, "<tr><td style='background-color: #E7E4E4;'>CRT</td><td>  <b>" & dtRow("CRT") & " sec </b></td></tr>", ""))
                End If


                ' The value column is BGLEVEL, but its bounds come from BLOODGLUCOSE_PANIC_MIN and
                ' BLOODGLUCOSE_PANIC_MAX.
                If IsDBNull(dtRow("BGLEVEL")) = False AndAlso Val(dtRow("BGLEVEL")) > 0 _
                AndAlso Val(dtRow("BLOODGLUCOSE_PANIC_MIN")) > 0 AndAlso Val(dtRow("BLOODGLUCOSE_PANIC_MAX")) > 0 Then
                    If ((Val(dtRow("BGLEVEL")) < Val(dtRow("BLOODGLUCOSE_PANIC_MIN"))) Or (Val(dtRow("BGLEVEL")) > Val(dtRow("BLOODGLUCOSE_PANIC_MAX")))) Then
                        sb.AppendLine(If(Val(dtRow("BGLEVEL")) <> 0, "<tr><td style='background-color: #E7E4E4;'>BG Level</td><td style='color:red;'>  <b>" & dtRow("BGLEVEL") & " mg/dl </b></td></tr>", ""))
                    Else
                        sb.AppendLine(If(Val(dtRow("BGLEVEL")) <> 0, "<tr><td style='background-color: #E7E4E4;'>BG Level</td><td>  <b>" & dtRow("BGLEVEL") & " mg/dl </b></td></tr>", ""))
                    End If
                Else
                    sb.AppendLine(If(Val(dtRow("BGLEVEL")) <> 0, "<tr><td style='background-color: #E7E4E4;'>BG Level</td><td>  <b>" & dtRow("BGLEVEL") & " mg/dl </b></td></tr>", ""))
                End If

                ' Because the value must be above 0 to be checked or shown, a pain score of 0
                ' produces no row at all.
                If IsDBNull(dtRow("PAINSCORE")) = False AndAlso Val(dtRow("PAINSCORE")) > 0 _
                AndAlso Val(dtRow("PAINSCORE_PANIC_MIN")) > 0 AndAlso Val(dtRow("PAINSCORE_PANIC_MAX")) > 0 Then
                    If ((Val(dtRow("PAINSCORE")) < Val(dtRow("PAINSCORE_PANIC_MIN"))) Or (Val(dtRow("PAINSCORE")) > Val(dtRow("PAINSCORE_PANIC_MAX")))) Then
                        ' The "0" format prints a numeric score with no decimal places, so a
                        ' stored 6.6 appears as 7. The range check before it uses the unrounded
                        ' value.
                        sb.AppendLine(If(Val(dtRow("PAINSCORE")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Pain Score</td><td style='color:red;'>  <b>" & Format(dtRow("PAINSCORE"), "0") & " </b></td></tr>", ""))
                    Else
                        sb.AppendLine(If(Val(dtRow("PAINSCORE")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Pain Score</td><td>  <b>" & Format(dtRow("PAINSCORE"), "0") & " </b></td></tr>", ""))
                    End If
                Else
                    sb.AppendLine(If(Val(dtRow("PAINSCORE")) <> 0, "<tr><td style='background-color: #E7E4E4;'>Pain Score</td><td>  <b>" & Format(dtRow("PAINSCORE"), "0") & " </b></td></tr>", ""))
                End If


                ' EWS takes its bounds from VNN_EWSPANIC_MIN and VNN_EWSPANIC_MAX. The label
                ' includes an empty sub tag, which adds no visible text.
                If IsDBNull(dtRow("EWS")) = False AndAlso Val(dtRow("EWS")) > 0 _
                  AndAlso Val(dtRow("VNN_EWSPANIC_MIN")) > 0 AndAlso Val(dtRow("VNN_EWSPANIC_MAX")) > 0 Then
                    If ((Val(dtRow("EWS")) < Val(dtRow("VNN_EWSPANIC_MIN"))) Or (Val(dtRow("EWS")) > Val(dtRow("VNN_EWSPANIC_MAX")))) Then
                        sb.AppendLine(If(Val(dtRow("EWS")) <> 0, "<tr><td style='background-color: #E7E4E4;'>EWS<sub></sub></td><td style='color:red;'>  <b> " & dtRow("EWS") & " </b></td></tr>", ""))
                    Else
                        sb.AppendLine(If(Val(dtRow("EWS")) <> 0, "<tr><td style='background-color: #E7E4E4;'>EWS<sub></sub></td><td>  <b> " & dtRow("EWS") & " </b></td></tr>", ""))
                    End If
                Else
                    sb.AppendLine(If(Val(dtRow("EWS")) <> 0, "<tr><td style='background-color: #E7E4E4;'>EWS<sub></sub></td><td>  <b> " & dtRow("EWS") & " </b></td></tr>", ""))
                End If

                ' Rows are returned in the fixed order they were appended. A row whose values are
                ' all 0 gives an empty string, not Nothing.
                Return sb.ToString

            Else
                ' A Nothing row gives the same empty result as a row with nothing to show, so
                ' callers cannot tell the two apart.
                Return ""
            End If


        Catch ex As Exception
            ' Any column name missing from the row's table makes the DataRow indexer throw, and so
            ' do lookup or settings failures. The log entry records the method name, the message
            ' and the current request URL, which relies on HttpContext.Current being available.
            _GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            ' The rows built so far are discarded, so one failing column hides the whole vitals
            ' block rather than part of it.
            Return ""
        End Try
    End Function

#End Region

End Class
