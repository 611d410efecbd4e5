Imports Cylaza.Sysatro.CAS.Domain

Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>
    ''' Builds HospitalDto objects from the hospitals table, carrying only each hospital's decimal
    ''' count.
    ''' </summary>
    Public Class HospitalBLL
        Public Function Retrieve(ByVal criteria As Criteria) As List(Of HospitalDto)
            Dim hospitals As New List(Of HospitalDto)
            ' One DTO per hospital row, in ho_code order; a NULL ho_decimal makes Convert.ToInt32
            ' throw InvalidCastException.
            For Each dr As DataRow In DataAccess.GetTable("SELECT ho_decimal FROM hospitals ORDER BY ho_code").Rows
                hospitals.Add(New HospitalDto With {.HospitalDecimal = Convert.ToInt32(dr("ho_decimal"))})
            Next
            Return hospitals
        End Function
    End Class
End Namespace
