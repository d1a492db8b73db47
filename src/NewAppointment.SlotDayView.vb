' Builds the HTML list of appointment slots for one doctor on one day, for the patient portal page
' class. AppDayView reads the request values (Date, Doctor, Hospital, Patient, patientname,
' MobileDevice) from a dictionary and loads that day's schedules, bookings, slot blocks, leave and
' hospital holidays. It then walks each schedule row from its start to its end time in slot-sized
' steps. Each step is classified in a fixed order (leave, then block, then break, then booking,
' else free), and that class decides both the markup written and how far the loop jumps.
' FilterLiteral escapes every value put into a DataTable.Select filter.
Imports System.Data
Imports System.Data.SqlClient
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.IO
Imports System.Globalization
Imports System.Text
Imports System.Web.Services
Partial Class PPortal_NewAppointment
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a quoted DataTable.Select literal, e.g.
    ''' O'Brien becomes O''Brien; Nothing becomes an empty string.
    ''' </summary>
    Private Shared Function FilterLiteral(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Return value.Replace("'", "''")
    End Function
    ''' <summary>
    ''' Returns the HTML for one doctor's slots on one day; a failure is logged and thrown on.
    ''' </summary>
    Private Shared Function AppDayView(ByVal Data As System.Collections.Generic.Dictionary(Of String, String), ByVal TimeFormatCAS As String) As String
        ' sdate is the requested day; dtLoopDay is the start of the slot being drawn, taken from
        ' each schedule row's fromTime and advanced by the While loop.
        Dim dtLoopDay, sdate As Date
        Dim ohosp As New HospitalDto
        Dim hospBll As New HospitalBLL
        Dim hospCrit As New Criteria
        Dim gen As New GenFunction
        Dim schBLL As New ScheduleBLL
        Dim Appobj As New AppointmentBLL
        Dim ABBLL As New AppBlockBLL
        Dim dttbl As New DataTable
        Dim dtbookedslots As New DataTable
        Dim dtblockslot As New DataTable
        Dim ApointmentCriteria As New Criteria
        ' Slot number written into each free slot's id and data-token. It is raised before every
        ' non-leave slot, so the first drawn slot gets 2. Blocks and breaks add the slots they
        ' cover, but leave does not.
        Dim Token As Integer = 1
        Dim minutes, slotsToSkip As Integer
        Dim leaveRemarks As String = ""
        ' Set by any schedule row for the doctor; if it stays False the no-schedule messages at
        ' the end are written.
        Dim slotfound As Boolean = False

        Dim _str As String = ""

        ' Set only when a free slot is drawn; if it stays False a no-slots message closes the slot
        ' list.
        Dim freeslotfound As Boolean = False
        Dim onLeave As Boolean = False


        Dim alert, isHoliday As Boolean
        Dim Holidaymess As String = ""
        alert = False
        isHoliday = False
        Dim holidayDateText As String

        Dim str As New StringBuilder
        Try

            ' Data("Date") must be dd/MM/yyyy; unparsable input falls back to today.
            If Data("MobileDevice") = "True" Then
                If Not gen.ConvertToDate(Data("Date"), sdate, "dd/MM/yyyy") Then
                    sdate = Date.Today
                End If
            Else
                If Not gen.ConvertToDate(Data("Date"), sdate, "dd/MM/yyyy") Then
                    sdate = Date.Today
                End If
            End If
            ohosp = hospBll.Retrieve(hospCrit)(0)

            ' All three tables are fetched for the single day sdate to sdate, and the loop below
            ' filters them in memory per slot.
            dttbl = schBLL.GetScheduleForDoctor(Data("Doctor"), sdate, sdate, Data("Hospital").Trim)

            dtbookedslots = Appobj.GetAppointmentAsDt(Data("Doctor"), sdate, sdate, Data("Hospital").Trim)
            dtblockslot = ABBLL.GetAppSlotBlockingForDoctor(Data("Hospital").Trim, Data("Doctor"), sdate, sdate)

            str.Append("<div class='ScheduleTitle'> Appointment Slots on <b>" & gen.GetDateString(sdate, "dd MMMM yyyy, dddd") & "</b>  </div>")

            ' Holiday, leave and limit checks run only when a schedule exists; with no rows only
            ' the title, the message and the hidden date are written.
            If dttbl.Rows.Count > 0 Then

                Dim leaveDt As DataTable = New AppointmentBLL().GetDoctorsLeaveFortheDay(Data("Doctor"), sdate, Data("Hospital"))
                Dim hosptabl As DataTable = New AppointmentBLL().GetHospitalHolidays(Data("Hospital").Trim)
                If Not IsNothing(hosptabl) Then
                    If hosptabl.Rows.Count > 0 Then

                        For Each dr1 As DataRow In hosptabl.Rows
                            ' Formatting the holiday date to dd/MM/yyyy and parsing it back leaves
                            ' only the date part, so the comparison with sdate matches on the day
                            ' alone.
                            holidayDateText = gen.GetDateString(dr1("HOD_DATE"), "dd/MM/yyyy")
                            Dim Holidaydate As Date
                            gen.ConvertToDate(holidayDateText, Holidaydate, "dd/MM/yyyy")

                            If Date.Compare(sdate, Holidaydate) = 0 Then
                                isHoliday = True
                                Holidaymess = If(Not IsDBNull(dr1("HOC_DESC")), dr1("HOC_DESC"), "")
                                Exit For
                            End If
                        Next
                    End If
                End If

                If isHoliday = True Then
                    str.Append("<div class='NoSlots'>Hospital Holiday" & " - " & Holidaymess & "</div>")
                    ' The jump leaves the Try block at once, so a holiday view gets no slot
                    ' container and no txtCurDate hidden input.
                    GoTo EndOfView
                Else
                    str.Append("<div style='overflow:auto;'>")
                End If

                ApointmentCriteria.Clear()
                ' The cleared criteria take the first hospital returned, and its CentralHospital
                ' flag becomes the Y/N argument for the limit lookup below.
                Dim hosp1 As HospitalDto = New HospitalBLL().Retrieve(ApointmentCriteria)(0)

                Dim centralhosp As String = "N"
                If hosp1.CentralHospital Then
                    centralhosp = "Y"
                End If

                ' Only schedule rows whose DocCode equals the requested doctor are drawn, one
                ' block of slots per row.
                For Each schRow As DataRow In dttbl.Select("[DocCode]='" & FilterLiteral(Data("Doctor")) & "'")
                    slotfound = True
                    dtLoopDay = CDate(schRow("fromTime"))

                    ' Checking if Slots is reached the Appointment Limit Policy Start
                    Dim AppointmentCount As Integer = New PortalUserBLL().GetAppointmentCount(centralhosp, Data("Doctor"), Data("Hospital"))

                    ' The limit is checked once per schedule row. When the user's count for this
                    ' doctor and day reaches the allowed count, drawing stops. freeslotfound is
                    ' set to False, so the configured doctor message replaces the list even if an
                    ' earlier row drew free slots.
                    Dim AppointmentCountforUser As Integer = New PortalUserBLL().GetAppointmentCountForUser(HttpContext.Current.Session("PortalUser"), sdate, Data("Doctor"))

                    If AppointmentCountforUser >= AppointmentCount Then
                        alert = True
                        freeslotfound = False
                        Exit For
                    End If

                    ' Checking if Slots is reached the Appointment Limit Policy END
                    If Not IsDBNull(schRow("ScheduleTitle")) Then
                        str.AppendLine("<div class='SchTitleDiv'>" & Trim(schRow("ScheduleTitle")) & "</div>")
                    End If

                    ' The end is inclusive, so a slot that starts exactly at ToTime is still
                    ' drawn.
                    While dtLoopDay <= schRow("ToTime")

                        ' The time is turned into an HHmm number, e.g. 09:30 gives 930, so it can
                        ' be compared with the numeric start and end columns in the filter
                        ' strings. Both ends are inclusive.
                        Dim curtime As Double = Val(dtLoopDay.ToString("HHmm", Globalization.CultureInfo.InvariantCulture))
                        Dim exp As String = "[DO_CODE]='" & FilterLiteral(Data("Doctor")) & "' AND " & curtime & " >= [ST_TIME] AND " & curtime & "<=[EN_TIME] "

                        If leaveDt.Rows.Count > 0 Then
                            Dim leaveRows As DataRow() = leaveDt.Select(exp)
                            If leaveRows.Count > 0 Then
                                onLeave = True
                                leaveRemarks = leaveRows(0)("DOC_REMARKS").ToString

                                ' Leave covers the rest of its interval plus one slot, measured
                                ' from the current slot. For example, 09:00-10:00 with 15-minute
                                ' slots gives 60/15+1 = 5 slots at 09:00, so the loop jumps 75
                                ' minutes. Assigning to the Integer rounds a fractional result,
                                ' so 50/15 gives 3+1 = 4.
                                minutes = DateDiff(DateInterval.Minute, dtLoopDay, dtLoopDay.Date.Add(CDate(leaveRows(0)("CSN_ETIME")).TimeOfDay))
                                slotsToSkip = (minutes / schRow("SlotDuation")) + 1

                            End If
                        End If

                        ' A leave slot writes nothing and keeps the leave skip. The flag is
                        ' cleared here so the next step is checked afresh.
                        If onLeave Then

                            onLeave = False
                        Else

                            Dim expblk As String = ""

                            Token = Token + 1

                            ' Block ranges are matched with the same HHmm number and inclusive
                            ' bounds as leave.
                            expblk = "[AB_DoctorCode]='" & FilterLiteral(Data("Doctor")) & "' and "
                            expblk += Val(dtLoopDay.ToString("HHmm", Globalization.CultureInfo.InvariantCulture)) & " >= [AB_AppNFrom] and "
                            expblk += Val(dtLoopDay.ToString("HHmm", Globalization.CultureInfo.InvariantCulture)) & " <= [AB_AppNTo] "
                            Dim drBlock As DataRow() = dtblockslot.Select(expblk)
                            If drBlock.Count > 0 Then
                                ' Like leave, the jump runs from the current slot to one slot past
                                ' the block end. For example, a block from 10:00 to 10:30 with
                                ' 15-minute slots, reached at 10:00, gives 30/15+1 = 3, so the
                                ' next slot is 10:45 and Token gains 2 more.
                                minutes = DateDiff(DateInterval.Minute, dtLoopDay, dtLoopDay.Date.Add(CDate(drBlock(0)("AB_AppTo")).TimeOfDay))
                                slotsToSkip = (minutes / schRow("SlotDuation")) + 1
                                If slotsToSkip > 1 Then
                                    Token = Token + slotsToSkip - 1
                                End If
                                _str = ""
                            ElseIf dtLoopDay >= schRow("BreakStartTime") And dtLoopDay < schRow("BreakEndTime") Then ' if doctor on Break

                                ' Unlike blocks, the break skip uses the whole break length, not
                                ' the time left from the current slot, and adds no extra slot. For
                                ' a 13:00 to 14:00 break with 15-minute slots, 60/15 = 4, so a
                                ' loop at 13:00 resumes at 14:00.
                                minutes = DateDiff(DateInterval.Minute, schRow("BreakStartTime"), schRow("BreakEndTime"))
                                slotsToSkip = minutes / schRow("SlotDuation")
                                If slotsToSkip > 1 Then
                                    Token = Token + slotsToSkip - 1
                                End If
                                _str = ""
                            Else

                                ' Cancelled bookings (ApBk_AppCancel other than N) are left out,
                                ' so their times show as free.
                                Dim expblk1 As String = "[ApBk_DoctorCode]='" & FilterLiteral(Data("Doctor")) & "' and  [ApBk_AppCancel]='N' and "
                                expblk1 += Val(dtLoopDay.ToString("HHmm", Globalization.CultureInfo.InvariantCulture)) & " >= [ApBk_AppNFrom] and "
                                expblk1 += Val(dtLoopDay.ToString("HHmm", Globalization.CultureInfo.InvariantCulture)) & " <= [ApBk_AppNTo] "
                                Dim drAppBlock As DataRow() = dtbookedslots.Select(expblk1)
                                ' A booked slot is shown only when it belongs to this patient,
                                ' matched by patient number or, when that is null, by name
                                ' regardless of case. Other people's bookings write nothing.
                                If drAppBlock.Count > 0 Then
                                    If Not IsDBNull(drAppBlock(0)("ApBk_PtNo")) Then
                                        If drAppBlock(0)("ApBk_PtNo") = Data("Patient") Then
                                            _str = ""
                                            Dim cls As String = "slot_box_text_2"
                                            str.AppendLine("<div class='" & cls & "'  " & _str & ">")
                                            If TimeFormatCAS.Equals("24") Then
                                                str.AppendLine("<p><span class='css_slot' style='font-weight:bold'>" & dtLoopDay.ToString("HH:mm", Globalization.CultureInfo.InvariantCulture) & "</span><span class='SelfApp'>You Have Booked</span></p>")
                                            Else
                                                str.AppendLine("<p><span class='css_slot' style='font-weight:bold'>" & dtLoopDay.ToString("hh:mm tt", Globalization.CultureInfo.InvariantCulture) & "</span><span class='SelfApp'>You Have Booked</span></p>")
                                            End If

                                            str.AppendLine("<div class='clear'></div></div>")
                                        End If
                                    Else
                                        If drAppBlock(0)("ApBk_PtName").ToString.ToUpper = Data("patientname").ToUpper Then

                                            _str = ""
                                            Dim cls As String = "slot_box_text_2"
                                            str.AppendLine("<div class='" & cls & "'  " & _str & ">")

                                            If TimeFormatCAS.Equals("24") Then
                                                str.AppendLine("<p><span class='css_slot' style='font-weight:bold'>" & dtLoopDay.ToString("HH:mm", Globalization.CultureInfo.InvariantCulture) & "</span><span class='SelfApp'>You Have Booked</span></p>")
                                            Else
                                                str.AppendLine("<p><span class='css_slot' style='font-weight:bold'>" & dtLoopDay.ToString("hh:mm tt", Globalization.CultureInfo.InvariantCulture) & "</span><span class='SelfApp'>You Have Booked</span></p>")
                                            End If

                                            str.AppendLine("<div class='clear'></div></div>")
                                        End If
                                    End If
                                    ' Any booking, shown or not, advances exactly one slot.
                                    slotsToSkip = 1
                                Else ' If Slot is Free
                                    freeslotfound = True
                                    ' These data attributes carry the date, doctor, slot time,
                                    ' schedule, duration and token that the page script reads when
                                    ' the slot is chosen.
                                    _str = "data-date='" & schRow("datestring") & "'"
                                    _str = _str & " data-doc='" & schRow("DocCode") & "'"
                                    _str = _str & " data-slot='" & dtLoopDay.ToString("HH:mm", Globalization.CultureInfo.InvariantCulture) & "'"
                                    _str = _str & " data-Sch='" & schRow("ScheduleCode") & "'"
                                    _str += " data-mode='F'"

                                    ' The id joins the day as yyyyMMdd, the slot time as HHmm and
                                    ' Token. Token keeps ids distinct when two schedule rows offer
                                    ' the same time.
                                    _str = _str & " id='divSlot" & sdate.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & dtLoopDay.ToString("HHmm", Globalization.CultureInfo.InvariantCulture) & Token & "'"
                                    _str = _str & " data-token='" & Token & "'"
                                    _str = _str & " data-duration='" & schRow("SlotDuation") & "'"
                                    If Not IsDBNull(schRow("OPDC_CODE")) Then
                                        _str = _str & " data-OPDCode='" & schRow("OPDC_CODE") & "'"
                                    End If
                                    Dim cls As String = "slot_box_text_2  "
                                    str.AppendLine("<div class='" & cls & "'  " & _str & ">")
                                    If TimeFormatCAS.Equals("24") Then
                                        str.AppendLine("<p><span class='css_slot' style='font-weight:bold'>" & dtLoopDay.ToString("HH:mm", Globalization.CultureInfo.InvariantCulture) & "</span><span class='InfoText'>Available</span></p>")
                                    Else
                                        str.AppendLine("<p><span class='css_slot' style='font-weight:bold'>" & dtLoopDay.ToString("hh:mm tt", Globalization.CultureInfo.InvariantCulture) & "</span><span class='InfoText'>Available</span></p>")
                                    End If
                                    Dim tslot As Date
                                    ' The slot's date and time are rebuilt as text and parsed. A
                                    ' past slot gets an empty div instead of the Book Now button,
                                    ' and if parsing fails neither is written.
                                    If Date.TryParseExact(sdate.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture) & " " & dtLoopDay.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture), "dd/MM/yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, tslot) Then
                                        If tslot < Date.Now Then
                                            str.AppendLine("<div></div>")
                                        Else
                                            str.AppendLine("<div id='ios-arrow-left'><div class='BookNow'>Book Now</div></div>")
                                        End If
                                    End If

                                    str.AppendLine("<div class='clear'></div></div>")
                                    slotsToSkip = 1
                                End If

                            End If
                        End If
                        ' A break shorter than one slot gives slotsToSkip 0. That would add 0 minutes
                        ' and never leave the While loop.
                        If slotsToSkip = 0 Then slotsToSkip = 1
                        ' Leave, blocks and breaks jump several slots; booked and free slots move
                        ' one slot.
                        dtLoopDay = dtLoopDay.AddMinutes(schRow("SlotDuation") * slotsToSkip)

                    End While
                    ' A fixed-height spacer follows every schedule row's slots.
                    str.AppendLine("<div class='WCPer' style='height:50px;float:left;'>&nbsp;</div>")

                Next
                ' When the limit was hit, the configured doctor message is used if present;
                ' otherwise, or when no slot was free, a plain no-slots notice is written.
                If freeslotfound = False Then
                    If alert = True Then
                        Dim message As String = New PortalUserBLL().GetInsurancemessage("PATIENT PORTAL DOCTOR MESSAGE")
                        If Not IsNothing(message) AndAlso Not IsDBNull(message) Then
                            str.Append("<div class='NoSlots'>" & message & "</div>")
                        Else
                            str.Append("<div class='NoSlots' >No Slots Available !</div>")
                        End If
                    Else
                        str.Append("<div class='NoSlots' >No Slots Available !</div>")
                    End If
                End If
                str.AppendLine("</div>")
            End If

            ' Doctor code "0" stands for no doctor chosen, so it asks for a selection instead of
            ' reporting missing slots.
            If slotfound = False Then
                If Data("Doctor") = "0" Then
                    str.Append("<div class='NoSlots'>Please select any doctor for booking</div>")
                Else
                    Dim message As String = New PortalUserBLL().GetInsurancemessage("PATIENT PORTAL DOCTOR MESSAGE")
                    If Not IsNothing(message) AndAlso Not IsDBNull(message) Then
                        str.Append("<div class='NoSlots'>" & message & "</div>")
                    Else
                        str.Append("<div class='NoSlots'>No Slots Available !</div>")
                    End If
                End If
            End If
            ' The day actually shown, after any fallback to today, is passed back to the page as
            ' dd/MM/yyyy.
            str.AppendLine("<input type='hidden' id='txtCurDate' value='" & sdate.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture) & "'/>")


EndOfView:
        Catch ex As Exception
            ' The error is logged with the request URL and thrown on, so the page method fails.
            gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            Throw
        End Try
        Return str.ToString()
    End Function
End Class
