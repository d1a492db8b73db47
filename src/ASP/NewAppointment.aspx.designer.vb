Option Strict On
Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
Public Class pp_newappointment_aspx
    Inherits Global.PPortal_NewAppointment

    Private Shared __initialized As Boolean
    Private Shared __stringResource As Object
    Private Shared __fileDependencies As Object

    <DebuggerNonUserCode>
    Public Sub New()
        Me.AppRelativeVirtualPath = "~/PP/NewAppointment.aspx"
        If Not __initialized Then
            __stringResource = Me.ReadStringResource()
            Dim dependencies(1) As String
            dependencies(0) = "~/PP/NewAppointment.aspx"
            dependencies(1) = "~/PP/NewAppointment.aspx.vb"
            __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
            __initialized = True
        End If
    End Sub

    Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
        Get
            Return False
        End Get
    End Property

    <DebuggerNonUserCode>
    Private Function __BuildControl__control3() As HtmlMeta
        Dim ctrl As New HtmlMeta()
        CType(ctrl, IAttributeAccessor).SetAttribute("http-equiv", "Content-Type")
        ctrl.Content = "text/html; charset=utf-8"
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControl__control4() As HtmlMeta
        Dim ctrl As New HtmlMeta()
        CType(ctrl, IAttributeAccessor).SetAttribute("charset", "utf-8")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControl__control5() As HtmlMeta
        Dim ctrl As New HtmlMeta()
        CType(ctrl, IAttributeAccessor).SetAttribute("http-equiv", "X-UA-Compatible")
        ctrl.Content = "IE=Edge;chrome=1"
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControl__control6() As HtmlMeta
        Dim ctrl As New HtmlMeta()
        ctrl.Name = "viewport"
        ctrl.Content = "width=device-width, initial-scale=1"
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControl__control7() As HtmlMeta
        Dim ctrl As New HtmlMeta()
        ctrl.Name = "description"
        ctrl.Content = "Ellíder Patient Portal- Login Screen"
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControltitName() As HtmlTitle
        Dim ctrl As New HtmlTitle()
        titName = ctrl
        ctrl.ID = "titName"
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(New LiteralControl("Ellíder :: Patient Portal "))
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControl__control8() As HtmlLink
        Dim ctrl As New HtmlLink()
        ctrl.Href = "CSS/inner_css.css"
        CType(ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControl__control9() As HtmlLink
        Dim ctrl As New HtmlLink()
        ctrl.Href = "CSS/buttons.css"
        CType(ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControl__control10() As HtmlLink
        Dim ctrl As New HtmlLink()
        ctrl.Href = "CSS/responsive.css"
        CType(ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControl__control11() As HtmlLink
        Dim ctrl As New HtmlLink()
        ctrl.Href = "CSS/liquid-slider.css"
        CType(ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControl__control12() As HtmlLink
        Dim ctrl As New HtmlLink()
        ctrl.Href = "CSS/animate.css"
        CType(ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControl__control13() As HtmlLink
        Dim ctrl As New HtmlLink()
        ctrl.Href = "../jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css"
        CType(ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControl__control2() As HtmlHead
        Dim ctrl As New HtmlHead("head")
        Dim contentTypeMeta As HtmlMeta = __BuildControl__control3()
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(contentTypeMeta)
        parser.AddParsedSubObject(__BuildControl__control4())
        parser.AddParsedSubObject(__BuildControl__control5())
        parser.AddParsedSubObject(__BuildControl__control6())
        parser.AddParsedSubObject(__BuildControl__control7())
        parser.AddParsedSubObject(__BuildControltitName())
        parser.AddParsedSubObject(__BuildControl__control8())
        parser.AddParsedSubObject(__BuildControl__control9())
        parser.AddParsedSubObject(__BuildControl__control10())
        parser.AddParsedSubObject(__BuildControl__control11())
        parser.AddParsedSubObject(__BuildControl__control12())
        parser.AddParsedSubObject(__BuildControl__control13())
        ctrl.SetRenderMethodDelegate(New RenderMethod(AddressOf __Render__control2))
        Return ctrl
    End Function

    Private Sub __Render__control2(__w As HtmlTextWriter, parameterContainer As Control)
        parameterContainer.Controls(0).RenderControl(__w)
        parameterContainer.Controls(1).RenderControl(__w)
        parameterContainer.Controls(2).RenderControl(__w)
        parameterContainer.Controls(3).RenderControl(__w)
        parameterContainer.Controls(4).RenderControl(__w)
        parameterContainer.Controls(5).RenderControl(__w)
        parameterContainer.Controls(6).RenderControl(__w)
        parameterContainer.Controls(7).RenderControl(__w)
        parameterContainer.Controls(8).RenderControl(__w)
        parameterContainer.Controls(9).RenderControl(__w)
        parameterContainer.Controls(10).RenderControl(__w)
        parameterContainer.Controls(11).RenderControl(__w)
        Me.WriteUTF8ResourceString(__w, 0, 862, True)
        __w.Write(DateTime.Today.ToString("dd/MM/yyyy"))
        Me.WriteUTF8ResourceString(__w, 862, 2936, True)
        __w.Write(mobileMindate)
        __w.Write("');" & vbCrLf & "                ////                $('#txtDate').attr('min', '")
        __w.Write(mobileMindate)
        __w.Write("');" & vbCrLf & "                ////                $('#txtDate').attr('max', '")
        __w.Write(MobileMaxDate)
        __w.Write("');" & vbCrLf & vbCrLf & "                ////                $('#txtDate').attr('pattern', '[0-9]{2}/[0-9]{2}/[0-9]{4}');" & vbCrLf & "                $('#txtDate').val('")
        __w.Write(MobileCurDate)
        Me.WriteUTF8ResourceString(__w, 3798, 14671, True)
        __w.Write(PaymentEnabled)
        Me.WriteUTF8ResourceString(__w, 18469, 2573, True)
        __w.Write(Session("PortalUserCode"))
        Me.WriteUTF8ResourceString(__w, 21042, 674, True)
        __w.Write(Session("PortalUserCode"))
        Me.WriteUTF8ResourceString(__w, 21716, 16112, True)
    End Sub

    <DebuggerNonUserCode>
    Private Function __BuildControlScriptManager1() As ScriptManager
        Dim ctrl As New ScriptManager()
        ScriptManager1 = ctrl
        ctrl.ID = "ScriptManager1"
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlhidGraceDays() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        hidGraceDays = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hidGraceDays"
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlhidspcode() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        hidspcode = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hidspcode"
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlhidspeciality() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        hidspeciality = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hidspeciality"
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlhidpatmemberid() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        hidpatmemberid = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hidpatmemberid"
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlhdnFees() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        hdnFees = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hdnFees"
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlhdnVideoFees() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        hdnVideoFees = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hdnVideoFees"
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlhdnDirectFees() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        hdnDirectFees = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hdnDirectFees"
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlcmbLocation() As DropDownList
        Dim ctrl As New DropDownList()
        cmbLocation = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.CssClass = "input_option"
        ctrl.ID = "cmbLocation"
        ctrl.AutoPostBack = True
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControldivLocation() As HtmlGenericControl
        Dim ctrl As New HtmlGenericControl("div")
        divLocation = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "option_box")
        ctrl.ID = "divLocation"
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        <p>" & vbCrLf & "                            Location" & vbCrLf & "                        </p>" & vbCrLf & "                        "))
        parser.AddParsedSubObject(__BuildControlcmbLocation())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlcmbHospital() As DropDownList
        Dim ctrl As New DropDownList()
        cmbHospital = ctrl
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.CssClass = "input_option"
        ctrl.ID = "cmbHospital"
        ctrl.AutoPostBack = True
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControldivHospital() As HtmlGenericControl
        Dim ctrl As New HtmlGenericControl("div")
        divHospital = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "option_box")
        ctrl.ID = "divHospital"
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        <p>" & vbCrLf & "                            Hospital" & vbCrLf & "                        </p>" & vbCrLf & "                        "))
        parser.AddParsedSubObject(__BuildControlcmbHospital())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlcmbPatient() As DropDownList
        Dim ctrl As New DropDownList()
        cmbPatient = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.CssClass = "input_option"
        ctrl.ID = "cmbPatient"
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlcmbSpeciality() As DropDownList
        Dim ctrl As New DropDownList()
        cmbSpeciality = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.CssClass = "input_option"
        ctrl.ID = "cmbSpeciality"
        ctrl.AutoPostBack = True
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlcmbDoctor() As DropDownList
        Dim ctrl As New DropDownList()
        cmbDoctor = ctrl
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.CssClass = "input_option"
        ctrl.ID = "cmbDoctor"
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlbtnclptnt() As HtmlImage
        Dim ctrl As New HtmlImage()
        btnclptnt = ctrl
        ctrl.TemplateControl = Me
        ctrl.ID = "btnclptnt"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "cursor: pointer; width: 30%;")
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "ActionButton editbtn")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControldocname() As HtmlGenericControl
        Dim ctrl As New HtmlGenericControl("div")
        docname = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "font-weight: bolder;")
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "spnDocname")
        ctrl.ID = "docname"
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        "))
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControltxtprofile() As HtmlGenericControl
        Dim ctrl As New HtmlGenericControl("div")
        txtprofile = ctrl
        ctrl.TemplateControl = Me
        ctrl.ID = "txtprofile"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "height:100%;overflow:auto;")
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        "))
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Sub __BuildControl__control14(__ctrl As Control)
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
        parser.AddParsedSubObject(__BuildControlhidGraceDays())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
        parser.AddParsedSubObject(__BuildControlhidspcode())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
        parser.AddParsedSubObject(__BuildControlhidspeciality())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
        parser.AddParsedSubObject(__BuildControlhidpatmemberid())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
        parser.AddParsedSubObject(__BuildControlhdnFees())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
        parser.AddParsedSubObject(__BuildControlhdnVideoFees())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
        parser.AddParsedSubObject(__BuildControlhdnDirectFees())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
        parser.AddParsedSubObject(__BuildControldivLocation())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
        parser.AddParsedSubObject(__BuildControldivHospital())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    <div class=""option_box"">" & vbCrLf & "                        <p>" & vbCrLf & "                            Patient" & vbCrLf & "                        </p>" & vbCrLf & "                        "))
        parser.AddParsedSubObject(__BuildControlcmbPatient())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    </div>" & vbCrLf & "                    <!--option_box-->" & vbCrLf & "                    <div class=""option_box"">" & vbCrLf & "                        <p>" & vbCrLf & "                            Speciality" & vbCrLf & "                        </p>" & vbCrLf & "                        "))
        parser.AddParsedSubObject(__BuildControlcmbSpeciality())
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(37828, 303, True))
        parser.AddParsedSubObject(__BuildControlcmbDoctor())
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(38131, 273, True))
        parser.AddParsedSubObject(__BuildControlbtnclptnt())
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(38404, 293, True))
        parser.AddParsedSubObject(__BuildControldocname())
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(38697, 300, True))
        parser.AddParsedSubObject(__BuildControltxtprofile())
        parser.AddParsedSubObject(New LiteralControl("                        " & vbCrLf & "                        <div id=""data"" style=""display:none;""></div> " & vbCrLf & "                    </div>" & vbCrLf & vbCrLf & "                </div>" & vbCrLf & "                "))
    End Sub

    <DebuggerNonUserCode>
    Private Function __BuildControl__control16() As AsyncPostBackTrigger
        Dim trigger As New AsyncPostBackTrigger()
        trigger.ControlID = "btnloaddrdata"
        trigger.EventName = "ServerClick"
        Return trigger
    End Function

    <DebuggerNonUserCode>
    Private Sub __BuildControl__control15(__ctrl As UpdatePanelTriggerCollection)
        Dim trigger As AsyncPostBackTrigger = __BuildControl__control16()
        __ctrl.Add(trigger)
    End Sub

    <DebuggerNonUserCode>
    Private Function __BuildControlUpdatePanle1() As UpdatePanel
        Dim ctrl As New UpdatePanel()
        UpdatePanle1 = ctrl
        ctrl.ContentTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControl__control14))
        ctrl.ID = "UpdatePanle1"
        __BuildControl__control15(ctrl.Triggers)
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControltxtDate() As HtmlInputText
        Dim ctrl As New HtmlInputText()
        txtDate = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "text")
        ctrl.ID = "txtDate"
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "input_txt02")
        CType(ctrl, IAttributeAccessor).SetAttribute("readonly", "readonly")
        CType(ctrl, IAttributeAccessor).SetAttribute("onselect", "return false;")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlhidapptype() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        hidapptype = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hidapptype"
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlhidadvbookdays() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        hidadvbookdays = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hidadvbookdays"
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlhidviewType() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        hidviewType = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hidviewType"
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlhidcurpage() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        hidcurpage = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hidcurpage"
        ctrl.Value = "0"
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlhdnSession() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        hdnSession = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hdnSession"
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlimgPhoto() As HtmlImage
        Dim ctrl As New HtmlImage()
        imgPhoto = ctrl
        ctrl.ID = "imgPhoto"
        ctrl.Src = "../img/nophoto.png"
        ctrl.Alt = ""
        ctrl.Width = 100
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControllblAppDate() As HtmlGenericControl
        Dim ctrl As New HtmlGenericControl("span")
        lblAppDate = ctrl
        ctrl.ID = "lblAppDate"
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "CssValue")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControl__control17() As ListItem
        Dim item As New ListItem()
        item.Value = "0"
        item.Text = "--Select--"
        Return item
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControl__control18() As ListItem
        Dim item As New ListItem()
        item.Value = "D"
        CType(item, IAttributeAccessor).SetAttribute("class", "clsDirect")
        item.Text = "Direct Consultation"
        Return item
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControl__control19() As ListItem
        Dim item As New ListItem()
        item.Value = "V"
        CType(item, IAttributeAccessor).SetAttribute("class", "clsVideo")
        item.Text = "Video Consultation"
        Return item
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlcmbConsultType() As HtmlSelect
        Dim ctrl As New HtmlSelect()
        cmbConsultType = ctrl
        ctrl.ID = "cmbConsultType"
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "Mandatory")
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 30%;min-width:120px;")
        Dim selectItem As ListItem = __BuildControl__control17()
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(selectItem)
        parser.AddParsedSubObject(__BuildControl__control18())
        parser.AddParsedSubObject(__BuildControl__control19())
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlspnfee() As HtmlGenericControl
        Dim ctrl As New HtmlGenericControl("span")
        spnfee = ctrl
        ctrl.ID = "spnfee"
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "CssValue")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlspnbalance() As HtmlGenericControl
        Dim ctrl As New HtmlGenericControl("span")
        spnbalance = ctrl
        ctrl.ID = "spnbalance"
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlspnchargeable() As HtmlGenericControl
        Dim ctrl As New HtmlGenericControl("span")
        spnchargeable = ctrl
        ctrl.ID = "spnchargeable"
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlspnPay() As HtmlGenericControl
        Dim ctrl As New HtmlGenericControl("span")
        spnPay = ctrl
        ctrl.ID = "spnPay"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "display: none;")
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                <h3 id=""lblBalance"">Your Account has" & vbCrLf & "                <img src=""img/Rupees.png"" alt="""" width=""10"" />" & vbCrLf & "                    "))
        parser.AddParsedSubObject(__BuildControlspnbalance())
        parser.AddParsedSubObject(New LiteralControl("Balance</h3>" & vbCrLf & "                <h3 id=""lblChargable"">You will be chargable" & vbCrLf & "                <img src=""img/Rupees.png"" alt="""" width=""10"" />" & vbCrLf & "                    <b>"))
        parser.AddParsedSubObject(__BuildControlspnchargeable())
        parser.AddParsedSubObject(New LiteralControl("</b>for this booking</h3>" & vbCrLf & "            "))
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlimgPhot() As HtmlImage
        Dim ctrl As New HtmlImage()
        imgPhot = ctrl
        ctrl.Src = "../img/nophoto.png"
        ctrl.ID = "imgPhot"
        ctrl.Width = 100
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControl__control20() As ListItem
        Dim item As New ListItem()
        item.Value = "0"
        item.Text = "--Select--"
        Return item
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlcmbTitle() As HtmlSelect
        Dim ctrl As New HtmlSelect()
        cmbTitle = ctrl
        ctrl.ID = "cmbTitle"
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "Mandatory")
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 30%;")
        Dim selectItem As ListItem = __BuildControl__control20()
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(selectItem)
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControltxtPatientName() As HtmlInputText
        Dim ctrl As New HtmlInputText()
        txtPatientName = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "text")
        ctrl.ID = "txtPatientName"
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "Mandatory")
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 75%;")
        ctrl.MaxLength = 100
        CType(ctrl, IAttributeAccessor).SetAttribute("placeholder", "Patient Name")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControl__control21() As ListItem
        Dim item As New ListItem()
        item.Value = "0"
        item.Text = "--Select--"
        Return item
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControl__control22() As ListItem
        Dim item As New ListItem()
        item.Value = "M"
        item.Selected = True
        item.Text = "Male"
        Return item
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControl__control23() As ListItem
        Dim item As New ListItem()
        item.Value = "F"
        item.Text = "Female"
        Return item
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControl__control24() As ListItem
        Dim item As New ListItem()
        item.Value = "T"
        item.Text = "Transgender"
        Return item
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControl__control25() As ListItem
        Dim item As New ListItem()
        item.Value = "O"
        item.Text = "Others"
        Return item
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlcmbGender() As HtmlSelect
        Dim ctrl As New HtmlSelect()
        cmbGender = ctrl
        ctrl.ID = "cmbGender"
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "Mandatory")
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 30%;")
        Dim selectItem As ListItem = __BuildControl__control21()
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(selectItem)
        parser.AddParsedSubObject(__BuildControl__control22())
        parser.AddParsedSubObject(__BuildControl__control23())
        parser.AddParsedSubObject(__BuildControl__control24())
        parser.AddParsedSubObject(__BuildControl__control25())
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControltxtdob() As HtmlInputText
        Dim ctrl As New HtmlInputText()
        txtdob = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "text")
        ctrl.ID = "txtdob"
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "Mandatory")
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 55%;")
        CType(ctrl, IAttributeAccessor).SetAttribute("placeholder", "Date of Birth")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControltxtmobile() As HtmlInputText
        Dim ctrl As New HtmlInputText()
        txtmobile = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "text")
        ctrl.ID = "txtmobile"
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "Mandatory")
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 55%;")
        ctrl.MaxLength = 25
        CType(ctrl, IAttributeAccessor).SetAttribute("placeholder", "Mobile")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControltxtemail() As HtmlInputText
        Dim ctrl As New HtmlInputText()
        txtemail = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "text")
        ctrl.ID = "txtemail"
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "Mandatory")
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 55%;")
        ctrl.MaxLength = 70
        CType(ctrl, IAttributeAccessor).SetAttribute("placeholder", "yourmail@domain.com")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControltxtadd1() As HtmlInputText
        Dim ctrl As New HtmlInputText()
        txtadd1 = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "text")
        ctrl.ID = "txtadd1"
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "input_txt02 Mandatory")
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 65%;")
        ctrl.MaxLength = 40
        CType(ctrl, IAttributeAccessor).SetAttribute("placeholder", "Address Line 1")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControltxtadd2() As HtmlInputText
        Dim ctrl As New HtmlInputText()
        txtadd2 = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "text")
        ctrl.ID = "txtadd2"
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "input_txt02")
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 65%;")
        ctrl.MaxLength = 40
        CType(ctrl, IAttributeAccessor).SetAttribute("placeholder", "Address Line 2")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControltxtadd3() As HtmlInputText
        Dim ctrl As New HtmlInputText()
        txtadd3 = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "text")
        ctrl.ID = "txtadd3"
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "input_txt02")
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 65%;")
        ctrl.MaxLength = 40
        CType(ctrl, IAttributeAccessor).SetAttribute("placeholder", "Address Line 3")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControltxtadd4() As HtmlInputText
        Dim ctrl As New HtmlInputText()
        txtadd4 = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "text")
        ctrl.ID = "txtadd4"
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "input_txt02")
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 65%;")
        ctrl.MaxLength = 40
        CType(ctrl, IAttributeAccessor).SetAttribute("placeholder", "Address Line 4")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControl__control26() As ListItem
        Dim item As New ListItem()
        item.Value = "0"
        item.Text = "--Select--"
        Return item
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlcmbCity() As HtmlSelect
        Dim ctrl As New HtmlSelect()
        cmbCity = ctrl
        ctrl.ID = "cmbCity"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 50%;")
        Dim selectItem As ListItem = __BuildControl__control26()
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(selectItem)
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControltxtpincode() As HtmlInputText
        Dim ctrl As New HtmlInputText()
        txtpincode = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "text")
        ctrl.ID = "txtpincode"
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "input_txt02")
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 55%;")
        ctrl.MaxLength = 6
        CType(ctrl, IAttributeAccessor).SetAttribute("placeholder", "Pincode")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlchkSame() As HtmlInputCheckBox
        Dim ctrl As New HtmlInputCheckBox()
        chkSame = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "checkbox")
        ctrl.ID = "chkSame"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "vertical-align: middle;")
        CType(ctrl, IAttributeAccessor).SetAttribute("onclick", "CopyAddress(this);")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControltxtPadd1() As HtmlInputText
        Dim ctrl As New HtmlInputText()
        txtPadd1 = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "text")
        ctrl.ID = "txtPadd1"
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "input_txt02")
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 65%;")
        ctrl.MaxLength = 40
        CType(ctrl, IAttributeAccessor).SetAttribute("placeholder", "Address Line 1")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControltxtPadd2() As HtmlInputText
        Dim ctrl As New HtmlInputText()
        txtPadd2 = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "text")
        ctrl.ID = "txtPadd2"
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "input_txt02")
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 65%;")
        ctrl.MaxLength = 40
        CType(ctrl, IAttributeAccessor).SetAttribute("placeholder", "Address Line 2")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControltxtPadd3() As HtmlInputText
        Dim ctrl As New HtmlInputText()
        txtPadd3 = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "text")
        ctrl.ID = "txtPadd3"
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "input_txt02")
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 65%;")
        ctrl.MaxLength = 40
        CType(ctrl, IAttributeAccessor).SetAttribute("placeholder", "Address Line 3")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControltxtPadd4() As HtmlInputText
        Dim ctrl As New HtmlInputText()
        txtPadd4 = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "text")
        ctrl.ID = "txtPadd4"
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "input_txt02")
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 65%;")
        ctrl.MaxLength = 40
        CType(ctrl, IAttributeAccessor).SetAttribute("placeholder", "Address Line 4")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControltxtPPin() As HtmlInputText
        Dim ctrl As New HtmlInputText()
        txtPPin = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "text")
        ctrl.ID = "txtPPin"
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "input_txt02")
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 55%;")
        ctrl.MaxLength = 6
        CType(ctrl, IAttributeAccessor).SetAttribute("placeholder", "Pincode")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControl__control27() As ListItem
        Dim item As New ListItem()
        item.Value = "0"
        item.Text = "--Select--"
        Return item
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlcmbNationality() As HtmlSelect
        Dim ctrl As New HtmlSelect()
        cmbNationality = ctrl
        ctrl.ID = "cmbNationality"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 50%;")
        Dim selectItem As ListItem = __BuildControl__control27()
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(selectItem)
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControl__control28() As ListItem
        Dim item As New ListItem()
        item.Value = "0"
        item.Text = "--Select--"
        Return item
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlcmbMaritialStat() As HtmlSelect
        Dim ctrl As New HtmlSelect()
        cmbMaritialStat = ctrl
        ctrl.ID = "cmbMaritialStat"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 50%;")
        Dim selectItem As ListItem = __BuildControl__control28()
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(selectItem)
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControl__control29() As ListItem
        Dim item As New ListItem()
        item.Value = "0"
        item.Text = "--Select--"
        Return item
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlcmbReligion() As HtmlSelect
        Dim ctrl As New HtmlSelect()
        cmbReligion = ctrl
        ctrl.ID = "cmbReligion"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 50%;")
        Dim selectItem As ListItem = __BuildControl__control29()
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(selectItem)
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControl__control30() As ListItem
        Dim item As New ListItem()
        item.Value = "0"
        item.Text = "--Select--"
        Return item
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlcmbOccupation() As HtmlSelect
        Dim ctrl As New HtmlSelect()
        cmbOccupation = ctrl
        ctrl.ID = "cmbOccupation"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 50%;")
        Dim selectItem As ListItem = __BuildControl__control30()
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(selectItem)
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlbtnloaddrdata() As HtmlInputButton
        Dim ctrl As New HtmlInputButton()
        btnloaddrdata = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "Button")
        ctrl.ID = "btnloaddrdata"
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "PPActionButton")
        ctrl.Value = "Close"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "display: none;")
        CType(ctrl, IAttributeAccessor).SetAttribute("tooltip", "Close")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlbtnPay() As HtmlInputButton
        Dim ctrl As New HtmlInputButton()
        btnPay = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "Button")
        ctrl.ID = "btnPay"
        ctrl.Value = "Pay"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "display: none;")
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlhdnTeleconsult() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        hdnTeleconsult = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hdnTeleconsult"
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlhdnAppFeeType() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        hdnAppFeeType = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hdnAppFeeType"
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Function __BuildControlfrmNewAppointment() As HtmlForm
        Dim ctrl As New HtmlForm()
        frmNewAppointment = ctrl
        ctrl.ID = "frmNewAppointment"
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        parser.AddParsedSubObject(__BuildControlScriptManager1())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        <div class=""content_box"">" & vbCrLf & "            <h2>New Appointment</h2>" & vbCrLf & "            "))
        parser.AddParsedSubObject(__BuildControlUpdatePanle1())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "            <div class=""option_box"" id=""divAppDate"">" & vbCrLf & "                <p>" & vbCrLf & "                    Appointment Date" & vbCrLf & "                </p>" & vbCrLf & "                "))
        parser.AddParsedSubObject(__BuildControltxtDate())
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(38997, 1466, True))
        parser.AddParsedSubObject(__BuildControlhidapptype())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
        parser.AddParsedSubObject(__BuildControlhidadvbookdays())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
        parser.AddParsedSubObject(__BuildControlhidviewType())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
        parser.AddParsedSubObject(__BuildControlhidcurpage())
        parser.AddParsedSubObject(New LiteralControl(" " & vbCrLf & "            "))
        parser.AddParsedSubObject(__BuildControlhdnSession())
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(40463, 1627, True))
        parser.AddParsedSubObject(__BuildControlimgPhoto())
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(42090, 1097, True))
        parser.AddParsedSubObject(__BuildControllblAppDate())
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(43187, 660, True))
        parser.AddParsedSubObject(__BuildControlcmbConsultType())
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(43847, 281, True))
        parser.AddParsedSubObject(__BuildControlspnfee())
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(44128, 386, True))
        parser.AddParsedSubObject(__BuildControlspnPay())
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(44514, 1759, True))
        parser.AddParsedSubObject(__BuildControlimgPhot())
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(46273, 2905, True))
        parser.AddParsedSubObject(__BuildControlcmbTitle())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </td>" & vbCrLf & "                    </tr>" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td>Name" & vbCrLf & "                        </td>" & vbCrLf & "                        <td>" & vbCrLf & "                            "))
        parser.AddParsedSubObject(__BuildControltxtPatientName())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </td>" & vbCrLf & "                    </tr>" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td>Gender" & vbCrLf & "                        </td>" & vbCrLf & "                        <td>" & vbCrLf & "                            "))
        parser.AddParsedSubObject(__BuildControlcmbGender())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </td>" & vbCrLf & "                    </tr>" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td>Date of Birth" & vbCrLf & "                        </td>" & vbCrLf & "                        <td>" & vbCrLf & "                            "))
        parser.AddParsedSubObject(__BuildControltxtdob())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </td>" & vbCrLf & "                    </tr>" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td>Mobile" & vbCrLf & "                        </td>" & vbCrLf & "                        <td>" & vbCrLf & "                            "))
        parser.AddParsedSubObject(__BuildControltxtmobile())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </td>" & vbCrLf & "                    </tr>" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td>Email" & vbCrLf & "                        </td>" & vbCrLf & "                        <td>" & vbCrLf & "                            "))
        parser.AddParsedSubObject(__BuildControltxtemail())
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(49178, 326, True))
        parser.AddParsedSubObject(__BuildControltxtadd1())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </td>" & vbCrLf & "                    </tr>" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td colspan=""2"">" & vbCrLf & "                            "))
        parser.AddParsedSubObject(__BuildControltxtadd2())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </td>" & vbCrLf & "                    </tr>" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td colspan=""2"">" & vbCrLf & "                            "))
        parser.AddParsedSubObject(__BuildControltxtadd3())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </td>" & vbCrLf & "                    </tr>" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td colspan=""2"">" & vbCrLf & "                            "))
        parser.AddParsedSubObject(__BuildControltxtadd4())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </td>" & vbCrLf & "                    </tr>" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td>City" & vbCrLf & "                        </td>" & vbCrLf & "                        <td>" & vbCrLf & "                            "))
        parser.AddParsedSubObject(__BuildControlcmbCity())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </td>" & vbCrLf & "                    </tr>" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td>Pincode" & vbCrLf & "                        </td>" & vbCrLf & "                        <td>" & vbCrLf & "                            "))
        parser.AddParsedSubObject(__BuildControltxtpincode())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </td>" & vbCrLf & "                    </tr>" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td colspan=""2"">" & vbCrLf & "                            <b>Permanent Address</b>"))
        parser.AddParsedSubObject(__BuildControlchkSame())
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(49504, 268, True))
        parser.AddParsedSubObject(__BuildControltxtPadd1())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </td>" & vbCrLf & "                    </tr>" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td colspan=""2"">" & vbCrLf & "                            "))
        parser.AddParsedSubObject(__BuildControltxtPadd2())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </td>" & vbCrLf & "                    </tr>" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td colspan=""2"">" & vbCrLf & "                            "))
        parser.AddParsedSubObject(__BuildControltxtPadd3())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </td>" & vbCrLf & "                    </tr>" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td colspan=""2"">" & vbCrLf & "                            "))
        parser.AddParsedSubObject(__BuildControltxtPadd4())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </td>" & vbCrLf & "                    </tr>" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td>Pincode" & vbCrLf & "                        </td>" & vbCrLf & "                        <td>" & vbCrLf & "                            "))
        parser.AddParsedSubObject(__BuildControltxtPPin())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </td>" & vbCrLf & "                    </tr>" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td>Nationality" & vbCrLf & "                        </td>" & vbCrLf & "                        <td>" & vbCrLf & "                            "))
        parser.AddParsedSubObject(__BuildControlcmbNationality())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </td>" & vbCrLf & "                    </tr>" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td>Maritial Status" & vbCrLf & "                        </td>" & vbCrLf & "                        <td>" & vbCrLf & "                            "))
        parser.AddParsedSubObject(__BuildControlcmbMaritialStat())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </td>" & vbCrLf & "                    </tr>" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td>Religion" & vbCrLf & "                        </td>" & vbCrLf & "                        <td>" & vbCrLf & "                            "))
        parser.AddParsedSubObject(__BuildControlcmbReligion())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </td>" & vbCrLf & "                    </tr>" & vbCrLf & "                    <tr>" & vbCrLf & "                        <td>Occupation" & vbCrLf & "                        </td>" & vbCrLf & "                        <td>" & vbCrLf & "                            "))
        parser.AddParsedSubObject(__BuildControlcmbOccupation())
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(49772, 998, True))
        parser.AddParsedSubObject(__BuildControlbtnloaddrdata())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
        parser.AddParsedSubObject(__BuildControlbtnPay())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
        parser.AddParsedSubObject(__BuildControlhdnTeleconsult())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
        parser.AddParsedSubObject(__BuildControlhdnAppFeeType())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            <!--text_box-->" & vbCrLf & "            <!--yn_btn-->" & vbCrLf & "        </div>" & vbCrLf & "    "))
        Return ctrl
    End Function

    <DebuggerNonUserCode>
    Private Sub __BuildControlTree(__ctrl As pp_newappointment_aspx)
        InitializeCulture()
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE HTML>" & vbCrLf & "<html>" & vbCrLf))
        parser.AddParsedSubObject(__BuildControl__control2())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
        parser.AddParsedSubObject(__BuildControlfrmNewAppointment())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
    End Sub

    <DebuggerNonUserCode>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        Me.SetStringResourcePointer(__stringResource, 0)
        __BuildControlTree(Me)
        AddWrappedFileDependencies(__fileDependencies)
        Request.ValidateInput()
    End Sub

    <DebuggerNonUserCode>
    Public Overrides Function GetTypeHashCode() As Integer
        Return -1346048303
    End Function

    <DebuggerNonUserCode>
    Public Overrides Sub ProcessRequest(context As System.Web.HttpContext)
        MyBase.ProcessRequest(context)
    End Sub
End Class
End Namespace
