Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>A hospital's settings; the page reads the decimal count that rates are shown with.</summary>
    Public Class HospitalDto
        Public Property HospitalDecimal As Integer
    End Class

    ''' <summary>Selection handed to a BLL's Retrieve; an empty one selects every row.</summary>
    Public Class Criteria
    End Class

End Namespace
