Imports System.Web.Script.Serialization
Imports Cylaza.Mediware.CAS.Domain

''' <summary>Serves the page's lookups as JSON for jQuery UI's autocomplete: ?list=tailor or ?list=item, with the typed term.</summary>
Public Class LaundryLookup
    Implements IHttpHandler

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            ' The handler keeps no state in fields, so ASP.NET may serve many requests with one
            ' instance.
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim objLaundryBll As New LaundryBLL
        Dim term As String = If(context.Request("term"), "")
        ' Any list value other than "item", including none at all, selects tailors.
        Dim rows As DataTable = If(context.Request("list") = "item", objLaundryBll.LoadItemsForLookup(term), objLaundryBll.LoadTailorsForLookup(term))
        context.Response.ContentType = "application/json"
        ' Each row becomes a dictionary keyed by column name, so every JSON object carries the
        ' query's aliases as keys, such as label, code, rate and reqperitem.
        context.Response.Write(New JavaScriptSerializer().Serialize(rows.Rows.Cast(Of DataRow)().
            Select(Function(row) rows.Columns.Cast(Of DataColumn)().ToDictionary(Function(column) column.ColumnName, Function(column) row(column)))))
    End Sub

End Class
