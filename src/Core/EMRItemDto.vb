Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' An EMR item; the page reads only its period types (see GetPeriodType).
    ''' </summary>
    Public Class EMRItemDto

        Public Enum PeriodTypes
            Days
            Weeks
            Hours
            Months
            Years
        End Enum

    End Class

End Namespace
