' Builds one HTML string, returned by a page method, that shows a doctor's appointment slots for
' seven days starting at a paged date. The doctor's schedules, existing appointments and slot
' blocks for the whole week, plus the hospital's holidays, are loaded once and then filtered in
' memory for each day and slot time. Each day column holds a holiday notice, a message, or a run
' of slot boxes walked from each schedule's start to its end. Leave, blocks and breaks jump ahead
' by whole slots, the patient's own booking is marked, and free slots carry data attributes for
' booking. A hidden field returns the week's first date to the page.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Script.Services
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Services

Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core

Partial Class PPortal_NewAppointment
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Data must hold Date (dd/MM/yyyy), CurPage, Doctor, Hospital and Patient; a missing key
    ''' throws, and the handler below logs and rethrows it. TimeFormatCAS equal to "24" shows times
    ''' as HH:mm; anything else shows 12-hour times with AM/PM. The session supplies HoCode,
    ''' PortalUser and GraceDays.
    ''' </summary>
    <WebMethod()>
    Private Shared Function AppWeekView(ByVal Data As Dictionary(Of String, String), ByVal TimeFormatCAS As String) As String

        Dim _responseMessage As String

        Dim hospital As HospitalDto
        Dim hospitalBll As New HospitalBLL
        Dim hospitalCriteria As New Criteria
        Dim genFun As New GenFunction

        Dim schedule As ScheduleBLL = New ScheduleBLL
        Dim appCls As AppointmentBLL = New AppointmentBLL
        Dim blockingCls As New AppBlockBLL

        Dim dtSch As New DataTable
        Dim dtApp As New DataTable
        Dim dtBlock As New DataTable

        Dim vSB As New System.Text.StringBuilder()

        ' TokenNo numbers slot positions within one day. It restarts each day and also moves past
        ' the slots that blocks and breaks cover, so later tokens still count those slots.
        Dim TokenNo As Integer = 1
        Dim SlotTime As DateTime
        ' RowSpan is how many slot lengths the next step of the slot walk jumps; 1 means a single
        ' slot.
        Dim RowSpan As Integer
        Dim SlotFound As Boolean = False
        Dim SlotFound_ForAnyDoc As Boolean = False
        Dim NoSchApp As Boolean = False
        Dim withinLimit As Boolean = True
        Dim Sch_OnHoliday As Boolean = False
        Dim holidayText As String = ""
        ' slots is the last day offset, so a week runs over offsets 0 to 6, seven days.
        Dim slots As Integer = 6
        Dim start As Integer = 0
        Dim maxBookingDays As Integer = 0
        Dim DocOnLeave As Boolean = False
        Dim LeaveReason As String = ""
        Dim DateDif As Integer
        Dim curHospitalCriteria As New Criteria
        Dim SchDate As Date
        Try

            ' An unparsable date falls back to today before paging is applied.
            If genFun.ConvertToDate(Data("Date"), SchDate, "dd/MM/yyyy") = False Then
                SchDate = Date.Today
            End If
            ' CurPage pages by whole weeks: page 2 moves the start 2 × 7 = 14 days past the parsed
            ' date. The text is converted implicitly to Integer, so a non-numeric page throws.
            start = Data("CurPage").ToString()
            SchDate = SchDate.AddDays(start * (slots + 1))


            '' Getsd the future getting max,min days
            Dim objBll As New Cylaza.Mediware.CAS.Domain.PortalUserBLL()
            ' The booking horizon is looked up by the hospital code held in the session, and only
            ' the first row's value is used.
            Dim advanceBookingDt As DataTable = objBll.GetAdvanceBookingParameter(HttpContext.Current.Session("HoCode"))
            If Not IsNothing(advanceBookingDt) AndAlso advanceBookingDt.Rows.Count > 0 Then
                If Not (IsDBNull(advanceBookingDt.Rows(0)("MHN_MAXFUTUREAPPOINTDAYS"))) Then
                    maxBookingDays = advanceBookingDt.Rows(0)("MHN_MAXFUTUREAPPOINTDAYS")
                End If
            End If
            ' With no parameter row or a null value, maxBookingDays stays 0, so the limit is today and
            ' any week starting today or later shows no day columns.
            Dim bookingLimit As DateTime = DateTime.Now.Date
            bookingLimit = bookingLimit.AddDays(maxBookingDays)

            hospital = hospitalBll.Retrieve(hospitalCriteria)(0)
            ' All three week-wide tables cover SchDate through SchDate + 6 and are loaded once.
            ' Every slot lookup below filters them in memory rather than querying again.
            dtSch = schedule.GetScheduleForDoctor(Data("Doctor"), SchDate, SchDate.AddDays(slots), Data("Hospital").Trim())
            dtApp = appCls.GetAppointmentAsDt(Data("Doctor"), SchDate, SchDate.AddDays(slots), (Data("Hospital").Trim()))
            dtBlock = blockingCls.GetAppSlotBlockingForDoctor(Data("Hospital").Trim(), Data("Doctor"), SchDate, SchDate.AddDays(slots))

            ' Holidays are loaded for the hospital as a whole and matched per day inside the loop.
            Dim holidayDt As DataTable = New AppointmentBLL().GetHospitalHolidays(Data("Hospital").Trim())

            vSB.Append("<div style='width:100%; overflow:visible'>")
            For j = 0 To slots
                ' Each day is checked against the limit; the first day past it ends the week, and
                ' "No Schedule Found" follows the days already drawn.
                If (SchDate.AddDays(j) >= bookingLimit) Then

                    withinLimit = False
                    Exit For
                End If

                ' Column width is Int(100 / 7) = 14, minus 1, giving 13% per day and leaving room
                ' for the 0.5% left margins.
                vSB.AppendLine("<div class='divDocOuter' style='width:" + (Int(100 / (slots + 1)) - 1).ToString() + "%;float:left;margin-left:0.5%;'>")
                vSB.AppendLine("<div  class='ScheduleTitle' style=''>" + SchDate.AddDays(j).ToString("dddd<br/>dd MMM yyyy", System.Globalization.CultureInfo.InvariantCulture) + "</div>")
                RowSpan = 1
                ' The slot walk state restarts for every day column.
                TokenNo = 1
                vSB.AppendLine("    <div class='DocDiv' id='DocDiv" + (j + 1).ToString() + "'>")
                ' Schedule rows match on the day's dd/MM/yyyy text. Several schedules on one day
                ' give several rows, and each is walked in turn into the same column.
                Dim dr As DataRow() = dtSch.Select("[datestring]='" + SchDate.AddDays(j).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) + "'")
                ' HOD_DATE is compared with CStr of the date, which follows the current culture's
                ' date format.
                Dim holidayRows() As DataRow = holidayDt.Select("[HOD_DATE]='" + CStr(SchDate.AddDays(j)) + "'")

                If holidayRows.Count > 0 Then
                    Sch_OnHoliday = True
                    ' A null holiday description leaves the notice text empty.
                    holidayText = If(Not IsDBNull(holidayRows(0)("HOC_DESC")), holidayRows(0)("HOC_DESC"), "")
                Else
                    Sch_OnHoliday = False
                End If

                If Sch_OnHoliday Then
                    vSB.AppendLine("<table style='width:100%' border='0' cellpadding='0' cellspacing='0' class='tablestyle'>")

                    vSB.AppendLine("<tr><td colspan='3' class='NoSlots'>Hospital Holiday - " & holidayText & " </td></tr>")
                    vSB.AppendLine("</table>")

                    Sch_OnHoliday = True
                Else
                    curHospitalCriteria.Clear()
                    ' The hospital's central flag is passed to GetAppointmentCount as "Y" or "N".
                    Dim curHospital As HospitalDto = New HospitalBLL().Retrieve(curHospitalCriteria)(0)
                    Dim CenHosp As String = "N"
                    If curHospital.CentralHospital Then
                        CenHosp = "Y"
                    End If
                    If dr.Count > 0 Then
                        For Each sdr As DataRow In dr
                            'sch avai 
                            SlotFound = True

                            SlotTime = sdr("fromTime")

                            ' This is a quota check for each schedule row. When the portal user
                            ' already has as many appointments with this doctor on this day as
                            ' allowed, Exit For skips the day's remaining schedules with no slot
                            ' drawn, and NoSchApp later chooses the portal message.
                            Dim AllowedAppointmentCount As Integer = New Cylaza.Mediware.CAS.Domain.PortalUserBLL().GetAppointmentCount(CenHosp, Data("Doctor"), Data("Hospital"))
                            Dim UsedAppointment As Integer = New Cylaza.Mediware.CAS.Domain.PortalUserBLL().GetAppointmentCountForUser(HttpContext.Current.Session("PortalUser"), SchDate.AddDays(j), Data("Doctor"))
                            If (UsedAppointment >= AllowedAppointmentCount) Then
                                NoSchApp = True
                                SlotFound_ForAnyDoc = False
                                Exit For
                            End If
                            ' The doctor's leave for the day is fetched once per schedule row and
                            ' checked against every slot time in the walk.
                            Dim leaveDt As DataTable = New Cylaza.Mediware.CAS.Domain.AppointmentBLL().GetDoctorsLeaveFortheDay(Data("Doctor"), SchDate.AddDays(j), Data("Hospital"))

                            ' Walks slot times from the schedule's start up to and including its
                            ' end time. Each pass draws at most one box and then advances by
                            ' RowSpan slot lengths.
                            Do While SlotTime <= sdr("ToTime")
                                ' Times become HHmm numbers for the row filters, e.g. 09:30 gives
                                ' 930, compared numerically with the stored from and to columns.
                                Dim tSlotTime As Double = Val(SlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture))
                                Dim strQuery As String
                                ' The doctor code goes through FilterLiteral before being placed
                                ' inside the quoted filter literal; the block and appointment
                                ' filters below do the same.
                                strQuery = "[DO_CODE]='" & FilterLiteral(Data("Doctor")) & "' AND " & tSlotTime & " >= [ST_TIME] AND " & tSlotTime & "<=[EN_TIME] "

                                If leaveDt.Rows.Count > 0 Then
                                    Dim drDocLeaveTime As DataRow() = leaveDt.Select(strQuery)
                                    If (drDocLeaveTime.Count > 0) Then
                                        DocOnLeave = True
                                        LeaveReason = drDocLeaveTime(0)("DOC_REMARKS").ToString
                                        ' The leave end is CSN_ETIME's time of day placed on the
                                        ' slot's date, so DateDif counts the minutes from this
                                        ' slot to the leave end.
                                        DateDif = DateAndTime.DateDiff(DateInterval.Minute, SlotTime, SlotTime.Date.Add(CDate(drDocLeaveTime(0)("CSN_ETIME")).TimeOfDay))
                                        ' Leave covers its minutes left from this slot divided by
                                        ' the slot length plus one, so the slot at the leave end is
                                        ' skipped too: 60 minutes with 15-minute slots gives 5.
                                        ' Storing the Double in an Integer rounds it.
                                        RowSpan = (DateDif / sdr("SlotDuation")) + 1
                                    End If
                                End If

                                ' A slot under leave draws nothing. The flag is cleared so the
                                ' next slot is checked afresh, and RowSpan from the leave carries
                                ' the walk past it.
                                If (DocOnLeave) Then
                                    DocOnLeave = False
                                Else
                                    Dim aStrBlock As String = ""
                                    ' TokenNo rises before the slot is examined, so the first slot
                                    ' of a day gets token 2.
                                    TokenNo += 1

                                    aStrBlock = "[AB_DoctorCode]='" & FilterLiteral(Data("Doctor")) & "' and "
                                    aStrBlock += Val(SlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture)) & " >= [AB_AppNFrom] and "
                                    aStrBlock += Val(SlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture)) & " <= [AB_AppNTo] "
                                    ' The block and appointment filters compare the date column
                                    ' with the date's string form under the current culture.
                                    aStrBlock = aStrBlock & " AND [AB_Date] = '" & SchDate.AddDays(j) & "'  "
                                    Dim drAB() As DataRow = dtBlock.Select(aStrBlock)
                                    If drAB.Count > 0 Then
                                        ' A block jumps to its end and one slot past it. With a
                                        ' slot at 10:00, a block ending 10:30 and 15-minute slots,
                                        ' RowSpan is 30 / 15 + 1 = 3, and TokenNo gains 2 more for
                                        ' the skipped slots.
                                        DateDif = DateAndTime.DateDiff(DateInterval.Minute, SlotTime, SlotTime.Date.Add(CDate(drAB(0)("AB_AppTo")).TimeOfDay))
                                        RowSpan = (DateDif / sdr("SlotDuation")) + 1
                                        If RowSpan > 1 Then
                                            TokenNo += RowSpan - 1
                                        End If
                                        aStrBlock = ""
                                    Else
                                        ' The break test includes the start and excludes the end.
                                        ' Unlike leave and blocks, no +1 is added, so the walk
                                        ' lands exactly on the break end: a 13:00–14:00 break with
                                        ' 15-minute slots gives 60 / 15 = 4, and the next slot is
                                        ' 14:00.
                                        If SlotTime >= sdr("BreakStartTime") And SlotTime < sdr("BreakEndTime") Then
                                            DateDif = DateAndTime.DateDiff(DateInterval.Minute, sdr("BreakStartTime"), sdr("BreakEndTime"))
                                            RowSpan = DateDif / sdr("SlotDuation")
                                            If RowSpan > 1 Then
                                                TokenNo += RowSpan - 1
                                            End If
                                            aStrBlock = ""
                                        Else
                                            'Check appointment hear
                                            aStrBlock = "[ApBk_DoctorCode]='" & FilterLiteral(Data("Doctor")) & "' and "
                                            aStrBlock = aStrBlock + " [ApBk_AppCancel]='N' and "
                                            aStrBlock += Val(SlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture)) & " >= [ApBk_AppNFrom] and "
                                            aStrBlock += Val(SlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture)) & " <= [ApBk_AppNTo] "
                                            aStrBlock = aStrBlock & " AND [APBK_APPDATE] = '" & SchDate.AddDays(j) & "'  "
                                            Dim drAp() As DataRow = dtApp.Select(aStrBlock)
                                            ' A taken slot is drawn only when its patient number
                                            ' equals Data("Patient"). Someone else's booking draws
                                            ' nothing, leaving a gap in the column.
                                            If drAp.Count > 0 Then
                                                If Not IsDBNull(drAp(0)("ApBk_PtNo")) Then
                                                    If drAp(0)("ApBk_PtNo") = Data("Patient") Then
                                                        aStrBlock = " style='padding:0em;'"
                                                        Dim SlotBgcolor As String = "slot_box_text_2"
                                                        vSB.AppendLine("<div class='" + SlotBgcolor + "'  " + aStrBlock + ">")




                                                        ' Both branches draw the same notice; the 12-hour
                                                        ' one only adds the css_slot class.
                                                        If TimeFormatCAS.Equals("24") = True Then
                                                            If (CDate(drAp(0)("APBK_APPDATE")) = SchDate.AddDays(j)) Then

                                                                vSB.AppendLine("<div class='SelfApp' style='text-align:center;'>You Have Booked</div>")

                                                            End If
                                                        Else
                                                            If (CDate(drAp(0)("APBK_APPDATE")) = SchDate.AddDays(j)) Then

                                                                vSB.AppendLine("<div class='SelfApp css_slot' style='text-align:center;'>You Have Booked</div>")

                                                            End If
                                                        End If
                                                        vSB.AppendLine("<div class='clear'></div></div>")
                                                    End If
                                                End If
                                                ' An appointment advances the walk by one slot.
                                                ' Later slots inside the same appointment match the
                                                ' range filter again on their own pass.
                                                RowSpan = 1
                                            Else
                                                ' A free slot is found. Its data attributes give the
                                                ' client the date, doctor, time, schedule code,
                                                ' token and duration needed to book it.
                                                SlotFound_ForAnyDoc = True
                                                aStrBlock = "data-date='" & sdr("datestring") & "'"
                                                aStrBlock = aStrBlock & " data-doc='" & sdr("DocCode") & "'"
                                                aStrBlock = aStrBlock & " data-slot='" & SlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "'"
                                                aStrBlock = aStrBlock & " data-Sch='" & sdr("ScheduleCode") & "'"

                                                aStrBlock = aStrBlock + " data-mode='F'"

                                                ' The id joins the day as yyyyMMdd, the time as HHmm
                                                ' and the token, e.g. the day text followed by 0930
                                                ' and 3, so each slot in a column gets its own id.
                                                aStrBlock = aStrBlock & " id='divSlot" & SchDate.AddDays(j).ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & SlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture) & TokenNo & "'"
                                                aStrBlock = aStrBlock & " data-token='" & TokenNo & "'"
                                                aStrBlock = aStrBlock & " data-duration='" & sdr("SlotDuation") & "'"

                                                If Not (IsDBNull(sdr("OPDC_CODE"))) Then
                                                    aStrBlock = aStrBlock & " data-OPDCode='" & sdr("OPDC_CODE") & "'"
                                                End If
                                                ' GraceDays sets how far ahead booking opens: only
                                                ' days on or after today plus GraceDays get the
                                                ' BookNow class. Val turns non-numeric text into 0.
                                                Dim GraceDays As Double = Val(HttpContext.Current.Session("GraceDays"))
                                                Dim SlotBgcolor As String = "slot_box_text_2  "
                                                If SchDate.AddDays(j) >= DateTime.Now.Date.AddDays(GraceDays) Then
                                                    SlotBgcolor += " BookNow "
                                                End If
                                                aStrBlock = aStrBlock + " style='padding:0em 0em 0em 0em;cursor:pointer;'"
                                                vSB.AppendLine("<div class='" + SlotBgcolor + "'  " + aStrBlock + ">")
                                                If TimeFormatCAS.Equals("24") = True Then
                                                    ' The slot time shows as 24-hour HH:mm here and as
                                                    ' hh:mm with AM/PM in the other branch.
                                                    vSB.AppendLine("<div class='css_slot' style='font-weight:bold;font-size: 1em;padding: 4px 4px;text-align:center;'>" + SlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) + "</div>")
                                                Else
                                                    vSB.AppendLine("<div class='css_slot' style='font-weight:bold;font-size: 1em;padding: 4px 4px;text-align:center;'>" + SlotTime.ToString("hh:mm tt", System.Globalization.CultureInfo.InvariantCulture) + "</div>")

                                                End If
                                                vSB.AppendLine("</div>")
                                                RowSpan = 1
                                            End If
                                        End If
                                    End If

                                End If
                                ' A span that rounds to 0, e.g. a 13:00–13:05 break over 15-minute
                                ' slots giving 5 / 15 ≈ 0.33, is raised to 1. Without this,
                                ' SlotTime would not change and the loop would not end.
                                If (RowSpan = 0) Then
                                    RowSpan = 1
                                End If
                                SlotTime = SlotTime.AddMinutes(sdr("SlotDuation") * RowSpan)
                            Loop
                        Next
                    Else
                        SlotFound = False
                    End If
                    ' With no schedule row for the day, a doctor code of "0" gets a prompt to
                    ' choose a doctor instead of the no-schedule text.
                    If SlotFound = False Then
                        If Data("Doctor") = "0" Then
                            vSB.Append("<div class='NoSlots'>Please select any doctor for booking</div>")
                        Else
                            vSB.Append("<div class='NoSlots'>No Schedule Found !</div>")
                        End If
                    Else
                        ' SlotFound_ForAnyDoc is set when a free slot is drawn and cleared by the
                        ' quota check. With it unset, NoSchApp selects the stored "PATIENT PORTAL
                        ' DOCTOR MESSAGE" text, falling back to the plain message when nothing is
                        ' returned.
                        If Not SlotFound_ForAnyDoc Then
                            If NoSchApp Then
                                Dim Mess As String = New Cylaza.Mediware.CAS.Domain.PortalUserBLL().GetInsurancemessage("PATIENT PORTAL DOCTOR MESSAGE")
                                If Not IsNothing(Mess) AndAlso Not IsDBNull(Mess) Then
                                    vSB.Append("<div class='NoSlots'>" + Mess + "</div>")
                                Else
                                    vSB.Append("<div class='NoSlots'>No Slots Available !</div>")
                                End If
                            Else
                                vSB.Append("<div class='NoSlots'>No Slots Available !</div>")
                            End If
                        End If

                    End If
                End If

                ' Closes the DocDiv, adds a spacer, then closes the day's outer column div.
                vSB.AppendLine("</div>")
                vSB.AppendLine("<div class='WCPer' style='height:50px;float:left;'>&nbsp;</div>")
                vSB.AppendLine("</div>")
            Next
            If withinLimit = False Then
                vSB.AppendLine("<div class='NoSlots'> No Schedule Found </div>")

            End If
            vSB.AppendLine("</div>")
            ' The hidden field holds the week's first day after paging, e.g. the parsed date plus
            ' 7 for page 1, not the date that was passed in.
            vSB.AppendLine("<input type='hidden' id='txtCurDate' value='" & SchDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "'/>")
            _responseMessage = vSB.ToString()
        Catch ex As Exception
            ' Any failure is logged and thrown on, so the page method fails.
            genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name() & " , Exception: " & ex.Message() & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Throw
        End Try
        ' This is reached only on success, since the handler always rethrows.
        Return _responseMessage

    End Function




End Class
