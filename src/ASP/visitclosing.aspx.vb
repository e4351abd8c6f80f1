' Builds the control tree for a visit closing screen and renders the page around it. The screen
' has search inputs for patient number, visit date range and user, Search and Clear buttons, and a
' repeater that writes one table row per visit with a close checkbox, a reason list, remarks and a
' pending-bill button. The constructor fills shared string-resource and file-dependency state
' once, and FrameworkInitialize then points the page at that resource and calls
' __BuildControlTree. That call nests the form, ScriptManager, UpdateProgress and UpdatePanel,
' then the panel content, then the repeater templates. Row values arrive only when rptvisit is
' data-bound and each item control's DataBinding handler reads the current row.
Imports System.Globalization
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP

    ''' <summary>
    ''' Fields assigned below, such as Me.rptvisit, Me.txtPtNo and Me.UpdatePanel1, belong to the
    ''' base class OP_VisitClosing, so its code works with the controls built here.
    ''' </summary>
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class op_visitclosing_aspx
        Inherits Global.OP_VisitClosing

        ''' <summary>
        ''' Set by the first instance after it has loaded the shared resource and dependency list,
        ''' so later constructions skip that work.
        ''' </summary>
        Private Shared __initialized As Boolean
        ''' <summary>
        ''' Holds the page's string resource. Each CreateResourceBasedLiteralControl and
        ''' WriteUTF8ResourceString call below writes a slice of it, chosen by offset and length.
        ''' </summary>
        Private Shared __stringResource As Object
        ''' <summary>
        ''' Wrapped list of the markup and code-behind paths. FrameworkInitialize attaches it to
        ''' each instance so that a change to either file invalidates the page.
        ''' </summary>
        Private Shared __fileDependencies As Object

        <DebuggerNonUserCode()>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/OP/VisitClosing.aspx"
            ' Only the first instance in the application domain loads the resource and
            ' dependencies; every later construction reuses the shared values.
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' dependencies(1) declares two slots, index 0 for the markup file and index 1 for
                ' the code-behind file.
                Dim dependencies(1) As String
                dependencies(0) = "~/OP/VisitClosing.aspx"
                dependencies(1) = "~/OP/VisitClosing.aspx.vb"
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' ScriptTimeout is measured in seconds, so this grants each request a very long run
            ' time before ASP.NET aborts it. It runs on every construction, not only the first.
            Me.Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' Returning False stops ASP.NET from wiring Page_Load-style methods by name, so page
        ''' events in the base class have to be attached explicitly, for example with Handles.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                Return False
            End Get
        End Property

        <DebuggerNonUserCode()>
        Private Function __BuildControlScriptManager1() As ScriptManager
            Dim ctrl As ScriptManager = New ScriptManager()
            Me.ScriptManager1 = ctrl
            ctrl.ID = "ScriptManager1"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control2(ByVal __ctrl As Control)
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                <div class=""divLoadStatus"">" & vbCrLf & "                    Processing.. Please Wait...</div>" & vbCrLf & "            "))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControldivLoadMessage() As UpdateProgress
            Dim ctrl As UpdateProgress = New UpdateProgress()
            Me.divLoadMessage = ctrl
            ' No AssociatedUpdatePanelID is set, so the wait message appears for asynchronous
            ' postbacks from any panel on the page.
            ctrl.ProgressTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control2))
            ctrl.ID = "divLoadMessage"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhidOpnKey() As HtmlInputHidden
            Dim ctrl As HtmlInputHidden = New HtmlInputHidden()
            Me.hidOpnKey = ctrl
            ctrl.TemplateControl = Me
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hidOpnKey"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhidMode() As HtmlInputHidden
            Dim ctrl As HtmlInputHidden = New HtmlInputHidden()
            Me.hidMode = ctrl
            ctrl.TemplateControl = Me
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hidMode"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControltxtPtNo() As TextBox
            Dim ctrl As TextBox = New TextBox()
            Me.txtPtNo = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "txtPtNo"
            ' SetAttribute with an empty string renders autofocus="", which browsers treat as on,
            ' so the cursor starts in the patient number box.
            CType(ctrl, IAttributeAccessor).SetAttribute("autofocus", "")
            CType(ctrl, IAttributeAccessor).SetAttribute("value", "")
            ' MaxLength becomes the maxlength attribute, so the browser stops entry at ten
            ' characters. The server side does not enforce this limit.
            ctrl.MaxLength = 10
            CType(ctrl, IAttributeAccessor).SetAttribute("Style", "width: 54%;")
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControltxtFrom() As TextBox
            Dim ctrl As TextBox = New TextBox()
            Me.txtFrom = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "txtFrom"
            ' txtFrom and txtTo get only inline style here, with no MaxLength or date format
            ' applied.
            CType(ctrl, IAttributeAccessor).SetAttribute("Style", "border-left: 3px solid red;width: 40%;")
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControltxtTo() As TextBox
            Dim ctrl As TextBox = New TextBox()
            Me.txtTo = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "txtTo"
            CType(ctrl, IAttributeAccessor).SetAttribute("Style", "border-left: 3px solid red;width: 55%;")
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControldrpdwn_user() As HtmlInputText
            ' A plain text input with autocomplete off, so the browser's own suggestion list does
            ' not cover the field. MaxLength caps typed input at 15 characters.
            Dim ctrl As HtmlInputText = New HtmlInputText()
            Me.drpdwn_user = ctrl
            ctrl.TemplateControl = Me
            ctrl.ID = "drpdwn_user"
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "text")
            CType(ctrl, IAttributeAccessor).SetAttribute("autocomplete", "off")
            ctrl.MaxLength = 15
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 50%;")
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhidUserCode() As HtmlInputHidden
            Dim ctrl As HtmlInputHidden = New HtmlInputHidden()
            Me.hidUserCode = ctrl
            ctrl.TemplateControl = Me
            ctrl.ID = "hidUserCode"
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlBtnShow() As Button
            Dim ctrl As Button = New Button()
            Me.BtnShow = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "BtnShow"
            ctrl.CssClass = "NewButton"
            ctrl.AccessKey = "R"
            ctrl.Text = "Search[Alt+R]"
            ctrl.ToolTip = "Show Visit Closing List"
            CType(ctrl, IAttributeAccessor).SetAttribute("Style", "width:100px;height:30px;  ")
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlbtnClear() As Button
            Dim ctrl As Button = New Button()
            Me.btnClear = ctrl
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "btnClear"
            ctrl.CssClass = "NewButton"
            ctrl.Text = "Clear[Alt+C]"
            ctrl.AccessKey = "C"
            ctrl.ToolTip = "Clear Details"
            CType(ctrl, IAttributeAccessor).SetAttribute("Style", "     width: 100px;height:30px;")
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control4(ByVal __ctrl As Control)
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(0, 1311, True))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control6() As DataBoundLiteralControl
            Dim ctrl As DataBoundLiteralControl = New DataBoundLiteralControl(2, 1)
            ctrl.TemplateControl = Me
            ctrl.SetStaticString(0, vbCrLf & vbCrLf & "                    <body>" & vbCrLf & "                            " & vbCrLf & "                                <tr>" & vbCrLf & "                                    <td style=""width: 5%;"">" & vbCrLf & "                                     ")
            ctrl.SetStaticString(1, vbCrLf & "                                    </td>                                 " & vbCrLf & "                                    <td style=""width: 10%;"">" & vbCrLf & "                                        ")
            AddHandler ctrl.DataBinding, AddressOf Me.__DataBind__control6
            Return ctrl
        End Function

        ''' <summary>
        ''' Fills the slot with ItemIndex + 1, so the first data row shows 1 and the fifth shows 5.
        ''' ItemIndex counts only data items, so header and footer do not shift it.
        ''' </summary>
        Public Sub __DataBind__control6(ByVal sender As Object, ByVal e As EventArgs)
            Dim Container As RepeaterItem
            Dim target As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            Container = CType(target.BindingContainer, RepeaterItem)
            target.SetDataBoundString(0, Convert.ToString(Container.ItemIndex + 1, CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control7() As Label
            Dim ctrl As Label = New Label()
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "lblvisitdate"
            AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control7
            Return ctrl
        End Function

        ''' <summary>
        ''' Reads visitdate by column name from the row's DataItem and formats it with the current
        ''' culture. A DBNull value becomes an empty string through Convert.ToString.
        ''' </summary>
        Public Sub __DataBinding__control7(ByVal sender As Object, ByVal e As EventArgs)
            Dim Container As RepeaterItem
            Dim target As Label = CType(sender, Label)
            Container = CType(target.BindingContainer, RepeaterItem)
            target.Text = Convert.ToString(Container.DataItem("visitdate"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control8() As Label
            Dim ctrl As Label = New Label()
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "lblvisitime"
            AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control8
            Return ctrl
        End Function

        ''' <summary>
        ''' CDate converts visittime before formatting, so a DBNull or non-date value throws during
        ''' binding. The date then goes to GenFunction.GetDateString with the "hh:mm tt" pattern,
        ''' and each row creates a new GenFunction.
        ''' </summary>
        Public Sub __DataBinding__control8(ByVal sender As Object, ByVal e As EventArgs)
            Dim Container As RepeaterItem
            Dim target As Label = CType(sender, Label)
            Container = CType(target.BindingContainer, RepeaterItem)
            target.Text = Convert.ToString((New GenFunction).GetDateString(CDate(Container.DataItem("visittime")), "hh:mm tt"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control9() As Label
            Dim ctrl As Label = New Label()
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "lblptno"
            AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control9
            Return ctrl
        End Function

        ''' <summary>
        ''' Shows PT_NO from the row's DataItem as plain text. The same value also feeds the photo's
        ''' data-ptno attribute in __DataBind__control10.
        ''' </summary>
        Public Sub __DataBinding__control9(ByVal sender As Object, ByVal e As EventArgs)
            Dim Container As RepeaterItem
            Dim target As Label = CType(sender, Label)
            Container = CType(target.BindingContainer, RepeaterItem)
            target.Text = Convert.ToString(Container.DataItem("PT_NO"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control10() As DataBoundLiteralControl
            Dim ctrl As DataBoundLiteralControl = New DataBoundLiteralControl(3, 2)
            ctrl.TemplateControl = Me
            ctrl.SetStaticString(0, vbCrLf & "                                    </td>" & vbCrLf & "                                        <td class=""PInfoTd tdMaxlength "" style=""width: 15%;"">" & vbCrLf & "                                          <img id=""imgPatient"" class=""PLink"" style=""width:20px;"" src='")
            ctrl.SetStaticString(1, "' data-ptno='")
            ctrl.SetStaticString(2, "' alt="""" />" & vbCrLf & "                                    ")
            AddHandler ctrl.DataBinding, AddressOf Me.__DataBind__control10
            Return ctrl
        End Function

        ''' <summary>
        ''' Uses Me.Eval, which reads the data item currently being bound, here the repeater row,
        ''' instead of going through Container.DataItem.
        ''' </summary>
        Public Sub __DataBind__control10(ByVal sender As Object, ByVal e As EventArgs)
            Dim Container As RepeaterItem
            Dim target As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            Container = CType(target.BindingContainer, RepeaterItem)
            ' An empty PtPhoto gives ../Img/nophoto.png. Otherwise Photo and PtPhoto are joined,
            ' so "../Pics/" and "P1.jpg" give "../Pics/P1.jpg". IIf evaluates both branches, so
            ' Photo is read even when the fallback is used.
            target.SetDataBoundString(0, Convert.ToString(IIf(Me.Eval("PtPhoto").ToString() = "", "../Img/nophoto.png", Me.Eval("Photo") & Me.Eval("PtPhoto")), CultureInfo.CurrentCulture))
            target.SetDataBoundString(1, Convert.ToString(Me.Eval("PT_NO"), CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control11() As Label
            Dim ctrl As Label = New Label()
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "lblPatientName"
            AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control11
            Return ctrl
        End Function

        ''' <summary>
        ''' Strips every dot from SAC_ALIAS, appends ". " and PTC_PTNAME, then HTML-encodes the
        ''' whole text. An alias "Mr." with name "X" gives "Mr. X", and an empty alias gives ". X".
        ''' </summary>
        Public Sub __DataBinding__control11(ByVal sender As Object, ByVal e As EventArgs)
            Dim Container As RepeaterItem
            Dim target As Label = CType(sender, Label)
            Container = CType(target.BindingContainer, RepeaterItem)
            target.Text = Global.System.Web.HttpUtility.HtmlEncode(Convert.ToString(Me.Eval("SAC_ALIAS").ToString().Replace(".", "") & ". " & Me.Eval("PTC_PTNAME"), CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control12() As Label
            Dim ctrl As Label = New Label()
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "lbldoctor"
            AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control12
            Return ctrl
        End Function

        ''' <summary>
        ''' Shows docname from the row's DataItem, converted with the current culture.
        ''' </summary>
        Public Sub __DataBinding__control12(ByVal sender As Object, ByVal e As EventArgs)
            Dim Container As RepeaterItem
            Dim target As Label = CType(sender, Label)
            Container = CType(target.BindingContainer, RepeaterItem)
            target.Text = Convert.ToString(Container.DataItem("docname"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control13() As HtmlInputHidden
            Dim ctrl As HtmlInputHidden = New HtmlInputHidden()
            ctrl.TemplateControl = Me
            ctrl.ID = "vscslno"
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            CType(ctrl, IAttributeAccessor).SetAttribute("class", "noclass")
            AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control13
            Return ctrl
        End Function

        ''' <summary>
        ''' Writes VSC_SLNO both as the input's value and as its data-vscslno attribute, so client
        ''' code can read the same number either way.
        ''' </summary>
        Public Sub __DataBinding__control13(ByVal sender As Object, ByVal e As EventArgs)
            Dim Container As RepeaterItem
            Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
            Container = CType(target.BindingContainer, RepeaterItem)
            target.Value = Convert.ToString(Me.Eval("VSC_SLNO"), CultureInfo.CurrentCulture)
            CType(target, IAttributeAccessor).SetAttribute("data-vscslno", Convert.ToString(Me.Eval("VSC_SLNO"), CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control14() As HtmlInputHidden
            Dim ctrl As HtmlInputHidden = New HtmlInputHidden()
            ctrl.TemplateControl = Me
            ctrl.ID = "docode"
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            CType(ctrl, IAttributeAccessor).SetAttribute("class", "docode")
            AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control14
            Return ctrl
        End Function

        ''' <summary>
        ''' Same pattern as __DataBinding__control13, for DO_CODE: the value and the data-docode
        ''' attribute carry the same text.
        ''' </summary>
        Public Sub __DataBinding__control14(ByVal sender As Object, ByVal e As EventArgs)
            Dim Container As RepeaterItem
            Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
            Container = CType(target.BindingContainer, RepeaterItem)
            target.Value = Convert.ToString(Me.Eval("DO_CODE"), CultureInfo.CurrentCulture)
            CType(target, IAttributeAccessor).SetAttribute("data-docode", Convert.ToString(Me.Eval("DO_CODE"), CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control15() As CheckBox
            Dim ctrl As CheckBox = New CheckBox()
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "chkclose"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control16() As DropDownList
            Dim ctrl As DropDownList = New DropDownList()
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "drp_reason"
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 100%;")
            ctrl.CssClass = "AppSearchText Mandatory"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control17() As TextBox
            Dim ctrl As TextBox = New TextBox()
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ID = "txtremarks"
            ctrl.CssClass = "AppSearchText Mandatory"
            ' Remarks are capped at 50 characters in the browser and prefilled from REMARKS when
            ' the row binds.
            ctrl.MaxLength = 50
            AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control17
            Return ctrl
        End Function

        Public Sub __DataBinding__control17(ByVal sender As Object, ByVal e As EventArgs)
            Dim Container As RepeaterItem
            Dim target As TextBox = CType(sender, TextBox)
            Container = CType(target.BindingContainer, RepeaterItem)
            target.Text = Convert.ToString(Me.Eval("REMARKS"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control18() As ImageButton
            Dim ctrl As ImageButton = New ImageButton()
            ctrl.TemplateControl = Me
            ctrl.ApplyStyleSheetSkin(Me)
            ctrl.ImageUrl = "../Img/PendResult.png"
            CType(ctrl, IAttributeAccessor).SetAttribute("Style", "padding: 1px")
            ctrl.CssClass = "NewButton"
            ctrl.ID = "imgPendingBill"
            ctrl.ToolTip = "Pending Bill"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control5(ByVal __ctrl As Control)
            Dim rowNumber As DataBoundLiteralControl = Me.__BuildControl__control6()
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(rowNumber)
            Dim lblVisitDate As Label = Me.__BuildControl__control7()
            parser.AddParsedSubObject(lblVisitDate)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    </td>" & vbCrLf & "                                    <td style=""width: 10%;"">" & vbCrLf & "                                    "))
            Dim lblVisitTime As Label = Me.__BuildControl__control8()
            parser.AddParsedSubObject(lblVisitTime)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    </td>" & vbCrLf & "                                    <td style=""width: 10%;"">" & vbCrLf & "                                   "))
            Dim lblPtNo As Label = Me.__BuildControl__control9()
            parser.AddParsedSubObject(lblPtNo)
            ' The photo cell's opening td comes from a static string inside this
            ' DataBoundLiteralControl, not from a LiteralControl, so the patient name label
            ' renders inside that cell.
            Dim photoCell As DataBoundLiteralControl = Me.__BuildControl__control10()
            parser.AddParsedSubObject(photoCell)
            Dim lblPatientName As Label = Me.__BuildControl__control11()
            parser.AddParsedSubObject(lblPatientName)
            parser.AddParsedSubObject(New LiteralControl("                               " & vbCrLf & "                                    </td>            " & vbCrLf & "                                     <td class=""tdMaxlength ""  style=""width: 10%; text-align:left"">" & vbCrLf & "                                   "))
            Dim lblDoctor As Label = Me.__BuildControl__control12()
            parser.AddParsedSubObject(lblDoctor)
            parser.AddParsedSubObject(New LiteralControl("                  " & vbCrLf & "                                    </td>                                 " & vbCrLf & "                                    <td style=""width: 5%; text-align:center"">" & vbCrLf & "                                         "))
            Dim hidSlNo As HtmlInputHidden = Me.__BuildControl__control13()
            parser.AddParsedSubObject(hidSlNo)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                "))
            Dim hidDoCode As HtmlInputHidden = Me.__BuildControl__control14()
            parser.AddParsedSubObject(hidDoCode)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            Dim chkClose As CheckBox = Me.__BuildControl__control15()
            parser.AddParsedSubObject(chkClose)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    </td>    " & vbCrLf & "                                     <td style=""width: 10%; text-align:left"">" & vbCrLf & "                                      " & vbCrLf & "                                       "))
            Dim drpReason As DropDownList = Me.__BuildControl__control16()
            parser.AddParsedSubObject(drpReason)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                     " & vbCrLf & "                                  " & vbCrLf & "                                    </td>" & vbCrLf & "                                    <td style=""width: 50px;"""" >" & vbCrLf & "                                       "))
            Dim txtRemarks As TextBox = Me.__BuildControl__control17()
            parser.AddParsedSubObject(txtRemarks)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    </td>" & vbCrLf & "                                  " & vbCrLf & "                                     <td class='pbill' style=""width: 10%; text-align: center;"">" & vbCrLf & "                                            "))
            Dim imgPendingBill As ImageButton = Me.__BuildControl__control18()
            parser.AddParsedSubObject(imgPendingBill)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        </td>" & vbCrLf & vbCrLf & vbCrLf & "                                </tr>                          " & vbCrLf & "                           " & vbCrLf & vbCrLf & "                    </body>" & vbCrLf & "                      " & vbCrLf & "                    "))
        End Sub

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control19(ByVal __ctrl As Control)
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            </table>" & vbCrLf & "                    "))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControlrptvisit() As Repeater
            Dim ctrl As Repeater = New Repeater()
            Me.rptvisit = ctrl
            ctrl.TemplateControl = Me
            ctrl.HeaderTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control4))
            ctrl.ItemTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control5))
            ctrl.FooterTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control19))
            ctrl.ID = "rptvisit"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhdgrowscount() As HtmlInputHidden
            Dim ctrl As HtmlInputHidden = New HtmlInputHidden()
            Me.hdgrowscount = ctrl
            ctrl.TemplateControl = Me
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hdgrowscount"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhdnChanged() As HtmlInputHidden
            Dim ctrl As HtmlInputHidden = New HtmlInputHidden()
            Me.hdnChanged = ctrl
            ctrl.TemplateControl = Me
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hdnChanged"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhidvisitclosedays() As HtmlInputHidden
            Dim ctrl As HtmlInputHidden = New HtmlInputHidden()
            Me.hidvisitclosedays = ctrl
            ctrl.TemplateControl = Me
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hidvisitclosedays"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhidvisitclose() As HtmlInputHidden
            Dim ctrl As HtmlInputHidden = New HtmlInputHidden()
            Me.hidvisitclose = ctrl
            ctrl.TemplateControl = Me
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hidvisitclose"
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlbtSave() As HtmlButton
            Dim ctrl As HtmlButton = New HtmlButton()
            Me.btSave = ctrl
            ctrl.TemplateControl = Me
            ctrl.ID = "btSave"
            CType(ctrl, IAttributeAccessor).SetAttribute("class", "NewButton")
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "height:30px;width:100px;")
            CType(ctrl, IAttributeAccessor).SetAttribute("title", "Save Refund [Alt+S]")
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl("<u>S</u>ave [Alt+S]"))
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlbtnadvsav() As HtmlInputButton
            Dim ctrl As HtmlInputButton = New HtmlInputButton()
            Me.btnadvsav = ctrl
            ctrl.TemplateControl = Me
            ctrl.ID = "btnadvsav"
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "button")
            ctrl.Value = "button"
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "display :none ;")
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control3(ByVal __ctrl As Control)
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            Dim hidOpnKeyCtrl As HtmlInputHidden = Me.__BuildControlhidOpnKey()
            parser.AddParsedSubObject(hidOpnKeyCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            Dim hidModeCtrl As HtmlInputHidden = Me.__BuildControlhidMode()
            parser.AddParsedSubObject(hidModeCtrl)
            ' Slices run back to back through the shared resource. The header uses 0 to 1311, this
            ' one 1311 plus 1607, ending at 2918, and the later calls continue from 2918, 3762,
            ' 4570 and then 4871 in the render method.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(1311, 1607, True))
            Dim txtPtNoCtrl As TextBox = Me.__BuildControltxtPtNo()
            parser.AddParsedSubObject(txtPtNoCtrl)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                                        <td style=""box-sizing:border-box;width:22%"">" & vbCrLf & "                                     Visit Date  From" & vbCrLf & "                                         "))
            Dim txtFromCtrl As TextBox = Me.__BuildControltxtFrom()
            parser.AddParsedSubObject(txtFromCtrl)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                                     " & vbCrLf & "                                    <td style=""box-sizing:border-box;width:14%"">     To" & vbCrLf & "                                          "))
            Dim txtToCtrl As TextBox = Me.__BuildControltxtTo()
            parser.AddParsedSubObject(txtToCtrl)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                                              " & vbCrLf & "                                                  <td style=""box-sizing:border-box;width:25%"">         Select User        "))
            Dim userCtrl As HtmlInputText = Me.__BuildControldrpdwn_user()
            parser.AddParsedSubObject(userCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                                   "))
            Dim hidUserCodeCtrl As HtmlInputHidden = Me.__BuildControlhidUserCode()
            parser.AddParsedSubObject(hidUserCodeCtrl)
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                                              " & vbCrLf & vbCrLf & "                                     " & vbCrLf & vbCrLf & "                                       <td style=""box-sizing:border-box; width:40%;"">   " & vbCrLf & "                                            "))
            Dim btnShowCtrl As Button = Me.__BuildControlBtnShow()
            parser.AddParsedSubObject(btnShowCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                             "))
            Dim btnClearCtrl As Button = Me.__BuildControlbtnClear()
            parser.AddParsedSubObject(btnClearCtrl)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(2918, 844, True))
            Dim rptVisitCtrl As Repeater = Me.__BuildControlrptvisit()
            parser.AddParsedSubObject(rptVisitCtrl)
            ' hdnAccntCode is plain markup, not a server control, so server code cannot read it
            ' through a field.
            parser.AddParsedSubObject(New LiteralControl("  " & vbCrLf & "             <input type=""hidden"" id=""hdnAccntCode"" value="""" />" & vbCrLf & vbCrLf & "                    "))
            Dim rowsCountCtrl As HtmlInputHidden = Me.__BuildControlhdgrowscount()
            parser.AddParsedSubObject(rowsCountCtrl)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(3762, 808, True))
            Dim changedCtrl As HtmlInputHidden = Me.__BuildControlhdnChanged()
            parser.AddParsedSubObject(changedCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "               "))
            Dim closeDaysCtrl As HtmlInputHidden = Me.__BuildControlhidvisitclosedays()
            parser.AddParsedSubObject(closeDaysCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "               "))
            Dim visitCloseCtrl As HtmlInputHidden = Me.__BuildControlhidvisitclose()
            parser.AddParsedSubObject(visitCloseCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        " & vbCrLf & "                         " & vbCrLf & "            "))
            Dim btSaveCtrl As HtmlButton = Me.__BuildControlbtSave()
            parser.AddParsedSubObject(btSaveCtrl)
            ' btnClose is likewise literal markup with no server-side counterpart. Only btSave and
            ' btnadvsav among these buttons are server controls.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        <button id=""btnClose"" class=""NewButton"" style=""font-weight: bold;float : right;height:30px;width:100px;   margin-left  :1%; margin-right  :20px;"">" & vbCrLf & "           <u>C</u>lose [Alt+O]</button>" & vbCrLf & "        "))
            Dim btnAdvSavCtrl As HtmlInputButton = Me.__BuildControlbtnadvsav()
            parser.AddParsedSubObject(btnAdvSavCtrl)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(4570, 301, True))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control21() As AsyncPostBackTrigger
            Dim trigger As AsyncPostBackTrigger = New AsyncPostBackTrigger()
            trigger.ControlID = "btnadvsav"
            trigger.EventName = "ServerClick"
            Return trigger
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control20(ByVal __ctrl As UpdatePanelTriggerCollection)
            Dim trigger As AsyncPostBackTrigger = Me.__BuildControl__control21()
            __ctrl.Add(trigger)
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControlUpdatePanel1() As UpdatePanel
            Dim ctrl As UpdatePanel = New UpdatePanel()
            Me.UpdatePanel1 = ctrl
            ctrl.ContentTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control3))
            ctrl.ID = "UpdatePanel1"
            Me.__BuildControl__control20(ctrl.Triggers)
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlform1() As HtmlForm
            Dim ctrl As HtmlForm = New HtmlForm()
            Me.form1 = ctrl
            ctrl.ID = "form1"
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            Dim scriptManagerCtrl As ScriptManager = Me.__BuildControlScriptManager1()
            parser.AddParsedSubObject(scriptManagerCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "      "))
            Dim progressCtrl As UpdateProgress = Me.__BuildControldivLoadMessage()
            parser.AddParsedSubObject(progressCtrl)
            parser.AddParsedSubObject(New LiteralControl("  <div id=""LoadingImage"" style=""display: none"">" & vbCrLf & "  <img src=""../Img/PageLoader.gif"" alt=""Loading...""  />" & vbCrLf & "</div>" & vbCrLf & "      " & vbCrLf & "        "))
            Dim panelCtrl As UpdatePanel = Me.__BuildControlUpdatePanel1()
            parser.AddParsedSubObject(panelCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            Return ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As op_visitclosing_aspx)
            Me.InitializeCulture()
            Dim formCtrl As HtmlForm = Me.__BuildControlform1()
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(formCtrl)
            ' Replaces default child rendering with __Render__control1, so the page's own markup
            ' surrounds the form.
            __ctrl.SetRenderMethodDelegate(New RenderMethod(AddressOf Me.__Render__control1))
        End Sub

        ''' <summary>
        ''' Writes resource slice 4871 plus 30556, then Session("HoCode") as-is, then slice 35427
        ''' plus 7235, then the form, then the closing body and html tags. A missing session value
        ''' writes nothing.
        ''' </summary>
        Private Sub __Render__control1(ByVal __w As HtmlTextWriter, ByVal parameterContainer As Control)
            Me.WriteUTF8ResourceString(__w, 4871, 30556, True)
            __w.Write(Session("HoCode"))
            Me.WriteUTF8ResourceString(__w, 35427, 7235, True)
            ' Controls(0) is the form added in __BuildControlTree. Any control added to the page
            ' before it would be rendered here instead.
            parameterContainer.Controls(0).RenderControl(__w)
            __w.Write(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf)
        End Sub

        <DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' Must come before __BuildControlTree, because the resource-based literal controls
            ' read from this pointer while the tree is built.
            Me.SetStringResourcePointer(__stringResource, 0)
            Me.__BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
            ' Turns on request validation, so form or query values that look like markup raise an
            ' error when they are first read.
            Me.Request.ValidateInput()
        End Sub

        <DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return 279914407
        End Function

        <DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            MyBase.ProcessRequest(context)
        End Sub

    End Class

End Namespace
