Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>A medicine request: the request itself (master) or one of its lines.</summary>
    Public Class IPMedicineRequestDto
        Public Property PatientNo As String
        Public Property DoCode As String
        Public Property PhCode As String
        Public Property ReqNo As String
        Public Property OUCode As String
        Public Property UserCode As String
        Public Property PriorityStat As String
        Public Property MultiHospitalCode As String
        Public Property CO_Code As String
        ''' <summary>
        ''' From here down the properties describe a line; SaveRequest reads the ones above only
        ''' from the master, and reads IsSaved from both.
        ''' </summary>
        Public Property MedicineCode As String
        Public Property Qty As Integer
        ''' <summary>
        ''' Stored as item_slno, the key, together with ReqNo, by which a saved line is updated or
        ''' deleted.
        ''' </summary>
        Public Property SaveOrder As Integer
        ''' <summary>
        ''' Saved through Decimal so the stored value keeps its shown digits.
        ''' </summary>
        Public Property UnitAmount As Single
        Public Property IsEdited As Boolean
        Public Property IsRemoved As Boolean
        Public Property IsSaved As Boolean
    End Class
End Namespace
