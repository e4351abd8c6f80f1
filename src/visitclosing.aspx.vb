Imports System.IO
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Cylaza.Sysatro.CAS.Core.SPParameter
Imports Cylaza.Sysatro.CAS.Core.SPParameter.ParaType
Imports System.Text
Imports System.Globalization

''' <summary>
''' Web page for listing outpatient visits within a date range and saving visit-closing entries for
''' the rows where a closing reason is chosen. Server events rebind the visit repeater. The two
''' shared web methods build bill HTML for the client without a page instance.
''' </summary>
Public Class OP_VisitClosing
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager
    Protected WithEvents divLoadMessage As Global.System.Web.UI.UpdateProgress
    Protected WithEvents hidOpnKey As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidMode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtPtNo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtFrom As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtTo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents drpdwn_user As Global.System.Web.UI.HtmlControls.HtmlInputText
    ''' <summary>
    ''' Holds the user code that SearchVisit uses to filter closed visits; the visible drpdwn_user
    ''' text is only cleared here, never read.
    ''' </summary>
    Protected WithEvents hidUserCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents BtnShow As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnClear As Global.System.Web.UI.WebControls.Button
    Protected WithEvents rptvisit As Global.System.Web.UI.WebControls.Repeater
    ''' <summary>
    ''' Receives the bound row count after a non-empty search, for client-side script to use.
    ''' </summary>
    Protected WithEvents hdgrowscount As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnChanged As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Visit-close day count from the hospital parameter row, set once on first load; 0 when the
    ''' value is blank or no row exists.
    ''' </summary>
    Protected WithEvents hidvisitclosedays As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Today's date as dd/MM/yyyy, formatted with the invariant culture so the separator is always
    ''' "/" whatever the server culture is.
    ''' </summary>
    Protected WithEvents hidvisitclose As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btSave As Global.System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnadvsav As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' Hospital code copied from the session at the start of every request; Load runs before
    ''' postback event handlers, so SaveVisitCloseEntry sees it set.
    ''' </summary>
    Dim mhcode As String = ""
    Dim _GenFun As New GenFunction
    ''' <summary>
    ''' Filled only by BtnShow_Click's date parsing; SearchVisit builds its SQL from the text boxes,
    ''' not from these fields.
    ''' </summary>
    Dim _FDate As DateTime
    Dim _TDate As DateTime
    ''' <summary>
    ''' On the first request, this sets up rights, default dates and the close-day setting, then
    ''' runs one search. On postbacks it only refreshes mhcode and the session check, and leaves the
    ''' work to the button handlers.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        mhcode = Session("HoCode")
        _GenFun.CheckSession()
        If Not IsPostBack Then
            LoadRights()
            ' Both boxes get the same GetDate text, so the first search covers a single day.
            txtFrom.Text = New OPVisitCloseBLL().GetDate
            txtTo.Text = New OPVisitCloseBLL().GetDate
            Dim DT As DataTable = (New RegistrationBLL).GetParamData(Session("HoCode").ToString())
            Dim visitclosingdays As Integer
            visitclosingdays = 0
            If DT.Rows.Count > 0 Then
                ' IIf evaluates both branches, then blank maps to 0, and any other text is
                ' converted to Integer on assignment, e.g. "3" becomes 3.
                visitclosingdays = IIf(DT.Rows(0)("OPN_VISITCLOSEDAYS").ToString() = "", 0, DT.Rows(0)("OPN_VISITCLOSEDAYS").ToString())
            End If
            hidvisitclosedays.Value = visitclosingdays
            hidvisitclose.Value = Date.Now.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
            SearchVisit()
        End If
    End Sub

    ''' <summary>
    ''' Loads the user's OP menu rights into ViewState and shows the save button only when a right
    ''' with unique id ALLOW_VISIT_CLOSE is present.
    ''' </summary>
    Private Sub LoadRights()
        Dim objBLL As New MenuBLL
        Dim dtRights As New DataTable
        dtRights = objBLL.GetUserMenuData(Session("HoCode"), Session("UserCode"), Session("UserName"), "OP", "S", "")
        ViewState("Rights") = dtRights

        ' DataTable.Select filters the rights copy held in ViewState; any matching row, even one,
        ' makes the button visible.
        Dim dRows() As DataRow = DirectCast(ViewState("Rights"), Data.DataTable).Select("CMENU_UNIQUEID='ALLOW_VISIT_CLOSE'")
        If (dRows.Count > 0) Then
            btSave.Visible = True
        Else
            btSave.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Resets every filter to the first-load defaults and empties the repeater, then goes through
    ''' BtnShow_Click so the defaults pass the same validation before the list reloads.
    ''' </summary>
    Protected Sub btnClear_Click(sender As Object, e As EventArgs) Handles btnClear.Click
        txtPtNo.Text = ""
        drpdwn_user.Value = ""
        hidUserCode.Value = ""
        txtFrom.Text = New OPVisitCloseBLL().GetDate
        txtTo.Text = New OPVisitCloseBLL().GetDate
        ' Client scripts registered through RunScript apply only to the current response, so each
        ' path that redraws the panel registers dateload again.
        RunScript("dateload();")
        rptvisit.DataSource = Nothing
        rptvisit.DataBind()
        rptvisit.Visible = False
        BtnShow_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Validates in a fixed order: from date present and parsing as dd/MM/yyyy, then the same for
    ''' the to date, then from not later than to. The first failure shows a warning, focuses the
    ''' field and stops. Equal dates pass, so a one-day range searches normally.
    ''' </summary>
    Protected Sub BtnShow_Click(sender As Object, e As EventArgs) Handles BtnShow.Click
        If txtFrom.Text.Trim.Length > 0 Then
            If Not _GenFun.ConvertToDate(txtFrom.Text.Trim, _FDate, "dd/MM/yyyy") Then
                _GenFun.RunScript(Me, "ShowError('Warning','Error in From Date Format !')", False)
                txtFrom.Focus()
                RunScript("dateload();")
                Exit Sub
            End If
        Else
            _GenFun.RunScript(Me, "ShowError('Warning','Must enter from date ')", False)
            txtFrom.Focus()
            RunScript("dateload();")
            Exit Sub
        End If
        If txtTo.Text.Trim.Length > 0 Then
            If Not _GenFun.ConvertToDate(txtTo.Text.Trim, _TDate, "dd/MM/yyyy") Then
                _GenFun.RunScript(Me, "ShowError('Warning','Error in To Date Format !')", False)
                txtTo.Focus()
                RunScript("dateload();")
                Exit Sub
            End If
        Else
            _GenFun.RunScript(Me, "ShowError('Warning','Must enter to date ')", False)
            txtTo.Focus()
            RunScript("dateload();")
            Exit Sub
        End If
        ' A range error also unbinds the repeater, so rows from an earlier search do not stay on
        ' screen beside the warning.
        If _FDate > _TDate Then
            _GenFun.RunScript(Me, "ShowError('Warning','From date must be less than to date ')", False)
            txtFrom.Focus()
            rptvisit.DataSource = Nothing
            rptvisit.DataBind()
            RunScript("dateload();")
        Else
            SearchVisit()
        End If
    End Sub

    ''' <summary>
    ''' Builds two SQL WHERE fragments: CriteriaVisit on the VISITKEY alias and CriteriaVisitclose
    ''' on Visitmast. It passes both to GetVisitList, binds the result to the repeater and fills the
    ''' reason dropdowns. The date text comes straight from the boxes, so this also works from
    ''' Page_Load, where _FDate and _TDate are never set.
    ''' </summary>
    Private Sub SearchVisit()
        Dim objgen As New GenFunction
        Dim settingsBLL As New SettingsBLL
        Dim settings As New HospitalSettingsDto
        Dim Criteria As New Criteria
        Dim CriteriaVisit As String = ""
        Dim FdateStr As String = ""
        Dim CriteriaVisitclose As String
        Dim TdateStr As String = ""
        Dim uscode As String
        Dim dtvisitbills As New DataTable
        Dim obj As New OPVisitCloseBLL
        rptvisit.DataSource = Nothing
        rptvisit.DataBind()
        Try
            If txtFrom.Text = "" Then
                RunScript("ShowError('Warning','Please enter from date')")
                Exit Sub
            Else
                ' Adding midnight to the from text and 23:59:59 to the to text makes the range
                ' cover whole days. Because VSD_DATE is truncated to the day, any visit time on
                ' the to date still falls inside.
                FdateStr = txtFrom.Text & " 00:00:00"
            End If
            If txtTo.Text = "" Then
                RunScript("ShowError('Warning','Please enter to date')")
                Exit Sub
            Else
                TdateStr = txtTo.Text & " 23:59:59"
            End If
            settings = settingsBLL.GetHospitalSettings
            Criteria.Clear()
            ' Both fragments start with the session hospital code, or an empty code when the
            ' session has none, so each search stays inside one hospital.
            CriteriaVisit = " VISITKEY.vsc_mhcode ='" & IIf(Session("HoCode") <> Nothing, Session("HoCode"), "") & "'"
            CriteriaVisitclose = " Visitmast.Mh_Code ='" & IIf(Session("HoCode") <> Nothing, Session("HoCode"), "") & "'"

            If (FdateStr.Trim.Length > 0 And TdateStr.Trim.Length > 0) Then
                ' Each date string has its single quotes doubled before it is spliced into the
                ' Oracle TO_DATE call, which uses the mask dd-MM-yyyy hh24:mi:ss.
                CriteriaVisit = CriteriaVisit & _
                                "and TRUNC (VISITKEY.VSD_DATE) BETWEEN TO_DATE ('" & FdateStr.ToString().Replace("'", "''") & "',  'dd-MM-yyyy hh24:mi:ss') " & _
                                " And TO_DATE ('" & TdateStr.ToString().Replace("'", "''") & "',  'dd-MM-yyyy hh24:mi:ss') " & _
                                " "
                CriteriaVisitclose = CriteriaVisitclose & _
                                     "and TRUNC (Visitmast.VSD_DATE) BETWEEN TO_DATE ('" & FdateStr.ToString().Replace("'", "''") & "',  'dd-MM-yyyy hh24:mi:ss') " & _
                                     " And TO_DATE ('" & TdateStr.ToString().Replace("'", "''") & "',  'dd-MM-yyyy hh24:mi:ss') " & _
                                     " "
            End If
            Dim ptno As String = txtPtNo.Text.Trim()
            Dim ptclass As New PatientBLL
            ' A blank entry or "0" means no patient filter. Any other text is shown back in
            ' converted form through PatientNumberConvert, but the LIKE clause uses the text as
            ' typed, wrapped in %; for example, "123" matches every PT_NO containing 123.
            If (ptno.Length > 0 And ptno <> "0") Then
                txtPtNo.Text = ptclass.PatientNumberConvert(ptno.Trim())
                ' The converted number is also pushed into the client text box by script, since
                ' the box can sit outside the part of the page that was refreshed.
                RunScript("$('#txtPtNo').val('" & txtPtNo.Text & "')")
                CriteriaVisit = CriteriaVisit & " and VISITKEY.PT_NO Like ('%" & ptno.Replace("'", "''") & "%')  "
            End If
            ' The user filter is added only to the Visitmast fragment, while the patient filter is
            ' added only to the VISITKEY fragment.
            uscode = hidUserCode.Value.Trim()
            If uscode.Length > 0 Then
                CriteriaVisitclose = CriteriaVisitclose + "and visitmast.us_code = '" & uscode.Replace("'", "''") & "'"
            End If
            dtvisitbills = obj.GetVisitList(CriteriaVisit, CriteriaVisitclose)
            ' The Photo column gets the image folder as its DefaultValue, so every returned row
            ' carries the same folder path for the repeater template.
            Dim col As New DataColumn()
            col.ColumnName = "Photo"
            col.DefaultValue = settings.WebImagePath & "\PatientPhoto\"
            dtvisitbills.Columns.Add(col)

            ' An empty result is still bound and made visible, so the repeater redraws empty while
            ' the warning shows.
            If dtvisitbills.Rows.Count = 0 Then
                rptvisit.Visible = True
                rptvisit.DataSource = dtvisitbills
                rptvisit.DataBind()
                objgen.RunScript(Me, "ShowError('Warning','No details found in given criteria');", False)
                txtPtNo.Focus()
                _GenFun.RunScript(Me, "setPageNation();", True)
                RunScript("dateload();")
            Else
                rptvisit.Visible = True
                rptvisit.DataSource = dtvisitbills
                rptvisit.DataBind()
                hdgrowscount.Value = dtvisitbills.Rows.Count
                RunScript("dateload();")
                _GenFun.RunScript(Me, "setPageNation();", True)
                _GenFun.RunScript(Me, "initDisable();", True)
                ' Reason dropdowns exist only after DataBind has created the repeater items, so
                ' they are filled last.
                find_reason()
            End If

        Catch ex As Exception
            _GenFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript("ShowError('Warning','Data cannot be loaded')")
            dtvisitbills.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Fills the drp_reason dropdown in every repeater row from GetClosingReason. The reasons are
    ''' queried once per row, so ten rows mean ten calls. Index 0 is the "--select--" item with
    ''' value "empty", and the save logic treats only SelectedIndex above 0 as a chosen reason.
    ''' </summary>
    Private Sub find_reason()
        For rowno As Integer = 0 To rptvisit.Items.Count - 1

            Dim _BLL As New VisitBLL
            Dim _Genfunc As New GenFunction
            Dim _dataTable As New DataTable
            _dataTable = _BLL.GetClosingReason("")
            If _dataTable.Rows.Count > 0 Then
                Dim ComboBox As DropDownList = DirectCast(rptvisit.Items(rowno).FindControl("drp_reason"), DropDownList)
                ComboBox.DataSource = _dataTable
                ComboBox.DataTextField = "RSC_DESC"
                ComboBox.DataValueField = "RS_CODE"
                ComboBox.DataBind()
                ComboBox.Items.Insert(0, New ListItem("--select--", "empty"))
                ComboBox.SelectedIndex = 0
            Else
                _Genfunc.RunScript(Me, "ShowError('Warning','Closing reasons empty');", False)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Shared page method called from client script with a string dictionary holding vscslno,
    ''' docode and ptnum. It runs without a page instance, so it cannot touch controls, ViewState or
    ''' the instance helpers. It returns docode, msg and pendbills, or Nothing if any step throws,
    ''' including a missing key.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetOPBills(ByVal paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim _opcbl As New OPVisitCloseBLL
        Dim _dtpendbills As New DataTable

        Dim _returnData As New Dictionary(Of String, String)

        Dim _hospital As New HospitalDto
        Dim _hospitalBLL As New HospitalBLL
        Dim Criteria As New Criteria
        Dim _GenFunction As New GenFunction
        Dim _dtbtranstable As New DataTable
        Dim mhdecmal As Decimal
        Dim dtbstr As New StringBuilder
        Dim vscslno As String = ""
        Try
            ' The first hospital record from an empty Criteria supplies the number of decimal
            ' places used for every amount below.
            _hospital = (_hospitalBLL.Retrieve(Criteria))(0)
            mhdecmal = Convert.ToDecimal(_hospital.HospitalDecimal)
            vscslno = paramData("vscslno")
            _dtpendbills = _opcbl.GetOPBills(vscslno, paramData("docode"), "")
            ' When GetOPBills returns rows, the first row's do_code is returned, and the message
            ' reads the column named 'OPBILLS' with the quotes included in the name. With no rows,
            ' docode is "0" and msg is empty.
            If _dtpendbills.Rows.Count > 0 Then
                _returnData.Add("docode", _dtpendbills.Rows(0)("do_code").ToString)
                _returnData.Add("msg", "Can't Close the Visit," & _dtpendbills.Rows(0)("'OPBILLS'").ToString & "Yet Not Collected")
            Else
                _returnData.Add("docode", "0")
                _returnData.Add("msg", "")
            End If
            ' Builds the same bill table as GetPendBills, without the 100% width styles.
            _dtbtranstable = _opcbl.GetBillDetails(paramData("vscslno"), paramData("ptnum").Trim)
            Dim snocount As Integer = 0
            Dim grandtotal As Double = 0
            If _dtbtranstable.Rows.Count > 0 Then
                dtbstr.AppendLine("    <table id='tblvisitbill'>")
                dtbstr.AppendLine("     <tbody >")
                dtbstr.AppendLine(" <tr>")
                dtbstr.AppendLine("<td> Patient ID : " & HttpUtility.HtmlEncode(_dtbtranstable.Rows(0)("PT_NO").ToString()) & "</td>")
                dtbstr.AppendLine("<td> Patient Name : " + HttpUtility.HtmlEncode(_dtbtranstable.Rows(0)("pt_ptname").ToString()))
                dtbstr.AppendLine("</td>")
                dtbstr.AppendLine("<td></td>")
                dtbstr.AppendLine("<td></td>")
                dtbstr.AppendLine(" </tr>")
                dtbstr.AppendLine("<tr style='background-color :Black  ; height :.5px;'>")
                dtbstr.AppendLine("<td colspan ='4'>")
                dtbstr.AppendLine("</td>")
                dtbstr.AppendLine("</tr>")
                dtbstr.AppendLine(" <tr>")
                dtbstr.AppendLine("<td colspan ='4'>")
                dtbstr.AppendLine("    <table>")
                dtbstr.AppendLine("    <thead>")
                dtbstr.AppendLine("      <tr>")
                dtbstr.AppendLine("        <th> Sl#</th>")
                dtbstr.AppendLine("        <th> Type</th>")
                dtbstr.AppendLine("        <th>Bill#</th>")
                dtbstr.AppendLine("        <th>Bill Date</th>")
                dtbstr.AppendLine("        <th>Counter</th>")
                dtbstr.AppendLine("        <th>Amount</th>")
                dtbstr.AppendLine("        <th>Insured</th>")
                dtbstr.AppendLine("        <th>User</th>")
                dtbstr.AppendLine("      </tr>")
                dtbstr.AppendLine("     </thead>")
                dtbstr.AppendLine("     <tbody >")
                dtbstr.AppendLine("<tr style='background-color :Black  ; height :.5px;'>")
                dtbstr.AppendLine("<td colspan ='8'>")
                dtbstr.AppendLine("</td>")
                dtbstr.AppendLine("</tr>")

                ' Serial numbers start at 1, and each NETAMT is both formatted and added to a
                ' Double total; with 2 decimals, amounts 100.5 and 49.5 print as 100.50 and 49.50
                ' and total 150.00. Text columns are HTML-encoded, while the date and amounts are
                ' built by formatting.
                For Each row As DataRow In _dtbtranstable.Rows
                    snocount = snocount + 1
                    dtbstr.AppendLine("<tr>")
                    dtbstr.AppendLine("<td>" & snocount & "</td>")
                    dtbstr.AppendLine("<td style='width: 35%;'>" & HttpUtility.HtmlEncode(row.Item("type").ToString()) & "</td>")
                    dtbstr.AppendLine("<td style='width: 15%;'>" & HttpUtility.HtmlEncode(row.Item("RP_NO").ToString()) & "</td>")
                    ' A null RPD_DATE or NETAMT makes the conversion throw, so the whole call ends
                    ' in the catch block and returns Nothing.
                    dtbstr.AppendLine("<td style='width: 15%;'>" & Convert.ToDateTime(row.Item("RPD_DATE")).ToString("dd/MM/yyyy") & "</td>")
                    dtbstr.AppendLine("<td style='width: 20%;'>" & HttpUtility.HtmlEncode(row.Item("COUNTER").ToString()) & "</td>")
                    dtbstr.AppendLine("<td style='width: 15%;'>" & FormatNumber(row.Item("NETAMT"), Convert.ToInt32(mhdecmal)) & "</td>")
                    dtbstr.AppendLine("<td>" & HttpUtility.HtmlEncode(row.Item("insured").ToString()) & "</td>")
                    dtbstr.AppendLine("<td>" & HttpUtility.HtmlEncode(row.Item("USC_NAME").ToString()) & "</td>")
                    grandtotal += Convert.ToDouble(row.Item("NETAMT"))
                    dtbstr.AppendLine("</tr>")
                Next
                dtbstr.AppendLine("<tr style='background-color :Black  ; height :.5px;'>")
                dtbstr.AppendLine("<td colspan ='8'>")
                dtbstr.AppendLine("</td>")
                dtbstr.AppendLine("</tr>")
                dtbstr.AppendLine("<tr>")
                dtbstr.AppendLine("<td colspan ='3'></td>")
                dtbstr.AppendLine("<td colspan ='2'> Grand Total :</td>")
                dtbstr.AppendLine("<td>" & FormatNumber(grandtotal, Convert.ToInt32(mhdecmal)) & "</td>")
                dtbstr.AppendLine("<td colspan ='2'></td>")
                dtbstr.AppendLine("</tr>")

                dtbstr.AppendLine("        </tbody></table>")
                dtbstr.AppendLine("</td>")
                dtbstr.AppendLine(" </tr>")
                dtbstr.AppendLine("<tr style='background-color :Black  ; height :.5px;'>")
                dtbstr.AppendLine("<td colspan ='4'>")
                dtbstr.AppendLine("</td>")
                dtbstr.AppendLine("</tr>")
                dtbstr.AppendLine("        </tbody></table>")
                _returnData.Add("pendbills", dtbstr.ToString)
            Else
                ' With no bill rows, pendbills is plain text instead of HTML, so the client must
                ' handle both forms.
                _returnData.Add("pendbills", "No Pending Bills")
            End If
            Return _returnData
        Catch ex As Exception
            _GenFunction.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' First pass checks the rows: a row counts only if a reason is chosen, and each such row must
    ''' have remarks. The first row without remarks stops everything before any save. For example,
    ''' if reasons are set on rows 1 and 3 and row 3 has no remarks, nothing is saved. With no
    ''' counted rows the user is told there is nothing to save.
    ''' </summary>
    Protected Sub btnadvsav_ServerClick(sender As Object, e As EventArgs) Handles btnadvsav.ServerClick
        Dim success As Boolean = False
        Try
            For rowno As Integer = 0 To rptvisit.Items.Count - 1
                Dim ComboBox As DropDownList = DirectCast(rptvisit.Items(rowno).FindControl("drp_reason"), DropDownList)
                If (ComboBox.SelectedIndex > 0) Then
                    success = True
                    Dim remarks As TextBox = DirectCast(rptvisit.Items(rowno).FindControl("txtremarks"), TextBox)
                    If remarks.Text.Trim = "" Then
                        RunScript("ShowError('Warning','Enter remarks')")
                        remarks.Focus()
                        Exit Sub
                    End If
                End If
            Next
            If success = False Then
                RunScript("ShowError('Warning','Nothing to save')")
                Exit Sub
            Else
                ' After a successful save the list is searched again, which rebinds the repeater
                ' and resets every dropdown to "--select--".
                If SaveVisitCloseEntry() Then
                    RunScript("dateload();")
                    SearchVisit()
                    RunScript("ShowError('Info','Data saved successfully')")
                Else
                    RunScript("ShowError('Warning','Data cannot be saved')")
                End If
            End If
        Catch ex As Exception
            _GenFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript("ShowError('Warning','Data cannot be saved')")
        End Try
    End Sub

    ''' <summary>
    ''' ScriptManager registers one block per type and key, so each key combines the current second
    ''' with the next Rnd value. This keeps several scripts registered in the same response from
    ''' replacing one another, and registering through ScriptManager also works on partial
    ''' postbacks.
    ''' </summary>
    Private Sub RunScript(Script As String)
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
    End Sub

    ''' <summary>
    ''' Collects closing DTOs for every row whose reason index is above 0 and saves them all in one
    ''' SaveVisitCloseEntry call, returning its result. A row gets one DTO per receipt from
    ''' GetRecieptDetails, or a single DTO without receipt fields when it has none. For example, one
    ''' row with 2 receipts and one with none give 3 DTOs. The caller only gets here after at least
    ''' one row was counted, so the list is never empty.
    ''' </summary>
    Private Function SaveVisitCloseEntry() As Boolean
        RunScript("dateload();")
        Dim OPVisitCloseDtoDT As New List(Of OPVisitCloseDto)

        Dim opvcbl As New OPVisitCloseBLL
        Dim _dtReceipt As New DataTable
        For rowno As Integer = 0 To rptvisit.Items.Count - 1
            Dim reason As String
            Dim ComboBox As DropDownList = DirectCast(rptvisit.Items(rowno).FindControl("drp_reason"), DropDownList)
            Dim check As CheckBox = DirectCast(rptvisit.Items(rowno).FindControl("chkclose"), CheckBox)
            ' reason holds the checkbox state as the string "True" or "False", and the code below
            ' turns it into BillStatus Y or N; it has nothing to do with the reason dropdown.
            reason = check.Checked
            If (ComboBox.SelectedIndex > 0) Then
                Dim remarks As TextBox = DirectCast(rptvisit.Items(rowno).FindControl("txtremarks"), TextBox)
                Dim DOCODE As HtmlInputHidden = DirectCast(rptvisit.Items(rowno).FindControl("docode"), HtmlInputHidden)
                Dim VSCSLNOUNIQ As HtmlInputHidden = DirectCast(rptvisit.Items(rowno).FindControl("vscslno"), HtmlInputHidden)
                Dim PTNO As Label = DirectCast(rptvisit.Items(rowno).FindControl("lblptno"), Label)
                _dtReceipt = opvcbl.GetRecieptDetails(VSCSLNOUNIQ.Value)
                If _dtReceipt.Rows.Count > 0 Then
                    For i As Integer = 0 To _dtReceipt.Rows.Count - 1
                        Dim OPVisitCloseDto As New OPVisitCloseDto
                        OPVisitCloseDto.RPCCNT = _dtReceipt.Rows(i)("RPC_CNT").ToString()
                        OPVisitCloseDto.RPCCODE = _dtReceipt.Rows(i)("RPC_CODE").ToString()
                        OPVisitCloseDto.RPCSLNO = _dtReceipt.Rows(i)("RPC_SLNO").ToString()
                        OPVisitCloseDto.MHCODE = mhcode
                        ' Remarks have their single quotes doubled before they go into the DTO.
                        OPVisitCloseDto.REMARKS = remarks.Text.Replace("'", "''")
                        OPVisitCloseDto.DOCODE = DOCODE.Value
                        OPVisitCloseDto.VSCSLNOUNIQ = VSCSLNOUNIQ.Value
                        ' Both the cash and credit fields get a fixed ten-zero string in every
                        ' DTO.
                        OPVisitCloseDto.OPCSLNOCASH = "0000000000"
                        OPVisitCloseDto.OPCSLNOCEDIT = "0000000000"
                        OPVisitCloseDto.CLOSEDUSCODE = Session("UserCode")
                        ' Closing time is text in a 12-hour format with AM/PM, formatted with the
                        ' server's current culture.
                        OPVisitCloseDto.CLOSEDDATE = Date.Now.ToString("dd/MM/yyyy hh:mm:ss tt")
                        ' GetVisitDetails runs once per DTO, so a row with several receipts looks
                        ' up the same visit several times.
                        OPVisitCloseDto.VISITDTLSLNO = opvcbl.GetVisitDetails(VSCSLNOUNIQ.Value)
                        OPVisitCloseDto.REASON = ComboBox.SelectedValue
                        OPVisitCloseDto.PAT_id = PTNO.Text
                        If reason = "True" Then
                            OPVisitCloseDto.BillStatus = "Y"
                        Else
                            OPVisitCloseDto.BillStatus = "N"
                        End If
                        OPVisitCloseDto.IP = _GenFun.GetClientIPAddress()
                        OPVisitCloseDtoDT.Add(OPVisitCloseDto)
                    Next
                Else
                    ' Rows without receipts get the same fields except RPCCNT, RPCCODE and
                    ' RPCSLNO, which are left unset.
                    Dim OPVisitCloseDto As New OPVisitCloseDto
                    OPVisitCloseDto.REMARKS = remarks.Text.Replace("'", "''")
                    OPVisitCloseDto.MHCODE = mhcode
                    OPVisitCloseDto.DOCODE = DOCODE.Value
                    OPVisitCloseDto.VSCSLNOUNIQ = VSCSLNOUNIQ.Value
                    OPVisitCloseDto.OPCSLNOCASH = "0000000000"
                    OPVisitCloseDto.OPCSLNOCEDIT = "0000000000"
                    OPVisitCloseDto.CLOSEDUSCODE = Session("UserCode")
                    OPVisitCloseDto.CLOSEDDATE = Date.Now.ToString("dd/MM/yyyy hh:mm:ss tt")
                    OPVisitCloseDto.VISITDTLSLNO = opvcbl.GetVisitDetails(VSCSLNOUNIQ.Value)
                    OPVisitCloseDto.REASON = ComboBox.SelectedValue
                    OPVisitCloseDto.PAT_id = PTNO.Text
                    If reason = "True" Then
                        OPVisitCloseDto.BillStatus = "Y"
                    Else
                        OPVisitCloseDto.BillStatus = "N"
                    End If
                    OPVisitCloseDto.IP = _GenFun.GetClientIPAddress()
                    OPVisitCloseDtoDT.Add(OPVisitCloseDto)
                End If
            End If
        Next
        Dim res As Boolean = opvcbl.SaveVisitCloseEntry(OPVisitCloseDtoDT, "")

        Return res
    End Function

    ''' <summary>
    ''' Shared page method that returns only the bill-detail HTML for the client's vscslno and
    ''' ptnum, without the pending-bill check done by GetOPBills. It has the same encoding, decimal
    ''' and total rules, and it returns Nothing on any exception.
    ''' </summary>
    <System.Web.Services.WebMethod()> _
    Public Shared Function GetPendBills(ByVal paramData As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim _opcbl As New OPVisitCloseBLL

        Dim _returnData As New Dictionary(Of String, String)

        Dim _hospital As New HospitalDto
        Dim _hospitalBLL As New HospitalBLL
        Dim Criteria As New Criteria
        Dim _GenFunction As New GenFunction
        Dim _dtbtranstable As New DataTable
        Dim mhdecmal As Decimal
        Dim dtbstr As New StringBuilder
        Try
            _hospital = (_hospitalBLL.Retrieve(Criteria))(0)
            mhdecmal = Convert.ToDecimal(_hospital.HospitalDecimal)
            _dtbtranstable = _opcbl.GetBillDetails(paramData("vscslno"), paramData("ptnum").Trim)
            Dim snocount As Integer = 0
            Dim grandtotal As Double = 0
            If _dtbtranstable.Rows.Count > 0 Then
                ' The table and separator rows are set to full width here, which is the only
                ' markup difference from GetOPBills.
                dtbstr.AppendLine("    <table id='tblvisitbill' width='100%'>")
                dtbstr.AppendLine("     <tbody >")
                dtbstr.AppendLine(" <tr>")
                dtbstr.AppendLine("<td> Patient ID : " & HttpUtility.HtmlEncode(_dtbtranstable.Rows(0)("PT_NO").ToString()) & "</td>")
                dtbstr.AppendLine("<td> Patient Name : " + HttpUtility.HtmlEncode(_dtbtranstable.Rows(0)("pt_ptname").ToString()))
                dtbstr.AppendLine("</td>")
                dtbstr.AppendLine("<td></td>")
                dtbstr.AppendLine("<td></td>")
                dtbstr.AppendLine(" </tr>")
                dtbstr.AppendLine("<tr style='background-color :Black  ; height :.5px;width:100%;'>")
                dtbstr.AppendLine("<td colspan ='4'>")
                dtbstr.AppendLine("</td>")
                dtbstr.AppendLine("</tr>")
                dtbstr.AppendLine(" <tr>")
                dtbstr.AppendLine("<td colspan ='4'>")
                dtbstr.AppendLine("    <table>")
                dtbstr.AppendLine("    <thead>")
                dtbstr.AppendLine("      <tr>")
                dtbstr.AppendLine("        <th> Sl#</th>")
                dtbstr.AppendLine("        <th> Type</th>")
                dtbstr.AppendLine("        <th>Bill#</th>")
                dtbstr.AppendLine("        <th>Bill Date</th>")
                dtbstr.AppendLine("        <th>Counter</th>")
                dtbstr.AppendLine("        <th>Amount</th>")
                dtbstr.AppendLine("        <th>Insured</th>")
                dtbstr.AppendLine("        <th>User</th>")
                dtbstr.AppendLine("      </tr>")
                dtbstr.AppendLine("     </thead>")
                dtbstr.AppendLine("     <tbody >")
                dtbstr.AppendLine("<tr style='background-color :Black  ; height :.5px;width:100%;'>")
                dtbstr.AppendLine("<td colspan ='8'>")
                dtbstr.AppendLine("</td>")
                dtbstr.AppendLine("</tr>")

                For Each row As DataRow In _dtbtranstable.Rows
                    snocount = snocount + 1
                    dtbstr.AppendLine("<tr>")
                    dtbstr.AppendLine("<td>" & snocount & "</td>")
                    dtbstr.AppendLine("<td style='width: 35%;'>" & HttpUtility.HtmlEncode(row.Item("type").ToString()) & "</td>")
                    dtbstr.AppendLine("<td style='width: 15%;'>" & HttpUtility.HtmlEncode(row.Item("RP_NO").ToString()) & "</td>")
                    dtbstr.AppendLine("<td style='width: 15%;'>" & Convert.ToDateTime(row.Item("RPD_DATE")).ToString("dd/MM/yyyy") & "</td>")
                    dtbstr.AppendLine("<td style='width: 20%;'>" & HttpUtility.HtmlEncode(row.Item("COUNTER").ToString()) & "</td>")
                    dtbstr.AppendLine("<td style='width: 15%;'>" & FormatNumber(row.Item("NETAMT"), Convert.ToInt32(mhdecmal)) & "</td>")
                    dtbstr.AppendLine("<td>" & HttpUtility.HtmlEncode(row.Item("insured").ToString()) & "</td>")
                    dtbstr.AppendLine("<td>" & HttpUtility.HtmlEncode(row.Item("USC_NAME").ToString()) & "</td>")
                    grandtotal += Convert.ToDouble(row.Item("NETAMT"))
                    dtbstr.AppendLine("</tr>")
                Next
                dtbstr.AppendLine("<tr style='background-color :Black  ; height :.5px;width:100%;'>")
                dtbstr.AppendLine("<td colspan ='8'>")
                dtbstr.AppendLine("</td>")
                dtbstr.AppendLine("</tr>")
                dtbstr.AppendLine("<tr>")
                dtbstr.AppendLine("<td colspan ='3'></td>")
                dtbstr.AppendLine("<td colspan ='2'> Grand Total :</td>")
                dtbstr.AppendLine("<td>" & FormatNumber(grandtotal, Convert.ToInt32(mhdecmal)) & "</td>")
                dtbstr.AppendLine("<td colspan ='2'></td>")
                dtbstr.AppendLine("</tr>")

                dtbstr.AppendLine("        </tbody></table>")
                dtbstr.AppendLine("</td>")
                dtbstr.AppendLine(" </tr>")
                dtbstr.AppendLine("<tr style='background-color :Black  ; height :.5px;width:100%;'>")
                dtbstr.AppendLine("<td colspan ='4'>")
                dtbstr.AppendLine("</td>")
                dtbstr.AppendLine("</tr>")
                dtbstr.AppendLine("        </tbody></table>")
                _returnData.Add("pendbills", dtbstr.ToString)
            Else
                _returnData.Add("pendbills", "No Pending Bills")
            End If
            Return _returnData
        Catch ex As Exception
            _GenFunction.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            Return Nothing
        End Try
    End Function
End Class
