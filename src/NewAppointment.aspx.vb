' Declares the server-side fields of a web page: its controls, bound by ID, plus a few public
' values with defaults. Because the class is Partial, other parts of it can attach handlers to
' these WithEvents fields through Handles clauses and fill the public values during a request.
' Implementing IRequiresSessionState gives each request read and write access to session state. A
' new instance is built for every request, so each request starts from the initial values below.
Imports Appointment_BusLog
Imports BasicFunctions_Buslog
Imports Doctor_BusLog
Imports Scheduler_BusLog
Imports System.Web.UI

Partial Public Class PPortal_NewAppointment
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Each control field must be Protected and match an ID in the page markup. ASP.NET assigns it
    ''' when the control tree is built, and WithEvents lets Handles clauses bind to it. If a field
    ''' is renamed without changing the markup, it stays Nothing.
    ''' </summary>
    Protected WithEvents titName As Global.System.Web.UI.HtmlControls.HtmlTitle
    ''' <summary>
    ''' An UpdatePanel such as UpdatePanle1 needs a ScriptManager on the page for partial postbacks
    ''' to work.
    ''' </summary>
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager
    ''' <summary>
    ''' Hidden inputs make a round trip through the browser on each post. Their Value comes back as
    ''' a string that client script may have changed, so parse and check it before use.
    ''' </summary>
    Protected WithEvents hidGraceDays As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidspcode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidspeciality As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidpatmemberid As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnFees As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnVideoFees As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDirectFees As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents cmbLocation As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents divLocation As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents cmbHospital As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents divHospital As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents cmbPatient As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmbSpeciality As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmbDoctor As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnclptnt As Global.System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents docname As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtprofile As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' On a partial postback only controls inside this panel are re-rendered, so changing a control
    ''' outside it does not update what the browser shows.
    ''' </summary>
    Protected WithEvents UpdatePanle1 As Global.System.Web.UI.UpdatePanel
    Protected WithEvents txtDate As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents hidapptype As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidadvbookdays As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidviewType As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidcurpage As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnSession As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents imgPhoto As Global.System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents lblAppDate As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' HtmlSelect controls expose the choice through Value and SelectedIndex, while the
    ''' DropDownList fields offer SelectedValue.
    ''' </summary>
    Protected WithEvents cmbConsultType As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents spnfee As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents spnbalance As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents spnchargeable As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents spnPay As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents imgPhot As Global.System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents cmbTitle As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtPatientName As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents cmbGender As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtdob As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtmobile As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtemail As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtadd1 As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtadd2 As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtadd3 As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtadd4 As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents cmbCity As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtpincode As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents chkSame As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents txtPadd1 As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPadd2 As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPadd3 As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPadd4 As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtPPin As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents cmbNationality As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents cmbMaritialStat As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents cmbReligion As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents cmbOccupation As Global.System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents btnloaddrdata As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnPay As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents hdnTeleconsult As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnAppFeeType As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Server controls that post back must sit inside this server-side form, or ASP.NET raises an
    ''' error when rendering them.
    ''' </summary>
    Protected WithEvents frmNewAppointment As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' A new instance is created with each page, so nothing stored in it lasts beyond one request.
    ''' </summary>
    Private _genFun As New GenFunction
    ''' <summary>
    ''' With no initial value, it is Nothing until assigned, and calling its methods before then
    ''' throws.
    ''' </summary>
    Public newpat As String
    ''' <summary>
    ''' Public, so the page markup, which derives from this class, can read it in inline
    ''' expressions.
    ''' </summary>
    Public PaymentEnabled As String = "N"
    Public _GraceDays As Double = 0
    Public _DistributedDB As String = ""

    ''' <summary>
    ''' These three start empty and stay empty unless a handler assigns them.
    ''' </summary>
    Public mobileMindate As String = ""
    Public MobileMaxDate As String = ""
    Public MobileCurDate As String = ""

    ''' <summary>
    ''' The field initializers above run inside this constructor after the base Page constructor, so
    ''' every request gets fresh values. Keeping it parameterless lets ASP.NET create the page.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
