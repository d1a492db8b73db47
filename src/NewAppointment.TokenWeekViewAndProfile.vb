' Builds a patient portal week view of a doctor's free appointment tokens as an HTML string, and
' loads the selected doctor's photo, profile and specialty into the page. The page method
' AppWeek_Token_View takes the client's date, page offset, doctor and hospital from Data. It pulls
' bookings, leave, holidays and session token settings from the business layer, then walks seven
' days. Each day becomes a column that shows either a reason it has no slots or one clickable box
' per free token. The session values HoCode and Portaluser are read during rendering. The profile
' path runs from the server-side click handler through loadprofile, which fills page controls
' before client script shows or hides the profile area.
#Region "Namespace"
Imports System.Web.Services
Imports System.Configuration
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
#End Region
Partial Public Class PPortal_NewAppointment
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' As a page method this is called from client script and returns markup. Data is read for
    ''' Date, CurPage, Doctor and Hospital with no check that the keys exist.
    ''' </summary>
    <WebMethod()>
    Private Shared Function AppWeek_Token_View(ByVal Data As Dictionary(Of String, String), ByVal TimeFormatCAS As String) As String

        Dim genFun As New GenFunction, renderString As String, curDate As DateTime, bookingLimit As DateTime
        Try
            ' The same input date seeds both the displayed week start and the booking cut-off, so
            ' the cut-off counts from the requested date rather than from the paged week. A date
            ' that fails the dd/MM/yyyy parse falls back to today in both places.
            If Not genFun.ConvertToDate(Data("Date"), curDate, "dd/MM/yyyy") Then
                curDate = Date.Today
            End If
            If Not genFun.ConvertToDate(Data("Date"), bookingLimit, "dd/MM/yyyy") Then
                bookingLimit = Date.Today
            End If
            ' Val turns a non-numeric CurPage into 0.
            Dim curPage As Integer = Val(Data("CurPage").Trim())
            Dim NoOfUnits As Integer = 6
            ' Each page moves by seven days (NoOfUnits + 1), and negative pages move back. For
            ' example, page 2 from the 1st of a month starts the week on the 15th.
            curDate = curDate.AddDays(curPage * (NoOfUnits + 1))
            Dim dtbparameter As DataTable
            ' The maximum future days come from the first row of the advance booking parameters
            ' for the session's HoCode. A missing table, no rows or a DBNull value leave it at 0,
            ' which puts the cut-off on the requested date itself. Day 0 of page 0 then already
            ' fails the limit check, so only "No Schedule Found" is rendered.
            dtbparameter = New PortalUserBLL().GetAdvanceBookingParameter(HttpContext.Current.Session("HoCode"))
            Dim maxbookingdays As Integer = 0

            If Not IsNothing(dtbparameter) AndAlso dtbparameter.Rows.Count > 0 Then
                If Not IsDBNull(dtbparameter.Rows(0)("MHN_MAXFUTUREAPPOINTDAYS")) Then
                    maxbookingdays = dtbparameter.Rows(0)("MHN_MAXFUTUREAPPOINTDAYS")
                End If
            End If

            ' Example: a 30-day limit from the 10th of a 31-day month puts the cut-off on the 9th
            ' of the next month, and days on or after it are not rendered.
            bookingLimit = bookingLimit.AddDays(maxbookingdays)

            Dim appCnt As Integer = 0

            Dim i, tokenNum As Integer, tbl As DataTable
            Dim tblApp As DataTable
            Dim tblBlock As DataTable
            Dim holidayDt As DataTable
            Dim holidayText = ""
            Dim objDoctorSchedule As New ScheduleBLL()
            Dim objHospital As New HospitalBLL(), objHospCriteria As New Criteria, objHospitalDto As New HospitalDto
            objHospitalDto = objHospital.Retrieve(objHospCriteria)(0)
            tbl = New DataTable
            Dim objDoctorAppointment As New AppointmentBLL()
            Dim sb As New System.Text.StringBuilder
            Dim objAppBlock As New AppBlockBLL()
            tblBlock = New DataTable
            tblApp = New DataTable
            Dim withinLimit As Boolean = True
            Dim isdoctorleave As Boolean = False
            Dim DOC_REMARKS = ""
            Dim DOC_SPECIALITY As String = ""
            Dim DOC_NAME As String = ""
            Dim nonConsultDays = ""
            Dim isHoliday As Boolean = False

            ' These loads cover the inclusive window from curDate to curDate plus six days; tblApp
            ' is what later shows which tokens are taken.
            tbl = objDoctorSchedule.GetScheduleForDoctor(Data("Doctor"), curDate, curDate.AddDays(NoOfUnits), Data("Hospital").Trim())
            tblApp = objDoctorAppointment.GetAppointmentAsDt(Data("Doctor"), curDate, curDate.AddDays(NoOfUnits), Data("Hospital").Trim())
            tblBlock = objAppBlock.GetAppSlotBlockingForDoctor(Data("Hospital").Trim(), Data("Doctor"), curDate, curDate.AddDays(NoOfUnits))

            ' Holidays are loaded once for the hospital and then filtered per day below.
            holidayDt = New AppointmentBLL().GetHospitalHolidays(Data("Hospital").Trim())
            sb.Append("<div style='width:100%; overflow:visible'>")

            For i = 0 To NoOfUnits
                ' Hitting the cut-off ends the whole week, not just this day. Clearing withinLimit
                ' makes "No Schedule Found" follow the days already rendered.
                If curDate.AddDays(i) >= bookingLimit Then
                    withinLimit = False
                    Exit For
                End If
                ' Each of the seven columns gets Int(100/7) - 0.5 = 13.5% width plus a 0.3% left
                ' margin, so the row of columns stays under 100%.
                sb.AppendLine("<div class='divDocOuter' style='width:" & (Int(100 / (NoOfUnits + 1)) - 0.5) & "%;float:left;margin-left:0.3%;border-right: 2px solid white;'>")
                sb.AppendLine("<div  class='ScheduleTitle' style=''>" & curDate.AddDays(i).ToString("dddd<br/>dd MMM yyyy", Globalization.CultureInfo.InvariantCulture) & "</div>")
                ' DocDiv ids run DocDiv1 to DocDiv7 in day order.
                sb.AppendLine("    <div class='DocDiv' id='DocDiv" & (i + 1) & "' style='margin-left:0%;'>")
                Dim leaveDt As DataTable
                ' Leave is fetched per day and matched per session below, so a doctor can be on
                ' leave for one session and still bookable in another.
                leaveDt = New AppointmentBLL().GetDoctorsLeaveFortheDay(Data("Doctor"), curDate.AddDays(i), Data("Hospital").Trim())
                Dim hosholiday() As DataRow
                ' A holiday takes precedence over every doctor check for that day. Its description
                ' is shown, or left blank when HOC_DESC is DBNull.
                hosholiday = holidayDt.Select("[HOD_DATE]='" & curDate.AddDays(i) & "'")
                If (hosholiday.Count > 0) Then
                    isHoliday = True
                    holidayText = If(Not IsDBNull((hosholiday(0)("HOC_DESC"))), hosholiday(0)("HOC_DESC"), "")
                Else
                    isHoliday = False
                End If
                ' Tele stays N unless the doctor row is found, and is copied into every free
                ' slot's data-teleconsult.
                Dim Tele As String = "N"
                If isHoliday = True Then
                    sb.AppendLine("<table style='width:100%' border='0' cellpadding='0' cellspacing='0' class='tablestyle'>")
                    sb.AppendLine("<tr><td colspan='3' class='NoSlots'>Hospital Holiday - " & holidayText & " </td></tr>")
                    sb.AppendLine("</table>")

                    isHoliday = True
                Else
                    ' The day's content is decided in this order: holiday, no consultation, no
                    ' session at this hospital, then per session leave, non-consulting weekday,
                    ' full session and finally free tokens.
                    If DoctorHaveConsultation(Data("Doctor"), curDate.AddDays(i), Data("Hospital")) Then
                        Dim doctorDt As DataTable
                        doctorDt = New DoctorBLL().GetDatatable("", "", "", "")
                        Dim doctordr() As DataRow
                        ' Doctor details come from the full doctor list filtered by code. When no
                        ' row matches, the values found for an earlier day are kept.
                        doctordr = doctorDt.Select("DoCode='" & FilterLiteral(Data("Doctor").Trim()) & "'")
                        If Not IsNothing(doctordr) Then
                            If doctordr.Count > 0 Then
                                DOC_SPECIALITY = doctordr(0)("DocSpeciality").ToString()
                                DOC_NAME = doctordr(0)("DocName").ToString()
                                Tele = doctordr(0)("DOC_TELECONSULT").ToString()
                            End If
                        End If
                        Dim Docsessiondt As DataTable = New PortalUserBLL().GetDoctorSessions(Data("Doctor"), Data("Hospital").Trim())
                        ' Only sessions whose SSC_MHCODE equals the requested hospital are listed.
                        ' Each row carries the token settings of one session.
                        Dim DocSessiondr() As DataRow = Docsessiondt.Select("[SSC_MHCODE]='" & FilterLiteral(Data("Hospital").Trim()) & "'")
                        If Not IsNothing(DocSessiondr) Then
                            If DocSessiondr.Count > 0 Then
                                For Each row As DataRow In DocSessiondr
                                    If leaveDt.Rows.Count > 0 Then
                                        ' The filter matches both doctor and session code, so
                                        ' leave recorded for another session on the same day does
                                        ' not block this one.
                                        Dim leaveDr() As DataRow = leaveDt.Select(("[DO_CODE]='" & FilterLiteral(Data("Doctor")) + "' AND [CS_CODE]='") & FilterLiteral(row.Item("CS_CODE").ToString()) & "'")
                                        If leaveDr.Count > 0 Then
                                            isdoctorleave = True
                                            DOC_REMARKS = leaveDr(0)("DOC_REMARKS").ToString()
                                        End If
                                    End If
                                    ' isdoctorleave is declared outside both loops, so it is reset
                                    ' right after use; otherwise one leave would mark every later
                                    ' session and day as leave.
                                    If isdoctorleave = True Then
                                        sb.AppendLine(" <div class='NoSlots' style=''>")
                                        sb.AppendLine("Doctor on Leave")
                                        sb.AppendLine("</div>")
                                        sb.AppendLine("<div class='Session' style='margin-top: 4px;' >" & row.Item("CSC_DESC") & "</div>")
                                        isdoctorleave = False
                                        Continue For
                                    End If
                                    ' tokencount is the number of bookings already held in this
                                    ' session on this day. userTokens is how many of those belong
                                    ' to the logged-in portal user.
                                    Dim tokencount As Integer = New PortalUserBLL().GetAppointmentCountForToken(row.Item("CS_CODE"), curDate.AddDays(i), Data("Doctor"))
                                    ' DBNull settings become 0. A total of 0 makes the
                                    ' full-session check below skip the session silently, and a
                                    ' web quota of 0 leads to "No Slots Available".
                                    Dim totalTokens = IIf(IsDBNull(row.Item("Total")), 0, row.Item("Total"))
                                    Dim webTokens = IIf(IsDBNull(row.Item("SSN_INETTOKEN")), 0, row.Item("SSN_INETTOKEN"))
                                    Dim TokenAdvStep = IIf(IsDBNull(row.Item("SSN_ADVSTEP")), 0, row.Item("SSN_ADVSTEP"))
                                    Dim SSN_INETSTART = IIf(IsDBNull(row.Item("SSN_INETSTART")), 0, row.Item("SSN_INETSTART"))
                                    Dim userTokens As Integer = New PortalUserBLL().GetAppointmentCountForUserInToken(HttpContext.Current.Session("Portaluser"), curDate.AddDays(i), row.Item("CS_CODE"), Data("Doctor"))

                                    ' The invariant three-letter day name, uppercased (e.g. MON),
                                    ' is searched as a substring of DOC_NONCON. A list such as
                                    ' sat,sun therefore marks a Sunday session as non-consulting.
                                    Dim strWeekName = curDate.AddDays(i).ToString("ddd", Globalization.CultureInfo.InvariantCulture).ToUpper()
                                    nonConsultDays = If(IsDBNull(row.Item("DOC_NONCON")), "", row.Item("DOC_NONCON"))
                                    nonConsultDays = StrConv(nonConsultDays, VbStrConv.Uppercase)

                                    If nonConsultDays.IndexOf(strWeekName) >= 0 Then
                                        sb.AppendLine(" <div class='NoSlots' style=''>")
                                        sb.AppendLine(" Non Consulting Session ")
                                        sb.AppendLine("</div>")

                                        Continue For
                                    End If

                                    ' A session with no capacity left is skipped with no message.
                                    If tokencount >= totalTokens Then
                                        Continue For
                                    End If

                                    nonConsultDays = If(IsDBNull(row.Item("DOC_NONCON")), "", row.Item("DOC_NONCON"))
                                    nonConsultDays = StrConv(nonConsultDays, VbStrConv.Uppercase)
                                    If nonConsultDays.IndexOf(strWeekName) >= 0 Then
                                        sb.AppendLine("<tr>")
                                        sb.AppendLine("<td colspan='3' class='NoSlots'> Non Consulting Session </td></tr>")
                                    Else


                                        ' appCnt is how many free tokens to list: the web quota
                                        ' left after the user's own bookings, capped by the
                                        ' session's remaining capacity. Example: web 5, user 1,
                                        ' total 20 and booked 18 give min(4, 2) = 2.
                                        If webTokens > userTokens Then
                                            appCnt = webTokens - userTokens
                                            If (totalTokens - tokencount) < appCnt Then
                                                appCnt = (totalTokens - tokencount)
                                            End If
                                        Else

                                            sb.AppendLine("<div class='NoSlots'> No Slots Available </div>")
                                            appCnt = 0
                                        End If

                                        Dim tokenC As Integer = 0
                                        ' The counter starts one step below SSN_INETSTART, so the
                                        ' first increment lands on it. For example, start 11, step
                                        ' 2 and SSN_INETTOKEN 4 give tokens 11, 13, 15 and 17. A
                                        ' step of 0 repeats the start token every time. No more than
                                        ' appCnt free tokens are listed.
                                        tokenNum = SSN_INETSTART - TokenAdvStep
                                        ' tokenC counts every token checked, booked or free, so at
                                        ' most SSN_INETTOKEN token numbers are looked at. appCnt
                                        ' falls only when a free token is emitted, so booked
                                        ' tokens are passed over without using up the listing
                                        ' count.
                                        While (tokenC < webTokens) AndAlso appCnt > 0
                                            tokenNum += TokenAdvStep
                                            tokenC = tokenC + 1

                                            Dim docAppFilter As String = ""

                                            ' A token counts as taken only when tblApp holds an
                                            ' uncancelled booking for this doctor, session, token
                                            ' number and date.
                                            docAppFilter = String.Concat("[apbk_doctorcode]='", FilterLiteral(Data("Doctor")), "' and  [apbk_appcancel]='N' and ")
                                            docAppFilter = String.Concat(docAppFilter, " [APBK_SESSIONCODE]='", FilterLiteral(row.Item("cs_code").ToString()), "' and [APBK_APPTOKEN]=", tokenNum)
                                            docAppFilter = String.Concat(docAppFilter, " AND [APBK_CAPPDATE]='", curDate.AddDays(i).ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture), "'")
                                            Dim docAppDr() As DataRow = tblApp.Select(docAppFilter)
                                            Dim appCls As String
                                            ' Taken tokens produce no markup.
                                            If docAppDr.Count > 0 Then
                                            Else
                                                ' A null duration defaults to 1 minute per token.
                                                Dim intDocAppDuration = If(IsDBNull(row("SSN_DURATION")), 1, row("SSN_DURATION"))

                                                Dim strSTime = ""
                                                ' The session start is DOD_CON_STARTDT when present,
                                                ' otherwise CSN_STIME. It is formatted to text and
                                                ' then parsed back into docStartDate.
                                                If Not IsDBNull(row("DOD_CON_STARTDT")) Then
                                                    strSTime = genFun.GetDateString(row("DOD_CON_STARTDT"), "dd/MM/yyyy hh:mm tt")
                                                ElseIf Not IsDBNull(row("CSN_STIME")) Then
                                                    strSTime = genFun.GetDateString(row("CSN_STIME"), "dd/MM/yyyy hh:mm tt")
                                                End If
                                                Dim docStartDate As DateTime
                                                genFun.ConvertToDate(strSTime, docStartDate, "dd/MM/yyyy hh:mm tt")
                                                Dim appStartTime As DateTime
                                                ' Token times are spaced evenly from the session
                                                ' start: a start of 09:00, a duration of 10 and
                                                ' token 4 give 09:30. With a duration of 0,
                                                ' appStartTime keeps the DateTime default.
                                                If intDocAppDuration <> 0 Then
                                                    appStartTime = docStartDate.AddMinutes((tokenNum - 1) * intDocAppDuration)
                                                End If
                                                appCls = "FreeWeekSlot slot_box_text_2 BookNow"
                                                sb.AppendLine("<tr>")
                                                ' strSTime is reused here to build the attribute
                                                ' string the client reads when booking: date,
                                                ' doctor, mode, session, token, teleconsult flag and
                                                ' slot time.
                                                strSTime = "data-date='" & curDate.AddDays(i).ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture) & "'"
                                                strSTime = strSTime & " data-doc='" & HttpUtility.HtmlEncode(Data("Doctor")) & "'"
                                                strSTime = strSTime & " data-mode='" & "F'"
                                                strSTime = strSTime & " data-session='" & row.Item("CS_CODE") & "'"
                                                strSTime = strSTime & " data-token='" & tokenNum & "'"
                                                strSTime = strSTime & " data-teleconsult='" & Tele & "'"
                                                ' The id joins the day as yyyyMMdd, the session code
                                                ' and the token number, so each free slot's id
                                                ' carries its day, session and token.
                                                strSTime = strSTime & " id='" & "divSlot" & curDate.AddDays(i).ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & row.Item("cs_code") & tokenNum & "'"
                                                ' A TimeFormatCAS of exactly "24" selects HH:mm; any
                                                ' other value gives 12-hour hh:mm tt. The same
                                                ' choice is repeated for the visible time below.
                                                If (TimeFormatCAS.Equals("24")) Then
                                                    strSTime = strSTime & " data-slot='" & appStartTime.ToString("HH:mm", Globalization.CultureInfo.InvariantCulture) & "'"
                                                Else
                                                    strSTime = strSTime & " data-slot='" & appStartTime.ToString("hh:mm tt", Globalization.CultureInfo.InvariantCulture) & "'"
                                                End If


                                                sb.AppendLine("<div class='SchedDiv'>")
                                                If (TimeFormatCAS.Equals("24")) Then
                                                    sb.AppendLine("<div class='" & appCls & "'  " & strSTime & "><b>" & tokenNum & "</b><span class='AppTime'> / " & appStartTime.ToString("HH:mm", Globalization.CultureInfo.InvariantCulture) & "</span></div>")
                                                Else
                                                    sb.AppendLine("<div class='" & appCls & "'  " & strSTime & "><b>" & tokenNum & "</b><span class='AppTime'> / " & appStartTime.ToString("hh:mm tt", Globalization.CultureInfo.InvariantCulture) & "</span></div>")
                                                End If
                                                sb.AppendLine("<div class='Session' style='margin-top: 4px;' >" & row.Item("CSC_DESC") & "</div>")
                                                sb.AppendLine("</div>")
                                                sb.AppendLine("</tr>")
                                                ' Only emitted free tokens reduce appCnt, which ends
                                                ' the loop once the allowed number is listed.
                                                appCnt -= 1
                                            End If

                                        End While

                                    End If

                                Next





                            Else ''Doctor doesn't have Session
                                sb.AppendLine("<table style='width:100%' border='0' cellpadding='0' cellspacing='0' class='tablestyle'>")
                                sb.AppendLine("<tr><td colspan='3' class='NoSlots' > Doctor doesn't have Session </td></tr>")
                                sb.AppendLine("</table>")
                            End If
                        End If
                    Else
                        sb.AppendLine("<table style='width:100%' border='0' cellpadding='0' cellspacing='0' class='tablestyle'>")
                        sb.AppendLine("<tr><td colspan='3' class='NoSlots'> Doctor doesn't have Consultation </td></tr>")
                        sb.AppendLine("</table>")
                    End If
                End If

                sb.AppendLine("</div>")
                sb.AppendLine("</div>")
            Next

            ' When the cut-off stopped the loop, this message follows the columns already
            ' rendered.
            If Not withinLimit Then
                sb.AppendLine("<div class='NoSlots' style='width:90%'> No Schedule Found </div>")
            End If
            sb.AppendLine("</div>")
            ' The hidden txtCurDate returns the paged week start, not the requested date, to the
            ' page.
            sb.AppendLine("<input type='hidden' id='txtCurDate' value='" & curDate.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture) & "'/>")
            renderString = sb.ToString()
        Catch ex As Exception
            ' Any failure is logged and thrown on, so the page method fails.
            genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Throw
        End Try

        Return renderString



    End Function


    Protected Sub btnloaddrdata_ServerClick(sender As Object, e As EventArgs) Handles btnloaddrdata.ServerClick
        Try
            ' Index 0 is treated as no doctor selected, so the name, photo and profile are cleared
            ' and the profile area is hidden.
            If cmbDoctor.SelectedIndex > 0 Then
                loadprofile(cmbDoctor.SelectedValue)
                docname.Style.Remove("display")
                ' RunScript emits jQuery that shows the profile area and the week view button once
                ' the postback returns.
                _genFun.RunScript(Me, "$('#divShowDocProfile,#btnweekview').show();", True)
            Else
                docname.InnerText = ""
                docname.Style.Add("display", "none")
                txtprofile.InnerHtml = ""
                btnclptnt.Src = "img/nophoto.png"
                _genFun.RunScript(Me, "$('#divShowDocProfile,#btnweekview').hide();", True)
            End If
        Catch ex As Exception
            ' Errors are logged and not rethrown, so a failed load leaves the controls as far as
            ' they got.
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Fills the name, photo, profile HTML and hidden specialty from the combo's current selection;
    ''' the rows are looked up by cmbDoctor.SelectedValue.
    ''' </summary>
    Private Sub loadprofile(ByVal docode As String)
        docname.InnerText = cmbDoctor.SelectedItem.ToString()
        Dim dt As DataTable
        Dim settingsDto As New HospitalSettingsDto()
        Dim settings As New SettingsBLL()
        Dim dataFolder As String, savePath As String, docpath As String
        Dim ftppath As String
        Dim localfolder As String = ""
        settingsDto = settings.GetHospitalSettings()
        ftppath = settingsDto.FtpImagePath
        localfolder = settingsDto.WebImagePath
        ' A missing or empty PatientFileFolder setting gives /PatientDocs/; any other value is
        ' wrapped in slashes, so Docs becomes /Docs/.
        dataFolder = ConfigurationManager.AppSettings("PatientFileFolder")
        If IsNothing(dataFolder) Then
            dataFolder = "/PatientDocs/"
        ElseIf String.IsNullOrEmpty(dataFolder) Then
            dataFolder = "/PatientDocs/"
        Else
            dataFolder = "/" & dataFolder & "/"
        End If

        docpath = dataFolder & "/PPImages/"

        ' The image root from GetImagePath replaces the value read from hospital settings above.
        localfolder = New PortalUserBLL().GetImagePath("PatientApp")
        ' Trailing slashes are trimmed before the join so the separator comes from the added "/".
        localfolder = localfolder.TrimEnd("/"c)
        savePath = localfolder & "/" & docpath

        ' Each row overwrites the controls, so with several rows the last one's values show. With
        ' no rows, the controls keep their previous contents.
        dt = New PortalUserBLL().GetUploadedData(cmbDoctor.SelectedValue)
        If dt.Rows.Count > 0 Then
            For Each dr As DataRow In dt.Rows
                If Not IsDBNull(dr("doc_imagepath")) Then
                    ' The photo URL is savePath followed by the stored file name; a DBNull name
                    ' falls back to the placeholder image.
                    btnclptnt.Src = savePath & dr("doc_imagepath")
                Else
                    btnclptnt.Src = "img/nophoto.png"
                End If
                If Not IsDBNull(dr("doc_profile")) Then
                    ' doc_profile is assigned as InnerHtml, so stored markup is rendered as HTML.
                    txtprofile.InnerHtml = dr("doc_profile")
                Else
                    txtprofile.InnerHtml = ""
                End If
                If Not IsDBNull(dr("SPC_DESC")) Then
                    hidspeciality.Value = dr("SPC_DESC")
                Else
                    hidspeciality.Value = ""
                End If

            Next
        End If
    End Sub

    Protected Sub btnPay_ServerClick(sender As Object, e As EventArgs) Handles btnPay.ServerClick
        Try

        Catch ex As Exception

        End Try
    End Sub
End Class
