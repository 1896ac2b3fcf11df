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

    <Fact>
    Public Sub J15_WithoutSessionRedirectsToSignIn()
        Dim response = New PageClient(Nothing).Open()
        Assert.Equal(HttpStatusCode.Found, response.StatusCode)
        Assert.EndsWith("/stubs/CallingPage.aspx", response.Headers.Location.OriginalString)
    End Sub

End Class
