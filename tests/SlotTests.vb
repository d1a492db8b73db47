Imports System.Text.RegularExpressions

''' <summary>Day and week views of slots (slot mode) and tokens (token mode).</summary>
<TestFixture>
Public Class SlotTests
    ''' <summary>
    ''' The signed-in portal session that every test drives; FreshSeed replaces it before each test.
    ''' </summary>
    Private p As Portal

    ''' <summary>
    ''' NUnit runs this before every test, so rows inserted by Book and settings changed with
    ''' Site.Exec in one test do not carry into the next.
    ''' </summary>
    <SetUp>
    Public Sub FreshSeed()
        Site.ResetDb()
        p = Portal.SignedIn()
    End Sub

    ''' <summary>
    ''' Sends the Data payload for the day and page to the named page method, with Doctor overridden
    ''' so a test can ask for another doctor or for "0". The result is returned as a string of HTML.
    ''' </summary>
    Private Function Fill(ByVal method As String, ByVal day As String, Optional ByVal doctor As String = "D001", Optional ByVal page As Integer = 0) As String
        Dim d = Data(day, page)
        d("Doctor") = doctor
        Return CStr(p.PageMethod(method, d))
    End Function

    ''' <summary>
    ''' The hospital, patient and device values are fixed, so every call in this fixture is for
    ''' patient MH01000001 at MH01. CurPage is sent as text, so page 4 becomes "4".
    ''' AFailedLookupFailsTheCall uses this directly because it needs the status code rather than
    ''' the body.
    ''' </summary>
    Private Function Data(ByVal day As String, Optional ByVal page As Integer = 0) As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {{"Date", day}, {"Doctor", "D001"}, {"Hospital", "MH01"}, {"Patient", "MH01000001"},
                                                       {"patientname", "Ravi Menon"}, {"MobileDevice", "False"}, {"CurPage", CStr(page)}}
    End Function

    ''' <summary>Every slot element has an id of its own.</summary>
    Private Shared Sub IdsDiffer(ByVal html As String)
        ' Collects every id that starts with divSlot, in page order.
        Dim ids = Regex.Matches(html, "id='(divSlot[^']*)'").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
        ' Without this check, a page with no slots would pass the distinctness test trivially.
        Assert.IsNotEmpty(ids)
        ' A repeated id makes the distinct count smaller than the length: three ids with two alike
        ' give 3 against 2.
        Assert.AreEqual(ids.Length, ids.Distinct().Count(), "slot ids")
    End Sub

    Private Shared Function Times(ByVal html As String) As String()
        ' Returns the data-slot values in page order. Array equality in the tests compares by
        ' position, so the order of the slots on the page matters.
        Return Regex.Matches(html, "data-slot='([^']*)'").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    Private Shared Sub Book(ByVal offset As Integer, ByVal time As String, ByVal session As String, ByVal token As Integer, ByVal ptNo As String, Optional ByVal user As String = "FRONTDESK")
        Dim day = Date.Today.AddDays(offset).ToString("yyyy-MM-dd")
        Site.Exec("INSERT INTO Appointment (ApBk_DoctorCode, ApBk_PtNo, ApBk_PtName, ApBk_AppDate, ApBk_AppFrom, ApBk_AppTo, ApBk_AppMode, ApBk_AppToken, ApBk_SessionCode, " &
                  "ApBk_AppHospitalCode, ApBk_AppCancel, ApBk_AppUserCode) VALUES ('D001', @p0, 'X', @p1, @p2, @p2, @p3, @p4, @p5, 'MH01', 'N', @p6)",
                  ptNo, day & " 00:00:00", day & " " & time & ":00", If(session = "", 0, 1), token, session, user)
    End Sub

    <Test>
    Public Sub DayViewOffersFreeSlots()
        Dim html = Fill("FillSlots", Site.Day(2))
        StringAssert.Contains(Date.Today.AddDays(2).ToString("dd MMMM yyyy", Globalization.CultureInfo.InvariantCulture), html)
        Dim t = Times(html)
        ' 09:00 to 12:00 in 15-minute steps gives 13 slots. Dropping the 11:00 break and the
        ' booked 09:15 leaves the 11 listed here.
        Assert.AreEqual({"09:00", "09:30", "09:45", "10:00", "10:15", "10:30", "10:45", "11:15", "11:30", "11:45", "12:00"}, t, "by slot length, without the break and the booked 09:15")
        ' The schedule code is "S1" followed by the upper-cased invariant day abbreviation of the
        ' date, for example S1MON for a Monday.
        StringAssert.Contains("data-Sch='S1" & Date.Today.AddDays(2).ToString("ddd", Globalization.CultureInfo.InvariantCulture).ToUpper() & "'", html)
        ' Every free slot here gets a Book Now, so the count matches the 11 times above.
        Assert.AreEqual(11, Regex.Matches(html, "class='BookNow'").Count)
        StringAssert.DoesNotContain("You Have Booked", html, "another patient's booking shows nothing")
    End Sub

    <Test>
    Public Sub LeaveBlockAndHolidayTakeSlots()
        ' Leave 10:00-11:00 and a block 09:30-10:00; then leave from 09:50 and a block from 09:20,
        ' which end where they end, not their length after the slot.
        For pass As Integer = 1 To 2
            ' The second pass expects the same lists. So leave starting at 09:50 still keeps the
            ' 09:45 slot, and a block starting at 09:20 still keeps 09:15.
            Assert.AreEqual({"09:00", "09:15", "09:30", "09:45", "11:15", "11:30", "11:45", "12:00"}, Times(Fill("FillSlots", Site.Day(3))), "leave")
            Assert.AreEqual({"09:00", "09:15", "10:15", "10:30", "10:45", "11:15", "11:30", "11:45", "12:00"}, Times(Fill("FillSlots", Site.Day(4))), "block")
            ' replace works on the stored text and changes every leave row containing "10:00", not
            ' only the one for this doctor.
            Site.Exec("UPDATE DoctorLeave SET CSN_STIME = replace(CSN_STIME, '10:00', '09:50')")
            Site.Exec("UPDATE AppBlock SET AB_AppFrom = replace(AB_AppFrom, '09:30', '09:20')")
        Next
        ' Checks that the week view removes the same slots on days 3 and 4 as the day view does.
        Dim week = Fill("FillWeekSlots", Site.Day(1))
        StringAssert.Contains("data-date='" & Site.Day(3) & "' data-doc='D001' data-slot='11:15'", week)
        StringAssert.Contains("data-date='" & Site.Day(4) & "' data-doc='D001' data-slot='10:15'", week)
        StringAssert.Contains("Hospital Holiday - Founders Day", Fill("FillSlots", Site.Day(5)))
    End Sub

    <Test>
    Public Sub AFailedLookupFailsTheCall()
        ' With the Holiday table gone, the holiday lookup cannot run. Each pair of mode and method
        ' must then answer 500 rather than a page.
        Site.Exec("DROP TABLE Holiday")
        For Each mode In {0, 1}
            ' 0 selects slot mode and 1 selects token mode, the two views this fixture covers.
            Site.Exec("UPDATE HospitalSettings SET AppointmentMode = @p0", mode)
            For Each method In {"FillSlots", "FillWeekSlots"}
                Dim r = p.PageCall(method, Data(Site.Day(1)))
                Assert.AreEqual(Net.HttpStatusCode.InternalServerError, r.StatusCode, method & " in mode " & mode)
            Next
        Next
    End Sub

    <Test>
    Public Sub DateDoctorAndLimitRules()
        ' Today counts as invalid as well as past days, so only dates after today are accepted.
        StringAssert.Contains("Invalid date selection, Appointment only for future date", Fill("FillSlots", Site.Day(0)))
        StringAssert.Contains("Invalid date selection, Appointment only for future date", Fill("FillSlots", Site.Day(-1)))
        ' A doctor code of "0" is treated as no doctor chosen.
        StringAssert.Contains("Please select any doctor for booking", Fill("FillSlots", Site.Day(2), "0"))
        ' No date: today's view, where a slot that has passed has no Book Now.
        Dim today = Fill("FillSlots", "")
        ' An empty date falls back to today, which is echoed as the value of the date field.
        StringAssert.Contains("value='" & Site.Day(0) & "'", today)
        ' Counts today's slots whose time is later than now. At 10:20, for example, only 10:30 and
        ' later count, and each of them must have a Book Now.
        Dim future = Times(today).Count(Function(s) Date.Today.Add(TimeSpan.Parse(s)) > Date.Now)
        Assert.AreEqual(future, Regex.Matches(today, "class='BookNow'").Count)
        ' The user's web bookings with the doctor that day reached the allowed count.
        Site.Exec("UPDATE DoctorHospital SET DON_WEBTIMEAPPCOUNT = 1 WHERE DO_CODE = 'D001' AND MH_Code = 'MH01'")
        ' The booking is for another patient but made by user PORTAL. Reaching the limit therefore
        ' depends on the booking user, not the patient.
        Book(2, "10:00", "", 6, "MH01000002", "PORTAL")
        Dim html = Fill("FillSlots", Site.Day(2))
        StringAssert.Contains("No more web appointments can be booked with this doctor on this day", html)
        Assert.IsEmpty(Times(html))
    End Sub

    <Test>
    Public Sub WeekViewPagesAndStopsAtTheLimit()
        Dim html = Fill("FillWeekSlots", Site.Day(1))
        Assert.AreEqual(7, Regex.Matches(html, "class='ScheduleTitle'").Count)
        StringAssert.Contains("Hospital Holiday - Founders Day", html)
        StringAssert.DoesNotContain("data-date='" & Site.Day(2) & "' data-doc='D001' data-slot='09:15'", html, "booked")
        StringAssert.Contains("data-date='" & Site.Day(2) & "' data-doc='D001' data-slot='09:00'", html)
        StringAssert.DoesNotContain("data-date='" & Site.Day(3) & "' data-doc='D001' data-slot='10:30'", html, "leave")
        IdsDiffer(html)
        ' Page n starts 7n days after the given day, so page 1 opens on day 8.
        html = Fill("FillWeekSlots", Site.Day(1), page:=1)
        StringAssert.Contains("id='txtCurDate' value='" & Site.Day(8) & "'", html)
        StringAssert.StartsWith(Date.Today.AddDays(8).ToString("dddd", Globalization.CultureInfo.InvariantCulture), Regex.Match(html, "class='ScheduleTitle' style=''>([^<]*)").Groups(1).Value)
        ' 30 days of advance booking: a week from day 29 has one day, a week from day 36 none.
        html = Fill("FillWeekSlots", Site.Day(1), page:=4)
        ' Page 4 starts on day 1 + 28 = 29, and page 5 starts on day 36.
        Assert.AreEqual(1, Regex.Matches(html, "class='ScheduleTitle'").Count)
        StringAssert.Contains("No Schedule Found", html)
        html = Fill("FillWeekSlots", Site.Day(1), page:=5)
        Assert.AreEqual(0, Regex.Matches(html, "class='ScheduleTitle'").Count)
        StringAssert.Contains("No Schedule Found", html)
    End Sub

    <Test>
    Public Sub WeekViewBlocksOnlyTheBlockedDay()
        ' The seed blocks 09:30-10:00 on day 4 alone; day 5 is a holiday.
        Dim html = Fill("FillWeekSlots", Site.Day(1))
        ' Day 4 is left out because of its block, and day 5 because of its holiday.
        For Each d In {1, 2, 3, 6, 7}
            StringAssert.Contains("data-date='" & Site.Day(d) & "' data-doc='D001' data-slot='09:45'", html)
        Next
        StringAssert.DoesNotContain("data-date='" & Site.Day(4) & "' data-doc='D001' data-slot='09:45'", html)
    End Sub

    <Test>
    Public Sub WeekViewKeepsGraceDaysUnbookable()
        Site.Exec("UPDATE PortalSettings SET PSN_APPGRACEDAY = 2")
        p.Open()
        Dim html = Fill("FillWeekSlots", Site.Day(1))
        ' With two grace days, day 1's boxes lack the BookNow class and day 2's have it. The exact
        ' spacing inside the class attribute is part of the match.
        StringAssert.Contains("class='slot_box_text_2  '  data-date='" & Site.Day(1) & "'", html)
        StringAssert.Contains("class='slot_box_text_2   BookNow '  data-date='" & Site.Day(2) & "'", html)
        StringAssert.DoesNotContain("BookNow '  data-date='" & Site.Day(1) & "'", html)
    End Sub

    <Test>
    Public Sub TokenDayViewOffersSessionTokens()
        Site.Exec("UPDATE HospitalSettings SET AppointmentMode = 1")
        ' Token 2 belongs to another patient and token 3 to the signed-in one, so they are shown
        ' differently.
        Book(1, "09:10", "MOR", 2, "MH01000002")
        Book(1, "09:20", "MOR", 3, "MH01000001")
        Dim html = Fill("FillSlots", Site.Day(1))
        StringAssert.Contains("Dr. Anil Kumar (General Medicine) on", html)
        ' Morning: tokens 1-5 by 1, ten minutes each from 09:00; token 2 is taken, 3 is the patient's.
        Assert.AreEqual({"09:00", "09:30", "09:40", "16:00", "16:30", "17:00"}, Times(html))
        ' Morning token n is placed at 09:00 plus 10 minutes times (n − 1), so token 5 sits at
        ' 09:40. In the evening, 16:00 plus 15 minutes times (n − 1) puts token 3 at 16:30.
        StringAssert.Contains("data-session='MOR' data-token='5'", html)
        ' The patient's own token appears as text rather than as a slot with a data-slot time.
        StringAssert.Contains("Token 3</div></td>", html)
        StringAssert.Contains("You Have Booked", html)
        ' Evening: tokens 1, 3, 5 by 2, fifteen minutes each from 16:00.
        StringAssert.Contains("data-session='EVE' data-token='3' id='divSlot", html)
        IdsDiffer(html)
        StringAssert.Contains("Doctor on Leave", Fill("FillSlots", Site.Day(3)))
        ' Only the three evening tokens remain on day 3.
        Assert.AreEqual({"16:00", "16:30", "17:00"}, Times(Fill("FillSlots", Site.Day(3))), "leave of the morning session only")
    End Sub

    <Test>
    Public Sub TokenSessionsFillUp()
        Site.Exec("UPDATE HospitalSettings SET AppointmentMode = 1")
        ' Eight of the evening's ten tokens booked: on day 4 two more are blocked, so it is full.
        For t As Integer = 11 To 18
            ' Tokens 11 to 18 take eight of the ten evening tokens. Day 1 keeps two, while on day
            ' 4 the seed's block uses up the last two.
            Book(1, "18:00", "EVE", t, "MH01000002")
            Book(4, "18:00", "EVE", t, "MH01000002")
        Next
        Assert.AreEqual(2, Regex.Matches(Fill("FillSlots", Site.Day(1)), "data-session='EVE'").Count, "the two tokens the session has left")
        StringAssert.DoesNotContain("data-session='EVE'", Fill("FillSlots", Site.Day(4)))
        ' The user holds as many morning tokens as the web offers it.
        For t As Integer = 1 To 5
            ' These five bookings are all by PORTAL, so the web allowance for the morning on day 2
            ' is used up.
            Book(2, "09:00", "MOR", t, "MH01000002", "PORTAL")
        Next
        Dim html = Fill("FillSlots", Site.Day(2))
        StringAssert.Contains("No Slots Available", html)
        StringAssert.DoesNotContain("data-session='MOR'", html)
        ' A non-consulting day of the doctor.
        Dim sat = Enumerable.Range(1, 7).First(Function(d) Date.Today.AddDays(d).DayOfWeek = DayOfWeek.Saturday)
        StringAssert.Contains("Doctor doesn't have Consultation", Fill("FillSlots", Site.Day(sat), "D002"))
    End Sub

    <Test>
    Public Sub TokenWeekView()
        Site.Exec("UPDATE HospitalSettings SET AppointmentMode = 1")
        ' Takes morning token 1 on day 2, while day 1's token 1 stays free.
        Book(2, "09:00", "MOR", 1, "MH01000002")
        ' Day 1: eight of the evening's ten tokens booked. Day 6: the user holds five morning tokens.
        For t As Integer = 11 To 18
            Book(1, "18:00", "EVE", t, "MH01000002")
        Next
        For t As Integer = 6 To 10
            Book(6, "09:00", "MOR", t, "MH01000002", "PORTAL")
        Next
        Dim html = Fill("FillWeekSlots", Site.Day(1))
        IdsDiffer(html)
        ' Only the two evening tokens still free on day 1 are offered.
        Assert.AreEqual(2, Regex.Matches(html, "data-date='" & Site.Day(1) & "' data-doc='D001' data-mode='F' data-session='EVE'").Count)
        StringAssert.Contains("No Slots Available", html)
        StringAssert.DoesNotContain("data-date='" & Site.Day(6) & "' data-doc='D001' data-mode='F' data-session='MOR'", html)
        Assert.AreEqual(7, Regex.Matches(html, "class='ScheduleTitle'").Count)
        StringAssert.Contains("Hospital Holiday - Founders Day", html)
        StringAssert.Contains("data-date='" & Site.Day(1) & "' data-doc='D001' data-mode='F' data-session='MOR' data-token='1'", html)
        StringAssert.DoesNotContain("data-date='" & Site.Day(2) & "' data-doc='D001' data-mode='F' data-session='MOR' data-token='1'", html, "taken")
        StringAssert.Contains("data-session='EVE' data-token='5' data-teleconsult='Y'", html)
        StringAssert.Contains("Doctor on Leave", html)
        ' The limit counts from the chosen day: day 1 + 30 ends the fifth week after two days.
        html = Fill("FillWeekSlots", Site.Day(1), page:=4)
        ' Page 4 starts on day 29, and the limit from day 1 ends on day 31. That gives two titles
        ' here, where slot mode's page 4 showed one.
        Assert.AreEqual(2, Regex.Matches(html, "class='ScheduleTitle'").Count)
        StringAssert.Contains("No Schedule Found", html)
    End Sub

End Class
