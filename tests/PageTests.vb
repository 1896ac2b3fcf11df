<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The jobs of ../shared/JOBS.md, each through the served page.</summary>
Public Class PageTests

    <Fact>
    Public Sub J1_NewRequestShowsNextDocNoAndReasons()
        Dim expected = CInt(PageClient.Scalar("SELECT COALESCE(MAX(doc_lastno), 0) + 1 FROM ll_docnumber WHERE doc_type = 5"))
        Dim page As New PageClient()
        page.Open()
        Assert.Equal(CStr(expected), page.Value("txtDocNo"))
        Assert.NotNull(page.Resolve("txtITEMS"))
        Assert.DoesNotContain("id=""SearchROW""", page.Html)
        Assert.Contains(">Entered by mistake</option>", page.Html)
        ' HO2's laundry parameter is "N": reasons are typed, so the master list stays empty.
        Dim freeText As New PageClient("U01", "HO2")
        freeText.Open()
        Assert.Equal("N", freeText.Value("hdnEnableCancelfromMaster"))
        Assert.DoesNotContain("<option", freeText.Html)
    End Sub

    ''' <summary>Signs in, opens a new request and picks the tailor as the lookup does.</summary>
    Private Shared Function NewRequest() As PageClient
        Dim page As New PageClient()
        page.Open()
        page.Fields("txtTailor") = "Ravi Kumar"
        page.Fields("txtTailorHideList") = "T01"
        Return page
    End Function

    ''' <summary>Fills the entry row as the item lookup and the user do, then clicks Add.</summary>
    Private Shared Function AddItem(page As PageClient, name As String, code As String, qty As String, raw As String) As String
        Return page.Click("imgAdd", New Dictionary(Of String, String) From {{"txtITEMS", name}, {"txtITEMhideList", code},
            {"txtRequiredQTY", qty}, {"txtRowMaterialQty", raw}, {"txtTailoringRate", "150"}, {"hidPreparedQty", "2.5"}})
    End Function

    ''' <summary>The item rows as "SLno ItemCode RequiredQty".</summary>
    Private Shared Function Rows(page As PageClient) As List(Of String)
        Return Regex.Matches(page.Html, "name=""(rptItemSelection\$ctl\d+\$)hidSLno""[^>]*value=""([^""]*)""").
            Select(Function(m) m.Groups(2).Value & " " & page.Fields(m.Groups(1).Value & "hidItemCode") & " " & page.Fields(m.Groups(1).Value & "hidRequiredQty")).ToList()
    End Function

    <Fact>
    Public Sub J2_AddItemWithLookupAndEachWarning()
        Dim items = New HttpClient().GetStringAsync(PageClient.BaseUrl & "/src/Lookup.ashx?list=item&term=nurse").Result
        Assert.Equal("[{""label"":""Nurse Uniform"",""code"":""I01"",""rate"":150,""reqperitem"":2.5}]", items)
        Dim page As New PageClient()
        page.Open()
        AddItem(page, "Nurse Uniform", "I01", "4", "10")
        Assert.Equal({"Warning: Tailor Name cannot be blank"}, page.Messages())
        page.Fields("txtTailor") = "Ravi Kumar"
        AddItem(page, "", "", "4", "10")
        Assert.Equal({"Warning: Item Name cannot be blank"}, page.Messages())
        AddItem(page, "Nurse Uniform", "I01", "", "10")
        Assert.Equal({"Warning: Required Quantity cannot be blank"}, page.Messages())
        AddItem(page, "Nurse Uniform", "I01", "0", "10")
        Assert.Equal({"Warning: Required Quantity cannot be zero"}, page.Messages())
        AddItem(page, "Nurse Uniform", "I01", "4", "")
        Assert.Equal({"Warning: Row material quantity cannot be blank"}, page.Messages())
        Dim logFile = Path.Combine(AppContext.BaseDirectory, "../../../../App_Data/Laundry.log")
        Dim logged = If(File.Exists(logFile), New FileInfo(logFile).Length, 0)
        AddItem(page, "Nurse Uniform", "I01", "abc", "10")
        Assert.Equal({"Warning: Conversion from string ""abc"" to type 'Double' is not valid."}, page.Messages())
        Assert.Contains("Method : rptItemSelection_ItemCommand", File.ReadAllText(logFile).Substring(CInt(logged)))
        AddItem(page, "Nurse Uniform", "I01", "4", "10")
        Assert.Empty(page.Messages())
        Assert.Equal({"1 I01 4"}, Rows(page))
        AddItem(page, "Nurse Uniform", "I01", "2", "3")
        Assert.Equal({"Warning: Item already added"}, page.Messages())
        Assert.Equal({"1 I01 4"}, Rows(page))
    End Sub

    <Fact>
    Public Sub J3_EditChangesTheRowInPlace()
        Dim page = NewRequest()
        AddItem(page, "Nurse Uniform", "I01", "4", "10")
        AddItem(page, "Patient Gown", "I03", "3", "5")
        page.Click("ctl01$lnkEdit")
        Assert.Equal({"Nurse Uniform", "4", "1"}, {page.Value("txtITEMS"), page.Value("txtRequiredQTY"), page.Value("hidFootItemSlno")})
        page.Click("imgAdd", New Dictionary(Of String, String) From {{"txtRequiredQTY", "7"}})
        Assert.Equal({"1 I01 7", "2 I03 3"}, Rows(page))
    End Sub

    <Fact>
    Public Sub J4_DeleteRenumbersTheRest()
        Dim page = NewRequest()
        AddItem(page, "Nurse Uniform", "I01", "4", "10")
        AddItem(page, "Doctor Coat", "I02", "2", "6")
        AddItem(page, "Patient Gown", "I03", "3", "5")
        page.Click("ctl01$lnkDelete")
        Assert.Equal({"1 I02 2", "2 I03 3"}, Rows(page))
    End Sub

    <Fact>
    Public Sub J5_ClearEntryRowBlanksItsBoxesAndKeepsRows()
        Dim page = NewRequest()
        AddItem(page, "Nurse Uniform", "I01", "4", "10")
        page.Click("lnkClear", New Dictionary(Of String, String) From {{"txtITEMS", "Doctor Coat"}, {"txtRequiredQTY", "2"}})
        Assert.Contains("$('#rptItemSelection_txtITEMS').val('');$('#rptItemSelection_txtRequiredQTY').val('');$('#rptItemSelection_txtRowMaterialQty').val('');$('#rptItemSelection_txtTailoringRate').val('')", page.Html)
        ' The scripts' ids: the page gives the footer's controls these ids in the browser.
        Assert.Contains("$('tr.entryRow [id^=rptItemSelection_ctl]')", page.Html)
        Assert.Matches("<tr class=""noprint entryRow"">\s*<td><input name=""rptItemSelection\$ctl02\$hidFootItemSlno"" id=""rptItemSelection_ctl02_hidFootItemSlno""", page.Html)
        Assert.Equal({"1 I01 4"}, Rows(page))
    End Sub

    <Fact>
    Public Sub J6_ClearAllEmptiesTheList()
        Dim page = NewRequest()
        AddItem(page, "Nurse Uniform", "I01", "4", "10")
        AddItem(page, "Patient Gown", "I03", "3", "5")
        page.Click("BTNforClear")
        Assert.Empty(Rows(page))
        Assert.NotNull(page.Value("txtITEMS"))
    End Sub

    <Fact>
    Public Sub J15_WithoutSessionRedirectsToSignIn()
        Dim response = New PageClient(Nothing).Open()
        Assert.Equal(HttpStatusCode.Found, response.StatusCode)
        Assert.EndsWith("/stubs/CallingPage.aspx", response.Headers.Location.OriginalString)
    End Sub

End Class
