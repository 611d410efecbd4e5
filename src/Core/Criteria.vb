Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>Criteria of a retrieval; the hospitals are retrieved without any.</summary>
    Public Class Criteria
    End Class
End Namespace
