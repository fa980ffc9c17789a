Namespace Cylaza.Mediware.CAS.Domain

    Public Class OpConsultBLL

        ''' <summary>
        ''' Records the doctor's signature of one consultation when sPassword is the password of
        ''' the doctor's (sDoCode) user profile. Returns "Y" when it is recorded, else "N".
        ''' </summary>
        Public Function SaveSign(ByVal sPtNo As String, ByVal sVisitNo As String, ByVal sDoCode As String, ByVal sCvSlNo As String, ByVal sPassword As String) As String
            Dim oDb As New ClassDbFunctions
            Dim nSaved As Integer = oDb.ExecuteNonQuery("INSERT INTO CONSULTATION_SIGN (PT_NO, VISIT_NO, DO_CODE, CV_SL_NO, SIGN_TIME) " &
                                                        "SELECT @p0, @p1, A.US_CODE, @p3, now() FROM USER_PROFILE A WHERE A.US_CODE = @p2 AND A.US_PASSWORD = @p4",
                                                        sPtNo, sVisitNo, sDoCode, sCvSlNo, sPassword)
            Return If(nSaved > 0, "Y", "N")
        End Function

    End Class

End Namespace
