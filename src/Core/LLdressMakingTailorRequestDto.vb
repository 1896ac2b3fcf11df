Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>Header of a dress making request to a tailor, as the page saves it.</summary>
    Public Class LLdressMakingTailorRequestDtoHDR
        Public Property SerialNo As Double
        Public Property ReferenceNo As Double
        Public Property ReferenceDate As DateTime
        Public Property Remarks As String
        Public Property User As String
        Public Property Tailor As String
        Public Property MhCode As String
        Public Property ItemList As List(Of LLdressMakingTailorRequestDtoDTL)
    End Class

    ''' <summary>One item line of a dress making request.</summary>
    Public Class LLdressMakingTailorRequestDtoDTL
        Public Property SerialNo As Double
        Public Property ListingNo As Double
        Public Property Item As String
        Public Property RequestedQty As Double
        Public Property Tailor As String
        Public Property DRN_REQPERITEM As Double
        Public Property DRN_TOTREQUIREMENT As Double
        Public Property MhCode As String
    End Class

End Namespace
