Namespace Cylaza.Sysatro.CAS.Core
    Public Class NurseStationBLL
    End Class
End Namespace
