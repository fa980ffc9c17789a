Namespace Cylaza.Mediware.CAS.Domain

    Public Class PrescriptionBLL

        ''' <summary>
        ''' The ER medications of one visit (nOpnKey), latest entry first. CheckedBy and GivenBy
        ''' are user codes.
        ''' </summary>
        Public Function LoadERMedications(ByVal nOpnKey As Long) As DataTable
            Dim oDb As New ClassDbFunctions
            Return oDb.GetDataTable("SELECT EditTime, UserName, FullMedicineName, OrderTime, Dosage, UOM, Route, OrderedDoc, CheckedBy, GivenBy, GivenTime " &
                                    "FROM ER_MEDICATION WHERE OPN_KEY = @p0 ORDER BY EditTime DESC", nOpnKey)
        End Function

        ''' <summary>
        ''' The ER infusions of one visit (nOpnKey), latest entry first. GivenBy and CheckedBy are
        ''' user codes.
        ''' </summary>
        Public Function LoadERInfusions(ByVal nOpnKey As Long) As DataTable
            Dim oDb As New ClassDbFunctions
            Return oDb.GetDataTable("SELECT EditTime, FluidName, OrderTime, InfTime, Additives, OrderedDRName, StartTime, EndTime, GivenBy, CheckedBy " &
                                    "FROM ER_INFUSION WHERE OPN_KEY = @p0 ORDER BY EditTime DESC", nOpnKey)
        End Function

    End Class

End Namespace
