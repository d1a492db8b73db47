' Registers a new patient together with an appointment from the patient portal, and fills the
' registration form's dropdowns from lookup tables. The fill routines each bind one list and then
' put a "--Select--" placeholder with value 0 at the top. The web method reads the posted fields
' and the portal session values into one DTO. It saves the DTO through the business layer, emails
' the appointment slip and returns either a confirmation dictionary or the string "Error". A
' separate shared routine deducts a charge from the portal user's fund and, on success, stores the
' remaining balance in the session.
Imports System.Data.SqlClient
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web
Imports System.Web.Services
Imports System.Globalization
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class PPortal_NewAppointment
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Deducts a charge from the portal fund by sending the charge as a negative NetBalance.
    ''' Session("Balance") changes only when the business layer returns a Boolean True. For example,
    ''' Balance "500" and chargeable "150" give Bal = -150, and the session ends up holding 350. A
    ''' non-numeric PunNo or chargeable throws, and the catch logs the error and swallows it, so the
    ''' caller never sees the failure.
    ''' </summary>
    Private Shared Sub UpdatePortalFund(ByVal BkSlno As Long, ByVal Ptno As String, ByVal Balance As String, ByVal chargeable As String, ByVal PortalUser As String, ByVal PunNo As String, ByVal Hospital As String)
        Dim ObjPortalFund As New PortalFund
        Try
            Dim Bal As Integer = 0
            With ObjPortalFund
                .Bkslno = BkSlno
                .PtNo = Ptno
                .MultiHospitalCode = Hospital.ToString.Trim
                .PortalNo = CType(PunNo, Int32)
                .UserCode = PortalUser
                ' The string chargeable is converted implicitly to a number, and the negated value
                ' is stored as an Integer.
                Bal = -1 * chargeable
                .NetBalance = Bal
            End With
            Dim ret As Object = New PortalUserBLL().UpdatePortalFund(ObjPortalFund)
            If TypeOf ret Is Boolean Then
                If CType(ret, Boolean) = True Then
                    ' Session("Balance") receives the balance left after the charge.
                    System.Web.HttpContext.Current.Session("Balance") = Val(Balance) + Bal
                End If
            End If

        Catch ex As Exception
            Dim obj As New GenFunction
            obj.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    Private Sub FillSalutation()
        Dim objCrt As New Cylaza.Mediware.CAS.Core.Criteria
        Dim objSal As New Cylaza.Mediware.CAS.Domain.SalutationBLL
        Dim dt As DataTable

        ' Only active salutations are loaded. Unlike the other fill routines, this one binds even
        ' when the table is empty, so the list can end up holding just the placeholder.
        objCrt.Clear()
        objCrt.Add("Active", "=", "Y", "")
        dt = objSal.RetrieveAsDt(objCrt)

        cmbTitle.DataSource = dt
        cmbTitle.DataTextField = "SaAlias"
        cmbTitle.DataValueField = "SaCode"
        cmbTitle.DataBind()
        ' The placeholder must be inserted after DataBind, because binding replaces every existing
        ' item. Its value 0 lets the form tell that no real choice has been made.
        cmbTitle.Items.Insert(0, New ListItem("--Select--", 0))
        cmbTitle.SelectedIndex = 0
    End Sub

    Private Sub FillNationality()
        Dim dtNation As DataTable = New Cylaza.Mediware.CAS.Domain.SettingsBLL().GetNationality("", "F", "")
        ' When the lookup returns no rows, the dropdown is left exactly as it was, with no binding
        ' and no placeholder added. FillOccupation, FillRegion, FillMaritialStatus and
        ' FillReligion follow the same pattern.
        If dtNation.Rows.Count > 0 Then
            cmbNationality.DataSource = dtNation
            cmbNationality.DataTextField = "NCC_NATION"
            cmbNationality.DataValueField = "NC_CODE"
            cmbNationality.DataBind()
            cmbNationality.Items.Insert(0, New ListItem("--Select--", 0))
            cmbNationality.SelectedIndex = 0
        End If
    End Sub
    Private Sub FillOccupation()
        Dim dtOccupation As DataTable = New Cylaza.Mediware.CAS.Domain.PatientHistoryBLL().GetOccupations("")
        If dtOccupation.Rows.Count > 0 Then
            cmbOccupation.DataSource = dtOccupation
            cmbOccupation.DataTextField = "OccupationName"
            cmbOccupation.DataValueField = "OccupationCode"
            cmbOccupation.DataBind()
            cmbOccupation.Items.Insert(0, New ListItem("--Select--", 0))
            cmbOccupation.SelectedIndex = 0
        End If
    End Sub
    Private Sub FillRegion()
        Dim dtRegion As DataTable = New Cylaza.Mediware.CAS.Domain.SettingsBLL().GetRegion("", "F")
        If dtRegion.Rows.Count > 0 Then
            ' The region list is bound to the control named cmbCity, so the region code is what
            ' gets posted as City.
            cmbCity.DataSource = dtRegion
            cmbCity.DataTextField = "RGC_DESC"
            cmbCity.DataValueField = "RG_CODE"
            cmbCity.DataBind()
            cmbCity.Items.Insert(0, New ListItem("--Select--", 0))
            cmbCity.SelectedIndex = 0
        End If
    End Sub
    Private Sub FillMaritialStatus()
        Dim dtMaritialStatus As DataTable = New Cylaza.Mediware.CAS.Domain.PatientHistoryBLL().GetMaritalStatus("", "")
        If dtMaritialStatus.Rows.Count > 0 Then
            cmbMaritialStat.DataSource = dtMaritialStatus
            cmbMaritialStat.DataTextField = "MaritalStatus"
            cmbMaritialStat.DataValueField = "MaritalStatusCode"
            cmbMaritialStat.DataBind()
            cmbMaritialStat.Items.Insert(0, New ListItem("--Select--", 0))
            cmbMaritialStat.SelectedIndex = 0
        End If
    End Sub
    Private Sub FillReligion()
        Dim dtReligion As DataTable = New Cylaza.Mediware.CAS.Domain.SettingsBLL().GetReligion("", "F", "")
        If dtReligion.Rows.Count > 0 Then
            cmbReligion.DataSource = dtReligion
            cmbReligion.DataTextField = "RELIGION"
            cmbReligion.DataValueField = "RELIGIONCODE"
            cmbReligion.DataBind()
            cmbReligion.Items.Insert(0, New ListItem("--Select--", 0))
            cmbReligion.SelectedIndex = 0
        End If
    End Sub


#Region "FOR PATIENT PORTAL"


    ''' <summary>
    ''' Called from the browser as a page method. Data must contain every key read below, and a
    ''' missing key throws inside the Try, so the caller receives "Error". The returned dictionary,
    ''' or the string, goes back to the client as the call's result.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function SaveNewPatientAppointment(ByVal Data As Dictionary(Of String, String)) As Object
        Dim ObjNewPatfromPortal As New PortalNewPatientDTO
        Dim dtAppDate As DateTime
        Dim objfunc As New GenFunction
        Try
            Dim SettingsBll As New SettingsBLL
            ' Hospital settings are read up front so the time format can be chosen later, when the
            ' confirmation is built.
            Dim ObjHosDto As HospitalSettingsDto = SettingsBll.GetHospitalSettings()
            With ObjNewPatfromPortal
                .PtName = Data("PtName").ToString.Trim
                .Salutation = Data("SaCode").ToString.Trim
                .Gender = Data("Gender").ToString.Trim
                ' The date of birth and the appointment date are both parsed with the dd/MM/yyyy
                ' pattern.
                objfunc.ConvertToDate(Data("dob"), .Dob, "dd/MM/yyyy")
                .Loadd1 = Data("LoAdd1").ToString.Trim
                .Loadd2 = Data("LoAdd2").ToString.Trim
                .Loadd3 = Data("LoAdd3").ToString.Trim
                .Loadd4 = Data("LoAdd4").ToString.Trim
                .City = Data("City").ToString.Trim
                .LoPin = Data("LoPin").ToString.Trim
                .Pradd1 = Data("PrAdd1").ToString.Trim
                .Pradd2 = Data("PrAdd2").ToString.Trim
                .Pradd3 = Data("PrAdd3").ToString.Trim
                .Pradd4 = Data("PrAdd4").ToString.Trim
                .PrPin = Data("PrPin").ToString.Trim
                .Nationality = Data("Nationality").ToString.Trim
                .Religion = Data("Religion").ToString.Trim
                .Occupation = Data("Occupation").ToString.Trim
                .MaritialStat = Data("MaritialStat").ToString.Trim
                .Mobile = Data("Mobile").ToString.Trim
                .Email = Data("Email").ToString.Trim
                ' The portal user's serial number and user code come from the session, not from
                ' the posted data.
                .PunSlno = System.Web.HttpContext.Current.Session("PortalUserCode")
                objfunc.ConvertToDate(Data("AppointmentDate"), dtAppDate, "dd/MM/yyyy")
                .ApBk_AppDate = dtAppDate
                ' "S" is a direct schedule booking and "T" is a token booking. Any other type sets
                ' neither the mode, the times nor the token.
                If Data("AppointmentType") = "S" Then
                    Dim Fromtime As DateTime
                    Dim Totime As DateTime
                    ' Both the from time and the to time are parsed from the same AppointmentTime,
                    ' so a scheduled booking has equal start and end times.
                    objfunc.ConvertToTime(Data("AppointmentTime"), Fromtime, "HH:mm")
                    objfunc.ConvertToTime(Data("AppointmentTime"), Totime, "HH:mm")
                    .ApBk_AppFrom = Fromtime
                    .ApBk_AppTo = Totime

                    .ApBk_ScheduleSerial = Data("Schedule").ToString
                    .ApBk_AppMode = HospitalSettingsDto.AppointmentModes.Schedule
                    .ApBk_AppToken = CType(Data("SlotToken"), Integer)
                Else
                    If Data("AppointmentType") = "T" Then
                        .ApBk_SessionCode = Trim(Data("Session"))
                        .ApBk_AppMode = HospitalSettingsDto.AppointmentModes.Token
                        ' For token bookings, the raw AppointmentTime string is assigned straight
                        ' to the DateTime fields through implicit conversion, with no HH:mm
                        ' parsing.
                        .ApBk_AppFrom = Data("AppointmentTime")
                        .ApBk_AppTo = Data("AppointmentTime")
                        ' A positive SlotToken picked by the client is used as is. Zero, or a
                        ' non-numeric value (which Val turns into 0), makes the business layer
                        ' generate a token for that date, doctor, session and hospital.
                        If Val(Data("SlotToken")) > 0 Then
                            .ApBk_AppToken = CType(Data("SlotToken"), Integer)
                        Else
                            Dim getapptoken As Integer = New PortalUserBLL().GenerateToken(dtAppDate, Data("Doctor").Trim(), Data("Session").Trim(), Data("HosCode"), System.Web.HttpContext.Current.Session("PortalUser"))
                            .ApBk_AppToken = getapptoken
                        End If
                    End If
                End If

                ' A blank or whitespace-only OPD code is stored as an empty string rather than as
                ' the spaces that were posted.
                If Trim(Data("OPDCode")).Length > 0 Then
                    .ApBk_OPDCode = Data("OPDCode")
                Else
                    .ApBk_OPDCode = ""
                End If
                .ApBk_AppHospitalCode = Data("HosCode").ToString
                .ApBk_AppArrivalMark = "N"
                .ApBk_AppCancel = "N"
                .ApBk_AppCancelRemark = ""
                .ApBk_AppRemarks = "Created From Patient Portal"
                .UserCode = System.Web.HttpContext.Current.Session("PortalUser")
                .ApBk_DoctorCode = Data("Doctor").ToString.Trim
                .ApBk_LocalHospitalCode = Data("HosCode").ToString
                .ApBk_AppUserCode = System.Web.HttpContext.Current.Session("PortalUser")
                .ApBk_AppStandBy = "N"

            End With
            ' The patient and the appointment are saved together. A nonzero ApBk_SLNO in the
            ' returned DTO is the only signal that the booking was created.
            Dim PNODto As PortalNewPatientDTO = New PortalUserBLL().Create(ObjNewPatfromPortal, False, False, Nothing, "")
            If PNODto.ApBk_SLNO <> 0 Then
                If System.Web.HttpContext.Current.Session("Payment") = "Y" Then
                End If
                Dim MailStatus As String = ""
                ' A mail failure does not undo the booking. It is only reported back to the client
                ' through MailStat.
                If (SendApntSlipAsMail(PNODto.ApBk_SLNO, PNODto.ApBk_AppHospitalCode)) Then
                    MailStatus = "Success"
                Else
                    MailStatus = "Failure"
                End If
                Dim Speciality As String = ""
                Dim TempDoctab As DataTable = New Cylaza.Mediware.CAS.Domain.DoctorBLL().GetDatatable("", "", "", "")
                ' The doctor code is placed inside a DataTable filter expression to find the
                ' doctor's row. If no row matches, Speciality stays empty.
                Dim rowsDoc() As DataRow = TempDoctab.Select("DoCode='" & PNODto.ApBk_DoctorCode & "'")
                If Not IsNothing(rowsDoc) Then
                    If rowsDoc.Count > 0 Then
                        Speciality = rowsDoc(0)("DocSpeciality").ToString
                    End If
                End If
                Dim TempDoctab1 As DataTable = New Cylaza.Mediware.CAS.Domain.DoctorBLL().GetDatatable("", "", "", "")
                Dim rowsDoc1() As DataRow = TempDoctab1.Select("DoCode = '" & PNODto.ApBk_DoctorCode & "'")
                Dim appinfo As New Dictionary(Of String, String)
                appinfo.Add("Speciality", Speciality)
                appinfo.Add("PatientName", PNODto.PtName)
                ' If no doctor row is found, the name falls back to "Dr." with nothing after it.
                appinfo.Add("DoctorName", "Dr." & If(rowsDoc1.Count > 0, rowsDoc1(0)("DocName"), ""))
                ' The date is built as the dd/MMM/yyyy string followed by a comma and the weekday
                ' name.
                appinfo.Add("appdate", objfunc.GetDateString(PNODto.ApBk_AppDate, "dd/MMM/yyyy") & "," & PNODto.ApBk_AppDate.ToString("dddd"))
                If Data("AppointmentType") = "S" Then 'S--For Direct Schedule
                    ' A TimeformatCAS value of "24" gives a 24-hour time. Anything else gives a
                    ' 12-hour time, so 14:30 appears as "02:30 PM". The invariant culture keeps
                    ' the AM/PM markers the same whatever the server's locale is.
                    If ObjHosDto.TimeformatCAS.Equals("24") Then
                        appinfo.Add("Apptime", PNODto.ApBk_AppFrom.ToString("HH:mm", CultureInfo.InvariantCulture))
                    Else
                        appinfo.Add("Apptime", PNODto.ApBk_AppFrom.ToString("hh:mm tt", CultureInfo.InvariantCulture))
                    End If
                Else
                    ' Only non-schedule bookings report a token number. Both kinds report a time.
                    appinfo.Add("Apptoken", PNODto.ApBk_AppToken)
                    If ObjHosDto.TimeformatCAS.Equals("24") Then
                        appinfo.Add("Apptime", PNODto.ApBk_AppFrom.ToString("HH:mm", CultureInfo.InvariantCulture))
                    Else
                        appinfo.Add("Apptime", PNODto.ApBk_AppFrom.ToString("hh:mm tt", CultureInfo.InvariantCulture))
                    End If
                End If
                appinfo.Add("BkSlno", PNODto.ApBk_SLNO)
                appinfo.Add("MailStat", MailStatus)
                Return appinfo
            Else
                Return "Error"
            End If
        Catch ex As Exception
            ' Every exception, including a missing key or a failed conversion, is logged with the
            ' request URL, and the client receives the same "Error" result as a failed save.
            objfunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            Return "Error"
        End Try
    End Function
#End Region


End Class
