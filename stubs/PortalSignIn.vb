Imports System.Web.SessionState
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain

''' <summary>
''' Stand-in for the portal's sign-in page, which is outside this program (served at
''' ~/Login.aspx). It checks the user name and password with PortalUserBLL.ValidateAndInsertUser,
''' sets the session keys that the portal's pages read and goes to the New Appointment page;
''' wrong credentials are refused.
''' </summary>
Public Class PortalSignIn
    Implements IHttpHandler, IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim message As String = ""
        If context.Request.HttpMethod = "POST" Then
            Dim session = context.Session
            Dim uname As String = If(context.Request.Form("uname"), "").Trim()
            Dim pwd As String = If(context.Request.Form("pwd"), "").Trim()
            session("HoCode") = New HospitalBLL().Retrieve(New Criteria)(0).HospitalCode
            Dim user As PortalUserDto = New PortalUserBLL().ValidateAndInsertUser(uname, pwd)
            If user IsNot Nothing AndAlso user.UserCode <> "" Then
                session("PortalUserCode") = user.PunCode
                session("PortalUserName") = user.UserName
                session("PortalPatient") = user.PatientNo
                session("PortalDispName") = user.DisplayName
                session("Balance") = user.Balance
                session("Uname") = uname
                session("Pwd") = pwd
                context.Response.Redirect("~/PP/NewAppointment.aspx", False)
                Return
            End If
            context.Response.StatusCode = 403
            message = "<p class='error'>The user name or password is wrong.</p>"
        End If
        context.Response.ContentType = "text/html"
        context.Response.Write("<!DOCTYPE html><html><head><title>Patient Portal - Sign in</title></head><body><h2>Patient Portal</h2>" & message &
                               "<form method='post' action='" & VirtualPathUtility.ToAbsolute("~/Login.aspx") & "'>" &
                               "<p>User name <input name='uname' /></p><p>Password <input name='pwd' type='password' /></p>" &
                               "<p><input type='submit' value='Sign in' /></p></form></body></html>")
    End Sub
End Class
