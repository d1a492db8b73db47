Imports System.Web.Services
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Collections.Generic
Imports System.Data
Imports System.Web.Script.Serialization
Imports System.Web
Imports System.DateTime
Imports System.Data.Common
Imports System.BitConverter
Imports System.Web.HttpContext
Imports System.Math
Imports System.Guid
Imports System.IO


Partial Public Class PPortal_NewAppointment
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Web method called from client script with the booking form's fields in Data. It fills an
    ''' AppointmentDto from the patient lookup, the date, the mode and the doctor, then branches on
    ''' Session("Payment"). "N" books the appointment and mails the slip. "Y" saves it through
    ''' GenerateCancelledAppointment. With no As clause the function returns Object: either the
    ''' string "Error" or a Dictionary with a "Status" key, which is also returned as "Error" with
    ''' "Msg" when an exception is caught.
    ''' </summary>
    <WebMethod()>
    Public Shared Function SaveAppointment(Data As Dictionary(Of String, String))
        ' oAppointmentDTO is the request built below; oAppointment receives the saved result from
        ' the BLL, and its nonzero ApBk_SLNO is what marks success.
        Dim oAppointmentDTO As New AppointmentDto
        Dim oAppointment As New AppointmentDto
        Dim oGenFunction As New GenFunction
        Try
            Dim oHSB As New SettingsBLL

            ' Of these settings only TimeformatCAS is read later, to choose 24-hour or 12-hour
            ' time text in the normal booking path.
            Dim oHosDTO As HospitalSettingsDto = oHSB.GetHospitalSettings()
            Dim oDt As DataTable
            ' All three variables are DateTime, but they never keep their initial value once
            ' parsed: TryParseExact writes Date.MinValue into them when parsing fails.
            Dim bkDate, frmTm, toTm As New DateTime


            ' A trimmed PatNo of exactly 10 characters is treated as a registered patient number,
            ' e.g. " 1234567890 " qualifies. Any other length falls to the portal member lookup by
            ' MemberID.
            If Data("PatNo").ToString.Trim.Length = 10 Then
                ' Only a patient linked to this user, and offered on the page, is booked.
                If New PortalUserBLL().GetLinkedPatients(System.Web.HttpContext.Current.Session("PortalUserCode")).Select("PPN_ACTIVE=1 AND PT_NO='" & FilterLiteral(Data("PatNo").ToString.Trim) & "'").Length = 0 Then Return "Error"
                ' The lookup passes PatNo as received, while the trimmed value is the one stored
                ' at 140.
                oDt = New PatientBLL().GetPatientById(Data("PatNo").ToString(), "", "", "", "")
                ' With no matching row the contact fields stay unset, but ApBk_PtNo is still
                ' stored.
                If oDt.Rows.Count > 0 Then
                    oAppointmentDTO.ApBk_PtName = oDt.Rows(0)("PatientName").ToString()
                    oAppointmentDTO.ApBk_PtMobile = oDt.Rows(0)("PTC_MOBILE").ToString()
                    oAppointmentDTO.ApBk_PtPhone = oDt.Rows(0)("PTC_LOPHONE").ToString()
                    oAppointmentDTO.ApBk_PtEmail = oDt.Rows(0)("PTC_EMAIL").ToString()
                    oAppointmentDTO.ApBk_PtSalutationCode = oDt.Rows(0)("SalutationCode").ToString()
                End If
                oAppointmentDTO.ApBk_PtNo = Data("PatNo").ToString().Trim()
            Else
                ' If the session has no PortalUserCode, ToString on Nothing throws, and the catch
                ' returns the "Error" dictionary.
                Dim _DTp As DataTable = New PortalUserBLL().GetPortalPatientsData(System.Web.HttpContext.Current.Session("PortalUserCode").ToString(), Data("MemberID").Trim())
                If Not IsNothing(_DTp) Then
                    If (_DTp.Rows.Count > 0) Then

                        oAppointmentDTO.ApBk_PtName = _DTp.Rows(0)("PTC_NAME").ToString()
                        oAppointmentDTO.ApBk_PtMobile = _DTp.Rows(0)("PTC_MOBILE").ToString()
                        oAppointmentDTO.ApBk_PtPhone = _DTp.Rows(0)("PTC_LOPHONE").ToString()
                        oAppointmentDTO.ApBk_PtEmail = _DTp.Rows(0)("PTC_EMAIL").ToString()
                        oAppointmentDTO.ApBk_PtSalutationCode = _DTp.Rows(0)("SA_CODE").ToString()
                        oAppointmentDTO.ApBk_PtAddress = _DTp.Rows(0)("PTC_ADD1").ToString()
                        ' The DOB text must be in dd/MM/yyyy form, e.g. "05/03/1990" gives 5 March
                        ' 1990. Any other form leaves Date.MinValue in the DTO, because the
                        ' Boolean result is ignored.
                        oGenFunction.ConvertToDate(_DTp.Rows(0)("PTD_DOB").ToString().Trim(), oAppointmentDTO.AppBk_Dob, "dd/MM/yyyy")
                        oAppointmentDTO.AppBk_Gender = _DTp.Rows(0)("PTC_SEX").ToString()

                    End If
                End If
            End If

            ' Val keeps only the leading numeric part of the session code: "123" gives 123 and
            ' "abc" gives 0.
            oAppointmentDTO.PortalUserCode = Val(System.Web.HttpContext.Current.Session("PortalUserCode").ToString().Trim())

            ' The result is ignored, so an unparsable or missing AppointmentDate books against
            ' Date.MinValue.
            oGenFunction.ConvertToDate(Data("AppointmentDate"), bkDate, "dd/MM/yyyy")

            oAppointmentDTO.ApBk_AppDate = bkDate

            Dim _HospitalCode As String = ""

            ' In schedule mode the one slot time fills both From and To. Because the format
            ' carries no date, TryParseExact gives today's date with that time, e.g. "09:30"
            ' becomes today 09:30.
            If Data("AppointmentType") = "S" Then
                oGenFunction.ConvertToTime(Data("AppointmentTime"), frmTm, "HH:mm")
                oGenFunction.ConvertToTime(Data("AppointmentTime"), toTm, "HH:mm")
                oAppointmentDTO.ApBk_AppFrom = frmTm
                oAppointmentDTO.ApBk_AppTo = toTm
                oAppointmentDTO.ApBk_ScheduleSerial = Data("Schedule").ToString()
                oAppointmentDTO.ApBk_AppMode = HospitalSettingsDto.AppointmentModes.Schedule
                oAppointmentDTO.ApBk_AppToken = Data("SlotToken")
            ElseIf Data("AppointmentType") = "T" Then
                oAppointmentDTO.ApBk_SessionCode = Trim(Data("Session"))
                oAppointmentDTO.ApBk_AppMode = HospitalSettingsDto.AppointmentModes.Token
                _HospitalCode = Data("HosCode").ToString()
                oAppointmentDTO.ApBk_AppFrom = Data("AppointmentTime")
                oAppointmentDTO.ApBk_AppTo = Data("AppointmentTime")
                ' A positive SlotToken is kept. "0", blank or non-numeric text (Val gives 0) asks
                ' GenerateToken for a number for that date, doctor, session and hospital.
                If Val(Data("SlotToken")) > 0 Then
                    oAppointmentDTO.ApBk_AppToken = Data("SlotToken")
                Else
                    Dim _Token As Integer = New PortalUserBLL().GenerateToken(bkDate, Data("Doctor").Trim(), Data("Session").Trim(), _HospitalCode, HttpContext.Current.Session("PortalUser"))
                    oAppointmentDTO.ApBk_AppToken = _Token
                End If
            End If

            ' Whitespace-only OPD codes are stored as an empty string; any other value is stored
            ' untrimmed.
            If Trim(Data("OPDCode")).Length > 0 Then
                oAppointmentDTO.ApBk_OPDCode = Data("OPDCode")
            Else
                oAppointmentDTO.ApBk_OPDCode = ""
            End If
            oAppointmentDTO.ApBk_AppHospitalCode = Data("HosCode").ToString()

            ' Every booking starts not arrived, not cancelled and not standby, and records the
            ' module code "PP".
            oAppointmentDTO.ApBk_AppArrivalMark = "N"
            oAppointmentDTO.ApBk_AppCancel = "N"
            oAppointmentDTO.ApBk_AppCancelRemark = ""
            oAppointmentDTO.UserCode = System.Web.HttpContext.Current.Session("PortalUser")
            oAppointmentDTO.ApBk_DoctorCode = Data("Doctor").ToString().Trim()
            oAppointmentDTO.ApBk_LocalHospitalCode = Data("HosCode").ToString()
            oAppointmentDTO.ApBk_AppUserCode = System.Web.HttpContext.Current.Session("PortalUser")
            oAppointmentDTO.ApBk_AppStandBy = "N"
            oAppointmentDTO.MemberSlno = Val(Data("MemberID").ToString().Trim())
            oAppointmentDTO.ApBk_AppFromModule = "PP"
            ' Only "V" sets teleconsultation to "Y"; any other value leaves the DTO's default.
            If Data("consulttype") = "V" Then
                oAppointmentDTO.ApBk_Appteleconsultation = "Y"
            End If
            Dim oPortalAppBLL As PortalUserBLL
            oAppointment = New AppointmentDto
            ' Session values are compared late-bound, so a missing value (Nothing) equals neither
            ' "N" nor "Y" and ends at the "Error" return at 346.
            If HttpContext.Current.Session("Payment") = "N" Then
                oPortalAppBLL = New PortalUserBLL
                ' Success is judged only by a nonzero ApBk_SLNO in the returned DTO; a zero
                ' returns "Error".
                oAppointment = oPortalAppBLL.GenerateNewAppointment(oAppointmentDTO, False, False, Nothing, "", "Y")

                If oAppointment.ApBk_SLNO <> 0 Then
                    If HttpContext.Current.Session("Payment") = "Y" Then
                        If PaymentGatewayStat = "N" Then
                            UpdatePortalFund(oAppointment.ApBk_SLNO, oAppointment.ApBk_PtNo, Data("Balance"), Data("Chargeable"), System.Web.HttpContext.Current.Session("PortalUser").ToString(), System.Web.HttpContext.Current.Session("PortalUserCode").ToString(), Data("HosCode").ToString)
                        End If
                    End If

                    Dim _mailStat As String = ""

                    ' A mail failure does not undo the booking; it is only reported to the client
                    ' as MailStat "Failure".
                    If SendApntSlipAsMail(oAppointment.ApBk_SLNO, oAppointment.ApBk_AppHospitalCode) = True Then
                        _mailStat = "Success"
                    Else
                        _mailStat = "Failure"
                    End If
                    Dim Speciality As String = "", DrName As String = ""

                    ' Single quotes in the doctor code are doubled before it goes into the where
                    ' clause, e.g. A'1 becomes A''1.
                    Dim Subwhere As String = " A.Do_Code = '" & Replace(oAppointment.ApBk_DoctorCode, "'", "''") & "' "
                    Dim _Table1 As DataTable = New DoctorBLL().GetDatatable(Subwhere, oAppointment.ApBk_AppHospitalCode)
                    If Not IsNothing(_Table1) Then
                        If _Table1.Rows.Count > 0 Then
                            Speciality = _Table1.Rows(0)("DocSpeciality").ToString()
                            DrName = _Table1.Rows(0)("DocName").ToString()
                        End If
                    End If

                    ' Each key is added once per path, since Dictionary.Add throws on a duplicate
                    ' key. The client reads Apptoken only for token bookings.
                    Dim _pDetail As New Dictionary(Of String, String)

                    _pDetail.Add("Speciality", Speciality)
                    _pDetail.Add("PatientName", oAppointment.ApBk_PtName)
                    _pDetail.Add("DoctorName", "Dr." & DrName)
                    _pDetail.Add("appdate", oGenFunction.GetDateString(oAppointment.ApBk_AppDate, "dd/MM/yyyy"))

                    If Data("AppointmentType") = "S" Then
                        ' With "24" the time reads like "14:05"; any other setting gives "02:05
                        ' PM". The invariant culture fixes the AM/PM text.
                        If oHosDTO.TimeformatCAS.Equals("24") Then
                            _pDetail.Add("Apptime", oAppointment.ApBk_AppFrom.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture))
                        Else
                            _pDetail.Add("Apptime", oAppointment.ApBk_AppFrom.ToString("hh:mm tt", System.Globalization.CultureInfo.InvariantCulture))
                        End If
                    Else
                        ' The numeric token and, at 264, the serial number become strings by
                        ' implicit conversion to fit the dictionary.
                        _pDetail.Add("Apptoken", oAppointment.ApBk_AppToken)
                        If oHosDTO.TimeformatCAS.Equals("24") Then
                            _pDetail.Add("Apptime", oAppointment.ApBk_AppFrom.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture))
                        Else
                            _pDetail.Add("Apptime", oAppointment.ApBk_AppFrom.ToString("hh:mm tt", System.Globalization.CultureInfo.InvariantCulture))
                        End If

                    End If


                    _pDetail.Add("BkSlno", oAppointment.ApBk_SLNO)
                    ' Balance comes from the session, which cmbHospital_SelectedIndexChanged sets;
                    ' a missing value throws and is caught.
                    _pDetail.Add("Balance", System.Web.HttpContext.Current.Session("Balance").ToString())

                    _pDetail.Add("MailStat", _mailStat)
                    _pDetail.Add("Status", "Success")

                    Return _pDetail
                Else
                    Return "Error"
                End If
            Else

                ' The booking date is formatted as dd/MM/yyyy and joined with the current clock
                ' time in hh:mm:ss tt, then parsed back. ApBk_AppDate keeps its day but gains the
                ' moment of saving; a failed parse leaves Date.MinValue.
                If HttpContext.Current.Session("Payment") = "Y" Then
                    Dim _time As String
                    Dim _day As String
                    Dim _dayTime As String

                    _time = New GenFunction().GetDateString(Date.Now, "hh:mm:ss tt")

                    _day = New GenFunction().GetDateString(oAppointmentDTO.ApBk_AppDate, "dd/MM/yyyy")

                    _dayTime = String.Concat(_day, " ", _time)

                    oGenFunction.ConvertToDate(_dayTime, oAppointmentDTO.ApBk_AppDate, "dd/MM/yyyy hh:mm:ss tt")

                    ' Val reads the fee, so "0.00" or blank gives 0 and leaves the cancel flag
                    ' empty, while "150" sets it to "Y".
                    If Val(Data("fee")) = 0 Then
                        oAppointmentDTO.ApBk_AppCancel = ""
                    Else
                        oAppointmentDTO.ApBk_AppCancel = "Y"
                    End If


                    Dim oPBLL As PortalUserBLL = New PortalUserBLL()

                    ' No slip mail is sent in this path, which is why _mailStat is fixed at
                    ' "Success" below.
                    oAppointment = oPBLL.GenerateCancelledAppointment(oAppointmentDTO)

                    If oAppointment.ApBk_SLNO <> 0 Then
                        Dim Speciality As String = "", DrName As String = "", _mailStat As String = "Success"
                        Dim Subwhere As String = " A.Do_Code = '" & Replace(oAppointment.ApBk_DoctorCode, "'", "''") & "' "


                        ' Unlike the first path, the doctor lookup here passes only the where
                        ' clause, without a hospital code.
                        Dim _Table1 As DataTable = New DoctorBLL().GetDatatable(Subwhere)

                        If Not IsNothing(_Table1) Then

                            If _Table1.Rows.Count > 0 Then
                                Speciality = _Table1.Rows(0)("DocSpeciality").ToString()
                                DrName = _Table1.Rows(0)("DocName").ToString()


                            End If
                        End If


                        Dim _pDetail As New Dictionary(Of String, String)

                        _pDetail.Add("Speciality", Speciality)
                        _pDetail.Add("PatientName", oAppointment.ApBk_PtName)
                        _pDetail.Add("DoctorName", "Dr." & DrName)
                        ' The date uses invariant "dd/MMM/yyyy", while the appended day name from
                        ' "dddd" uses the current culture, since no culture is passed.
                        _pDetail.Add("appdate", oGenFunction.GetDateString(oAppointment.ApBk_AppDate, "dd/MMM/yyyy") & "," & oAppointment.ApBk_AppDate.ToString("dddd"))

                        If Data("AppointmentType") = "S" Then
                            ' This path always uses 24-hour time, whatever TimeformatCAS holds.
                            _pDetail.Add("Apptime", oAppointment.ApBk_AppFrom.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture))
                        Else
                            _pDetail.Add("Apptoken", oAppointment.ApBk_AppToken)
                            _pDetail.Add("Apptime", oAppointment.ApBk_AppFrom.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture))
                        End If

                        _pDetail.Add("BkSlno", oAppointment.ApBk_SLNO)
                        ' Balance is fixed at "0" here. PtNo and hospitalCode are extra keys
                        ' returned only on this path.
                        _pDetail.Add("Balance", "0")
                        _pDetail.Add("MailStat", _mailStat)

                        _pDetail.Add("PtNo", oAppointment.ApBk_PtNo)
                        _pDetail.Add("hospitalCode", oAppointment.ApBk_LocalHospitalCode)
                        _pDetail.Add("Status", "Success")

                        Return _pDetail
                    Else
                        Return "Error"
                    End If

                Else
                    Return "Error"
                End If
            End If


        Catch ex As Exception

            ' Only the message and the URL are logged, without the exception object, so no stack
            ' trace is kept. The message itself goes back to the client as Msg.
            oGenFunction.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl)

            Dim _pDetail As New Dictionary(Of String, String)
            _pDetail.Add("Status", "Error")
            _pDetail.Add("Msg", ex.Message)
            Return _pDetail

        End Try
    End Function

    ''' <summary>
    ''' Fills the AppointmentSlip.html template with the appointment row, hospital details and
    ''' portal user name, then mails it to the user's PUC_EMAIL. Returns True only when SendMail
    ''' does; any exception is logged and gives False.
    ''' </summary>
    Private Shared Function SendApntSlipAsMail(ByVal Bk_Slno As String, ByVal HoCode As String) As Boolean
        Dim oGenFunc As New GenFunction
        Try
            Dim oAppointmentBLL As AppointmentBLL


            Dim oPBLL As PortalUserBLL = New PortalUserBLL
            ' This read runs before CheckPotalSession, which redirects and ends the response when
            ' the session has no user code.
            Dim oPUser As DataTable = oPBLL.UserDetails(HttpContext.Current.Session("PortalUserCode"))

            oGenFunc.CheckPotalSession()


            oAppointmentBLL = New AppointmentBLL
            Dim dt As New DataTable
            Dim _mailBody As String = ""

            Dim ou = New PortalUserBLL()
            Dim user As Object = HttpContext.Current.Session("PortalUser")
            Dim oPortaluser As DataTable = ou.GetUsers(user, "A"c)
            ' Only row 0 is used. An empty result throws on Rows(0), and the method returns False.
            dt = oAppointmentBLL.GetAppointmentInfo(Bk_Slno, HoCode, "", "S")
            ' MapPath(".") resolves against the current request's folder, so the template must sit
            ' in an html folder beside the page.
            Dim _Path As String = Web.HttpContext.Current.Server.MapPath(".") & "\html\"
            Dim _file As FileInfo = New FileInfo(_Path & "AppointmentSlip.html")
            Dim _strmRdr As StreamReader = _file.OpenText()
            ' Entities in the template are decoded to characters before the placeholders are
            ' replaced.
            _mailBody = Web.HttpContext.Current.Server.HtmlDecode(_strmRdr.ReadToEnd())
            _strmRdr.Close()


            ' The body is changed in place through ByRef. Its Boolean result is ignored, so on
            ' failure the hospital placeholders stay in the mail.
            HospitalInformationIncReport(_mailBody)

            _mailBody = _mailBody.Replace("[CurDate]", DateTime.Today.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture))
            _mailBody = _mailBody.Replace("[CurTime]", DateTime.Now.ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture))
            ' The Object values convert to String implicitly. A DBNull in any column not checked
            ' below makes the conversion throw, and the method returns False.
            _mailBody = _mailBody.Replace("[PatientName]", dt.Rows(0)("ApBk_PtName"))
            _mailBody = _mailBody.Replace("[PatientID]", (dt.Rows(0)("ApBk_PtNo") & ""))
            _mailBody = _mailBody.Replace("[AppointmentDate]", dt.Rows(0)("ApBk_CAppDate"))
            _mailBody = _mailBody.Replace("[TokenNo]", dt.Rows(0)("ApBk_APPTOKEN"))

            If Not IsDBNull(dt.Rows(0)("ApBk_AppFrom")) Then
                _mailBody = _mailBody.Replace("[SlotTime]", CDate(dt.Rows(0)("ApBk_AppFrom")).ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture))
            Else
                _mailBody = _mailBody.Replace("[SlotTime]", "")
            End If


            _mailBody = _mailBody.Replace("[DoctorName]", "Dr. " & dt.Rows(0)("DOC_NAME"))
            If Not IsDBNull(dt.Rows(0)("ApBk_PTMobile")) Then
                _mailBody = _mailBody.Replace("[Mobile]", dt.Rows(0)("ApBk_PTMobile"))
            Else
                _mailBody = _mailBody.Replace("[Mobile]", "")
            End If
            If Not IsDBNull(dt.Rows(0)("SPC_DESC")) Then
                _mailBody = _mailBody.Replace("[Speciality]", dt.Rows(0)("SPC_DESC"))
            Else
                _mailBody = _mailBody.Replace("[Speciality]", "")
            End If

            ' The portal user's name comes from row 0 of GetUsers, so an unknown user also ends in
            ' the catch.
            _mailBody = _mailBody.Replace("[PortalUser]", oPortaluser.Rows(0)("USC_NAME"))

            ' The tag text must match the template exactly, character for character, or the logo
            ' markup stays in the mail.
            _mailBody = _mailBody.Replace("<img alt='Hosptial Logo' class='style2' src='../img/HospitalLogo.png' />", "")
            ' SendMail logs its own failures and returns False instead of throwing.
            If oGenFunc.SendMail(oPUser.Rows(0)("PUC_EMAIL"), "Appointment Slip", _mailBody.ToString().Trim, "", "") = True Then

                Return True
            Else
                Return False
            End If


        Catch ex As Exception
            oGenFunc.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Replaces [HosptialName] and [Address] using the first hospital row. Address parts are joined
    ''' with ", ", the phone follows "&lt;br/&gt;", and the email follows ", ". For example,
    ''' Address1 "12 Main Rd", Address3 "City" and phone "555" give "12 Main Rd,
    ''' City&lt;br/&gt;Phone : 555". With no address at all, the phone text is "&lt;br/&gt;Phone:
    ''' 555".
    ''' </summary>
    Private Shared Function HospitalInformationIncReport(ByRef _FileData As String) As Boolean
        Dim odt As DataTable
        Dim oHospitalBLL As New HospitalBLL
        Try
            odt = oHospitalBLL.RetrieveAsDt()

            Dim _HosInfo As String = ""
            ' The placeholder name must match the template's spelling "[HosptialName]" exactly.
            _FileData = _FileData.Replace("[HosptialName]", odt.Rows(0)("HospitalName"))
            If Not IsDBNull(odt.Rows(0)("HospitalAddress1")) Then
                _HosInfo = odt.Rows(0)("HospitalAddress1")
            End If
            If Not IsDBNull(odt.Rows(0)("HospitalAddress2")) Then
                If _HosInfo.Trim.Length > 0 Then
                    _HosInfo = _HosInfo & ", " & odt.Rows(0)("HospitalAddress2")
                Else
                    _HosInfo = odt.Rows(0)("HospitalAddress2")

                End If

            End If
            If Not IsDBNull(odt.Rows(0)("HospitalAddress3")) Then
                If _HosInfo.Trim.Length > 0 Then
                    _HosInfo = _HosInfo & ", " & odt.Rows(0)("HospitalAddress3")
                Else
                    _HosInfo = odt.Rows(0)("HospitalAddress3")

                End If
            End If
            If Not IsDBNull(odt.Rows(0)("HospitalAddress4")) Then
                If _HosInfo.Trim.Length > 0 Then
                    _HosInfo = _HosInfo & ", " & odt.Rows(0)("HospitalAddress4")
                Else
                    _HosInfo = odt.Rows(0)("HospitalAddress4")

                End If
            End If

            If Not IsDBNull(odt.Rows(0)("HospitalPhone")) Then
                If _HosInfo.Trim.Length > 0 Then
                    _HosInfo = _HosInfo & "<br/>Phone : " & odt.Rows(0)("HospitalPhone")
                Else
                    _HosInfo = "<br/>Phone: " & odt.Rows(0)("HospitalPhone")

                End If
            End If

            If Not IsDBNull(odt.Rows(0)("HospitalEmail")) Then
                If _HosInfo.Trim.Length > 0 Then
                    _HosInfo = _HosInfo & ", Email : " & odt.Rows(0)("HospitalEmail")
                Else
                    _HosInfo = "Email : " & odt.Rows(0)("HospitalEmail")

                End If
            End If

            _FileData = _FileData.Replace("[Address]", _HosInfo)

            Return True

        Catch ex As Exception
            Dim _generalFunction As GenFunction
            _generalFunction = New GenFunction
            _generalFunction.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            Return False
        End Try
    End Function


    ''' <summary>
    ''' On a hospital change in distributed-database mode, the chosen hospital is stored and the
    ''' saved user name and password are validated again. This refreshes the session's user values,
    ''' including Balance, for that hospital. In other modes the lists are only refilled and the
    ''' client is asked to refill slots.
    ''' </summary>
    Protected Sub cmbHospital_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbHospital.SelectedIndexChanged

        Try
            ' A missing ViewState value is not equal to "Y", so it takes the non-distributed
            ' branch.
            If ViewState("_DistributedDB") = "Y" Then

                Dim _UserBLL As PortalUserBLL
                Dim _UserDTO As PortalUserDto
                Session("HoCode") = cmbHospital.SelectedValue
                _UserBLL = New PortalUserBLL
                ' Session("Uname") and Session("Pwd") must exist; a missing one throws, and the
                ' exception is only logged.
                _UserDTO = _UserBLL.ValidateAndInsertUser(Session("Uname").ToString.Trim, Session("Pwd").ToString.Trim)
                If Not IsNothing(_UserDTO) Then
                    ' An empty UserCode leaves the previous session values in place, but the
                    ' doctor and patient lists are still refilled.
                    If _UserDTO.UserCode <> "" Then
                        Session.Add("PortalUserCode", _UserDTO.PunCode)
                        Session.Add("PortalUserName", _UserDTO.UserName)
                        Session.Add("PortalPatient", _UserDTO.PatientNo)
                        Session.Add("PortalDispName", _UserDTO.DisplayName)
                        Session("Balance") = _UserDTO.Balance
                        LoadSettings()
                        FillDoctor("")
                        FillPatient()

                    Else
                        FillDoctor("")
                        FillPatient()
                    End If

                Else
                    FillDoctor("")
                    FillPatient()
                End If


            Else
                FillDoctor("")
                FillPatient()
                _genFun.RunScript(Me, "FillSlots();LoadDrdata();", False)

            End If

            _genFun.RunScript(Me, "LoadDrdata();", False)

        Catch ex As Exception

            ' The exception is logged with its stack trace; the page shows nothing to the user.
            _genFun.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
End Class
