' Page code-behind that runs a session check on every load and logs any exception with method name
' and URL; it also offers a shared helper turning a period-type enum value into its display word.
Imports Telerik.Web.UI
Imports System.Web.Services
Imports Cylaza.Mediware.CAS.Infrastructure
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain

Partial Public Class EMR_OPConsultation
    Inherits System.Web.UI.Page
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Try
            Dim objGen As New GenFunction
            ' Runs before the postback test, so the check happens on postbacks as well as first
            ' loads.
            objGen.CheckSession()
            If Not IsPostBack Then

            End If
        Catch ex As Exception
            Dim strMsg As String
            Dim objGen As New GenFunction
            ' Builds one text line from the method name (Page_Load), the exception message and the
            ' raw requested URL.
            strMsg = "Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl
            objGen.AddToLogFile(strMsg, ex, "", "")
        End Try
    End Sub
    Public Shared Function GetPeriodType(nCode As EMRItemDto.PeriodTypes) As String
        Select Case nCode
            Case EMRItemDto.PeriodTypes.Days
                Return "Days"
            Case EMRItemDto.PeriodTypes.Weeks
                Return "Weeks"
            Case EMRItemDto.PeriodTypes.Hours
                Return "Hours"
            Case EMRItemDto.PeriodTypes.Months
                Return "Months"
            Case EMRItemDto.PeriodTypes.Years
                Return "Years"
            ' Any unmatched value, including an undefined enum number, gives an empty string
            ' instead of throwing.
            Case Else
                Return ""
        End Select
    End Function
End Class
