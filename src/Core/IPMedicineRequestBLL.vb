Namespace Cylaza.Sysatro.CAS.Core
    Public Class IPMedicineRequestBLL
        ''' <summary>The hospital's next request number: its code, then one past the highest serial saved in it.</summary>
        Public Function GetMedRequestNumber(ByVal hospital As String) As String
            Dim dt As DataTable = DataAccess.GetTable("SELECT IFNULL(MAX(CAST(SUBSTR(req_no, 3) AS INTEGER)), 0) + 1 AS serial" &
                " FROM med_requests WHERE ho_code = @ho", "@ho", hospital)
            Return hospital & Convert.ToInt64(dt.Rows(0)("serial")).ToString("000000")
        End Function

        ''' <summary>The request's lines in their order.</summary>
        Public Function GetAllDataFromDetails(ByVal reqNo As String) As DataTable
            Return DataAccess.GetTable("SELECT ROW_NUMBER() OVER (ORDER BY l.item_slno) AS Slno, g.ge_name AS Generic, g.ge_code AS GenericCode," &
                " m.me_name AS Medicine, m.me_code AS MedicineCode, l.qty AS Qty, l.unit_amount AS UnitAmount," &
                " CAST(l.qty * l.unit_amount AS REAL) AS Amount, l.item_slno AS ItemSlno," &
                " CASE WHEN l.bill_no IS NULL THEN 'N' ELSE 'Y' END AS BILLNO, 1 AS Saved, 0 AS Removed, 0 AS Edited" &
                " FROM med_request_lines l JOIN medicines m ON m.me_code = l.me_code JOIN generics g ON g.ge_code = m.ge_code" &
                " WHERE l.req_no = @req ORDER BY l.item_slno", "@req", reqNo)
        End Function

        ''' <summary>The common medicine packages whose name starts with the text.</summary>
        Public Function GetCommonMedPackage(ByVal name As String) As DataTable
            Return DataAccess.GetTable("SELECT co_code AS CO_CODE, coc_desc AS COC_DESC FROM common_packages" &
                " WHERE coc_desc LIKE @name || '%' ORDER BY coc_desc", "@name", name)
        End Function

        ''' <summary>The package's lines, not yet saved.</summary>
        Public Function GetAllCommonMedByCode(ByVal coCode As String) As DataTable
            Return DataAccess.GetTable("SELECT g.ge_name AS Generic, g.ge_code AS GenericCode, m.me_name AS Medicine, m.me_code AS MedicineCode," &
                " c.qty AS Qty, m.unit_price AS UnitAmount, CAST(c.qty * m.unit_price AS REAL) AS Amount, 0 AS Saved, 0 AS Removed, 0 AS Edited" &
                " FROM common_package_lines c JOIN medicines m ON m.me_code = c.me_code JOIN generics g ON g.ge_code = m.ge_code" &
                " WHERE c.co_code = @co ORDER BY c.slno", "@co", coCode)
        End Function

        ''' <summary>The pharmacy's stock of the medicine, when it has some.</summary>
        Public Function CheckAvailability(ByVal medicineCode As String, ByVal pharmacyCode As String) As DataTable
            Return DataAccess.GetTable("SELECT ph_code, me_code, qty FROM pharmacy_stock WHERE me_code = @me AND ph_code = @ph AND qty > 0",
                "@me", medicineCode, "@ph", pharmacyCode)
        End Function

        ''' <summary>The generic names that start with the text.</summary>
        Public Function GetGenericNames(ByVal name As String) As DataTable
            Return DataAccess.GetTable("SELECT ge_code, ge_name FROM generics WHERE ge_name LIKE @name || '%' ORDER BY ge_name", "@name", name)
        End Function

        ''' <summary>The generic's medicines whose name starts with the text, with their unit price.</summary>
        Public Function GetMedicinesOfGeneric(ByVal genericCode As String, ByVal name As String) As DataTable
            Return DataAccess.GetTable("SELECT me_code, me_name, unit_price FROM medicines WHERE ge_code = @ge AND me_name LIKE @name || '%' ORDER BY me_name",
                "@ge", genericCode, "@name", name)
        End Function
    End Class
End Namespace
