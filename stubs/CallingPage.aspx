<%@ Page Language="VB" %>
<%-- Stand-in for the larger program's sign-in and for its calling page: it takes a user code and an HO
     code into the session, then opens the Dress Making Request - Tailor page in an iframe inside the
     jQuery UI dialog #CallingPageDiv, with ?DoctrNo= when a Doc# is given. --%>
<script runat="server">
    Sub Page_Load()
        If Request("UserCode") <> "" Then
            Session("UserCode") = Request("UserCode")
            Session("HoCode") = Request("HoCode")
        End If
        signedIn.Visible = Session("UserCode") IsNot Nothing
        pageUrl.Value = ResolveUrl("~/src/DressMakingRequestTailor.aspx") & If(Request("DoctrNo") <> "", "?DoctrNo=" & Server.UrlEncode(Request("DoctrNo")), "")
    End Sub
</script>
<!DOCTYPE html>
<html>
<head>
    <title>Laundry</title>
    <link rel="stylesheet" href="/javascript/jquery-ui/themes/base/all.css" />
    <script src="/javascript/jquery/jquery.min.js"></script>
    <script src="/javascript/jquery-ui/jquery-ui.min.js"></script>
</head>
<body>
    <form method="get" action="CallingPage.aspx">
        User code <input name="UserCode" value="<%= Server.HtmlEncode(Session("UserCode")) %>" />
        HO code <input name="HoCode" value="<%= Server.HtmlEncode(Session("HoCode")) %>" />
        Doc# <input name="DoctrNo" size="6" />
        <input type="submit" value="Sign in and open" />
    </form>
    <input type="hidden" id="pageUrl" runat="server" />
    <div id="signedIn" runat="server">
        <button type="button" onclick="openPage()">Dress Making Request - Tailor</button>
        <div id="CallingPageDiv" style="display: none"><iframe id="frmPage" style="width: 100%; height: 100%; border: 0"></iframe></div>
        <script>
            function openPage() {
                $('#frmPage').attr('src', $('#pageUrl').val());
                $('#CallingPageDiv').dialog({ modal: true, width: 1000, height: 620, title: 'Dress Making Request - Tailor' });
            }
            openPage();
        </script>
    </div>
</body>
</html>
