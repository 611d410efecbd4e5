Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Web.UI.HtmlControls

Partial Public Class NS_MedicineRequest
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Filled by LoadPharmacy and bound to DdlPharmasy. As a page field it is rebuilt on every
    ''' request and is not kept across postbacks.
    ''' </summary>
    Private _DtPharmacy As New DataTable
    ''' <summary>
    ''' Filled by LoadCommonMed and bound to DdlCommnMed. Like the pharmacy table, it lives only for
    ''' the current request.
    ''' </summary>
    Private _DtCommonMed As New DataTable
    ''' <summary>
    ''' Shared helper used to check the session, push client-side ShowError scripts and write to the
    ''' log file.
    ''' </summary>
    Private _genfun As New GenFunction

    ''' <summary>
    ''' Fills the outlet dropdown from DialysisBLL.GetOutlets("", "I"). If the call fails, the error
    ''' is logged and swallowed, so the dropdown may stay empty.
    ''' </summary>
    Private Sub LoadOutlets()
        Try
            Dim dtOutLets As New DataTable
            Dim objDialysis As New DialysisBLL
            dtOutLets = objDialysis.GetOutlets("", "I")

            DdlOutLets.DataSource = dtOutLets
            DdlOutLets.DataTextField = "OUC_DESC"
            DdlOutLets.DataValueField = "OU_Code"
            DdlOutLets.DataBind()

            ' The placeholder is inserted after DataBind, because binding replaces the items.
            ' SaveMedicineRequest treats index 0 as "no outlet chosen".
            DdlOutLets.Items.Insert(0, New ListItem("--Select--", "0"))
        Catch ex As Exception
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Fills the request header. With no arguments it shows the next free request number. When
    ''' ViewRow passes an existing request's values, it shows that request's number and preselects
    ''' its doctor, pharmacy, priority and outlet.
    ''' </summary>
    Private Sub LoadInPatientInfo(Optional ByVal ReqNo As String = "", Optional ByVal PharmacyCode As String = "", _
       Optional ByVal DocCode As String = "", Optional ByVal DPriority As String = "", _
       Optional ByVal DAdvice As String = "", Optional ByVal DocName As String = "", Optional ByVal OuCode As String = "")
        Try
            Dim objMedRequest As New IPMedicineRequestBLL

            ' Pt_No must be present in the query string. If it is missing, an exception jumps to
            ' the Catch, which logs it and leaves the rest of the header unset.
            DivPtNo.InnerText = Request.QueryString("Pt_No").ToString()

            Dim ReqNoDisp As String = ""
            If DocCode <> "" Then
                HidDocCode.Value = DocCode
                txtDocName.Value = DocName
            End If
            If ReqNo <> "" Then
                Dim sPharmacyNum As String = ""

                ' The displayed number is HoCode followed by ReqNo without its first two
                ' characters. For example, HoCode "H1" and ReqNo "XX0042" give "H10042". A ReqNo
                ' shorter than two characters makes Remove throw, which ends in the Catch.
                sPharmacyNum = Session("HoCode").ToString().Trim + ReqNo.Trim().Remove(0, 2)
                ' The rebuilt number is kept in hidPrevSlno and reused as the text shown in
                ' Div_Med_Req_No.
                hidPrevSlno.Value = sPharmacyNum
                ReqNoDisp = hidPrevSlno.Value.Trim

            Else
                ' A new request takes the next number from GetMedRequestNumber and applies the
                ' same prefix swap as an existing one.
                Dim sReqNo As String = Session("HoCode").ToString().Trim + objMedRequest.GetMedRequestNumber(Session("HoCode").ToString().Trim()).Trim().Remove(0, 2)
                ReqNoDisp = sReqNo
            End If
            If PharmacyCode <> "" Then
                ' If the value is not in the bound list, setting SelectedValue throws. The Catch
                ' then logs it and skips the remaining header steps, so the pharmacy list must
                ' already be bound before this runs.
                DdlPharmasy.SelectedValue = PharmacyCode
            End If

            If DPriority <> "" Then
                DdlPrioriytStat.SelectedValue = DPriority
            End If
            If OuCode.Trim() <> "" Then
                DdlOutLets.SelectedValue = OuCode.Trim()
            End If
            ' SaveMedicineRequest later reads this text back as the master ReqNo, so the number
            ' shown is the number that gets saved.
            Div_Med_Req_No.InnerText = ReqNoDisp

        Catch ex As Exception
            _genfun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Fills the pharmacy dropdown from InPatientBLL.GetAllPharmacies. The "--Select--" entry has
    ''' value "0", which SaveMedicineRequest rejects.
    ''' </summary>
    Public Sub LoadPharmacy()
        Try

            Dim objInPatient As New InPatientBLL

            _DtPharmacy = objInPatient.GetAllPharmacies
            DdlPharmasy.DataSource = _DtPharmacy
            DdlPharmasy.DataTextField = "PHC_NAME"
            DdlPharmasy.DataValueField = "PH_CODE"
            DdlPharmasy.DataBind()
            DdlPharmasy.Items.Insert(0, New ListItem("--Select--", "0"))

        Catch ex As Exception
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Rebinds both repeaters. With no ReqNo, the entry grid gets an empty table that has the
    ''' columns its template binds, leaving only the footer entry row. With a ReqNo, the grid shows
    ''' that request's saved lines. In both cases the history list of the patient's past requests is
    ''' reloaded.
    ''' </summary>
    Private Sub FillRepeater(Optional ByVal ReqNo As String = "")
        Dim objMedRequest As New IPMedicineRequestBLL
        Dim dtToLoad As New DataTable
        dtToLoad.Columns.Add("Slno")
        dtToLoad.Columns.Add("Generic")
        dtToLoad.Columns.Add("GenericCode")
        dtToLoad.Columns.Add("Medicine")
        dtToLoad.Columns.Add("MedicineCode")
        dtToLoad.Columns.Add("Qty")
        dtToLoad.Columns.Add("Amount")
        dtToLoad.Columns.Add("TotalAmount")
        dtToLoad.Columns.Add("UnitAmount")
        dtToLoad.Columns.Add("ItemSlno")
        dtToLoad.Columns.Add("BILLNO")
        dtToLoad.Columns.Add("Saved")
        dtToLoad.Columns.Add("Removed")
        dtToLoad.Columns.Add("Edited")
        If ReqNo <> "" Then
            ' The table built above is replaced completely, so in this case the columns come from
            ' GetAllDataFromDetails.
            dtToLoad = objMedRequest.GetAllDataFromDetails(ReqNo)
            ' A single line with BILLNO 'Y' locks the whole request against further saving by
            ' disabling the Save button.
            If dtToLoad.Select("BILLNO='Y'").Count > 0 Then
                btSave.Enabled = False
            Else
                btSave.Enabled = True
            End If
        End If
        RptAddItems.DataSource = dtToLoad
        RptAddItems.DataBind()
        If ReqNo <> "" Then
            ' Compute returns DBNull when there are no rows, and the total cell is then left blank
            ' rather than showing 0.
            Dim decTotAmount As Object = dtToLoad.Compute("SUM(Amount)", "")
            ' The repeater's last child is taken as the footer item. The entry inputs and the
            ' tdtotal cell are looked up there, so the template must end with a footer.
            With RptAddItems.Controls(RptAddItems.Controls.Count - 1).Controls(0)
                Dim tdtotal As HtmlTableCell = DirectCast(.FindControl("tdtotal"), HtmlTableCell)
                tdtotal.InnerHtml = IIf(IsDBNull(decTotAmount), "", FormatNumber(decTotAmount, 2))
            End With
        End If
        ' The history table is rebuilt on every call, whether or not a ReqNo was given, and its
        ' contents come from GetMedReqMasterDetailsFromDialysis.
        Dim dtDetailsToLoad As New DataTable
        dtDetailsToLoad.Columns.Add("Slno")
        dtDetailsToLoad.Columns.Add("ReqNo")
        dtDetailsToLoad.Columns.Add("PharmacyName")
        dtDetailsToLoad.Columns.Add("PharmacyCode")
        dtDetailsToLoad.Columns.Add("DoctorName")
        dtDetailsToLoad.Columns.Add("DoctorCode")
        dtDetailsToLoad.Columns.Add("RequestDate")
        dtDetailsToLoad.Columns.Add("Priority")
        dtDetailsToLoad.Columns.Add("DisAdvice")
        Dim objDialysisBLL As New DialysisBLL
        ' The history is scoped by the patient number in the query string and the hospital code in
        ' the session.
        dtDetailsToLoad = objDialysisBLL.GetMedReqMasterDetailsFromDialysis(Request.QueryString("Pt_No").ToString(), Session("HoCode"))
        RptItemDetails.DataSource = dtDetailsToLoad
        RptItemDetails.DataBind()
    End Sub
    ''' <summary>
    ''' Validates the form in a fixed order and stops at the first failure with a client warning. It
    ''' then builds one master DTO from the header and one detail DTO per grid row from that row's
    ''' hidden fields. Next it derives the master's edited, removed and saved flags from the rows,
    ''' and calls either the normal save or the common-package save. On success it resets the page
    ''' for a new request.
    ''' </summary>
    Private Sub SaveMedicineRequest()
        Dim _master As New IPMedicineRequestDto
        Dim _listIpMedical As New List(Of IPMedicineRequestDto)
        Dim objIpBLL As New IPMedicineRequestBLL
        Dim objDialysisBLL As New DialysisBLL
        Dim objGenFun As New GenFunction
        Dim EditedSignal As New ArrayList
        Dim RemovedSignal As New ArrayList
        Dim SavedSignal As New ArrayList
        Dim ErrMessage As String = ""
        Dim chk As Boolean
        Try
            ' The checks run in this order: doctor, pharmacy, at least one grid item, then outlet.
            ' Each failure focuses the offending input and returns without saving.
            If HidDocCode.Value = "" Then
                objGenFun.RunScript(Me, "ShowError('Warning','Please select a doctor');", False)
                txtDocName.Focus()
                Exit Sub
            End If
            If DdlPharmasy.SelectedValue = "0" Then
                objGenFun.RunScript(Me, "ShowError('Warning','Please select a pharmacy');", False)
                DdlPharmasy.Focus()
                Exit Sub
            End If

            ' Items.Count also counts rows hidden by RptAddItems_ItemDataBound because they are
            ' marked removed, so such rows satisfy this check.
            If RptAddItems.Items.Count = 0 Then
                objGenFun.RunScript(Me, "ShowError('Warning','Please select medicine');", False)
                With RptAddItems.Controls(RptAddItems.Controls.Count - 1).Controls(0)
                    Dim txtMedicine As HtmlInputText = DirectCast(.FindControl("TxtMedicineName"), HtmlInputText)
                    txtMedicine.Focus()
                End With
                Exit Sub
            Else
                ' Index 0 is the "--Select--" placeholder added in LoadOutlets.
                If DdlOutLets.SelectedIndex <= 0 Then
                    objGenFun.RunScript(Me, "ShowError('Warning','Please select an outlet ');", False)
                    DdlOutLets.Focus()
                    Exit Sub
                Else
                    ' The patient number is taken from the header text that LoadInPatientInfo
                    ' copied from the query string.
                    _master.PatientNo = DivPtNo.InnerText
                    _master.DoCode = HidDocCode.Value
                    _master.PhCode = DdlPharmasy.SelectedValue
                    _master.ReqNo = Div_Med_Req_No.InnerText
                    _master.OUCode = DdlOutLets.SelectedValue.Trim
                    _master.UserCode = Session("UserCode").ToString()
                    _master.PriorityStat = DdlPrioriytStat.SelectedValue
                    _master.MultiHospitalCode = Session("HoCode").ToString().Trim()
                End If

            End If
            Dim sPharmacyNum As String = ""

            ' A fresh request number is fetched with the same prefix swap. It is used only when a
            ' common package is selected (hidCommnmedCode is not empty).
            sPharmacyNum = Session("HoCode").ToString().Trim + objIpBLL.GetMedRequestNumber(Session("HoCode").ToString().Trim()).Trim().Remove(0, 2)


            With RptAddItems
                ' Each row's data round-trips only through its hidden fields, so this loop is the
                ' single source of the saved line values.
                For itms As Integer = 0 To RptAddItems.Items.Count - 1
                    Dim _details As New IPMedicineRequestDto
                    _details.MedicineCode = DirectCast(.Items(itms).FindControl("hidMedicineCode"), HtmlInputHidden).Value
                    ' An empty or non-numeric hidQty makes Convert.ToInt32 throw. The outer Catch
                    ' then shows "Error Happens" and nothing is saved.
                    _details.Qty = Convert.ToInt32(DirectCast(.Items(itms).FindControl("hidQty"), HtmlInputHidden).Value)
                    ' Zero quantities are collected rather than stopping at the first one. For
                    ' example, rows "A" and "B" at quantity 0 give "Set Quantity Greater Than 0
                    ' for A,B", which is shown once the loop has finished.
                    If _details.Qty = 0 Then
                        If ErrMessage <> "" Then
                            ErrMessage = ErrMessage & "," & DirectCast(.Items(itms).FindControl("hidMedicineName"), HtmlInputHidden).Value
                        Else
                            ErrMessage = "Set Quantity Greater Than 0 for " & DirectCast(.Items(itms).FindControl("hidMedicineName"), HtmlInputHidden).Value
                        End If
                    End If
                    _details.UnitAmount = Convert.ToSingle(DirectCast(.Items(itms).FindControl("hidUnitAmount"), HtmlInputHidden).Value)

                    _details.SaveOrder = Convert.ToInt32(DirectCast(.Items(itms).FindControl("hidItemSlno"), HtmlInputHidden).Value)
                    ' The hidden text is compared with the number 1, so "1" gives True and "0"
                    ' gives False. Text that cannot convert to a number raises a cast exception
                    ' that ends in the outer Catch.
                    _details.IsEdited = DirectCast(.Items(itms).FindControl("hidEdited"), HtmlInputHidden).Value = 1
                    _details.IsRemoved = DirectCast(.Items(itms).FindControl("hidRemoved"), HtmlInputHidden).Value = 1
                    ' Unlike the edited and removed flags, any nonzero value here counts as saved.
                    _details.IsSaved = DirectCast(.Items(itms).FindControl("hidSaved"), HtmlInputHidden).Value <> 0
                    _details.MultiHospitalCode = Session("HoCode").ToString().Trim()
                    ' With a common package selected, every line gets the freshly fetched number.
                    ' Otherwise each line uses the number shown in the header.
                    If hidCommnmedCode.Value <> "" Then
                        _details.ReqNo = sPharmacyNum
                    Else
                        _details.ReqNo = Div_Med_Req_No.InnerText
                    End If
                    ' The three lists only count flagged rows, and the master flags below are true
                    ' when at least one row carried the flag.
                    If _details.IsEdited = True Then
                        EditedSignal.Add(1)
                    End If
                    If _details.IsRemoved = True Then
                        RemovedSignal.Add(1)
                    End If
                    If _details.IsSaved = True Then
                        SavedSignal.Add(1)
                    End If
                    _listIpMedical.Add(_details)
                Next
            End With

            ' These reassignments keep the master ReqNo equal to the displayed number. Only the
            ' common-package branch further down changes it.
            If EditedSignal.Count > 0 Then
                _master.IsEdited = True
                _master.ReqNo = Div_Med_Req_No.InnerText
            Else
                _master.IsEdited = False
            End If
            If RemovedSignal.Count > 0 Then
                _master.IsRemoved = True
                _master.ReqNo = Div_Med_Req_No.InnerText
            Else
                _master.IsRemoved = False
            End If

            If SavedSignal.Count > 0 Then
                _master.IsSaved = True
                _master.ReqNo = Div_Med_Req_No.InnerText
            Else
                _master.IsSaved = False
            End If

            ' The quantity check is applied after the loop, so the message names every
            ' zero-quantity medicine. JavaScriptStringEncode escapes names containing quotes
            ' before they are put into the script.
            If ErrMessage <> "" Then
                objGenFun.RunScript(Me, "ShowError('Warning','" + System.Web.HttpUtility.JavaScriptStringEncode(ErrMessage) + "');", False)
                Exit Sub
            End If
            ' An empty hidCommnmedCode means the lines were entered by hand. Otherwise the package
            ' code and the fresh number are sent through SaveMedicineRequestForCommonPackage.
            If hidCommnmedCode.Value = "" Then
                chk = objDialysisBLL.SaveMedicineRequest(_master, _listIpMedical)
            Else
                _master.CO_Code = hidCommnmedCode.Value
                _master.ReqNo = sPharmacyNum

                chk = objDialysisBLL.SaveMedicineRequestForCommonPackage(_master, _listIpMedical)
            End If

            ' On success, whichever branch runs, the grid and form are reset so the page is ready
            ' for the next request.
            If chk = True Then
                If _master.IsSaved = True Then
                    objGenFun.RunScript(Me, "ShowError('Info','Medicine request saved successfully');", False)
                    FillRepeater()
                    btSave.Enabled = True
                    ' The header moves on to the next free number, formatted the same way as in
                    ' LoadInPatientInfo. Clear then rebinds the grid and resets the dropdowns.
                    Div_Med_Req_No.InnerText = Session("HoCode").ToString().Trim + objIpBLL.GetMedRequestNumber(Session("HoCode").ToString().Trim()).Trim().Remove(0, 2)
                    Clear()
                Else
                    ' This branch handles a request where no row was previously saved, which is
                    ' the case for a brand-new request.
                    If _master.IsSaved = False Or (_master.IsSaved = False And hdnMode.Value = "E") Then
                        objGenFun.RunScript(Me, "ShowError('Info','Medicine request saved successfully');", False)
                        FillRepeater()
                        btSave.Enabled = True
                        Div_Med_Req_No.InnerText = Session("HoCode").ToString().Trim + objIpBLL.GetMedRequestNumber(Session("HoCode").ToString().Trim()).Trim().Remove(0, 2)
                        Clear()
                    ElseIf _master.IsEdited = True Then
                        objGenFun.RunScript(Me, "ShowError('Info','Medicine request saved successfully');", False)
                        FillRepeater()
                        btSave.Enabled = True
                        Div_Med_Req_No.InnerText = objIpBLL.GetMedRequestNumber(Session("HoCode").ToString().Trim())
                        DdlPharmasy.Enabled = True
                        DdlOutLets.Enabled = True
                        DdlPrioriytStat.Enabled = True
                        Clear()
                    ElseIf _master.IsRemoved = True Then
                        objGenFun.RunScript(Me, "ShowError('Info','Medicine request saved successfully');", False)
                        FillRepeater()
                        btSave.Enabled = True
                        Clear()
                    End If
                End If
            Else
                ' On failure the entered rows stay in the grid and Save is re-enabled, so the user
                ' can retry.
                objGenFun.RunScript(Me, "ShowError('Error','Medicine request not saved');", False)
                btSave.Enabled = True
            End If

        Catch ex As Exception
            ' Any exception, including bad numbers in the hidden fields, ends here. A generic
            ' error is shown and the details are logged.
            objGenFun.RunScript(Me, "ShowError('Error','Error Happens');", True)
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds a jQuery script for #divMessage. An empty message hides it. Otherwise the text is set
    ''' as its HTML and shown, and when bAutoHide is set it fades out after 6000 ms.
    ''' </summary>
    Private Sub ShowMessage(ByVal sMessage As String, Optional ByVal bAutoHide As Boolean = True)
        Dim objGenFun As New GenFunction
        Dim sFunScript As String
        If sMessage = "" Then
            sFunScript = "$('#divMessage').html('').hide();"
        Else
            ' The message is placed inside a single-quoted script string as is, so callers must
            ' pass text that fits inside such a string.
            sFunScript = "$('#divMessage').html('" & sMessage & "');$('#divMessage').show();"
            If bAutoHide Then
                sFunScript = sFunScript & "$('#divMessage').delay(6000).fadeOut('slow');"
            End If
        End If
        objGenFun.RunScript(Me, sFunScript, False)
    End Sub
    ''' <summary>
    ''' Fills the package dropdown with every package, since an empty filter is passed to
    ''' GetCommonMedPackage. Its "--Select--" entry has value "0".
    ''' </summary>
    Public Sub LoadCommonMed()
        Try

            Dim objMed As New IPMedicineRequestBLL

            _DtCommonMed = objMed.GetCommonMedPackage("")
            DdlCommnMed.DataSource = _DtCommonMed
            DdlCommnMed.DataTextField = "COC_DESC"
            DdlCommnMed.DataValueField = "CO_CODE"
            DdlCommnMed.DataBind()
            DdlCommnMed.Items.Insert(0, New ListItem("--Select--", "0"))

        Catch ex As Exception
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds the entry grid from the package whose code is in hidCommnmedCode. Each package
    ''' medicine is checked for availability in the selected pharmacy. Only available ones are added
    ''' and summed, and unavailable ones are listed in a warning. When no package code is set,
    ''' nothing happens.
    ''' </summary>
    Public Sub FillCommonMed()

        Dim dtTemp As New DataTable
        Dim ObjMed As New IPMedicineRequestBLL
        Dim strMessage As String = ""
        Dim SlNo As Integer
        Dim ValidMessage As String
        Dim dTotalAmount As Double = 0
        ValidMessage = ""
        ' Add columns to your table.
        dtTemp.Columns.Add("Slno")
        dtTemp.Columns.Add("Generic")
        dtTemp.Columns.Add("GenericCode")
        dtTemp.Columns.Add("Medicine")
        dtTemp.Columns.Add("MedicineCode")
        dtTemp.Columns.Add("Qty")
        dtTemp.Columns.Add("Amount")
        dtTemp.Columns.Add("UnitAmount")
        dtTemp.Columns.Add("ItemSlno")
        dtTemp.Columns.Add("BILLNO")
        dtTemp.Columns.Add("Saved")
        dtTemp.Columns.Add("Removed")
        dtTemp.Columns.Add("Edited")
        dtTemp.Columns.Add("TotalAmount")
        ' Without a package code, the grid and its total are left exactly as they were.
        If hidCommnmedCode.Value <> "" Then
            Dim dtComMed As DataTable
            Dim sCOCode As String = hidCommnmedCode.Value
            dtComMed = ObjMed.GetAllCommonMedByCode(sCOCode)
            For Each drComMed As DataRow In dtComMed.Rows
                Dim drTemp As DataRow = dtTemp.NewRow
                ' SlNo counts every package row, including ones later dropped as unavailable, so
                ' numbers can skip. For example, if A is available, B is not and C is available, A
                ' gets 1 and C gets 3.
                SlNo = SlNo + 1
                drTemp("Slno") = SlNo
                drTemp("Generic") = drComMed("Generic")
                drTemp("GenericCode") = drComMed("GenericCode")
                drTemp("Medicine") = drComMed("Medicine")
                drTemp("MedicineCode") = drComMed("MedicineCode")
                drTemp("Qty") = drComMed("Qty")
                drTemp("Amount") = drComMed("Amount")


                ' The running total is stored before this row's amount is added. With amounts 10
                ' and 5, the rows get 0 and 10.
                drTemp("TotalAmount") = dTotalAmount
                drTemp("Saved") = drComMed("Saved")
                drTemp("Removed") = drComMed("Removed")
                drTemp("Edited") = drComMed("Edited")
                drTemp("ItemSlno") = SlNo
                drTemp("UnitAmount") = drComMed("UnitAmount")
                ' Package lines start as unbilled, so they do not trigger the lock that
                ' FillRepeater applies when a line's BILLNO is 'Y'.
                drTemp("BILLNO") = "N"
                ' Only a quantity whose text is exactly "0" is caught here. The check runs before
                ' the availability check, so unavailable medicines can appear in this message too.
                If drTemp("Qty") = "0" Then
                    If ValidMessage = "" Then
                        ValidMessage = "Set Quantity Greater Than 0 for " & drComMed("Medicine") & " "
                    Else
                        ValidMessage = ValidMessage & "," & drComMed("Medicine")
                    End If
                End If
                Dim dtAvail As DataTable
                ' A missing or empty result means the medicine is not stocked in the chosen
                ' pharmacy. That row is skipped and its name is added to strMessage.
                dtAvail = ObjMed.CheckAvailability(drComMed("MedicineCode"), DdlPharmasy.SelectedValue)
                If dtAvail Is Nothing OrElse dtAvail.Rows.Count = 0 Then
                    If strMessage = "" Then
                        strMessage = "Medicine(s) " & drComMed("Medicine") & ""
                    Else
                        strMessage = strMessage & "," & drComMed("Medicine")
                    End If
                Else
                    dTotalAmount = dTotalAmount + drTemp("Amount")
                    dtTemp.Rows.Add(drTemp)
                End If
            Next
            RptAddItems.DataSource = dtTemp
            RptAddItems.DataBind()

            ' The availability warning takes precedence. The quantity warning is shown only when
            ' every package medicine was available.
            If strMessage <> "" Then
                strMessage = strMessage + " not availabe in selected pharmacy"
                _genfun.RunScript(Me, "ShowError('Warning','" + System.Web.HttpUtility.JavaScriptStringEncode(strMessage) + "');", True)
            Else
                If ValidMessage <> "" Then
                    _genfun.RunScript(Me, "ShowError('Warning','" + System.Web.HttpUtility.JavaScriptStringEncode(ValidMessage) + "');", True)
                End If
            End If
            ' The footer total is the sum of the available rows' amounts, written as the raw
            ' Double without FormatNumber.
            With RptAddItems.Controls(RptAddItems.Controls.Count - 1).Controls(0)
                Dim tdtotal As HtmlTableCell = DirectCast(.FindControl("tdtotal"), HtmlTableCell)
                tdtotal.InnerHtml = dTotalAmount
            End With

        End If
    End Sub
    ''' <summary>
    ''' Every request reads the decimal setting from the first hospital record and checks the
    ''' session. The first load fills the pharmacy list, the empty grid plus history, the header and
    ''' the outlets, then preselects the doctor passed as DoCode.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim objHospital As New HospitalBLL
        Dim ObjHosDto As New HospitalDto
        Dim critobj As New Criteria
        ' Index 0 is taken directly, so an empty hospital list throws here, before any other step.
        ObjHosDto = objHospital.Retrieve(critobj)(0)
        Dim UsedDecimal As Integer = ObjHosDto.HospitalDecimal
        ' The session check comes before LoadInPatientInfo and the doctor lookup, which both read
        ' Session("HoCode").
        _genfun.CheckSession()
        If IsPostBack = False Then
            Dim objDoctor As New DoctorBLL
            LoadPharmacy()
            Me.FillRepeater()
            LoadInPatientInfo()
            LoadOutlets()

            Dim dtDoct As DataTable

            dtDoct = objDoctor.GetUserWiseDoctors("", "", Session("HoCode"))
            If dtDoct.Rows.Count > 0 Then
                ' The doctor passed in DoCode is looked up among the doctors available to the user
                ' for this hospital.
                Dim drDoctor() As DataRow = dtDoct.[Select]("DOCODE='" & Request("DoCode") & "'")
                If drDoctor.Length > 0 Then
                    txtDocName.Value = "Dr . " + drDoctor(0)("DocName")
                    HidDocCode.Value = drDoctor(0)("DoCode")
                Else
                    txtDocName.Value = ""
                    ' Without a match, the name is blank but the code is still stored, so the
                    ' doctor check in SaveMedicineRequest passes with the raw value.
                    HidDocCode.Value = Request("DoCode").Trim
                End If
            End If
            ' Stores the hospital's decimal-place setting in a hidden field that the rendered page
            ' can read.
            hfdecimalcount.Value = CStr(UsedDecimal)
        End If
        ' The pharmacy dropdown gets focus on every request, including postbacks.
        DdlPharmasy.Focus()
    End Sub
    ''' <summary>
    ''' The grid keeps its state only in each row's hidden fields. Commands that change it rebuild a
    ''' DataTable from the current items, change that table and rebind. AddRow adds or updates from
    ''' the footer, EditItem loads a row into the footer, DeleteItem drops or flags a row, and
    ''' ClearItem empties the footer.
    ''' </summary>
    Protected Sub RptAddItems_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.RepeaterCommandEventArgs) Handles RptAddItems.ItemCommand
        Dim SlNo, ToItemSlno As Integer
        ToItemSlno = 0
        Dim dAmount, dAmount1 As Double
        dAmount = 0.0
        dAmount1 = 0.0
        Dim dtTemp As New DataTable
        Dim objGenFun As New GenFunction
        Dim hospitalDTO As New HospitalDto
        Dim hospitalBLL As New HospitalBLL
        Dim criteria As New Criteria
        dtTemp.Columns.Add("Slno")
        dtTemp.Columns.Add("Generic")
        dtTemp.Columns.Add("GenericCode")
        dtTemp.Columns.Add("Medicine")
        dtTemp.Columns.Add("MedicineCode")
        dtTemp.Columns.Add("Qty")
        ' AmountForQuantity is typed Double so that DeleteItem can Compute a Sum over it. Amount
        ' holds the same value as formatted text for display.
        dtTemp.Columns.Add("AmountForQuantity", GetType(Double))
        dtTemp.Columns.Add("Amount")
        dtTemp.Columns.Add("TotalAmount")
        dtTemp.Columns.Add("ItemSlno")
        dtTemp.Columns.Add("UnitAmount")
        dtTemp.Columns.Add("BILLNO")
        dtTemp.Columns.Add("Saved")
        dtTemp.Columns.Add("Removed")
        dtTemp.Columns.Add("Edited")
        ' Amounts in this handler are formatted to the hospital's configured number of decimal
        ' places.
        hospitalDTO = hospitalBLL.Retrieve(criteria)(0)
        Dim intDecimal As Integer = hospitalDTO.HospitalDecimal
        Select Case e.CommandName

            Case "AddRow"
                With RptAddItems.Controls(RptAddItems.Controls.Count - 1).Controls(0)
                    Dim txtGenericName As HtmlInputText = DirectCast(.FindControl("TxtGenericName"), HtmlInputText)
                    Dim txtMedicineName As HtmlInputText = DirectCast(.FindControl("TxtMedicineName"), HtmlInputText)
                    Dim hidMedicineCode As HtmlInputHidden = DirectCast(.FindControl("hidFootMedicineCode"), HtmlInputHidden)
                    Dim hidGenericCode As HtmlInputHidden = DirectCast(.FindControl("hidFootGenericCode"), HtmlInputHidden)
                    Dim txtFootQty As HtmlInputText = DirectCast(.FindControl("TxtQty"), HtmlInputText)
                    ' The footer must have a generic, a medicine (both the code and the typed
                    ' name) and a quantity before a row is added.
                    If hidGenericCode.Value = "" Or txtGenericName.Value = "" Then
                        objGenFun.RunScript(Me, "ShowError('Warning','Please select generic name');", False)
                        txtGenericName.Focus()
                        Exit Sub
                    End If

                    If hidMedicineCode.Value = "" Or txtMedicineName.Value = "" Then
                        objGenFun.RunScript(Me, "ShowError('Warning',' Please select medicine name');", False)
                        txtMedicineName.Focus()
                        Exit Sub
                    End If
                    If txtFootQty.Value = "" Then
                        objGenFun.RunScript(Me, "ShowError('Warning','Please enter quantity');", False)
                        txtFootQty.Focus()
                        Exit Sub
                    End If
                End With
                With RptAddItems
                    dtTemp.Clear()
                    ' Existing rows are copied with Slno renumbered 1..n and ItemSlno preserved.
                    ' ToItemSlno ends as the ItemSlno of the last row copied.
                    For itms As Integer = 0 To RptAddItems.Items.Count - 1
                        Dim drTemp As DataRow = dtTemp.NewRow
                        SlNo = SlNo + 1
                        drTemp("Slno") = SlNo
                        drTemp("Generic") = DirectCast(.Items(itms).FindControl("hidGenericName"), HtmlInputHidden).Value
                        drTemp("GenericCode") = DirectCast(.Items(itms).FindControl("hidGenericCode"), HtmlInputHidden).Value
                        drTemp("Medicine") = DirectCast(.Items(itms).FindControl("hidMedicineName"), HtmlInputHidden).Value
                        drTemp("MedicineCode") = DirectCast(.Items(itms).FindControl("hidMedicineCode"), HtmlInputHidden).Value
                        drTemp("Qty") = DirectCast(.Items(itms).FindControl("hidQty"), HtmlInputHidden).Value
                        ' Each amount is formatted with intDecimal. For example, 12.5 with 2
                        ' decimals becomes "12.50".
                        Dim dItemAmount As Double = Convert.ToDouble(DirectCast(.Items(itms).FindControl("hidAmount"), HtmlInputHidden).Value)
                        Dim strFormat As String = FormatNumber(dItemAmount, intDecimal)
                        drTemp("AmountForQuantity") = dItemAmount
                        drTemp("Amount") = strFormat
                        dAmount = dAmount + dItemAmount
                        drTemp("TotalAmount") = dAmount
                        drTemp("Saved") = DirectCast(.Items(itms).FindControl("hidSaved"), HtmlInputHidden).Value
                        drTemp("Removed") = DirectCast(.Items(itms).FindControl("hidRemoved"), HtmlInputHidden).Value
                        drTemp("Edited") = DirectCast(.Items(itms).FindControl("hidEdited"), HtmlInputHidden).Value
                        drTemp("ItemSlno") = DirectCast(.Items(itms).FindControl("hidItemSlno"), HtmlInputHidden).Value
                        drTemp("UnitAmount") = DirectCast(.Items(itms).FindControl("hidUnitAmount"), HtmlInputHidden).Value
                        ToItemSlno = drTemp("ItemSlno")
                        drTemp("BILLNO") = "N"
                        dtTemp.Rows.Add(drTemp)
                    Next
                End With
                With RptAddItems.Controls(RptAddItems.Controls.Count - 1).Controls(0)
                    Dim hidfootItemSlno As HtmlInputHidden = DirectCast(.FindControl("hidFootItemSlno"), HtmlInputHidden)
                    Dim drTemp As DataRow
                    ' In edit mode ("E"), the footer's ItemSlno names an existing row, which is
                    ' updated in place and marked Edited = 1. The mode is cleared so the next
                    ' AddRow adds a new row.
                    If dtTemp.Select("ItemSlno='" & hidfootItemSlno.Value & "'").Count <> 0 And hdnMode.Value = "E" Then
                        hdnMode.Value = ""
                        drTemp = dtTemp.Select("ItemSlno='" & hidfootItemSlno.Value & "'").FirstOrDefault
                        drTemp("Edited") = 1
                    ElseIf dtTemp.Select("MedicineCode='" & DirectCast(.FindControl("hidFootMedicineCode"), HtmlInputHidden).Value & "'").Count = 0 Then
                        drTemp = dtTemp.NewRow
                        SlNo = SlNo + 1
                        drTemp("Slno") = SlNo
                        drTemp("Saved") = 0
                        drTemp("Removed") = 0
                        drTemp("Edited") = 0
                        drTemp("BILLNO") = "N"
                        drTemp("ItemSlno") = ToItemSlno + 1
                    Else
                        ' A duplicate code leaves the grid unbound and returns before
                        ' ViewState("Added") is set, so btSave_Click does not save.
                        objGenFun.RunScript(Me, "ShowError('Warning','Medicine already added');", False)
                        Dim txtMedicineName As HtmlInputText = DirectCast(.FindControl("TxtMedicineName"), HtmlInputText)
                        txtMedicineName.Focus()
                        Exit Sub
                    End If
                    ' Whether the row is new or being edited, it takes its values from the footer
                    ' inputs.
                    drTemp("Generic") = DirectCast(.FindControl("TxtGenericName"), HtmlInputText).Value
                    drTemp("GenericCode") = DirectCast(.FindControl("hidFootGenericCode"), HtmlInputHidden).Value
                    drTemp("Medicine") = DirectCast(.FindControl("TxtMedicineName"), HtmlInputText).Value
                    drTemp("MedicineCode") = DirectCast(.FindControl("hidFootMedicineCode"), HtmlInputHidden).Value
                    drTemp("Qty") = DirectCast(.FindControl("TxtQty"), HtmlInputText).Value
                    Dim dblAmount As Double = 0.0
                    dblAmount = Convert.ToDouble(DirectCast(.FindControl("TxtAmount"), HtmlInputText).Value)
                    Dim strAmtFormat As String = FormatNumber(dblAmount, intDecimal)
                    drTemp("AmountForQuantity") = dblAmount
                    drTemp("Amount") = strAmtFormat
                    ' dAmount1 holds only this row's amount at this point, so the row's
                    ' TotalAmount is just its own formatted amount. The footer total is recomputed
                    ' after binding.
                    dAmount1 = dAmount1 + dblAmount
                    Dim strFormat As String = FormatNumber(dAmount1, intDecimal)
                    drTemp("TotalAmount") = strFormat
                    drTemp("UnitAmount") = DirectCast(.FindControl("HidUnitAmount"), HtmlInputHidden).Value
                    ' A row being edited already belongs to the table, so only a new row is added
                    ' here.
                    If dtTemp.Select("MedicineCode='" & DirectCast(.FindControl("hidFootMedicineCode"), HtmlInputHidden).Value & "'").Count = 0 Then
                        dtTemp.Rows.Add(drTemp)
                    End If
                End With
                ' AcceptChanges commits the rebuilt table, which is then bound as a whole.
                dtTemp.AcceptChanges()
                RptAddItems.DataSource = dtTemp
                RptAddItems.DataBind()
                dAmount1 = 0.0
                ' The footer total is summed from the freshly bound rows' hidAmount values.
                For itms As Integer = 0 To RptAddItems.Items.Count - 1
                    dAmount1 = dAmount1 + Convert.ToDouble(DirectCast(RptAddItems.Items(itms).FindControl("hidAmount"), HtmlInputHidden).Value)
                Next
                With RptAddItems.Controls(RptAddItems.Controls.Count - 1).Controls(0)
                    Dim tdtotal As HtmlTableCell = DirectCast(.FindControl("tdtotal"), HtmlTableCell)

                    tdtotal.InnerHtml = FormatNumber(dAmount1, intDecimal)
                End With
                RptAddItems.Controls(RptAddItems.Controls.Count - 1).Controls(0).FindControl("TxtGenericName").Focus()
                ' This tells btSave_Click that the footer entry was accepted, so the save can go
                ' ahead.
                ViewState("Added") = "Y"

            ' Copies the chosen row into the footer inputs and sets hdnMode to "E", so the next
            ' AddRow updates that row instead of adding one. The grid itself is not rebound.
            Case "EditItem"
                hdnMode.Value = "E"
                With RptAddItems
                    dtTemp.Clear()
                    For itms As Integer = 0 To RptAddItems.Items.Count - 1
                        ' The command argument is matched against each row's ItemSlno, not its
                        ' display Slno.
                        If e.CommandArgument = DirectCast(.Items(itms).FindControl("hidItemSlno"), HtmlInputHidden).Value Then


                            With RptAddItems.Controls(RptAddItems.Controls.Count - 1).Controls(0)
                                DirectCast(.FindControl("TxtGenericName"), HtmlInputText).Value = DirectCast(RptAddItems.Items(itms).FindControl("hidGenericName"), HtmlInputHidden).Value
                                DirectCast(.FindControl("hidFootGenericCode"), HtmlInputHidden).Value = DirectCast(RptAddItems.Items(itms).FindControl("hidGenericCode"), HtmlInputHidden).Value
                                DirectCast(.FindControl("TxtMedicineName"), HtmlInputText).Value = DirectCast(RptAddItems.Items(itms).FindControl("hidMedicineName"), HtmlInputHidden).Value.Trim()
                                DirectCast(.FindControl("hidFootMedicineCode"), HtmlInputHidden).Value = DirectCast(RptAddItems.Items(itms).FindControl("hidMedicineCode"), HtmlInputHidden).Value
                                DirectCast(.FindControl("TxtQty"), HtmlInputText).Value = DirectCast(RptAddItems.Items(itms).FindControl("hidQty"), HtmlInputHidden).Value
                                DirectCast(.FindControl("hidFootQty"), HtmlInputHidden).Value = DirectCast(RptAddItems.Items(itms).FindControl("hidQty"), HtmlInputHidden).Value
                                DirectCast(.FindControl("TxtAmount"), HtmlInputText).Value = DirectCast(RptAddItems.Items(itms).FindControl("hidAmount"), HtmlInputHidden).Value
                                DirectCast(.FindControl("HidUnitAmount"), HtmlInputHidden).Value = DirectCast(RptAddItems.Items(itms).FindControl("hidUnitAmount"), HtmlInputHidden).Value
                                DirectCast(.FindControl("hidFootItemSlno"), HtmlInputHidden).Value = DirectCast(RptAddItems.Items(itms).FindControl("hidItemSlno"), HtmlInputHidden).Value
                            End With
                        End If
                    Next
                End With

            ' Removes a row. An unsaved target is simply left out. A previously saved target is
            ' kept with Removed = 1 so the save can act on it while ItemDataBound hides it. For
            ' example, with row 1 saved and row 2 unsaved, deleting 1 keeps it flagged, and
            ' deleting 2 drops it.
            Case "DeleteItem"

                With RptAddItems
                    dtTemp.Clear()
                    For itms As Integer = 0 To RptAddItems.Items.Count - 1

                        ' A row is kept if it is not the target, or if it has already been saved.
                        If e.CommandArgument <> DirectCast(.Items(itms).FindControl("hidItemSlno"), HtmlInputHidden).Value _
                        Or DirectCast(.Items(itms).FindControl("hidSaved"), HtmlInputHidden).Value = 1 Then

                            Dim drTemp As DataRow = dtTemp.NewRow
                            SlNo = SlNo + 1
                            drTemp("Slno") = SlNo
                            drTemp("Generic") = DirectCast(.Items(itms).FindControl("hidGenericName"), HtmlInputHidden).Value
                            drTemp("GenericCode") = DirectCast(.Items(itms).FindControl("hidGenericCode"), HtmlInputHidden).Value
                            drTemp("Medicine") = DirectCast(.Items(itms).FindControl("hidMedicineName"), HtmlInputHidden).Value
                            drTemp("MedicineCode") = DirectCast(.Items(itms).FindControl("hidMedicineCode"), HtmlInputHidden).Value
                            drTemp("Qty") = DirectCast(.Items(itms).FindControl("hidQty"), HtmlInputHidden).Value
                            drTemp("AmountForQuantity") = Convert.ToDouble(DirectCast(.Items(itms).FindControl("hidAmount"), HtmlInputHidden).Value)
                            Dim dAmountDel As Double = Convert.ToDouble(DirectCast(.Items(itms).FindControl("hidAmount"), HtmlInputHidden).Value)
                            Dim strAmounttFormat As String = FormatNumber(dAmountDel, intDecimal)
                            drTemp("Amount") = strAmounttFormat
                            drTemp("UnitAmount") = DirectCast(.Items(itms).FindControl("hidUnitAmount"), HtmlInputHidden).Value
                            drTemp("Saved") = DirectCast(.Items(itms).FindControl("hidSaved"), HtmlInputHidden).Value
                            drTemp("Edited") = DirectCast(.Items(itms).FindControl("hidEdited"), HtmlInputHidden).Value
                            ' Only the target row that was already saved gets the removed flag.
                            ' The other rows keep whatever flag they had.
                            If e.CommandArgument = DirectCast(.Items(itms).FindControl("hidItemSlno"), HtmlInputHidden).Value _
                                And DirectCast(.Items(itms).FindControl("hidSaved"), HtmlInputHidden).Value = 1 Then
                                drTemp("Removed") = 1
                            Else
                                drTemp("Removed") = DirectCast(.Items(itms).FindControl("hidRemoved"), HtmlInputHidden).Value
                            End If
                            drTemp("ItemSlno") = DirectCast(.Items(itms).FindControl("hidItemSlno"), HtmlInputHidden).Value
                            ToItemSlno = drTemp("ItemSlno")

                            drTemp("BILLNO") = "N"
                            dAmount = dAmount + Convert.ToDouble(DirectCast(.Items(itms).FindControl("hidAmount"), HtmlInputHidden).Value)
                            dtTemp.Rows.Add(drTemp)
                        End If
                    Next
                End With

                dtTemp.AcceptChanges()
                RptAddItems.DataSource = dtTemp
                RptAddItems.DataBind()
                ' The total excludes rows flagged as removed. When no row qualifies, Compute
                ' returns DBNull and the cell shows zero in the configured format, such as "0.00".
                Dim totalamt As Object = dtTemp.Compute("Sum(AmountForQuantity)", "Removed <>'1'")
                Dim decimalformat As String = FormatNumber("0", intDecimal)
                Dim decimalformatamount As String = FormatNumber(IIf(IsDBNull(totalamt), 0, totalamt), intDecimal)
                With RptAddItems.Controls(RptAddItems.Controls.Count - 1).Controls(0)
                    Dim tdtotal As HtmlTableCell = DirectCast(.FindControl("tdtotal"), HtmlTableCell)
                    tdtotal.InnerHtml = IIf(IsDBNull(totalamt), decimalformat, decimalformatamount)
                End With
                RptAddItems.Controls(RptAddItems.Controls.Count - 1).Controls(0).FindControl("TxtGenericName").Focus()

            ' Empties every footer input and leaves edit mode, so the next AddRow adds a new row.
            Case "ClearItem"
                With RptAddItems.Controls(RptAddItems.Controls.Count - 1).Controls(0)
                    DirectCast(.FindControl("hidFootGenericCode"), HtmlInputHidden).Value = ""
                    DirectCast(.FindControl("TxtGenericName"), HtmlInputText).Value = ""
                    DirectCast(.FindControl("TxtMedicineName"), HtmlInputText).Value = ""
                    DirectCast(.FindControl("hidFootMedicineCode"), HtmlInputHidden).Value = ""
                    DirectCast(.FindControl("TxtQty"), HtmlInputText).Value = ""
                    DirectCast(.FindControl("hidFootQty"), HtmlInputHidden).Value = ""
                    DirectCast(.FindControl("TxtAmount"), HtmlInputText).Value = ""
                    DirectCast(.FindControl("HidUnitAmount"), HtmlInputHidden).Value = ""
                    DirectCast(.FindControl("hidFootItemSlno"), HtmlInputHidden).Value = ""
                End With
                hdnMode.Value = ""
        End Select
    End Sub
    ''' <summary>
    ''' If the footer still holds a selected medicine, it is first pushed through the footer
    ''' button's own ItemCommand, and the save goes ahead only if that add succeeded. Otherwise the
    ''' grid must already contain at least one row.
    ''' </summary>
    Protected Sub btSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btSave.Click
        With RptAddItems.Controls(RptAddItems.Controls.Count - 1).Controls(0)
            If (DirectCast(.FindControl("hidFootMedicineCode"), HtmlInputHidden).Value <> "") Then

                Dim btnAdd As ImageButton = DirectCast(.FindControl("imgAdd"), ImageButton)

                ' The synthetic event carries imgAdd's own command name and argument, so the call
                ' takes the same branch that clicking the button would.
                Dim cmdEventArg As CommandEventArgs = New CommandEventArgs(btnAdd.CommandName, btnAdd.CommandArgument)

                Dim repeaterItemEventArg As RepeaterCommandEventArgs = New RepeaterCommandEventArgs(CType(RptAddItems.Controls(RptAddItems.Controls.Count - 1), RepeaterItem), btnAdd, cmdEventArg)

                ' The flag is reset first, so a "Y" left in ViewState from an earlier postback
                ' cannot trigger a save after a failed add.
                ViewState("Added") = ""
                RptAddItems_ItemCommand(btnAdd, repeaterItemEventArg)
                If ViewState("Added") = "Y" Then
                    SaveMedicineRequest()
                End If
            Else
                If RptAddItems.Items.Count = 0 Then
                    _genfun.RunScript(Me, "ShowError('Warning',' Please enter medicine details');", False)
                    Dim txtMedicineName As HtmlInputText = DirectCast(.FindControl("TxtMedicineName"), HtmlInputText)
                    txtMedicineName.Focus()
                    Exit Sub
                Else
                    SaveMedicineRequest()
                End If
            End If
        End With

    End Sub
    ''' <summary>
    ''' Switches to the history list of past requests and shows the cancel button.
    ''' </summary>
    Protected Sub btnView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnView.Click
        RptItemDetails.Visible = True
        RptAddItems.Visible = False
        btnCancel.Visible = True

    End Sub
    Protected Sub RptItemDetails_ItemDataBound(sender As Object, e As RepeaterItemEventArgs) Handles RptItemDetails.ItemDataBound

    End Sub

    ''' <summary>
    ''' ViewRow opens a past request. It reads the clicked row's hidden fields, fills the header and
    ''' grid with that request, and locks the pharmacy, outlet and priority so that only the lines
    ''' can change.
    ''' </summary>
    Protected Sub RptItemDetails_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.RepeaterCommandEventArgs) Handles RptItemDetails.ItemCommand
        Select Case e.CommandName
            Case "ViewRow"
                Dim ReqNo As String = e.CommandArgument.ToString()
                Dim PharmacyCode As String = ""
                Dim DocCode As String = ""
                Dim DPriority As String = ""
                Dim DAdvice As String = ""
                Dim DocName As String = ""
                Dim Ouletcode As String = ""

                ' The pharmacy value comes from the hidden field named hdnoutletCode, and the
                ' outlet from HidOuCode.
                PharmacyCode = DirectCast(e.Item.FindControl("hdnoutletCode"), HtmlInputHidden).Value
                DocCode = DirectCast(e.Item.FindControl("hdnDoctorCode"), HtmlInputHidden).Value
                DPriority = DirectCast(e.Item.FindControl("hidPriority"), HtmlInputHidden).Value
                DAdvice = DirectCast(e.Item.FindControl("hidDisAdvice"), HtmlInputHidden).Value
                DocName = DirectCast(e.Item.FindControl("hdndocName"), HtmlInputHidden).Value
                Ouletcode = DirectCast(e.Item.FindControl("HidOuCode"), HtmlInputHidden).Value
                RptItemDetails.Visible = False
                RptAddItems.Visible = True
                ' The header is filled before the grid. FillRepeater may then disable Save if any
                ' of the request's lines are billed.
                LoadInPatientInfo(ReqNo, PharmacyCode, DocCode, DPriority, DAdvice, DocName, Ouletcode)
                FillRepeater(ReqNo)
                DdlPharmasy.Enabled = False
                DdlOutLets.Enabled = False
                DdlPrioriytStat.Enabled = False

        End Select
    End Sub

    ''' <summary>
    ''' Rows flagged as removed are hidden but still exist in Items. Later commands and the save
    ''' still read their hidden fields, so a removal reaches the save.
    ''' </summary>
    Protected Sub RptAddItems_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles RptAddItems.ItemDataBound

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            ' The hidden text is compared numerically with 1, the same way SaveMedicineRequest
            ' reads it.
            If DirectCast(e.Item.FindControl("hidRemoved"), HtmlInputHidden).Value = 1 Then

                e.Item.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the entry grid and fills it from the package code currently in hidCommnmedCode.
    ''' </summary>
    Protected Sub btndummy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btndummy.Click
        RptAddItems.Visible = True
        RptItemDetails.Visible = False

        FillCommonMed()
    End Sub

    ''' <summary>
    ''' Runs the client DrawPicker script, resets the form and shows the next new request number
    ''' again.
    ''' </summary>
    Protected Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Dim objGenFun As New GenFunction

        objGenFun.RunScript(Me, "DrawPicker();", False)
        Clear()
        LoadInPatientInfo()
    End Sub
    ''' <summary>
    ''' Resets to an empty new request. It rebinds both repeaters, shows the entry grid, returns the
    ''' pharmacy and outlet to their placeholders, clears the package selection and re-enables the
    ''' controls that ViewRow locks.
    ''' </summary>
    Private Sub Clear()
        FillRepeater()
        RptItemDetails.Visible = False
        RptAddItems.Visible = True
        btnCancel.Visible = False
        ' The priority dropdown keeps its current selection and is only re-enabled.
        DdlPharmasy.SelectedIndex = 0
        DdlOutLets.SelectedIndex = 0
        txtCommonMed.Value = ""
        hidCommnmedCode.Value = ""
        btSave.Enabled = True


        DdlOutLets.Enabled = True
        DdlPrioriytStat.Enabled = True
        DdlPharmasy.Enabled = True
    End Sub

    ''' <summary>
    ''' Page method that returns the packages matching the text. Each package becomes an anonymous
    ''' object in which label and countryName carry its description and countryId its code.
    ''' </summary>
    <WebMethod()>
    Public Shared Function FetchCommonMed(ByVal Medicine As String) As List(Of Object)
        Dim objMed As New IPMedicineRequestBLL
        Return (From dr As DataRow In objMed.GetCommonMedPackage(Medicine).Rows
                Select CObj(New With {.label = dr("COC_DESC"), .countryName = dr("COC_DESC"), .countryId = dr("CO_CODE")})).ToList()
    End Function

    ''' <summary>
    ''' Session access is enabled because the doctor list is scoped by HoCode, which this shared
    ''' method reads through HttpContext.Current.
    ''' </summary>
    <WebMethod(EnableSession:=True)>
    Public Shared Function FetchBillingdoctors(ByVal doctors As String) As List(Of Object)
        Dim objDoctor As New DoctorBLL
        Return (From dr As DataRow In objDoctor.GetUserWiseDoctors(doctors, "", HttpContext.Current.Session("HoCode")).Rows
                Select CObj(New With {.label = dr("DocName"), .val = dr("DOCODE")})).ToList()
    End Function

    ''' <summary>
    ''' Returns the generic names matching the text as label/val pairs of name and code.
    ''' </summary>
    <WebMethod()>
    Public Shared Function FetchGeneric(ByVal Generic As String) As List(Of Object)
        Dim objMed As New IPMedicineRequestBLL
        Return (From dr As DataRow In objMed.GetGenericNames(Generic).Rows
                Select CObj(New With {.label = dr("ge_name"), .val = dr("ge_code")})).ToList()
    End Function

    ''' <summary>
    ''' Returns the medicines of a generic that match the text, each with its name, code and unit
    ''' price.
    ''' </summary>
    <WebMethod()>
    Public Shared Function FetchMedicine(ByVal GenericCode As String, ByVal Medicine As String) As List(Of Object)
        Dim objMed As New IPMedicineRequestBLL
        Return (From dr As DataRow In objMed.GetMedicinesOfGeneric(GenericCode, Medicine).Rows
                Select CObj(New With {.label = dr("me_name"), .val = dr("me_code"), .price = dr("unit_price")})).ToList()
    End Function
End Class
