Imports Cylaza.Sysatro.CAS.Domain

Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>
    ''' Reads outlets and a patient's dialysis requests and writes requests; each save runs its
    ''' header and line statements on one connection inside one transaction.
    ''' </summary>
    Public Class DialysisBLL
        ''' <summary>The outlets of the type (I: in-patient), of the code unless it is empty.</summary>
        Public Function GetOutlets(ByVal code As String, ByVal type As String) As DataTable
            ' An empty code lists every outlet of the type; a code of Nothing is bound as NULL,
            ' which makes the filter NULL, so no row matches.
            Return DataAccess.GetTable("SELECT ou_code AS OU_CODE, ouc_desc AS OUC_DESC FROM outlets" &
                " WHERE ou_type = @type AND (@code = '' OR ou_code = @code) ORDER BY ouc_desc", "@type", type, "@code", code)
        End Function

        ''' <summary>The patient's requests raised from the dialysis screen in the hospital, newest first.</summary>
        Public Function GetMedReqMasterDetailsFromDialysis(ByVal patientNo As String, ByVal hospital As Object) As DataTable
            ' Slno counts from 1 at the newest request, with req_no breaking ties of equal
            ' req_date; the LEFT JOINs keep a request whose pharmacy, outlet or doctor is missing,
            ' with NULL names.
            Return DataAccess.GetTable("SELECT ROW_NUMBER() OVER (ORDER BY r.req_date DESC, r.req_no DESC) AS Slno, r.req_no AS ReqNo," &
                " p.phc_name AS PharmacyName, r.ph_code AS PharmacyCode, o.ouc_desc AS OUC_DESC, r.ou_code AS OU_CODE," &
                " d.doc_name AS DoctorName, r.do_code AS DoctorCode, r.req_date AS RequestDate, r.priority AS Priority," &
                " r.dis_advice AS DisAdvice, r.bmc_slno AS BMC_SLNO" &
                " FROM med_requests r LEFT JOIN pharmacies p ON p.ph_code = r.ph_code LEFT JOIN outlets o ON o.ou_code = r.ou_code" &
                " LEFT JOIN doctors d ON d.do_code = r.do_code AND d.ho_code = r.ho_code" &
                " WHERE r.pt_no = @pt AND r.ho_code = @ho AND r.from_dialysis = 1 ORDER BY Slno", "@pt", patientNo, "@ho", hospital)
        End Function

        ''' <summary>Stores a new request with its lines, or the changes to the lines of one saved before.</summary>
        Public Function SaveMedicineRequest(ByVal master As IPMedicineRequestDto, ByVal lines As List(Of IPMedicineRequestDto)) As Boolean
            ' An unsaved master gets its header and every line inserted; a saved one keeps its
            ' header and only its lines change.
            Return SaveRequest(master, lines, Not master.IsSaved)
        End Function

        ''' <summary>Stores a new request made from the common medicine package master.CO_Code.</summary>
        Public Function SaveMedicineRequestForCommonPackage(ByVal master As IPMedicineRequestDto, ByVal lines As List(Of IPMedicineRequestDto)) As Boolean
            Return SaveRequest(master, lines, True)
        End Function

        ''' <summary>
        ''' Returns True only after Commit; any exception rolls back the transaction, is logged and
        ''' yields False.
        ''' </summary>
        Private Function SaveRequest(ByVal master As IPMedicineRequestDto, ByVal lines As List(Of IPMedicineRequestDto), ByVal isNew As Boolean) As Boolean
            Using con As SqliteConnection = DataAccess.OpenConnection(), tran As SqliteTransaction = con.BeginTransaction()
                Try
                    ' from_dialysis = 1 lets the dialysis listing find the request; req_date is
                    ' stored as yyyy-MM-dd HH:mm:ss text, so string order is time order.
                    If isNew Then
                        DataAccess.Execute(con, "INSERT INTO med_requests (req_no, ho_code, pt_no, do_code, ph_code, ou_code, priority, user_code, req_date, from_dialysis, co_code)" &
                            " VALUES (@req, @ho, @pt, @do, @ph, @ou, @priority, @user, @date, 1, @co)",
                            "@req", master.ReqNo, "@ho", master.MultiHospitalCode, "@pt", master.PatientNo, "@do", master.DoCode, "@ph", master.PhCode,
                            "@ou", master.OUCode, "@priority", master.PriorityStat, "@user", master.UserCode, "@date", Now.ToString("yyyy-MM-dd HH:mm:ss"), "@co", master.CO_Code)
                    End If
                    ' Lines are keyed by master.ReqNo and SaveOrder as item_slno, so a saved
                    ' line's SaveOrder must be the item_slno it was read with, or its DELETE or
                    ' UPDATE matches nothing.
                    For Each line As IPMedicineRequestDto In lines
                        ' A Single such as 12.3 is stored as 12.3, not as the Double nearest to the Single.
                        Dim parameters() As Object = {"@req", master.ReqNo, "@slno", line.SaveOrder, "@me", line.MedicineCode, "@qty", line.Qty, "@amount", CDbl(CDec(line.UnitAmount))}
                        ' Branch order is precedence: a line of a new request, or one not yet
                        ' saved, is inserted whatever its other flags; a saved line with no flag
                        ' is left alone.
                        If isNew OrElse Not line.IsSaved Then
                            DataAccess.Execute(con, "INSERT INTO med_request_lines (req_no, item_slno, me_code, qty, unit_amount) VALUES (@req, @slno, @me, @qty, @amount)", parameters)
                        ElseIf line.IsRemoved Then
                            ' A saved line that is both removed and edited is deleted, since this
                            ' test comes first.
                            DataAccess.Execute(con, "DELETE FROM med_request_lines WHERE req_no = @req AND item_slno = @slno", parameters)
                        ElseIf line.IsEdited Then
                            ' Only quantity and unit amount change; the stored me_code stays.
                            DataAccess.Execute(con, "UPDATE med_request_lines SET qty = @qty, unit_amount = @amount WHERE req_no = @req AND item_slno = @slno", parameters)
                        End If
                    Next
                    ' Commit follows the header and every line, so one failing statement keeps
                    ' none of this save's rows.
                    tran.Commit()
                    Return True
                Catch ex As Exception
                    tran.Rollback()
                    Dim objGenFun As New GenFunction
                    objGenFun.AddToLogFile("Method : SaveRequest , Exception: " & ex.Message & " Request : " & master.ReqNo, ex, "", "")
                    Return False
                End Try
            End Using
        End Function
    End Class
End Namespace
