Namespace Cylaza.Sysatro.CAS.Domain
    Public Class HospitalDto
        ''' <summary>The number of decimals the hospital shows amounts with.</summary>
        Public Property HospitalDecimal As Integer
    End Class
End Namespace
