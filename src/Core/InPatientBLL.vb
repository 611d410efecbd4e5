Namespace Cylaza.Sysatro.CAS.Core
    Public Class InPatientBLL
        Public Function GetAllPharmacies() As DataTable
            ' Every pharmacy ordered by name, with its columns aliased to upper case PH_CODE and
            ' PHC_NAME.
            Return DataAccess.GetTable("SELECT ph_code AS PH_CODE, phc_name AS PHC_NAME FROM pharmacies ORDER BY phc_name")
        End Function
    End Class
End Namespace
