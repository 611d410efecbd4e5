Namespace Cylaza.Sysatro.CAS.Core
    Public Class DoctorBLL
        ''' <summary>The hospital's doctors whose name starts with the name, of the code unless it is empty.</summary>
        Public Function GetUserWiseDoctors(ByVal name As String, ByVal code As String, ByVal hospital As Object) As DataTable
            Return DataAccess.GetTable("SELECT do_code AS DOCODE, doc_name AS DocName FROM doctors" &
                " WHERE ho_code = @ho AND doc_name LIKE @name || '%' AND (@code = '' OR do_code = @code) ORDER BY doc_name",
                "@ho", hospital, "@name", name, "@code", code)
        End Function
    End Class
End Namespace
