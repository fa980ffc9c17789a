Namespace Cylaza.Mediware.CAS.Domain

    Public Class SettingsBLL

        ''' <summary>
        ''' Reads the hospital's settings row. With no row, every setting keeps its default
        ''' (empty text, PACS button off).
        ''' </summary>
        Public Function GetHospitalSettings() As Core.HospitalSettingsDto
            ' LIMIT 1 fetches at most one row, and the query has no ORDER BY, so if
            ' HOSPITAL_SETTINGS holds several rows, which one is returned is not fixed.
            Dim oDb As New ClassDbFunctions
            Dim oSettings As New Core.HospitalSettingsDto
            Dim dTb As DataTable = oDb.GetDataTable("SELECT DefaultUnitOfTemp, EnablePACSButton, PacsLink, PacsLinkFormat, PacsUserName, PacsPassword FROM HOSPITAL_SETTINGS LIMIT 1")
            If dTb.Rows.Count > 0 Then
                Dim dRow As DataRow = dTb.Rows(0)
                ' Convert.ToString turns a DBNull column into an empty string, so the text
                ' settings are never Nothing.
                oSettings.DefaultUnitOfTemp = Convert.ToString(dRow("DefaultUnitOfTemp"))
                ' A null flag counts as off. AndAlso stops CBool from ever receiving DBNull, which
                ' it cannot convert.
                oSettings.EnablePACSButton = Not IsDBNull(dRow("EnablePACSButton")) AndAlso CBool(dRow("EnablePACSButton"))
                oSettings.PacsLink = Convert.ToString(dRow("PacsLink"))
                oSettings.PacsLinkFormat = Convert.ToString(dRow("PacsLinkFormat"))
                oSettings.PacsUserName = Convert.ToString(dRow("PacsUserName"))
                oSettings.PacsPassword = Convert.ToString(dRow("PacsPassword"))
            End If
            Return oSettings
        End Function

    End Class

End Namespace
