' Runs a web form for entering, viewing, searching and cancelling tailor requests for dress
' making. Each request has a header (date, tailor, remarks, document number) and a list of item
' lines. The item lines live only in the repeater: each postback rebuilds a DataTable from the
' hidden fields in every row, applies the add, edit or delete, and binds it back, with the
' repeater's last control acting as the entry row. A session flag "statusBaseControl" marks a
' saved document opened for viewing and makes later postbacks disable the header fields again.
' Saving, cancelling and searching all go through LaundryBLL, and client effects and messages come
' back as registered script blocks.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Web
Imports System.Web.HttpContext
Imports System.Linq.Enumerable
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.UI.HtmlControls

Partial Class Laundry_DressMakingRequestTailor
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Page-level helper used by Page_Load, CancelConfirm_Click and the Catch of fillGrid; most
    ''' other methods create their own local GenFunction.
    ''' </summary>
    Private _genFun As New GenFunction
    ''' <summary>
    ''' These three fields are used together only to fetch the first hospital record, whose
    ''' HospitalDecimal sets how many decimals the rate labels show in both repeaters.
    ''' </summary>
    Private _HospitalDto As New HospitalDto
    Private _HospitalBll As New HospitalBLL
    Private _criteria As New Criteria
    ''' <summary>
    ''' Holds the decimal count last read from the hospital record; each formatting pass overwrites
    ''' it.
    ''' </summary>
    Private decimalCount As Decimal

    ''' <summary>
    ''' The session is checked on every request before anything else. Only the first GET picks a
    ''' mode: a DoctrNo query value opens that saved document read-only with print and cancel shown,
    ''' otherwise a blank entry form gets a fresh document number. Both paths load the cancellation
    ''' settings.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        _genFun.CheckSession()

        If Not Page.IsPostBack Then
            Try
                If Not IsNothing(Request("DoctrNo")) Then
                    ListGridViewforSearch(Request("DoctrNo").ToString().Trim())
                    ' Session.Add replaces any earlier value, so the flag is set again each time a
                    ' document is opened this way.
                    Session.Add("statusBaseControl", "disabled")
                    ' The True argument wraps the script in a document-ready handler, so the
                    ' element exists when it runs.
                    RunScript("$('#txtDate').attr('disabled', 'disabled');", True)
                    RunScript("$('#txtTailor').attr('disabled', 'disabled');", True)
                    RunScript("$('#rptItemSelection_txtTailoringRate').attr('disabled', 'disabled');", False)
                    btnPrint.Visible = True
                    cmdCancel.Visible = True
                    tdDoc.Visible = True
                    txtTailor.Style.Add("width", "68%")
                    GetParameters()
                Else
                    DataEntryVisible()
                    initializeDatas()
                    GetParameters()
                    ' An empty flag keeps the header editable on later item postbacks.
                    ' rptItemSelection_ItemCommand calls ToString on this session value, so one of
                    ' the two branches must set it on the first load.
                    Session("statusBaseControl") = ""
                End If
            Catch ex As Exception
                _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            End Try

        End If
        ' Runs on every request, postbacks included, because a disable applied by script is lost
        ' whenever the page is rendered again; the rate box therefore stays read-only on the
        ' client.
        RunScript("$('#rptItemSelection_txtTailoringRate').attr('disabled', 'disabled');", False)

    End Sub

    ''' <summary>
    ''' The laundry parameter for the hospital code in session decides how a cancellation remark is
    ''' captured: "N" means free text from txtCancellationRemark, and any other value fills
    ''' ddlRemarks with the master reasons. The value is kept in a hidden field so
    ''' CancelConfirm_Click can read it on a later postback.
    ''' </summary>
    Public Sub GetParameters()
        Dim objLaundryBll As New LaundryBLL
        Dim strResult As String = objLaundryBll.LoadParameterForLaundry(CStr(Session("HOCODE")))
        hdnEnableCancelfromMaster.Value = strResult
        If Not (IsDBNull(hdnEnableCancelfromMaster.Value)) And hdnEnableCancelfromMaster.Value <> "N" Then
            loadCmnReasons()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the reason dropdown from scratch, with RSC_DESC as the shown text and RS_CODE as
    ''' the value. CancelConfirm_Click sends the shown text, not the code.
    ''' </summary>
    Private Sub loadCmnReasons()
        Dim dtCmnMaster As New DataTable
        Dim objLaundryBll As New LaundryBLL
        Dim drRow As DataRow
        dtCmnMaster = objLaundryBll.LoadCancelationReasonForLaundry()
        With ddlRemarks
            .Items.Clear()
            For Each drRow In dtCmnMaster.Rows
                .Items.Add(New ListItem(CStr(drRow("RSC_DESC")), CStr(drRow("RS_CODE"))))
            Next
        End With
    End Sub

    ''' <summary>
    ''' Shows the entry panels and hides the search row. SearchVisible is the counterpart, but it
    ''' leaves DivLeftSelection for fillGrid to hide.
    ''' </summary>
    Public Sub DataEntryVisible()
        Try

            DataEntryRow_1.Visible = True
            divFooterTools.Visible = True
            divRepeater.Visible = True
            SearchROW.Visible = False
            DivLeftSelection.Visible = True

        Catch ex As Exception
            Dim _genFun As New GenFunction
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    Public Sub SearchVisible()
        Try
            DataEntryRow_1.Visible = False
            divFooterTools.Visible = False
            divRepeater.Visible = False
            SearchROW.Visible = True
        Catch ex As Exception
            Dim _genFun As New GenFunction
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Prepares a blank document: an empty repeater, so the entry row renders, and the next
    ''' document number. Val followed by CStr normalises the number, so "0042" becomes "42" and
    ''' non-numeric text becomes "0".
    ''' </summary>
    Sub initializeDatas()
        Try
            Dim objLaundryBll As New LaundryBLL
            FillRepeater()
            txtDocNo.Value = CStr(Val(objLaundryBll.GetNextDocNoDressMakingRequestTailor(LaundryBLL.DressMakingDocType)))
            ' Marks that no item line has been added yet; the add path switches the text to "Done"
            ' once rows exist.
            BTNforClear.Text = "NotDone"
        Catch ex As Exception
            Dim _genFun As New GenFunction
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Binds a repeater with no rows but with the same seven columns that every rebuild in the item
    ''' handler uses, so the footer entry row appears. Returns False only after a logged exception.
    ''' </summary>
    Private Function FillRepeater() As Boolean
        Try
            Dim dt As New DataTable
            dt.Columns.Add("SLno")
            dt.Columns.Add("ItemCode")
            dt.Columns.Add("ItemName")
            dt.Columns.Add("RequiredQty")
            dt.Columns.Add("TailoringRate")
            dt.Columns.Add("RowMaterialQty")
            dt.Columns.Add("PrepQuantity")
            rptItemSelection.DataSource = dt
            rptItemSelection.DataBind()
            RunScript("$('#rptItemSelection_txtTailoringRate').attr('disabled', 'disabled');", False)
            Return True
        Catch ex As Exception
            Dim _genFun As New GenFunction
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Registers a script for the current response through ScriptManager, so it also reaches the
    ''' client on partial postbacks. With addScriptTag True the script is wrapped in a jQuery ready
    ''' handler. The script tags themselves are always added, by the last argument of
    ''' RegisterClientScriptBlock.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        'These below lines are used to avoid javascript caching in browser ----*****----
        If addScriptTag = True Then
            Script = "$(document).ready(function() {   " + Script + "});"
        End If
        ' The key joins the current second with a random Single from Rnd, so several calls in one
        ' request get different keys; ScriptManager skips a block registered under a key that is
        ' already used.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType, DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
    End Sub

    ''' <summary>
    ''' Handles the add, delete, edit and clear commands for item lines. Each command rebuilds a
    ''' DataTable from the hidden fields of the shown rows, renumbers SLno from 1, applies its
    ''' change and binds the table back, so SLno always matches the row's position. The entry row is
    ''' reached as the first child of the repeater's last control.
    ''' </summary>
    Protected Sub rptItemSelection_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.RepeaterCommandEventArgs) Handles rptItemSelection.ItemCommand

        Try

            Dim dt As DataTable
            Dim dr As DataRow
            Dim blnStatusToSearchLoad As Boolean = False
            dt = New DataTable
            Dim slno As Integer = 0

            ' No item command runs until a tailor has been chosen.
            If txtTailor.Value = "" Then
                RunScript("ShowError('Warning','Tailor Name cannot be blank');", False)
                txtTailor.Focus()
                Exit Sub
            End If

            dt.Columns.Add("SLno")
            dt.Columns.Add("ItemCode")
            dt.Columns.Add("ItemName")
            dt.Columns.Add("RequiredQty")
            dt.Columns.Add("TailoringRate")
            dt.Columns.Add("RowMaterialQty")
            dt.Columns.Add("PrepQuantity")
            ViewState("Added") = ""
            ' When a saved document is open, the header fields are disabled again, because this
            ' postback renders a new page state.
            If Session("statusBaseControl").ToString() = "disabled" Then
                setBaseControlsDisabled()
                blnStatusToSearchLoad = True
            End If

            Select Case e.CommandName

                Case "AddRow"
                    ' Validation stops at the first blank or zero field and focuses it. CDbl on a
                    ' non-numeric quantity throws, and the Catch below shows that message to the
                    ' user.
                    Dim newRow As Control = rptItemSelection.Controls(rptItemSelection.Controls.Count - 1).Controls(0)
                    If CType(newRow.FindControl("txtITEMS"), TextBox).Text = "" Then
                        RunScript("ShowError('Warning','Item Name cannot be blank');", False)
                        RunScript("$('#rptItemSelection_txtTailoringRate').attr('disabled', 'disabled');", False)
                        CType(newRow.FindControl("txtITEMS"), TextBox).Focus()
                        Exit Sub

                    ElseIf CType(newRow.FindControl("txtRequiredQTY"), TextBox).Text = "" Then
                        RunScript("ShowError('Warning','Required Quantity cannot be blank');", False)
                        RunScript("$('#rptItemSelection_txtTailoringRate').attr('disabled', 'disabled');", False)
                        CType(newRow.FindControl("txtRequiredQTY"), TextBox).Focus()
                        Exit Sub
                    End If
                    If CDbl(CType(newRow.FindControl("txtRequiredQTY"), TextBox).Text) = 0 Then
                        RunScript("ShowError('Warning','Required Quantity cannot be zero')", False)
                        CType(newRow.FindControl("txtRequiredQTY"), TextBox).Focus()
                        Exit Sub

                    ElseIf CType(newRow.FindControl("txtRowMaterialQty"), TextBox).Text = "" Then
                        RunScript("ShowError('Warning','Row material quantity cannot be blank');", False)
                        RunScript("$('#rptItemSelection_txtTailoringRate').attr('disabled', 'disabled');", False)
                        CType(newRow.FindControl("txtRowMaterialQty"), TextBox).Focus()
                        Exit Sub
                    End If

                    newRow = Nothing

                    With rptItemSelection
                        'Adding
                        dt.Clear()
                        ' Copies each shown row into the table and renumbers it from 1; for
                        ' example, three rows come back as SLno 1, 2 and 3 whatever they held
                        ' before.
                        For i As Integer = 0 To rptItemSelection.Items.Count - 1
                            dr = dt.NewRow()
                            slno += 1
                            dr("SLno") = slno
                            dr("ItemCode") = CType(.Items(i).FindControl("hidItemCode"), HtmlInputHidden).Value
                            dr("ItemName") = CType(.Items(i).FindControl("hidItemName"), HtmlInputHidden).Value
                            dr("RequiredQty") = Val(CType(.Items(i).FindControl("hidRequiredQty"), HtmlInputHidden).Value)
                            dr("TailoringRate") = Val(CType(.Items(i).FindControl("hidTailoringRate"), HtmlInputHidden).Value)
                            dr("RowMaterialQty") = Val(CType(.Items(i).FindControl("hidRowMaterialQty"), HtmlInputHidden).Value)
                            dr("PrepQuantity") = Val(CType(.Items(i).FindControl("hidPreparedQty"), HtmlInputHidden).Value)
                            dt.Rows.Add(dr)
                        Next

                    End With

                    newRow = rptItemSelection.Controls(rptItemSelection.Controls.Count - 1).Controls(0)

                    ' Chooses the target row. In edit mode with a footer SLno that exists, that
                    ' row is updated in place and the mode is cleared. Otherwise a row whose item
                    ' code is not yet listed gets the next SLno (4 after three rows), and an item
                    ' code already in the list is refused.
                    If Not dt.Select("SLno='" & CType(newRow.FindControl("hidFootItemSlno"), HtmlInputHidden).Value & "'").Count = 0 And hdnMode.Value = "E" Then
                        hdnMode.Value = ""
                        dr = dt.Select("SLno='" & CType(newRow.FindControl("hidFootItemSlno"), HtmlInputHidden).Value & "'").FirstOrDefault
                    ElseIf dt.Select("ItemCode='" & CType(newRow.FindControl("txtITEMhideList"), HtmlInputHidden).Value & "'").Count = 0 Then
                        dr = dt.NewRow()
                        slno += 1
                        dr("SLno") = slno
                    Else
                        RunScript("ShowError('Warning','Item already added');", False)
                        CType(newRow.FindControl("txtITEMS"), TextBox).Focus()
                        Exit Sub
                    End If
                    dr("ItemCode") = CType(newRow.FindControl("txtITEMhideList"), HtmlInputHidden).Value
                    dr("ItemName") = CType(newRow.FindControl("txtITEMS"), TextBox).Text
                    dr("RequiredQty") = Val(CType(newRow.FindControl("txtRequiredQTY"), TextBox).Text)
                    dr("TailoringRate") = Val(CType(newRow.FindControl("txtTailoringRate"), TextBox).Text)
                    dr("RowMaterialQty") = Val(CType(newRow.FindControl("txtRowMaterialQty"), TextBox).Text)
                    dr("PrepQuantity") = Val(CType(newRow.FindControl("hidPreparedQty"), HtmlInputHidden).Value)

                    ' An edited row already belongs to the table and keeps its item code, so this
                    ' lookup finds it and it is not added twice; a new row is added here.
                    If dt.Select("ItemCode='" & CType(newRow.FindControl("txtITEMhideList"), HtmlInputHidden).Value & "'").Count = 0 Then
                        dt.Rows.Add(dr)
                    End If

                    dt.AcceptChanges()

                    rptItemSelection.DataSource = dt
                    rptItemSelection.DataBind()
                    If rptItemSelection.Items.Count > 0 Then
                        ' Once rows exist, focus returns to the empty entry row and its click
                        ' handler is triggered, ready for the next item.
                        BTNforClear.Text = "Done"
                    End If
                    ViewState("Added") = "Y"
                    rptItemSelection.Controls(rptItemSelection.Controls.Count - 1).Controls(0).FindControl("txtITEMS").Focus()
                    RunScript("$('#rptItemSelection_txtITEMS').click();", False)
                    newRow = Nothing

                ' Keeps every row except the one whose SLno matches the command argument, and
                ' renumbers the rest; deleting SLno 2 from 1, 2, 3 turns the old 3 into 2.
                Case "DeleteRow"
                    With rptItemSelection
                        'Delete
                        dt.Clear()
                        For i As Integer = 0 To rptItemSelection.Items.Count - 1
                            If e.CommandArgument <> CType(.Items(i).FindControl("hidSLno"), HtmlInputHidden).Value Then
                                dr = dt.NewRow()
                                slno += 1
                                dr("SLno") = slno
                                dr("ItemCode") = CType(.Items(i).FindControl("hidItemCode"), HtmlInputHidden).Value
                                dr("ItemName") = CType(.Items(i).FindControl("hidItemName"), HtmlInputHidden).Value
                                dr("RequiredQty") = Val(CType(.Items(i).FindControl("hidRequiredQty"), HtmlInputHidden).Value)
                                dr("TailoringRate") = Val(CType(.Items(i).FindControl("hidTailoringRate"), HtmlInputHidden).Value)
                                dr("RowMaterialQty") = Val(CType(.Items(i).FindControl("hidRowMaterialQty"), HtmlInputHidden).Value)
                                dr("PrepQuantity") = Val(CType(.Items(i).FindControl("hidPreparedQty"), HtmlInputHidden).Value)
                                dt.Rows.Add(dr)
                            End If
                        Next
                    End With

                    dt.AcceptChanges()

                    rptItemSelection.DataSource = dt
                    rptItemSelection.DataBind()

                    rptItemSelection.Controls(rptItemSelection.Controls.Count - 1).Controls(0).FindControl("txtITEMS").Focus()
                    RunScript("$('#rptItemSelection_txtITEMS').click();", False)

                Case "EditRow"
                    'Edit
                    hdnMode.Value = "E"
                    With rptItemSelection
                        dt.Clear()
                        For i As Integer = 0 To rptItemSelection.Items.Count - 1
                            If e.CommandArgument = CType(.Items(i).FindControl("hidSLno"), HtmlInputHidden).Value Then

                                Dim NewRow As Control = rptItemSelection.Controls(rptItemSelection.Controls.Count - 1).Controls(0)
                                If dt.Select("ItemCode='" & CType(NewRow.FindControl("txtITEMhideList"), HtmlInputHidden).Value & "'").Count = 0 Then
                                    CType(NewRow.FindControl("txtITEMactiveList"), HtmlInputHidden).Value = CType(rptItemSelection.Items.Item(i).FindControl("hidItemName"), HtmlInputHidden).Value
                                    CType(NewRow.FindControl("txtITEMS"), TextBox).Text = CType(rptItemSelection.Items.Item(i).FindControl("hidItemName"), HtmlInputHidden).Value
                                    CType(NewRow.FindControl("txtITEMhideList"), HtmlInputHidden).Value = CType(rptItemSelection.Items.Item(i).FindControl("hidItemCode"), HtmlInputHidden).Value
                                    CType(NewRow.FindControl("txtRequiredQTY"), TextBox).Text = CType(rptItemSelection.Items.Item(i).FindControl("hidRequiredQty"), HtmlInputHidden).Value
                                    CType(NewRow.FindControl("txtTailoringRate"), TextBox).Text = CType(rptItemSelection.Items.Item(i).FindControl("hidTailoringRate"), HtmlInputHidden).Value
                                    CType(NewRow.FindControl("txtRowMaterialQty"), TextBox).Text = CType(rptItemSelection.Items.Item(i).FindControl("hidRowMaterialQty"), HtmlInputHidden).Value
                                    CType(NewRow.FindControl("hidFootItemSlno"), HtmlInputHidden).Value = CType(rptItemSelection.Items.Item(i).FindControl("hidSLno"), HtmlInputHidden).Value
                                    CType(NewRow.FindControl("hidPreparedQty"), HtmlInputHidden).Value = CType(rptItemSelection.Items.Item(i).FindControl("hidPreparedQty"), HtmlInputHidden).Value
                                End If
                                NewRow = Nothing
                            End If
                        Next
                    End With
                    ' After the entry row is filled, the header of a viewed document is disabled
                    ' again.
                    If blnStatusToSearchLoad = True Then
                        setBaseControlsDisabled()
                    End If
                    RunScript("$('#rptItemSelection_txtITEMS').focus();$('#rptItemSelection_txtITEMS').click();", True)

                ' Empties the entry row on the client only; the listed rows are left as they are.
                Case "clearBaseRow"
                    RunScript("$('#rptItemSelection_txtITEMS').val('');$('#rptItemSelection_txtRequiredQTY').val('');$('#rptItemSelection_txtRowMaterialQty').val('');$('#rptItemSelection_txtTailoringRate').val('');$('#rptItemSelection_txtITEMS').focus();", True)
                    rptItemSelection.Controls(rptItemSelection.Controls.Count - 1).Controls(0).FindControl("txtITEMS").Focus()
                    RunScript("$('#rptItemSelection_txtITEMS').click();", False)
            End Select

            ' Reached by every command that does not exit early.
            RunScript("$('#rptItemSelection_txtTailoringRate').attr('disabled', 'disabled');", False)

        Catch ex As Exception
            ' JavaScriptStringEncode keeps quotes in the exception message from breaking the
            ' script string.
            RunScript("ShowError('Warning','" & HttpUtility.JavaScriptStringEncode(ex.Message) & "');", False)
            Dim _genFun As New GenFunction
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Puts the page into viewed-document state: the header date and tailor are disabled on the
    ''' client, print and cancel are shown, and the session flag is set so later item postbacks
    ''' repeat this.
    ''' </summary>
    Sub setBaseControlsDisabled()
        Try
            RunScript("$('#txtDate').attr('disabled', 'disabled');", False)
            RunScript("$('#txtTailor').attr('disabled', 'disabled');", False)
            btnPrint.Visible = True
            cmdCancel.Visible = True
            Session("statusBaseControl") = "disabled"
        Catch ex As Exception
            Dim _genFun As New GenFunction
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Reverses only the client disabling and the flag; clear hides print and cancel itself.
    ''' </summary>
    Sub setBaseControlsEnabled()
        Try
            RunScript("$('#txtDate').removeAttr('disabled');", False)
            RunScript("$('#txtTailor').removeAttr('disabled');", False)
            Session("statusBaseControl") = ""
        Catch ex As Exception
            Dim _genFun As New GenFunction
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Saves the open document. A line still typed in the entry row is first added by calling the
    ''' item handler as if its add button were clicked; if that add fails validation, its message
    ''' shows and the save goes on with the lines already listed. The header is then checked, header
    ''' and line objects are built from the page fields, and LaundryBLL saves them in one call.
    ''' </summary>
    Protected Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
        Try

            Dim blnValidate As Boolean
            Dim objDressMakingTailorReqHDR As LLdressMakingTailorRequestDtoHDR
            Dim objDressMakingTailorReqDTL As LLdressMakingTailorRequestDtoDTL

            Dim objDressMakingTailorDtlList As List(Of LLdressMakingTailorRequestDtoDTL)

            Dim objLaundryBll As LaundryBLL
            Dim _genFun As GenFunction

            Dim flgSavedOrNot As Boolean

            Dim refDate As DateTime

            Try
                ' Builds the same command arguments that a click on imgAdd would raise, so the add
                ' path runs unchanged.
                If CType(rptItemSelection.Controls(rptItemSelection.Controls.Count - 1).Controls(0).FindControl("txtITEMS"), TextBox).Text <> "" Then
                    Dim imgAdd As Control = rptItemSelection.Controls(rptItemSelection.Controls.Count - 1).Controls(0).FindControl("imgAdd")
                    Dim args As New CommandEventArgs(CType(imgAdd, ImageButton).CommandName, CType(imgAdd, ImageButton).CommandArgument)
                    Dim e2 As New RepeaterCommandEventArgs(CType(rptItemSelection.Controls(rptItemSelection.Controls.Count - 1), RepeaterItem), imgAdd, args)
                    rptItemSelection_ItemCommand(imgAdd, e2)
                End If

                ' validateHeader returns True when a check failed, so True here stops the save.
                blnValidate = validateHeader()

                If blnValidate = True Then
                    Exit Sub
                Else
                    objDressMakingTailorReqHDR = New Cylaza.Mediware.CAS.Core.LLdressMakingTailorRequestDtoHDR()
                    objDressMakingTailorDtlList = New List(Of LLdressMakingTailorRequestDtoDTL)
                    objLaundryBll = New LaundryBLL()
                    _genFun = New GenFunction()
                    flgSavedOrNot = False

                    ' The date must parse in day-first dd/MM/yyyy form; text that fails throws,
                    ' and the inner Catch shows it as an error.
                    If txtDate.Value <> "" Then
                        If _genFun.ConvertToDate(txtDate.Value, refDate, "dd/MM/yyyy") = False Then
                            Throw New Exception("Invalid Transaction Date")
                        End If
                    End If

                    'HDR
                    objDressMakingTailorReqHDR.SerialNo = Val(txtDocNo.Value)
                    ' The serial number set just above and the reference number both take the
                    ' document number.
                    objDressMakingTailorReqHDR.ReferenceNo = Val(txtDocNo.Value)
                    objDressMakingTailorReqHDR.ReferenceDate = refDate
                    ' Single quotes are doubled in the remarks and the tailor code before they go
                    ' to LaundryBLL.
                    objDressMakingTailorReqHDR.Remarks = txtRemarks.Value.Trim().Replace("'", "''")
                    objDressMakingTailorReqHDR.User = CStr(Session("UserCode"))
                    ' The tailor code comes from the hidden list value, not from the name shown in
                    ' txtTailor.
                    objDressMakingTailorReqHDR.Tailor = txtTailorHideList.Value.Replace("'", "''")
                    objDressMakingTailorReqHDR.MhCode = CStr(Session("HoCode"))

                    'DTL
                    With rptItemSelection

                        ' Builds one detail per listed row from its hidden fields. ListingNo is
                        ' the row's SLno, so line numbers run from 1 to n in shown order. The
                        ' prepared quantity maps to DRN_REQPERITEM and the raw material quantity
                        ' to DRN_TOTREQUIREMENT.
                        For i As Integer = 0 To rptItemSelection.Items.Count - 1
                            objDressMakingTailorReqDTL = New LLdressMakingTailorRequestDtoDTL()
                            objDressMakingTailorReqDTL.SerialNo = objDressMakingTailorReqHDR.SerialNo
                            objDressMakingTailorReqDTL.ListingNo = CDbl(CType(.Items(i).FindControl("hidSLno"), HtmlInputHidden).Value)
                            objDressMakingTailorReqDTL.Item = CType(.Items(i).FindControl("hidItemCode"), HtmlInputHidden).Value
                            objDressMakingTailorReqDTL.RequestedQty = CType(.Items(i).FindControl("hidRequiredQty"), HtmlInputHidden).Value

                            objDressMakingTailorReqDTL.Tailor = objDressMakingTailorReqHDR.Tailor
                            objDressMakingTailorReqDTL.DRN_REQPERITEM = Val(CType(.Items(i).FindControl("hidPreparedQty"), HtmlInputHidden).Value.Trim())
                            objDressMakingTailorReqDTL.DRN_TOTREQUIREMENT = Val(CType(.Items(i).FindControl("hidRowMaterialQty"), HtmlInputHidden).Value.Trim())
                            objDressMakingTailorReqDTL.MhCode = CStr(Session("HoCode"))

                            objDressMakingTailorDtlList.Add(objDressMakingTailorReqDTL)
                        Next

                    End With
                    objDressMakingTailorReqHDR.ItemList = objDressMakingTailorDtlList

                    ' The save button is disabled on the client for this response; the Finally
                    ' below re-enables it whatever the outcome.
                    If rptItemSelection.Items.Count > 0 Then
                        RunScript("$('#cmdSave').attr('disabled', 'disabled');", False)
                        flgSavedOrNot = objLaundryBll.SaveLLdressMakingRequestTailor(objDressMakingTailorReqHDR)
                    Else
                        flgSavedOrNot = False
                        RunScript("ShowError('Warning','No Data to Save.');", False)
                    End If

                    If flgSavedOrNot = True Then
                        RunScript("ShowError('Info','Data saved.');", True)
                        ' A successful save resets the form to a fresh document.
                        clear()
                    Else
                        RunScript("ShowError('Warning','Sorry, Unable to save...Something went wrong ');", False)
                        RunScript("$('#cmdSave').removeAttr('disabled');", False)
                    End If
                End If

            Catch ex As Exception
                RunScript("ShowError('Error','" & HttpUtility.JavaScriptStringEncode(ex.Message) & "');", False)
                Dim objGenFun As New GenFunction
                objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            End Try

        Finally
            RunScript("$('#cmdSave').removeAttr('disabled');", False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the form to a blank new document: header fields and lines are emptied,
    ''' initializeDatas fetches a new document number, the header is made editable, and print and
    ''' cancel are hidden.
    ''' </summary>
    Sub clear()
        Try
            txtTailor.Value = ""
            txtRemarks.Value = ""
            rptItemSelection.DataSource = Nothing
            rptItemSelection.DataBind()
            initializeDatas()
            RunScript("forFocusingCursor();", False)
            RunScript("$('#cmdSave').removeAttr('disabled');", False)
            ' Clearing the session flag stops later item postbacks from disabling the header
            ' again.
            setBaseControlsEnabled()
            btnPrint.Visible = False
            cmdCancel.Visible = False
        Catch ex As Exception
            Dim _genFun As New GenFunction
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' The page runs inside a dialog in its parent window, so it closes through the parent's jQuery
    ''' UI dialog on #CallingPageDiv.
    ''' </summary>
    Protected Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Try
            RunScript("window.parent.$('#CallingPageDiv').dialog('close');", False)
        Catch ex As Exception
            Dim _genFun As New GenFunction
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Runs every header check, so all problems show at once with their own messages; True means at
    ''' least one check failed. A logged exception returns False, which the caller treats as passed.
    ''' </summary>
    Function validateHeader() As Boolean
        Try
            Dim Msg As Boolean = False

            If txtDate.Value = "" Then
                RunScript("ShowError('Warning','Reference Date cannot be blank');", False)
                txtDate.Focus()
                Msg = True
            End If

            If txtTailor.Value = "" Then
                RunScript("ShowError('Warning','Tailor Name cannot be blank');", False)
                txtTailor.Focus()
                Msg = True
            End If

            If (txtDocNo.Value = "") Then
                RunScript("ShowError('Warning','Cannot be proceed since Doc# is blank');", False)
                Msg = True
            End If

            ' Counts listed rows only; the entry row is not counted.
            If rptItemSelection.Items.Count <= 0 Then
                RunScript("ShowError('Warning','Cannot be proceed since items not included');", False)
                Msg = True
            End If
            Return Msg
        Catch ex As Exception
            Dim _genFun As New GenFunction
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Loads a saved document into the entry view by its number. A number whose Val is zero or
    ''' less, such as blank or non-numeric text, loads nothing and only shows the entry panels.
    ''' Header values fill the fields and the header is disabled; the detail rows are fetched even
    ''' when no header row comes back and are bound to the list.
    ''' </summary>
    Sub ListGridViewforSearch(ByVal DocNumSearch As String)
        Try
            Dim intCount As Integer
            DivLeftSelection.Visible = True
            Dim objLaundryBll As New LaundryBLL
            Dim dtHeaderSearchResult = New DataTable
            Dim dtDtlsSearchResult = New DataTable
            If Val(DocNumSearch) > 0 Then
                dtHeaderSearchResult = objLaundryBll.GetHeaderSearchResult(CInt(Val(DocNumSearch)), "DressMakingRequestTailorHDR")
                dtDtlsSearchResult = objLaundryBll.GetDtlsSearchResult(CInt(Val(DocNumSearch)), "DressMakingRequestTailorHDR", Nothing, Nothing)
                If dtHeaderSearchResult.Rows.Count > 0 Then

                    ' The date is shown as dd/MM/yyyy, the same form that cmdSave_Click parses.
                    txtDate.Value = Format(dtHeaderSearchResult.Rows(0).Item("DMRD_REFDATE"), "dd/MM/yyyy")
                    txtDocNo.Value = dtHeaderSearchResult.Rows(0).Item("DMRN_SERIAL").ToString
                    txtTailor.Value = CStr(dtHeaderSearchResult.Rows(0).Item("TAILORNAME"))
                    ' The tailor name fills both the visible box and the active-list field, and
                    ' the code goes to the hidden field that saving reads.
                    txtTailorActiveList.Value = CStr(dtHeaderSearchResult.Rows(0).Item("TAILORNAME"))
                    txtTailorHideList.Value = CStr(dtHeaderSearchResult.Rows(0).Item("DMRC_TLR_CODE"))
                    ' A NULL remark is skipped, leaving whatever txtRemarks already held.
                    If Not (IsDBNull(dtHeaderSearchResult.Rows(0).Item("DMRC_REMARKS"))) Then
                        txtRemarks.Value = CStr(dtHeaderSearchResult.Rows(0).Item("DMRC_REMARKS"))
                    End If
                    setBaseControlsDisabled()
                    hidDocNo.Value = txtDocNo.Value
                End If
            End If

            If dtDtlsSearchResult.Rows.Count > 0 Then
                rptItemSelection.DataSource = dtDtlsSearchResult
                rptItemSelection.DataBind()
                For intCount = 0 To rptItemSelection.Items.Count - 1
                    ' Each rate label is formatted with the hospital's decimal count; with 2
                    ' decimals, "12.5" becomes "12.50".
                    _HospitalDto = _HospitalBll.Retrieve(_criteria)(0)
                    decimalCount = _HospitalDto.HospitalDecimal
                    CType(rptItemSelection.Items(intCount).FindControl("TailoringRate"), Label).Text = FormatNumber(CType(rptItemSelection.Items(intCount).FindControl("TailoringRate"), Label).Text, Convert.ToInt32(decimalCount))
                Next
            End If
            DataEntryVisible()
        Catch ex As Exception
            Dim _genFun As New GenFunction
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Empties the lines and rebinds an empty table so the entry row stays; the header fields are
    ''' kept.
    ''' </summary>
    Protected Sub BTNforClear_Click(sender As Object, e As EventArgs) Handles BTNforClear.Click
        Try
            If rptItemSelection.Items.Count > 0 Then
                rptItemSelection.DataSource = Nothing
                rptItemSelection.DataBind()

                FillRepeater()
                txtRemarks.Focus()
            Else
                txtRemarks.Focus()
            End If
        Catch ex As Exception
            Dim _genFun As New GenFunction
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Cancels the open document by its number, using the session user and a remark whose source
    ''' follows the laundry parameter kept in hdnEnableCancelfromMaster. On success the message
    ''' stays for five seconds before the parent dialog closes.
    ''' </summary>
    Protected Sub CancelConfirm_Click(sender As Object, e As EventArgs) Handles CancelConfirm.Click
        Dim objBll As New LaundryBLL
        Dim Serial_NO As String = txtDocNo.Value
        Dim remark As String = ""
        If hdnEnableCancelfromMaster.Value = "N" Then
            remark = txtCancellationRemark.Value
        Else
            ' The reason's description text is sent, not its code.
            remark = ddlRemarks.SelectedItem.Text
        End If

        Dim IsCancel As Boolean = objBll.CancelDressMakingRequestHDR(Integer.Parse(Serial_NO), CStr(Session("UserCode")), remark)
        If IsCancel = True Then
            _genFun.RunScript(Me, "ShowError('Informtion','Uniform Request Cancelled');setTimeout(function(){window.parent.$('#CallingPageDiv').dialog('close');},5000);", False)
        Else
            _genFun.RunScript(Me, "ShowError('Warning','Unable to  Cancel  Uniform Request')", False)
        End If
    End Sub

    ''' <summary>
    ''' Switches to the search panel, runs a search with the current filters and asks the client to
    ''' set up its table through SetDatatable.
    ''' </summary>
    Protected Sub cmdSearch_Click(sender As Object, e As EventArgs) Handles cmdSearch.Click

        Try
            SearchVisible()
            fillGrid()
            txtDocNoSearch.Focus()
            RunScript("SetDatatable();", False)
        Catch ex As Exception
            Dim _genFun As New GenFunction
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Searches saved documents by tailor, document number, reference date and entry date. Blank
    ''' filters are passed as an empty tailor, document number 0 from Val, and the default DateTime
    ''' value for each empty date. A date that does not parse stops the search with an error
    ''' message.
    ''' </summary>
    Private Sub fillGrid()
        Try
            Dim intCount As Integer
            DivLeftSelection.Visible = False
            Dim objLaundryBll As New LaundryBLL
            Dim dtRptDataSource As New DataTable
            Dim _genFun As New GenFunction

            Dim dtEntry As DateTime
            Dim dtRef As DateTime
            Dim strTailor As String = ""

            If txtDateSearch.Value <> "" Then
                If _genFun.ConvertToDate(txtDateSearch.Value, dtRef, "dd/MM/yyyy") = False Then
                    Throw New Exception("Invalid Reference Date")
                End If
            End If

            If txtEntryDate.Value <> "" Then
                If _genFun.ConvertToDate(txtEntryDate.Value, dtEntry, "dd/MM/yyyy") = False Then
                    Throw New Exception("Invalid Entry Date")
                End If
            End If

            If txtTailorSearch.Value <> "" Then
                strTailor = txtTailorSearch.Value
            End If

            dtRptDataSource = objLaundryBll.GetSearchGridDressMakingRequestTailor(strTailor, CInt(Val(txtDocNoSearch.Value)), dtRef, dtEntry)

            ' Rate labels get the hospital's decimal count, in the same way as in
            ' ListGridViewforSearch.
            If dtRptDataSource.Rows.Count > 0 Then
                rptList.DataSource = dtRptDataSource
                rptList.DataBind()
                For intCount = 0 To rptList.Items.Count - 1
                    _HospitalDto = _HospitalBll.Retrieve(_criteria)(0)
                    decimalCount = _HospitalDto.HospitalDecimal
                    CType(rptList.Items(intCount).FindControl("Rate"), Label).Text = FormatNumber(CType(rptList.Items(intCount).FindControl("Rate"), Label).Text, Convert.ToInt32(decimalCount))
                Next
                divRpt.Visible = True
            Else

                ' Binding the empty result clears rows left from an earlier search.
                rptList.DataSource = dtRptDataSource
                rptList.DataBind()
                _genFun.RunScript(Me, "ShowError('Warning','No  data found.');", False)
            End If

        Catch ex As Exception
            ' The local GenFunction is scoped to the Try block, so this Catch uses the page-level
            ' _genFun field.
            _genFun.RunScript(Me, "ShowError('Error','" & HttpUtility.JavaScriptStringEncode(ex.Message) & "');", False)
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Clicking a document number in the results opens that document read-only in the entry view.
    ''' This is the same state that a DoctrNo query value gives on the first load.
    ''' </summary>
    Protected Sub rptList_ItemCommand(ByVal source As Object, ByVal e As RepeaterCommandEventArgs) Handles rptList.ItemCommand
        Dim _genFun As GenFunction
        Try

            Select Case e.CommandName
                Case "DocNo"
                    ListGridViewforSearch(CStr(e.CommandArgument))
                    Session.Add("statusBaseControl", "disabled")
                    tdDoc.Visible = True
            End Select
        Catch ex As Exception
            _genFun = New GenFunction
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Reruns the search without changing panels; fillGrid handles its own errors.
    ''' </summary>
    Protected Sub btnSearch_Click(sender As Object, e As System.EventArgs) Handles btnSearch.Click
        fillGrid()
        txtDocNoSearch.Focus()
    End Sub

    ''' <summary>
    ''' Returns to the entry view and clears the search dates, the document number filter and the
    ''' remarks.
    ''' </summary>
    Protected Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Try
            DataEntryVisible()
            txtDateSearch.Value = ""
            txtEntryDate.Value = ""
            txtDocNoSearch.Value = ""
            txtRemarks.Value = ""
        Catch ex As Exception
            Dim _genFun As New GenFunction
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
