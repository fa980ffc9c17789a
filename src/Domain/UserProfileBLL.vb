Namespace Cylaza.Mediware.CAS.Domain

    Public Class UserProfileBLL

        ''' <summary>
        ''' The user profiles that match sFilter, an SQL condition on the alias A (for example
        ''' "A.US_CODE = 'D01'"), with the columns US_CODE and UserName.
        ''' </summary>
        Public Function GetDatatable(ByVal sFilter As String) As DataTable
            Dim oDb As New ClassDbFunctions
            Return oDb.GetDataTable("SELECT A.US_CODE, A.UserName FROM USER_PROFILE A WHERE " & sFilter)
        End Function

    End Class

End Namespace
