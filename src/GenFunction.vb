Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Net.Mail

''' <summary>
''' The portal's common functions: session check, settings, date conversion, the log, client
''' scripts and mail.
''' </summary>
Public Class GenFunction
    Private Shared ReadOnly _logLock As New Object

    ''' <summary>A request without a portal session is sent to the sign-in page.</summary>
    Public Sub CheckPotalSession()
        Dim context = HttpContext.Current
        If context.Session Is Nothing OrElse context.Session("PortalUserCode") Is Nothing Then
            context.Response.Redirect("~/Login.aspx", True)
        End If
    End Sub

    Public Function GetConfiguration(ByVal key As String) As String
        Dim value As String = ConfigurationManager.AppSettings(key)
        If value Is Nothing Then Return ""
        Return value
    End Function

    Public Function ConvertToDate(ByVal text As String, ByRef value As Date, ByVal format As String) As Boolean
        Return Date.TryParseExact(If(text, "").Trim(), format, CultureInfo.InvariantCulture, DateTimeStyles.None, value)
    End Function

    Public Function ConvertToTime(ByVal text As String, ByRef value As Date, ByVal format As String) As Boolean
        Return ConvertToDate(text, value, format)
    End Function

    Public Function GetDateString(ByVal value As Object, ByVal format As String) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return CDate(value).ToString(format, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Appends the message (and the exception) to App_Data/Logs/yyyyMMdd.log.</summary>
    Public Sub AddToLogFile(ByVal message As String, Optional ByVal ex As Exception = Nothing, Optional ByVal s1 As String = "", Optional ByVal s2 As String = "")
        Try
            Dim folder As String = Hosting.HostingEnvironment.MapPath("~/App_Data/Logs")
            Directory.CreateDirectory(folder)
            SyncLock _logLock
                File.AppendAllText(Path.Combine(folder, Date.Today.ToString("yyyyMMdd") & ".log"),
                                   Date.Now.ToString("HH:mm:ss") & " " & message & If(ex Is Nothing, "", Environment.NewLine & ex.ToString()) & Environment.NewLine)
            End SyncLock
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Registers a startup script, also for an UpdatePanel's async postback; onReady runs it once
    ''' the document is ready.
    ''' </summary>
    Public Sub RunScript(ByVal page As System.Web.UI.Page, ByVal script As String, ByVal onReady As Boolean)
        If onReady Then script = "$(function(){" & script & "});"
        ScriptManager.RegisterStartupScript(page, page.GetType(), "RunScript" & script.GetHashCode(), script, True)
    End Sub

    ''' <summary>
    ''' Sends an HTML mail with the settings of web.config's mailSettings; a pickup folder there
    ''' may be given relative to the site.
    ''' </summary>
    Public Function SendMail(ByVal toAddress As String, ByVal subject As String, ByVal body As String, ByVal cc As String, ByVal bcc As String) As Boolean
        Try
            Using msg As New MailMessage()
                msg.To.Add(toAddress)
                If cc <> "" Then msg.CC.Add(cc)
                If bcc <> "" Then msg.Bcc.Add(bcc)
                msg.Subject = subject
                msg.Body = body
                msg.IsBodyHtml = True
                Dim client As New SmtpClient()
                ' Mono's SmtpClient reads only the network settings, so the section is applied here.
                Dim smtp = CType(ConfigurationManager.GetSection("system.net/mailSettings/smtp"), Net.Configuration.SmtpSection)
                If smtp.From <> "" Then msg.From = New MailAddress(smtp.From)
                If smtp.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory Then
                    Dim folder As String = smtp.SpecifiedPickupDirectory.PickupDirectoryLocation
                    If Not Path.IsPathRooted(folder) Then folder = Hosting.HostingEnvironment.MapPath("~/" & folder)
                    Directory.CreateDirectory(folder)
                    client.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory
                    client.PickupDirectoryLocation = folder
                End If
                client.Send(msg)
            End Using
            Return True
        Catch ex As Exception
            AddToLogFile("Method : SendMail , Exception: " & ex.Message, ex)
            Return False
        End Try
    End Function
End Class
