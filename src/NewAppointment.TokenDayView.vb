' Builds, as one HTML string, the token booking view for a single doctor at one hospital on one
' day, and loads the chosen patient's photo into the page. The day view first settles the date. It
' then reads the doctor's leave, the hospital holidays, the slot blocks and the day's appointments
' once, and narrows each later check with DataTable.Select filters over those tables. It stops
' early with a one-row message table for a holiday, for a doctor with no consultation, or for a
' doctor with no session at the hospital. Otherwise it writes one block per session, with a row
' for each token offered, and it reads HttpContext.Current, so it must run inside a web request
' that has session state.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Script.Services
Imports Cylaza.Mediware.CAS.Core
Imports System.IO
Imports Cylaza.Mediware.CAS.Domain
Imports System.Globalization
Imports System.Text

Partial Public Class PPortal_NewAppointment
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Data is read by key: Date, Doctor and Hospital on every call, MobileDevice and Patient only
    ''' on some paths, and a missing key throws. TimeFormatCAS "24" gives 24-hour times, and any
    ''' other value gives hh:mm tt. Any failure is logged and rethrown, so the caller gets either
    ''' the finished markup or the exception.
    ''' </summary>
    Private Shared Function AppToken_DayView_New(Data As Dictionary(Of String, String), TimeFormatCAS As String) As String
        Dim Appointment As AppointmentBLL
        Dim AppBlockBLL As AppBlockBLL
        Dim criteria As Criteria
        Dim doctorBll As DoctorBLL
        Dim dtblockingData As DataTable
        Dim apptData As DataTable
        Dim GenFunc As New GenFunction
        Dim dtDoctorLeaveDetail As DataTable
        Dim strDocLeaveComments As String = ""
        Dim dtHolidays As DataTable
        Dim hospitaldto As HospitalDto
        Dim hospitalbll As HospitalBLL
        Dim strHTML As StringBuilder
        Appointment = New AppointmentBLL
        apptData = New DataTable
        dtDoctorLeaveDetail = New DataTable
        doctorBll = New DoctorBLL
        AppBlockBLL = New AppBlockBLL
        dtblockingData = New DataTable
        strHTML = New StringBuilder
        Dim tokenNo As Double = 1
        Dim doctorLeave As Boolean = False
        Dim slotAttributes As String
        Dim slot_slot As String
        Dim bookedStyle As String
        Dim DocSpeciality As String = ""
        Dim doc_name As String = ""
        Dim NonCons As String = ""
        Dim StartTime As Date
        Dim IS_Holiday As Boolean = False
        Dim Holiday_Description As String = ""
        criteria = New Criteria
        Dim hospital As New HospitalBLL
        Dim hospitaldetail As New HospitalDto


        Dim j As Integer

        Try
            hospitaldetail = hospital.Retrieve(criteria)(0)
            Dim curdatedt As Date
            ' An empty Date means today. Otherwise both branches parse dd/MM/yyyy and fall back to
            ' today when ConvertToDate reports failure.
            If Data("Date") = "" Then
                curdatedt = Date.Today

            ElseIf Data("MobileDevice") = "True" Then
                If Not GenFunc.ConvertToDate(Data("Date"), curdatedt, "dd/MM/yyyy") Then
                    curdatedt = Date.Today
                End If
            Else
                If Not GenFunc.ConvertToDate(Data("Date"), curdatedt, "dd/MM/yyyy") Then
                    curdatedt = Date.Today
                End If
            End If
            ' Leave, blocks and appointments are fetched for curdatedt alone, passed as both start
            ' and end. They are fetched once per call and then filtered per session below, not
            ' queried again.
            dtDoctorLeaveDetail = New AppointmentBLL().GetDoctorsLeaveFortheDay(Data("Doctor"), curdatedt, Data("Hospital").Trim())
            dtHolidays = New AppointmentBLL().GetHospitalHolidays(Data("Hospital").Trim())
            dtblockingData = AppBlockBLL.GetAppSlotBlockingForDoctor(Data("Hospital"), Data("Doctor"), curdatedt, curdatedt)
            ' apptData holds the day's appointments for this doctor, and the per-token
            ' availability check in the loop is decided from it, not from bookedTokens.
            apptData = Appointment.GetAppointmentAsDtForApi(Data("Doctor"), curdatedt, curdatedt, Data("Hospital").Trim())
            If Not IsNothing(dtHolidays) Then
                If dtHolidays.Rows.Count > 0 Then
                    For Each dr As DataRow In dtHolidays.Rows
                        ' Holidays come for the whole hospital. Each HOD_DATE is written as a
                        ' dd/MM/yyyy string and parsed back, which drops any time part, so the
                        ' comparison with curdatedt is on the calendar day only.
                        Dim strHolidayDate As String = GenFunc.GetDateString(dr("HOD_DATE"), "dd/MM/yyyy")
                        GenFunc.ConvertToDate(strHolidayDate, StartTime, "dd/MM/yyyy")
                        ' The first matching holiday wins, and its description (blank when null)
                        ' is shown in place of every session.
                        If curdatedt = StartTime Then
                            IS_Holiday = True
                            Holiday_Description = If(IsDBNull(dr("HOC_DESC")) = False, dr("HOC_DESC"), "")
                            Exit For
                        End If
                    Next
                End If
            End If
            ' A holiday short-circuits everything: no consultation, session or token check runs,
            ' and the leave, block and appointment tables loaded above go unused.
            If IS_Holiday Then
                strHTML.AppendLine("<table style='width:100%' border='0' cellpadding='0' cellspacing='0' class='tablestyle'>")
                strHTML.AppendLine("<tr><td colspan='3' class='NoSlots'> Hospital Holiday - " & Holiday_Description & " </td></tr>")
                strHTML.AppendLine("</table>")
            Else
                Dim ConType As String = "N"
                ' The doctor's name and sessions are looked up only when DoctorHaveConsultation
                ' reports a consultation on this date at this hospital.
                Dim hasConsultation As Boolean = DoctorHaveConsultation(Data("Doctor"), curdatedt, Data("Hospital"))
                If hasConsultation = True Then
                    Dim drDoctor() As DataRow
                    Dim objdoctorbll As DoctorBLL = New DoctorBLL
                    Dim dtDoctor As DataTable = objdoctorbll.GetDatatable()
                    ' Doctor details come from the full doctor table filtered by code. If no row
                    ' matches, the title is skipped and ConType keeps "N", which later goes into
                    ' every Book Now link as data-teleconsult.
                    drDoctor = dtDoctor.Select("DoCode='" & FilterLiteral(Data("Doctor").Trim()) & "'")
                    If Not IsNothing(drDoctor) Then
                        If drDoctor.Count > 0 Then
                            DocSpeciality = drDoctor(0)("DocSpeciality").ToString()
                            doc_name = drDoctor(0)("DocName").ToString()
                            ConType = drDoctor(0)("DOC_TELECONSULT").ToString()
                        End If
                    End If
                    ' ProperCase is applied to name and speciality together before the closing
                    ' bracket is added, so "DOCTOR NAME (GENERAL MEDICINE" becomes "Doctor Name
                    ' (General Medicine".
                    If doc_name.Trim().Length > 0 Then
                        strHTML.AppendLine("<div title='Dr. " + StrConv(doc_name.Trim() & " (" + DocSpeciality.Trim(), VbStrConv.ProperCase) + ")' class='ScheduleTitle'>Dr. " & StrConv(doc_name.Trim() & " (" & DocSpeciality.Trim(), VbStrConv.ProperCase) & ") on " & GenFunc.GetDateString(curdatedt, "dd MMMM yyyy, dddd") & "</div>")
                    End If
                    Dim DocSessiondt As DataTable = New PortalUserBLL().GetDoctorSessions(Data("Doctor"), Data("Hospital").Trim())
                    Dim drSessions As DataRow()

                    ' Sessions are kept only where SSC_MHCODE equals the trimmed hospital code.
                    ' With no row left, the whole view is the "Doctor doesn't have Session"
                    ' message.
                    drSessions = DocSessiondt.Select("[SSC_MHCODE]='" & FilterLiteral(Data("Hospital").Trim()) & "'")
                    If Not IsNothing(drSessions) Then
                        If drSessions.Count > 0 Then
                            strHTML.AppendLine("<table style='width:100%' border='0' cellpadding='0' cellspacing='0' class='tablestyle'>")
                            For Each lobj In drSessions
                                ' Leave is checked per session: a leave row for this doctor and
                                ' CS_CODE replaces that session's tokens with "Doctor on Leave",
                                ' while the day's other sessions still list tokens.
                                If dtDoctorLeaveDetail.Rows.Count > 0 Then
                                    Dim dtDoctorLeave = dtDoctorLeaveDetail.Select("[DO_CODE]='" & FilterLiteral(Data("Doctor")) & "' AND [CS_CODE]='" & lobj("CS_CODE") & "'")
                                    If dtDoctorLeave.Count > 0 Then
                                        doctorLeave = True
                                        strDocLeaveComments = dtDoctorLeave(0)("DOC_REMARKS").ToString()
                                    End If
                                End If
                                ' The session heading is written before the leave and capacity
                                ' checks, so every session shows its name even when it offers no
                                ' tokens.
                                If IsDBNull(lobj("CSC_DESC")) = False Then
                                    strHTML.AppendLine("<tr><td colspan='3' class='SchBalance ScheduleTitle'><div class='ScheduleTitle' style='float:left;'>" & lobj("CSC_DESC") & "</div></td></tr>")
                                End If
                                If doctorLeave Then
                                    strHTML.AppendLine(" <tr><td colspan='3' class='NoSlots'>")
                                    strHTML.AppendLine("Doctor on Leave")
                                    strHTML.AppendLine("</td></tr>")
                                    ' doctorLeave is shared across loop passes, so it must be
                                    ' cleared here or every later session would also show as on
                                    ' leave.
                                    doctorLeave = False
                                    Continue For
                                End If
                                ' bookedTokens is the session's appointment count for this date
                                ' and doctor, compared below with the capacity left after blocks.
                                Dim bookedTokens As Integer = New PortalUserBLL().GetAppointmentCountForToken(CStr(lobj("CS_CODE")), curdatedt, Data("Doctor"))
                                Dim dvBlocks As DataRow()
                                Dim strFilter = ""
                                strFilter = "[AB_DoctorCode]='" & FilterLiteral(Data("Doctor")) & "' "
                                strFilter = strFilter & "and [AB_SessionCode]='" & lobj("CS_CODE") & "'"
                                dvBlocks = dtblockingData.Select(strFilter)
                                Dim blockCount = 0
                                If dvBlocks.Count > 0 Then
                                    For Each drblocks In dvBlocks
                                        ' Each block covers APN_FROMTOKEN to APN_TOTOKEN
                                        ' inclusive, so a block from 5 to 8 removes 4 tokens. Val
                                        ' of a null read as an empty string gives 0, so a row with
                                        ' both ends null still counts as 1.
                                        blockCount = blockCount + Val(drblocks("APN_TOTOKEN") & "") - Val(drblocks("APN_FROMTOKEN") & "") + 1
                                    Next
                                End If
                                Dim TotalTokens = If(IsDBNull(lobj("Total")) = True, 0, lobj("Total"))
                                ' Capacity after blocks: with Total 30 and that one block of 4,
                                ' TotalTokens is 26.
                                TotalTokens = TotalTokens - blockCount
                                ' Null web settings read as 0. A webTokens of 0 cannot exceed a
                                ' count, so such a session shows "No Slots Available" whenever it
                                ' still has free capacity.
                                Dim webTokens = If(IsDBNull(lobj("SSN_INETTOKEN")) = True, 0, lobj("SSN_INETTOKEN"))
                                Dim tokenStep = If(IsDBNull(lobj("SSN_ADVSTEP")) = True, 0, lobj("SSN_ADVSTEP"))
                                Dim firstToken = If(IsDBNull(lobj("SSN_INETSTART")) = True, 0, lobj("SSN_INETSTART"))
                                ' UserinToken counts the appointments that the signed-in portal
                                ' user (the Portaluser session value) already holds in this
                                ' session, on this date, with this doctor.
                                Dim UserinToken As Integer = New PortalUserBLL().GetAppointmentCountForUserInToken(CStr(HttpContext.Current.Session("Portaluser")), curdatedt, CStr(lobj("CS_CODE")), Data("Doctor"))
                                ' The day name is a three-letter upper-case invariant name such as
                                ' MON, matched against DOC_NONCON below.
                                Dim dayName = curdatedt.ToString("ddd", System.Globalization.CultureInfo.InvariantCulture).ToUpper()

                                ' When booked tokens already reach capacity, the session gets no
                                ' row beyond its heading, not even a "No Slots Available" message.
                                If bookedTokens < TotalTokens Then
                                    NonCons = If(IsDBNull(lobj("DOC_NONCON")) = True, "", lobj("DOC_NONCON"))
                                    NonCons = StrConv(NonCons, VbStrConv.Uppercase)
                                    ' DOC_NONCON is upper-cased and searched as plain text for the
                                    ' day name, so a value like "MON,THU" marks Monday and
                                    ' Thursday sessions as non consulting. Any substring match
                                    ' counts.
                                    If NonCons.IndexOf(dayName) >= 0 Then
                                        strHTML.AppendLine("<tr>")
                                        strHTML.AppendLine("<td colspan='3' class='NoSlots'> Non Consulting Session </td></tr>")
                                        Continue For
                                    End If
                                    Dim tokensLeft As Integer

                                    ' Once this user holds as many tokens in the session as
                                    ' SSN_INETTOKEN allows, the session shows "No Slots Available"
                                    ' in place of a token list. Otherwise tokensLeft free tokens at most
                                    ' are listed: what the user may still take, and no more than
                                    ' the session has left.
                                    If webTokens > UserinToken Then
                                        ' max1 is free capacity and max2 is the user's remaining
                                        ' web quota; the smaller one wins. With TotalTokens 26,
                                        ' bookedTokens 20, webTokens 10 and UserinToken 2, max1 is
                                        ' 6, max2 is 8, and tokensLeft is 6.
                                        Dim max1 = TotalTokens - bookedTokens
                                        Dim max2 = webTokens - UserinToken
                                        If max1 < max2 Then
                                            max2 = max1
                                        End If
                                        tokensLeft = max2
                                    Else
                                        strHTML.AppendLine("<tr>")
                                        strHTML.AppendLine("<td colspan='3' class='NoSlots'> No Slots Available </td></tr>")
                                        Continue For
                                    End If
                                    j = 0
                                    ' Starts one step below SSN_INETSTART because the loop adds
                                    ' the step before its first use. With start 10 and step 2,
                                    ' tokens 10, 12, 14 and so on are offered, at most SSN_INETTOKEN of
                                    ' them in all.
                                    tokenNo = firstToken - tokenStep
                                    ' SSN_INETTOKEN token numbers are visited, the step setting
                                    ' which ones, until tokensLeft free tokens are listed.
                                    Do While j < webTokens AndAlso tokensLeft > 0
                                        tokenNo = tokenNo + tokenStep
                                        j = j + 1
                                        Dim strtappfilter = ""
                                        ' Looks for a non-cancelled appointment on this exact
                                        ' token in the day's appointment table; any match makes
                                        ' the token unavailable.
                                        strtappfilter = "[apbk_doctorcode]='" & FilterLiteral(Data("Doctor")) & "' and  [apbk_appcancel]='N' and "
                                        strtappfilter = strtappfilter & " [APBK_SESSIONCODE]='" & lobj("cs_code") & "' and [APBK_APPTOKEN]=" & tokenNo
                                        Dim drdocapp As DataRow()
                                        drdocapp = apptData.Select(strtappfilter)
                                        Dim appTime1 As String = ""
                                        If drdocapp.Count > 0 Then
                                            If Not IsDBNull(drdocapp(0)("ApBk_PtNo")) Then
                                                ' A taken token is never offered. It shows as "You
                                                ' Have Booked" only when its patient number equals
                                                ' Data("Patient"), and is otherwise skipped without
                                                ' a row. Either way tokensLeft is not reduced, but j
                                                ' has already advanced, so taken tokens use up part
                                                ' of the SSN_INETTOKEN range.
                                                If drdocapp(0)("ApBk_PtNo") = Data("Patient") Then

                                                    bookedStyle = " style='padding:0em;'"
                                                    slot_slot = "slot_box_text_2"
                                                    strHTML.AppendLine("<tr>")
                                                    strHTML.AppendLine("<td class='SchBalance' style='width:30%;'> <div style='width:40%;padding:0px;text-align:center;' class='css_slot'>Token " & tokenNo & "</div></td>")
                                                    strHTML.AppendLine("<td class='SchBalance' style='width:40%;'> ")
                                                    strHTML.AppendLine("<div class='" & slot_slot & "'  " & bookedStyle & ">")
                                                    strHTML.AppendLine("<div class='SelfApp css_slot' style='text-align:center;'>You Have Booked</div>")
                                                    strHTML.AppendLine("</td>")
                                                    strHTML.AppendLine("<td class='SchBalance' style='width:30%;'></td> ")
                                                    strHTML.AppendLine("</tr>")
                                                End If
                                                Continue Do
                                            End If
                                            Continue Do
                                        End If
                                        ' A null SSN_DURATION counts as 1 minute per token.
                                        Dim PerTokenTime2 = If(IsDBNull(lobj("SSN_DURATION")) = True, 1, lobj("SSN_DURATION"))

                                        ' The start comes from DOD_CON_STARTDT when set, else from
                                        ' CSN_STIME. It is parsed again into StartTime for each
                                        ' token, so the offsets below do not add up across
                                        ' iterations.
                                        If Not IsDBNull(lobj("DOD_CON_STARTDT")) Then
                                            appTime1 = GenFunc.GetDateString(lobj("DOD_CON_STARTDT"), "dd/MM/yyyy hh:mm tt")
                                        ElseIf Not IsDBNull(lobj("CSN_STIME")) Then
                                            appTime1 = GenFunc.GetDateString(lobj("CSN_STIME"), "dd/MM/yyyy hh:mm tt")
                                        End If
                                        GenFunc.ConvertToDate(appTime1, StartTime, "dd/MM/yyyy hh:mm tt")
                                        If PerTokenTime2 <> 0 Then
                                            ' The offset uses the token number, not the token's
                                            ' place in the list. With a 09:00 start and 10-minute
                                            ' tokens, token 4 shows 09:30 even if tokens 1 to 3
                                            ' were skipped. A duration of 0 leaves every token at
                                            ' the start time.
                                            Dim minutes = PerTokenTime2 * (tokenNo - 1)
                                            Dim StartTime2 = StartTime.AddMinutes(minutes)
                                            StartTime = StartTime2
                                        End If
                                        slotAttributes = ""
                                        slot_slot = "slot_box_text_2"
                                        strHTML.AppendLine("<tr>")
                                        ' The hidden div built from these attributes carries the
                                        ' slot's date, HTML-encoded doctor code, mode, session,
                                        ' token and display time. Its id joins divSlot, the
                                        ' yyyyMMdd date, the session code and the token number.
                                        slotAttributes = "data-date='" & curdatedt.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) + "'"
                                        slotAttributes = slotAttributes + " data-doc='" & HttpUtility.HtmlEncode(Data("Doctor")) & "'"
                                        Dim PortalAdvType As String = "F"
                                        ' data-mode is "S" when the session steps through tokens
                                        ' (tokenStep above 0) and "F" otherwise.
                                        If tokenStep > 0 Then
                                            PortalAdvType = "S"
                                        End If
                                        slotAttributes = slotAttributes & " data-mode='" + PortalAdvType + "'"
                                        slotAttributes = slotAttributes + " data-session='" & lobj("CS_CODE") & "'"
                                        slotAttributes = slotAttributes + " data-token='" & tokenNo & "'"
                                        slotAttributes = slotAttributes + " id='divSlot" & curdatedt.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & lobj("cs_code") & tokenNo & "'"
                                        ' data-slot uses the same 24-hour or hh:mm tt choice as
                                        ' the visible time cell below, so both always show the
                                        ' same time.
                                        If TimeFormatCAS.Equals("24") Then
                                            slotAttributes = slotAttributes & " data-slot='" & StartTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) + "'"
                                        Else
                                            slotAttributes = slotAttributes & " data-slot='" & StartTime.ToString("hh:mm tt", System.Globalization.CultureInfo.InvariantCulture) + "'"

                                        End If
                                        strHTML.AppendLine("<td class='SchBalance' style='width:30%;'> <div style='width:40%;padding:0px;text-align:center;' class='css_slot'>Token " & tokenNo & "</div></td>")

                                        If TimeFormatCAS.Equals("24") Then

                                            strHTML.AppendLine("<td class='SchBalance' style='width:40%;text-align:center;'>  <span class='AppTime'>" & StartTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "</span></td> ")
                                        Else
                                            strHTML.AppendLine("<td class='SchBalance' style='width:40%;text-align:center;'> <span class='AppTime'>" & StartTime.ToString("hh:mm tt", System.Globalization.CultureInfo.InvariantCulture) & "</span></td> ")
                                        End If
                                        strHTML.AppendLine("<td class='SchBalance' style='width:30%;'>")
                                        slot_slot = "slot_box_text_2"
                                        strHTML.AppendLine("<div class='" & slot_slot & "'  " & slotAttributes & " style='display:none;'></div>")

                                        ' The Book Now link carries ConType: the doctor's
                                        ' DOC_TELECONSULT value, or "N" when no doctor row was
                                        ' found.
                                        strHTML.AppendLine("<div id='ios-arrow-left' ><a href='#' class='BookNow' data-teleconsult='" + ConType + "' >Book Now</a></div></td>")
                                        strHTML.AppendLine("</tr>")
                                        ' Only an offered token reduces tokensLeft. The loop ends
                                        ' after tokensLeft offers or after webTokens visits,
                                        ' whichever comes first.
                                        tokensLeft = tokensLeft - 1
                                    Loop
                                End If
                            Next
                            strHTML.AppendLine("</table>")
                        Else
                            strHTML.AppendLine("<table style='width:100%' border='0' cellpadding='0' cellspacing='0' class='tablestyle'>")
                            strHTML.AppendLine("<tr><td colspan='3' class='NoSlots'> Doctor doesn't have Session </td></tr>")
                            strHTML.AppendLine("</table>")
                        End If
                    End If
                Else
                    strHTML.AppendLine("<table style='width:100%' border='0' cellpadding='0' cellspacing='0' class='tablestyle'>")
                    strHTML.AppendLine("<tr><td colspan='3' class='NoSlots'> Doctor doesn't have Consultation </td></tr>")
                    strHTML.AppendLine("</table>")
                End If
            End If
            Return strHTML.ToString
        Catch ex As Exception
            ' Logs the method name, the message and the raw request URL, then rethrows with Throw
            ' so the original stack trace reaches the caller.
            GenFunc.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod.Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Shows the photo of the patient picked in cmbPatient in both imgPhoto and imgPhot, and only
    ''' while the PortalPatient session value is non-blank. It reads Rows(0) directly, so
    ''' GetPatientById must return at least one row for that patient.
    ''' </summary>
    Private Sub LoadPatientPhoto()

        Dim patientBLL As PatientBLL
        Dim dtPatient As DataTable
        Dim hospitalSettings As HospitalSettingsDto
        Dim Settingsbll As New SettingsBLL
        hospitalSettings = Settingsbll.GetHospitalSettings


        If Session("PortalPatient").ToString().Trim().Length > 0 Then
            patientBLL = New PatientBLL
            dtPatient = patientBLL.GetPatientById(cmbPatient.SelectedValue)
            If Not IsDBNull(dtPatient.Rows(0)("PatientPhoto")) Then
                ' The server-side Src uses WebImagePath with slashes turned into backslashes,
                ' while the script below sets the same two images with the forward-slash path.
                imgPhoto.Src = hospitalSettings.WebImagePath.Replace("/", "\") + "\PatientPhoto\" & dtPatient.Rows(0)("PatientPhoto")
                imgPhot.Src = hospitalSettings.WebImagePath.Replace("/", "\") + "\PatientPhoto\" & dtPatient.Rows(0)("PatientPhoto")
                Me._genFun.RunScript(Me, "$('#imgPhoto,#imgPhot').attr('src','" + hospitalSettings.WebImagePath & "/PatientPhoto/" & dtPatient.Rows(0)("PatientPhoto") & "');", False)
            End If
        End If

    End Sub

End Class
