''' <summary>
''' The consultation page's data service: the page posts its user and patient details to
''' GetPageData and renders the sections it returns (Summary.renderMenu).
''' </summary>
<ScriptService()>
<WebService(Namespace:="http://tempuri.org/")>
Public Class EMR
    Inherits WebService

    ''' <summary>
    ''' The visit's sections, each a Title, its Html and who entered it when (EntryDate,
    ''' UserName). The visit number is the key of the ER tables; a section with no rows is left out.
    ''' </summary>
    <WebMethod()>
    Public Function GetPageData(ByVal HoCode As String, ByVal UserCode As String, ByVal UserName As String, ByVal VisitDate As String,
                                ByVal pt_no As String, ByVal DoCode As String, ByVal VisitNo As String, ByVal CvSlNo As String) As List(Of Dictionary(Of String, String))
        Dim lstSections As New List(Of Dictionary(Of String, String))
        Dim nOpnKey As Long = CLng(Val(VisitNo))
        Dim dEntryDate As Date
        Dim sEntryUser As String = ""
        AddSection(lstSections, "ER Medications", EMR_OPConsultation.GetERMedicationsTable(nOpnKey, dEntryDate, sEntryUser), dEntryDate, sEntryUser)
        dEntryDate = Nothing
        sEntryUser = ""
        AddSection(lstSections, "ER Infusions", EMR_OPConsultation.GetERInfusionTable(nOpnKey, dEntryDate, sEntryUser), dEntryDate, sEntryUser)
        Return lstSections
    End Function

    Private Sub AddSection(ByVal lstSections As List(Of Dictionary(Of String, String)), ByVal sTitle As String, ByVal sHtml As String, ByVal dEntryDate As Date, ByVal sEntryUser As String)
        If sHtml = "" Then Return
        lstSections.Add(New Dictionary(Of String, String) From {
            {"Title", sTitle},
            {"Html", sHtml},
            {"EntryDate", If(dEntryDate = Nothing, "", dEntryDate.ToString("dd/MM/yyyy HH:mm", System.Globalization.CultureInfo.InvariantCulture))},
            {"UserName", sEntryUser}
        })
    End Sub

End Class
