''' <summary>The jobs of the medicine request screen, then the rules they rest on, over HTTP against the started page.</summary>
Public Class MedicineRequestTests
    ''' <summary>
    ''' Startup scripts are written into the returned HTML, so a save is proven by finding this
    ''' exact script there.
    ''' </summary>
    Private Const Saved As String = "ShowError('Info','Medicine request saved successfully');"

    ''' <summary>
    ''' The message goes in verbatim, so expected texts keep the page's own leading and trailing
    ''' spaces.
    ''' </summary>
    Private Shared Function Warning(ByVal message As String) As String
        Return "ShowError('Warning','" & message & "');"
    End Function

    Private Shared Sub AddHeparin(ByVal page As PageClient, Optional ByVal qty As Integer = 2)
        ' At 45.5 and the default quantity 2, the line's amount is 91.00, a figure many tests
        ' check.
        page.AddLine("Heparin", "G001", "Heparin 5000 IU Inj", "M001", 45.5, qty)
    End Sub

    Private Shared Sub AddEpoetin(ByVal page As PageClient)
        ' 620.25 × 1; together with the Heparin line the total is 711.25.
        page.AddLine("Erythropoietin", "G002", "Epoetin Beta 2000 IU Inj", "M004", 620.25, 1)
    End Sub

    Private Shared Sub ChooseLists(ByVal page As PageClient, Optional ByVal pharmacy As String = "PH01")
        ' Values are option values; the pharmacy chosen decides which package lines pass the stock
        ' check.
        page.Fields("DdlPharmasy") = pharmacy
        page.Fields("DdlOutLets") = "OU02"
    End Sub

    ''' <summary>Saves a new request of a line of each and returns its number.</summary>
    Private Shared Function SaveTwoLines(ByVal page As PageClient) As String
        ChooseLists(page)
        page.Fields("DdlPrioriytStat") = "L"
        AddHeparin(page)
        AddEpoetin(page)
        ' Read before saving, because a successful save moves the shown number on.
        Dim reqNo As String = page.Text("Div_Med_Req_No")
        page.PostBack("btSave")
        Assert.Contains(Saved, page.Html)
        Return reqNo
    End Function

    Private Shared Function NextNumber(ByVal reqNo As String) As String
        ' Assumes a two-letter hospital code and a six-digit serial, as GetMedRequestNumber builds
        ' them: KN000041 gives KN000042.
        Return "KN" & (CInt(reqNo.Substring(2)) + 1).ToString("000000")
    End Function

    <Fact>
    Public Sub OpenScreen_SignsInFirst_ThenShowsPatientRequestNumberDoctorAndLists()
        Dim page As New PageClient
        page.GetPage(PageClient.PagePath & "?Pt_No=IP000123&DoCode=D001")
        ' Without a session the page redirects to the sign-in page, carrying itself as ReturnUrl.
        Assert.Contains("/stubs/Login.aspx?ReturnUrl=", page.Url)
        page.SignIn()
        ' Signing in sends the browser back to the page it first asked for.
        Assert.Contains(PageClient.PagePath, page.Url)
        Assert.Equal("IP000123", page.Text("DivPtNo"))
        Assert.Matches("^KN\d{6}$", page.Text("Div_Med_Req_No"))
        Assert.Equal("Dr . Anil Kumar", Regex.Match(page.Html, "id=""txtDocName""[^>]*value=""([^""]*)""").Groups(1).Value)
        Assert.Equal("D001", page.Fields("HidDocCode"))
        Assert.Contains("<option value=""PH02"">Dialysis Pharmacy</option>", page.Html)
        Assert.Contains("<option value=""OU01"">Dialysis Unit</option>", page.Html)
    End Sub

    <Fact>
    Public Sub PickGenericThenMedicine_OffersTheGenericsMedicinesWithTheirPrice()
        Dim page As PageClient = PageClient.Open()
        ' Page methods answer JSON wrapped in d, which CallMethod strips; each item has label and
        ' val.
        Dim generic As JsonElement = page.CallMethod("FetchGeneric", "{ 'Generic': 'Hep' }")(0)
        Assert.Equal("Heparin G001", generic.GetProperty("label").GetString() & " " & generic.GetProperty("val").GetString())
        Dim medicines As JsonElement = page.CallMethod("FetchMedicine", "{ 'GenericCode': 'G001', 'Medicine': 'Heparin 5' }")
        Assert.Equal(1, medicines.GetArrayLength())
        Assert.Equal("M001", medicines(0).GetProperty("val").GetString())
        Assert.Equal(45.5, medicines(0).GetProperty("price").GetDouble())
    End Sub

    <Fact>
    Public Sub AddLine_ShowsTheLineItsAmountAndTheTotal()
        Dim page As PageClient = PageClient.Open()
        AddHeparin(page)
        AddEpoetin(page)
        ' 2 × 45.5 = 91.00 and 1 × 620.25 = 620.25, both read from each row's hidden fields.
        Assert.Equal({"M001 x 2 = 91.00", "M004 x 1 = 620.25"}, page.Lines())
        Assert.Equal("711.25", page.Text("tdtotal"))
        ' An empty medicine code shows that the entry row was cleared after the add.
        Assert.Equal("", page.Field("hidFootMedicineCode"))
    End Sub

    <Fact>
    Public Sub EditLine_ChangesTheLineWithoutAddingAnother()
        Dim page As PageClient = PageClient.Open()
        AddHeparin(page)
        ' Edit loads the line into the entry row.
        page.ClickImage("imgEdit")
        Assert.Equal("Heparin 5000 IU Inj", page.Field("TxtMedicineName"))
        Assert.Equal("2", page.Field("TxtQty"))
        page.SetField("TxtQty", "3")
        page.SetField("TxtAmount", "136.50")
        ' The tick now replaces the line being edited: 3 × 45.5 = 136.50, and there is still only
        ' one line.
        page.ClickImage("imgAdd")
        Assert.Equal({"M001 x 3 = 136.50"}, page.Lines())
    End Sub

    <Fact>
    Public Sub DeleteLine_RemovesItAndItsAmount()
        Dim page As PageClient = PageClient.Open()
        AddHeparin(page)
        AddEpoetin(page)
        ' Index 0 is the Heparin row; the total falls from 711.25 to 620.25.
        page.ClickImage("imgDelete", 0)
        Assert.Equal({"M004 x 1 = 620.25"}, page.Lines())
        Assert.Equal("620.25", page.Text("tdtotal"))
    End Sub

    <Fact>
    Public Sub ClearEntryRow_EmptiesItAndEndsAnEdit()
        Dim page As PageClient = PageClient.Open()
        AddHeparin(page)
        page.ClickImage("imgEdit")
        ' Clearing ends the edit, so the next tick appends a line instead of replacing Heparin.
        page.ClickImage("imgclear")
        Assert.Equal("", page.Field("TxtGenericName") & page.Field("hidFootGenericCode") & page.Field("TxtQty"))
        AddEpoetin(page)
        Assert.Equal({"M001 x 2 = 91.00", "M004 x 1 = 620.25"}, page.Lines())
    End Sub

    <Fact>
    Public Sub Save_StoresTheRequestAndMovesTheNumberOn()
        ' Each saving test uses its own patient, so its requests do not appear in other tests'
        ' listings.
        Dim page As PageClient = PageClient.Open("IP000301")
        Dim reqNo As String = SaveTwoLines(page)
        ' The shown number is one past the saved one, and the grid is empty.
        Assert.Equal(NextNumber(reqNo), page.Text("Div_Med_Req_No"))
        Assert.Empty(page.Lines())
        ' The number moves on again after the next save.
        AddHeparin(page)
        ChooseLists(page)
        page.PostBack("btSave")
        Assert.Contains(Saved, page.Html)
        Assert.Equal(NextNumber(NextNumber(reqNo)), page.Text("Div_Med_Req_No"))
        page.PostBack("btnView")
        ' The listing is newest first, so the later number comes before reqNo; (?s) lets .* cross
        ' lines.
        Assert.Matches("(?s)" & NextNumber(reqNo) & "\s*</td>\s*<td[^>]*>\s*Main Pharmacy.*" & reqNo & "\s*</td>", page.Html)
    End Sub

    <Fact>
    Public Sub ViewPrevious_ListsThePatientsRequestsWithTheBilledOneMarked()
        Dim page As PageClient = PageClient.Open()
        page.PostBack("btnView")
        ' KN000001 is a request already on file for this patient and is billed, so the billed
        ' image shows.
        Assert.Matches("KN000001\s*</td>\s*<td[^>]*>\s*Main Pharmacy", page.Html)
        Assert.Contains("../Img/Billed.png", page.Html)
        ' While the list is shown, the entry row is not on the page.
        Assert.Empty(page.NamesEndingWith("TxtGenericName"))
    End Sub

    <Fact>
    Public Sub OpenPrevious_BilledRequestShowsItsLinesReadOnly()
        Dim page As PageClient = PageClient.Open()
        page.OpenRequest("KN000001")
        Assert.Equal("KN000001", page.Text("Div_Med_Req_No"))
        ' Amounts read back from the database show without padded decimals (91, 850), while the
        ' total is formatted: 91 + 850 = 941.00.
        Assert.Equal({"M001 x 2 = 91", "M003 x 1 = 850"}, page.Lines())
        Assert.Equal("941.00", page.Text("tdtotal"))
        Assert.Empty(page.NamesEndingWith("imgEdit"))
        Assert.Empty(page.NamesEndingWith("imgDelete"))
        ' A billed request offers no edit, delete or save.
        Assert.Matches("<input[^>]*name=""btSave""[^>]*disabled=", page.Html)
    End Sub

    <Fact>
    Public Sub ChangeSavedRequest_EditedLineIsUpdatedRemovedLineDeletedAndAddedLineOfTheSameGenericKept()
        Dim page As PageClient = PageClient.Open("IP000302")
        Dim reqNo As String = SaveTwoLines(page)
        page.OpenRequest(reqNo)
        Assert.Equal({"M001 x 2 = 91", "M004 x 1 = 620.25"}, page.Lines())
        ' The saved priority is selected again.
        Assert.Contains("<option selected=""selected"" value=""L"">", page.Html)
        page.ClickImage("imgEdit", 0)
        page.SetField("TxtQty", "5")
        ' 5 × 45.5 = 227.50; this edit exercises the UPDATE of a saved line.
        page.SetField("TxtAmount", "227.50")
        page.ClickImage("imgAdd")
        ' Index 1 is Epoetin, which is removed and so deleted on save.
        page.ClickImage("imgDelete", 1)
        ' A second medicine of the same generic: the changed request must open again with both.
        page.AddLine("Heparin", "G001", "Heparin 1000 IU Inj", "M002", 18, 5)
        page.PostBack("btSave")
        Assert.Contains(Saved, page.Html)
        page.OpenRequest(reqNo)
        ' The edited quantity, the removal and the added line all survive reopening.
        Assert.Equal({"M001 x 5 = 227.5", "M002 x 5 = 90"}, page.Lines())
    End Sub

    <Fact>
    Public Sub CommonPackage_FillsTheStockedLinesWarnsOfTheOthersAndSavesAsNewRequest()
        Dim page As PageClient = PageClient.Open("IP000303")
        ' The method's items name the package countryName and its code countryId.
        Dim package As JsonElement = page.CallMethod("FetchCommonMed", "{ 'Medicine': 'Dia' }")(0)
        Assert.Equal("Dialysis Session Kit", package.GetProperty("countryName").GetString())
        ChooseLists(page, "PH02")
        page.Fields("hidCommnmedCode") = package.GetProperty("countryId").GetString()
        ' The picked package code travels in the hidden field, and the dummy button submits it.
        page.Submit("btndummy", "Dummy")
        Assert.Equal({"M001 x 2 = 91"}, page.Lines())
        ' With pharmacy PH02 only the Heparin line is in stock; the other medicine is named in a
        ' warning and left out.
        Assert.Contains(Warning("Medicine(s) Iron Sucrose 100 mg Inj not availabe in selected pharmacy"), page.Html)
        Dim reqNo As String = page.Text("Div_Med_Req_No")
        page.PostBack("btSave")
        Assert.Contains(Saved, page.Html)
        ' The package is saved as a new request, and reopening it shows only the stocked line.
        page.OpenRequest(reqNo)
        Assert.Equal({"M001 x 2 = 91"}, page.Lines())
    End Sub

    <Fact>
    Public Sub ClearScreen_ReturnsToANewRequest()
        Dim page As PageClient = PageClient.Open()
        Dim newNumber As String = page.Text("Div_Med_Req_No")
        page.OpenRequest("KN000001")
        page.Submit("btnCancel", "Clear [Alt+C]")
        ' Opening a saved request did not use up the new number, so the cleared screen shows it
        ' again.
        Assert.Equal(newNumber, page.Text("Div_Med_Req_No"))
        Assert.Empty(page.Lines())
        ' Clear also hides itself, resets the pharmacy to 0 and enables Save again.
        Assert.Empty(page.NamesEndingWith("btnCancel"))
        Assert.Equal("0", page.Fields("DdlPharmasy"))
        Assert.DoesNotMatch("name=""btSave""[^>]*disabled=", page.Html)
    End Sub

    <Fact>
    Public Sub DoctorLookup_OffersTheHospitalsDoctorsByName()
        Dim page As PageClient = PageClient.Open()
        ' The prefix Me matches a single doctor of the signed-in hospital KN.
        Dim doctors As JsonElement = page.CallMethod("FetchBillingdoctors", "{ 'doctors': 'Me' }")
        Assert.Equal(1, doctors.GetArrayLength())
        Assert.Equal("Meera Nair D002", doctors(0).GetProperty("label").GetString() & " " & doctors(0).GetProperty("val").GetString())
    End Sub

    <Fact>
    Public Sub AddRow_WarnsOfAMissingGenericMedicineOrQuantityAndOfAMedicineAddedTwiceEvenOnSave()
        Dim page As PageClient = PageClient.Open()
        ' The checks come in order: generic, then medicine, then quantity.
        page.ClickImage("imgAdd")
        Assert.Contains(Warning("Please select generic name"), page.Html)
        page.SetField("TxtGenericName", "Heparin")
        page.SetField("hidFootGenericCode", "G001")
        page.ClickImage("imgAdd")
        Assert.Contains(Warning(" Please select medicine name"), page.Html)
        page.SetField("TxtMedicineName", "Heparin 5000 IU Inj")
        page.SetField("hidFootMedicineCode", "M001")
        page.ClickImage("imgAdd")
        Assert.Contains(Warning("Please enter quantity"), page.Html)
        AddHeparin(page)
        ' The same medicine again, at quantity 4, is refused, and the first line is kept.
        AddHeparin(page, 4)
        Assert.Contains(Warning("Medicine already added"), page.Html)
        ChooseLists(page)
        page.PostBack("btSave")
        ' Saving right after the duplicate warning reports no success, and the grid keeps only the
        ' first line.
        Assert.DoesNotContain(Saved, page.Html)
        Assert.Equal({"M001 x 2 = 91.00"}, page.Lines())
    End Sub

    <Fact>
    Public Sub Save_WarnsOfNoLinesNoPharmacyNoOutletAndAZeroQuantity()
        Dim page As PageClient = PageClient.Open("IP000304")
        page.PostBack("btSave")
        Assert.Contains(Warning(" Please enter medicine details"), page.Html)
        ' Quantity 0 passes the entry row but is caught at save, after the pharmacy and outlet
        ' checks.
        AddHeparin(page, 0)
        page.PostBack("btSave")
        Assert.Contains(Warning("Please select a pharmacy"), page.Html)
        page.Fields("DdlPharmasy") = "PH01"
        page.PostBack("btSave")
        Assert.Contains(Warning("Please select an outlet "), page.Html)
        page.Fields("DdlOutLets") = "OU01"
        page.PostBack("btSave")
        Assert.Contains(Warning("Set Quantity Greater Than 0 for Heparin 5000 IU Inj"), page.Html)
        ' The listing table has no cells, so none of the failed attempts stored a request for this
        ' patient.
        page.PostBack("btnView")
        Assert.DoesNotContain("</td>", Regex.Match(page.Html, "<table>.*?</table>", RegexOptions.Singleline).Value)
    End Sub
End Class
