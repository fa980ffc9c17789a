Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' The hospital's settings row, as SettingsBLL.GetHospitalSettings reads it.
    ''' </summary>
    Public Class HospitalSettingsDto
        Public Property DefaultUnitOfTemp As String = ""
        Public Property EnablePACSButton As Boolean
        Public Property PacsLink As String = ""
        Public Property PacsLinkFormat As String = ""
        Public Property PacsUserName As String = ""
        Public Property PacsPassword As String = ""
    End Class

End Namespace
