<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>What the page's users do, each through the served page.</summary>
Public Class PageTests

    <Fact>
    Public Sub NewRequestShowsNextDocNoAndReasons()
        ' The same derivation as GetNextDocNoDressMakingRequestTailor for doc type 5, so the page
        ' must show exactly this Doc#.
        Dim expected = CInt(PageClient.Scalar("SELECT COALESCE(MAX(doc_lastno), 0) + 1 FROM ll_docnumber WHERE doc_type = 5"))
        Dim page As New PageClient()
        page.Open()
        Assert.Equal(CStr(expected), page.Value("txtDocNo"))
        Assert.NotNull(page.Resolve("txtITEMS"))
        ' Without SearchROW, the page has opened on entry rather than on search.
        Assert.DoesNotContain("id=""SearchROW""", page.Html)
        ' For HO1 the master list of reasons is filled.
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
        ' Set in Fields the way the tailor lookup would fill them: the name in the visible box and
        ' the code in the hidden one. They travel with the next post.
        page.Fields("txtTailor") = "Ravi Kumar"
        page.Fields("txtTailorHideList") = "T01"
        Return page
    End Function

    ''' <summary>Fills the entry row as the item lookup and the user do, then clicks Add.</summary>
    Private Shared Function AddItem(page As PageClient, name As String, code As String, qty As String, raw As String) As String
        ' Click resolves the short names to the footer's full names. The rate of 150 and the
        ' prepared quantity of 2.5 match what the item lookup returns for Nurse Uniform.
        Return page.Click("imgAdd", New Dictionary(Of String, String) From {{"txtITEMS", name}, {"txtITEMhideList", code},
            {"txtRequiredQTY", qty}, {"txtRowMaterialQty", raw}, {"txtTailoringRate", "150"}, {"hidPreparedQty", "2.5"}})
    End Function

    ''' <summary>A new request whose list holds Nurse Uniform (I01, 4) and Patient Gown (I03, 3).</summary>
    Private Shared Function WithTwoItems() As PageClient
        Dim page = NewRequest()
        AddItem(page, "Nurse Uniform", "I01", "4", "10")
        AddItem(page, "Patient Gown", "I03", "3", "5")
        Return page
    End Function

    ''' <summary>The item rows as "SLno ItemCode RequiredQty".</summary>
    Private Shared Function Rows(page As PageClient) As List(Of String)
        ' Reads each list row's hidden fields. The footer's field is named hidFootItemSlno, not
        ' hidSLno, so only the list rows are counted, giving entries such as "1 I01 4".
        Return Regex.Matches(page.Html, "name=""(rptItemSelection\$ctl\d+\$)hidSLno""[^>]*value=""([^""]*)""").
            Select(Function(m) m.Groups(2).Value & " " & page.Fields(m.Groups(1).Value & "hidItemCode") & " " & page.Fields(m.Groups(1).Value & "hidRequiredQty")).ToList()
    End Function

    <Fact>
    Public Sub AddItemWithLookupAndEachWarning()
        ' A fresh HttpClient has no session cookie, so the lookup answers without a sign-in.
        Dim items = New HttpClient().GetStringAsync(PageClient.BaseUrl & "/src/Lookup.ashx?list=item&term=nurse").Result
        Assert.Equal("[{""label"":""Nurse Uniform"",""code"":""I01"",""rate"":150,""reqperitem"":2.5}]", items)
        Dim page As New PageClient()
        page.Open()
        ' No tailor has been chosen yet, so the tailor warning comes first.
        AddItem(page, "Nurse Uniform", "I01", "4", "10")
        Assert.Equal({"Warning: Tailor Name cannot be blank"}, page.Messages())
        ' Set only once; the following checks rely on the page rendering the tailor back into each
        ' response.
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
        ' The log's length is taken before the bad quantity so that only newly written text is
        ' searched below. A missing file counts as 0. The path climbs from the test output folder
        ' to App_Data.
        Dim logged = If(File.Exists(logFile), New FileInfo(logFile).Length, 0)
        AddItem(page, "Nurse Uniform", "I01", "abc", "10")
        ' The conversion error reaches the user as a warning and is also logged together with the
        ' method that failed.
        Assert.Equal({"Warning: Conversion from string ""abc"" to type 'Double' is not valid."}, page.Messages())
        Assert.Contains("Method : rptItemSelection_ItemCommand", File.ReadAllText(logFile).Substring(CInt(logged)))
        AddItem(page, "Nurse Uniform", "I01", "4", "10")
        Assert.Empty(page.Messages())
        ' After a valid add, the first row gets listing number 1.
        Assert.Equal({"1 I01 4"}, Rows(page))
        AddItem(page, "Nurse Uniform", "I01", "2", "3")
        ' A second add of I01 is refused even with other quantities, and the list stays unchanged.
        Assert.Equal({"Warning: Item already added"}, page.Messages())
        Assert.Equal({"1 I01 4"}, Rows(page))
    End Sub

    <Fact>
    Public Sub EditChangesTheRowInPlace()
        Dim page = WithTwoItems()
        ' ctl01 is the first row's container. Edit copies that row into the entry row, with its
        ' listing number 1 in hidFootItemSlno.
        page.Click("ctl01$lnkEdit")
        Assert.Equal({"Nurse Uniform", "4", "1"}, {page.Value("txtITEMS"), page.Value("txtRequiredQTY"), page.Value("hidFootItemSlno")})
        ' Adding while editing replaces row 1 in place rather than appending a new row.
        page.Click("imgAdd", New Dictionary(Of String, String) From {{"txtRequiredQTY", "7"}})
        Assert.Equal({"1 I01 7", "2 I03 3"}, Rows(page))
    End Sub

    <Fact>
    Public Sub DeleteRenumbersTheRest()
        Dim page = NewRequest()
        AddItem(page, "Nurse Uniform", "I01", "4", "10")
        AddItem(page, "Doctor Coat", "I02", "2", "6")
        AddItem(page, "Patient Gown", "I03", "3", "5")
        ' Deleting the first of three rows renumbers the rest: I02 becomes 1 and I03 becomes 2.
        page.Click("ctl01$lnkDelete")
        Assert.Equal({"1 I02 2", "2 I03 3"}, Rows(page))
    End Sub

    <Fact>
    Public Sub ClearEntryRowBlanksItsBoxesAndKeepsRows()
        Dim page = NewRequest()
        AddItem(page, "Nurse Uniform", "I01", "4", "10")
        page.Click("lnkClear", New Dictionary(Of String, String) From {{"txtITEMS", "Doctor Coat"}, {"txtRequiredQTY", "2"}})
        ' Clear is answered by a script that blanks the four entry boxes in the browser, not by
        ' server-side values.
        Assert.Contains("$('#rptItemSelection_txtITEMS').val('');$('#rptItemSelection_txtRequiredQTY').val('');$('#rptItemSelection_txtRowMaterialQty').val('');$('#rptItemSelection_txtTailoringRate').val('')", page.Html)
        ' The scripts' ids: the page gives the footer's controls these ids in the browser.
        Assert.Contains("$('tr.entryRow [id^=rptItemSelection_ctl]')", page.Html)
        ' With one list row, the footer row is ctl02, and its first input is the hidden
        ' listing-number field.
        Assert.Matches("<tr class=""noprint entryRow"">\s*<td><input name=""rptItemSelection\$ctl02\$hidFootItemSlno"" id=""rptItemSelection_ctl02_hidFootItemSlno""", page.Html)
        Assert.Equal({"1 I01 4"}, Rows(page))
    End Sub

    <Fact>
    Public Sub ClearAllEmptiesTheList()
        Dim page = WithTwoItems()
        page.Click("BTNforClear")
        ' Clear all removes every row, yet the entry row is still rendered.
        Assert.Empty(Rows(page))
        Assert.NotNull(page.Value("txtITEMS"))
    End Sub

    ''' <summary>Saves a request with two items, the second left in the entry row; returns its Doc#.</summary>
    Private Shared Function SaveRequest(page As PageClient, remarks As String, Optional refDate As String = "14/12/2026") As Integer
        ' Read before saving, because a successful save advances the page to the next Doc#.
        Dim docNo = CInt(page.Value("txtDocNo"))
        page.Fields("txtDate") = refDate
        page.Fields("txtRemarks") = remarks
        AddItem(page, "Nurse Uniform", "I01", "4", "10")
        ' The item left in the entry row is saved with the request; its prepared quantity of 1.75
        ' becomes that line's DRN_REQPERITEM.
        page.Click("cmdSave", New Dictionary(Of String, String) From {{"txtITEMS", "Patient Gown"}, {"txtITEMhideList", "I03"},
            {"txtRequiredQTY", "3"}, {"txtRowMaterialQty", "5"}, {"hidPreparedQty", "1.75"}})
        Return docNo
    End Function

    <Fact>
    Public Sub SaveStoresHeaderAndLinesAndResets()
        Dim page = NewRequest()
        ' The apostrophe in "it's urgent" exercises the quote doubling that the save undoes.
        Dim docNo = SaveRequest(page, "it's urgent")
        Assert.Equal({"Info: Data saved."}, page.Messages())
        ' After saving, the page shows the next Doc# and a blank tailor, ready for a new request.
        Assert.Equal(CStr(docNo + 1), page.Value("txtDocNo"))
        Assert.Equal("", page.Value("txtTailor"))
        ' The typed date 14/12/2026 is in dd/MM/yyyy and reads back from PostgreSQL as 2026-12-14.
        ' The remark is stored with a single apostrophe.
        Assert.Equal($"T01|it's urgent|2026-12-14|U01|HO1", CStr(PageClient.Scalar($"SELECT dmrc_tlr_code || '|' || dmrc_remarks || '|' || dmrd_refdate || '|' || dmrc_user || '|' || dmrc_mhcode FROM ll_dressmakingreq_hdr WHERE dmrn_serial = {docNo}")))
        Assert.Equal("1 I01 4 T01 2.5 10; 2 I03 3 T01 1.75 5", CStr(PageClient.Scalar("SELECT string_agg(concat_ws(' ', drn_listingno, drc_item, drn_qty, drc_tlr_code, drn_reqperitem, drn_totrequirement), '; ' ORDER BY drn_listingno) " &
                                                                   $"FROM ll_dressmakingreq_dtl WHERE drn_serial = {docNo}")))
    End Sub

    <Fact>
    Public Sub SaveRefusesBlankHeaderEmptyListAndBadDate()
        ' Header counts taken before and after show that neither refused save stored anything.
        Dim stored = PageClient.Scalar("SELECT count(*) FROM ll_dressmakingreq_hdr")
        Dim page As New PageClient()
        page.Open()
        page.Click("cmdSave")
        ' All three messages appear at once, so the checks do not stop at the first failure.
        Assert.Equal({"Warning: Reference Date cannot be blank", "Warning: Tailor Name cannot be blank", "Warning: Cannot be proceed since items not included"}, page.Messages())
        page = NewRequest()
        ' The 31st of February does not exist, so the date fails to parse.
        page.Fields("txtDate") = "31/02/2026"
        AddItem(page, "Nurse Uniform", "I01", "4", "10")
        page.Click("cmdSave")
        Assert.Equal({"Error: Invalid Transaction Date"}, page.Messages())
        Assert.Equal(stored, PageClient.Scalar("SELECT count(*) FROM ll_dressmakingreq_hdr"))
    End Sub

    <Fact>
    Public Sub SearchFindsByEachFilter()
        Dim page = NewRequest()
        ' A tailor name with an apostrophe passes through the page's quote doubling on save.
        page.Fields("txtTailor") = "Anna O'Neil"
        page.Fields("txtTailorHideList") = "T02"
        Dim other = SaveRequest(page, "", "13/12/2026")
        ' Moving this request's entry date into the past lets the entry-date filter exclude it
        ' below.
        PageClient.Scalar($"UPDATE ll_dressmakingreq_hdr SET dmrd_entrydate = '2020-01-01' WHERE dmrn_serial = {other}")
        Dim docNo = SaveRequest(NewRequest(), "")
        page.Click("cmdSearch")
        Assert.Contains("SetDatatable();", page.Html)
        Assert.Contains($"lnkDocNo&#39;,&#39;&#39;)"">{docNo}</a>", page.Html)
        Assert.Contains($">{other}</a>", page.Html)
        ' The rate is shown with two decimals.
        Assert.Matches(">150\.00</span>", page.Html)
        ' Each filter is tried alone and then cleared. The lower-case "ravi" shows that the tailor
        ' filter ignores case.
        For Each criterion In {("txtDocNoSearch", CStr(docNo)), ("txtTailorSearch", "ravi"), ("txtDateSearch", "14/12/2026"), ("txtEntryDate", DateTime.Today.ToString("dd/MM/yyyy"))}
            page.Click("btnSearch", New Dictionary(Of String, String) From {{criterion.Item1, criterion.Item2}})
            Assert.Contains($">{docNo}</a>", page.Html)
            Assert.DoesNotContain($">{other}</a>", page.Html)
            page.Fields(criterion.Item1) = ""
        Next
        ' "1/1" fails to parse and gives an error. 01/01/1990 is a valid date that matches
        ' nothing, giving the warning, whose double space is part of the expected text.
        page.Click("btnSearch", New Dictionary(Of String, String) From {{"txtDateSearch", "1/1"}})
        Assert.Equal({"Error: Invalid Reference Date"}, page.Messages())
        page.Click("btnSearch", New Dictionary(Of String, String) From {{"txtDateSearch", "01/01/1990"}})
        Assert.Equal({"Warning: No  data found."}, page.Messages())
    End Sub

    ''' <summary>The loaded request: Doc#, date, tailor, remarks and items, with the header locked and Print and Cancel shown.</summary>
    Private Shared Sub AssertLoaded(page As PageClient, docNo As Integer)
        Assert.Equal({CStr(docNo), "14/12/2026", "Ravi Kumar", "T01", "it's urgent"},
                     {page.Value("txtDocNo"), page.Value("txtDate"), page.Value("txtTailor"), page.Value("txtTailorHideList"), page.Value("txtRemarks")})
        Assert.Equal({"1 I01 4", "2 I03 3"}, Rows(page))
        ' The header is locked by a script that disables its boxes in the browser.
        Assert.Contains("$('#txtDate').attr('disabled', 'disabled');", page.Html)
        Assert.Contains("$('#txtTailor').attr('disabled', 'disabled');", page.Html)
        ' Print on a loaded request prints the page with the browser's print.
        Assert.Contains("id=""btnPrint"" type=""button"" onclick=""window.print();""", page.Html)
        Assert.Contains("id=""cmdCancel""", page.Html)
    End Sub

    <Fact>
    Public Sub OpenFromSearchLoadsTheRequestLocked()
        Dim page = NewRequest()
        Dim docNo = SaveRequest(page, "it's urgent")
        page.Click("cmdSearch")
        ' Pulls the postback target of the link whose text is the Doc#, then clicks it.
        page.Click(Regex.Match(page.Html, $"__doPostBack\(&#39;([^&]*)&#39;,&#39;&#39;\)"">{docNo}</a>").Groups(1).Value)
        AssertLoaded(page, docNo)
        page.Click("ctl01$lnkEdit")
        ' Editing an item keeps the header locked.
        Assert.Contains("$('#txtTailor').attr('disabled', 'disabled');", page.Html)
    End Sub

    <Fact>
    Public Sub OpenByAddressLoadsTheRequestLocked()
        Dim docNo = SaveRequest(NewRequest(), "it's urgent")
        Dim page As New PageClient()
        ' The DoctrNo query string loads the same request without going through search.
        page.Open($"?DoctrNo={docNo}")
        AssertLoaded(page, docNo)
    End Sub

    <Fact>
    Public Sub CloseSearchReturnsToEntryAndClearsFilters()
        Dim page As New PageClient()
        page.Open()
        ' A remark typed before opening search is gone after the search is closed.
        page.Click("cmdSearch", New Dictionary(Of String, String) From {{"txtRemarks", "note"}})
        page.Click("btnClose", New Dictionary(Of String, String) From {{"txtDocNoSearch", "5"}, {"txtDateSearch", "01/01/2026"}, {"txtEntryDate", "01/01/2026"}})
        Assert.DoesNotContain("id=""SearchROW""", page.Html)
        Assert.Contains("id=""divRepeater""", page.Html)
        Assert.Equal("", page.Value("txtRemarks"))
        page.Click("cmdSearch")
        ' Reopening search shows the filters emptied by Close.
        Assert.Equal({"", "", ""}, {page.Value("txtDocNoSearch"), page.Value("txtDateSearch"), page.Value("txtEntryDate")})
    End Sub

    <Fact>
    Public Sub CancelWithMasterOrFreeTextReason()
        ' Each tuple holds the HO, the field to fill, its value, and the remark expected in the
        ' database. HO1 picks R02 from the master list, which is stored as its description; HO2
        ' types the reason.
        For Each cancel In {("HO1", "ddlRemarks", "R02", "Tailor not available"), ("HO2", "txtCancellationRemark", "Tailor on leave", "Tailor on leave")}
            Dim docNo = SaveRequest(NewRequest(), "")
            ' A different user cancels, so the stored cancel user must be U02 rather than the user
            ' who saved.
            Dim page As New PageClient("U02", cancel.Item1)
            page.Open($"?DoctrNo={docNo}")
            page.Click("CancelConfirm", New Dictionary(Of String, String) From {{cancel.Item2, cancel.Item3}})
            Assert.Equal({"Informtion: Uniform Request Cancelled"}, page.Messages())
            ' The calling dialog closes itself 5000 ms after the message.
            Assert.Contains("setTimeout(function(){window.parent.$('#CallingPageDiv').dialog('close');},5000);", page.Html)
            Assert.Equal($"Y|U02|{cancel.Item4}", CStr(PageClient.Scalar($"SELECT dmrc_cancelled || '|' || dmrc_canceluser || '|' || dmrc_cancelremarks FROM ll_dressmakingreq_hdr WHERE dmrn_serial = {docNo}")))
            page.Click("CancelConfirm")
            ' The row is already cancelled, so the update matches nothing and the page refuses.
            Assert.Equal({"Warning: Unable to  Cancel  Uniform Request"}, page.Messages())
            page.Open()
            page.Click("cmdSearch")
            page.Click("btnSearch", New Dictionary(Of String, String) From {{"txtDocNoSearch", CStr(docNo)}})
            ' Search lists only requests that are not cancelled.
            Assert.Equal({"Warning: No  data found."}, page.Messages())
        Next
    End Sub

    <Fact>
    Public Sub CloseClosesTheCallingDialog()
        Dim page As New PageClient()
        ' Html here is the stub calling page that the constructor fetched during sign-in.
        Assert.Contains("<div id=""CallingPageDiv""", page.Html)
        page.Open()
        page.Click("cmdClose")
        Assert.Contains("window.parent.$('#CallingPageDiv').dialog('close');", page.Html)
    End Sub

    <Fact>
    Public Sub WithoutSessionRedirectsToSignIn()
        ' Nothing skips sign-in, so the request carries an empty session.
        Dim response = New PageClient(Nothing).Open()
        Assert.Equal(HttpStatusCode.Found, response.StatusCode)
        ' The redirect goes to the LoginUrl setting, which here points at the stub calling page.
        Assert.EndsWith("/stubs/CallingPage.aspx", response.Headers.Location.OriginalString)
    End Sub

End Class
