Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain

    Public Class HospitalBLL

        ''' <summary>The hospitals with their settings.</summary>
        Public Function Retrieve(ByVal criteria As Criteria) As List(Of HospitalDto)
            ' Each HOSPITAL row becomes a DTO holding only its decimal count, ordered by HSP_CODE;
            ' the criteria argument is never read, so every hospital is returned.
            Return Query("SELECT HSP_DECIMAL FROM HOSPITAL ORDER BY HSP_CODE").Rows.Cast(Of DataRow)().
                Select(Function(row) New HospitalDto With {.HospitalDecimal = CInt(row("HSP_DECIMAL"))}).ToList()
        End Function

    End Class

End Namespace
