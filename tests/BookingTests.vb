Imports System.Text.RegularExpressions

''' <summary>Booking a slot or token, and registering a new patient with a booking.</summary>
<TestFixture>
Public Class BookingTests
    Private p As Portal

    ''' <summary>
    ''' Runs before every test. The database file and mail folder are deleted, so the site rebuilds
    ''' the seed at its next query, and a fresh signed-in session opens the page.
    ''' </summary>
    <SetUp>
    Public Sub FreshSeed()
        Site.ResetDb()
        p = Portal.SignedIn()
    End Sub

    ''' <summary>
    ''' Builds the SaveAppointment data for a slot booking on doctor D001 at MH01. The defaults book
    ''' for the user's own patient MH01000001 as member "0". Passing patNo "" and member "1" books
    ''' for the linked family member instead. The date is Site.Day(offset), so Slot(2, ...) is two
    ''' days from today in dd/MM/yyyy.
    ''' </summary>
    Private Shared Function Slot(ByVal offset As Integer, ByVal time As String, ByVal token As String, Optional ByVal patNo As String = "MH01000001", Optional ByVal member As String = "0") As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {{"PatNo", patNo}, {"MemberID", member}, {"AppointmentDate", Site.Day(offset)}, {"AppointmentType", "S"},
            {"AppointmentTime", time}, {"Schedule", "S1MON"}, {"SlotToken", token}, {"Session", ""}, {"HosCode", "MH01"}, {"Doctor", "D001"}, {"OPDCode", "OP1"},
            {"consulttype", "D"}, {"fee", "340"}, {"Balance", "500"}, {"Chargeable", "100"}}
    End Function

    ''' <summary>
    ''' Calls the FillSlots page method for D001 at MH01 and returns the day view's HTML. The
    ''' patient and name decide which bookings are shown as the user's own.
    ''' </summary>
    Private Function Fill(ByVal offset As Integer, Optional ByVal patient As String = "MH01000001", Optional ByVal name As String = "Ravi Menon") As String
        Return CStr(p.PageMethod("FillSlots", New Dictionary(Of String, String) From {{"Date", Site.Day(offset)}, {"Doctor", "D001"}, {"Hospital", "MH01"},
                                 {"Patient", patient}, {"patientname", name}, {"MobileDevice", "False"}, {"CurPage", "0"}}))
    End Function

    <Test>
    Public Sub BooksASlotAndMailsTheSlip()
        ' Books 10:15 with slot token 7, two days ahead. The answer is the page method's "d"
        ' object, indexed by key below.
        Dim answer = p.PageMethod("SaveAppointment", Slot(2, "10:15", "7"))
        Assert.AreEqual("Success", answer("Status"))
        Assert.AreEqual("Success", answer("MailStat"))
        Assert.AreEqual("General Medicine", answer("Speciality"))
        Assert.AreEqual("Ravi Menon", answer("PatientName"))
        Assert.AreEqual("Dr.Anil Kumar", answer("DoctorName"))
        Assert.AreEqual(Site.Day(2), answer("appdate"))
        Assert.AreEqual("10:15", answer("Apptime"))
        ' The saved row is found by the serial number the answer returns; Site.Query binds the
        ' value to @p0.
        Dim row = Site.Query("SELECT * FROM Appointment WHERE ApBk_SLNO = @p0", CLng(answer("BkSlno"))).Rows(0)
        Assert.AreEqual("MH01000001", row("ApBk_PtNo"))
        Assert.AreEqual("N", row("ApBk_AppCancel"))
        ' Single also asserts that exactly one mail was written since the reset.
        Dim mail = Site.Mails().Single()
        StringAssert.Contains("To: ravi@example.com", mail)
        StringAssert.Contains("Riverside General Hospital", mail)
        StringAssert.Contains("12 Harbour Road, Marine Drive", mail)
        StringAssert.Contains("<td>MH01000001</td>", mail)
        StringAssert.Contains("<td>10:15</td>", mail)
        ' The booking is the patient's own in the day view, and the slot is not offered again.
        Dim html = Fill(2)
        StringAssert.Contains("10:15</span><span class='SelfApp'>You Have Booked", html)
        StringAssert.DoesNotContain("data-slot='10:15'", html)
        ' When a booking fails, "d" is the plain string "Error" rather than an object. Here the
        ' same slot is retried for the family member.
        Assert.AreEqual("Error", p.PageMethod("SaveAppointment", Slot(2, "10:15", "7", "", "1")), "a booked slot is not booked again")
    End Sub

    <Test>
    Public Sub BooksForAFamilyMember()
        ' Books for family member 1, who has no patient number.
        Dim answer = p.PageMethod("SaveAppointment", Slot(2, "11:30", "11", "", "1"))
        Assert.AreEqual("Success", answer("Status"))
        Assert.AreEqual("Meera Menon", answer("PatientName"))
        Dim row = Site.Query("SELECT * FROM Appointment WHERE ApBk_SLNO = @p0", CLng(answer("BkSlno"))).Rows(0)
        ' A member's booking stores no patient number. Its gender and member serial come from the
        ' member.
        Assert.IsTrue(IsDBNull(row("ApBk_PtNo")))
        Assert.AreEqual("F", row("AppBk_Gender"))
        Assert.AreEqual(1, row("MemberSlno"))
        ' With an empty patient number, the day view still marks the booking as the user's own by
        ' matching the patient name.
        StringAssert.Contains("You Have Booked", Fill(2, "", "Meera Menon"), "matched by name without a number")
    End Sub

    <Test>
    Public Sub BooksATokenGivenOrMade()
        ' AppointmentMode 1 puts the hospital in token mode (PageTests sees hidapptype "T").
        Site.Exec("UPDATE HospitalSettings SET AppointmentMode = 1")
        Dim data = Slot(1, "16:30", "3")
        data("AppointmentType") = "T"
        data("Session") = "EVE"
        Dim answer = p.PageMethod("SaveAppointment", data)
        ' A given token is kept as is. The answer also carries the session's time, 16:30.
        Assert.AreEqual("3", answer("Apptoken"))
        Assert.AreEqual("16:30", answer("Apptime"))
        ' A SlotToken of "0" lets the site choose the token. After token 3 is taken, the test
        ' expects 1 and then 5. After that no web token is left, and the answer is "Error".
        data("SlotToken") = "0"
        Assert.AreEqual("1", p.PageMethod("SaveAppointment", data)("Apptoken"), "the first free web token")
        Assert.AreEqual("5", p.PageMethod("SaveAppointment", data)("Apptoken"))
        Assert.AreEqual("Error", p.PageMethod("SaveAppointment", data), "no web token left")
        Dim html = Fill(1)
        ' Once the evening session has no free web token, the day view no longer offers it.
        StringAssert.DoesNotContain("data-session='EVE'", html)
    End Sub

    <Test>
    Public Sub PaymentOnSavesAPendingBooking()
        ' With payment on, the page is opened again before the page method is called.
        Site.Exec("UPDATE PortalSettings SET PSC_PAYMENT = 'Y'")
        p.Open()
        Dim answer = p.PageMethod("SaveAppointment", Slot(2, "10:30", "8"))
        Assert.AreEqual("Success", answer("Status"))
        Assert.AreEqual("0", answer("Balance"))
        Assert.AreEqual("MH01000001", answer("PtNo"))
        Assert.AreEqual("MH01", answer("hospitalCode"))
        ' A booking with a fee is saved with ApBk_AppCancel 'Y' until the fee is paid. A fee of
        ' "0" saves it with an empty value instead.
        Assert.AreEqual("Y", Site.Query("SELECT ApBk_AppCancel FROM Appointment WHERE ApBk_SLNO = @p0", CLng(answer("BkSlno"))).Rows(0)(0), "waits for the fee")
        Dim free = Slot(2, "10:45", "9")
        free("fee") = "0"
        answer = p.PageMethod("SaveAppointment", free)
        Assert.AreEqual("", Site.Query("SELECT ApBk_AppCancel FROM Appointment WHERE ApBk_SLNO = @p0", CLng(answer("BkSlno"))).Rows(0)(0))
    End Sub

    <Test>
    Public Sub AFailureAnswersError()
        ' Leaving out OPDCode makes the save fail. The answer's Msg names the missing field.
        Dim data = Slot(2, "10:15", "7")
        data.Remove("OPDCode")
        Dim answer = p.PageMethod("SaveAppointment", data)
        Assert.AreEqual("Error", answer("Status"))
        StringAssert.Contains("OPDCode", answer("Msg"))
        ' MH01000002 is not among the user's patients, so the answer is the string "Error".
        Assert.AreEqual("Error", p.PageMethod("SaveAppointment", Slot(2, "10:15", "7", "MH01000002")), "a patient the user does not book for")
        ' Neither failure added a row, so only the seed's one appointment remains.
        Assert.AreEqual(1, Site.Query("SELECT COUNT(*) FROM Appointment").Rows(0)(0))
    End Sub

    <Test>
    Public Sub RegistersANewPatientAndBooks()
        ' Starts from a normal slot booking and adds the new patient's details.
        Dim data = Slot(2, "11:45", "12")
        For Each kv In {"PtName=Anu Joseph", "SaCode=MS", "Gender=F", "dob=02/03/1990", "LoAdd1=7 Hill Road", "LoAdd2=", "LoAdd3=", "LoAdd4=", "City=EKM",
                        "LoPin=682011", "PrAdd1=7 Hill Road", "PrAdd2=", "PrAdd3=", "PrAdd4=", "PrPin=682011", "Nationality=IN", "Religion=CHR",
                        "Occupation=SAL", "MaritialStat=S", "Mobile=9847000009", "Email=anu@example.com"}
            ' Each "key=value" is split at '='. For example, "LoAdd2=" gives the key LoAdd2 with
            ' the value "".
            data(kv.Split("="c)(0)) = kv.Split("="c)(1)
        Next
        Dim answer = p.PageMethod("SaveNewPatientAppointment", data)
        Assert.AreEqual("Anu Joseph", answer("PatientName"))
        Assert.AreEqual("11:45", answer("Apptime"))
        Assert.AreEqual("Success", answer("MailStat"))
        Dim patient = Site.Query("SELECT * FROM Patient WHERE PatientName = 'Anu Joseph'").Rows(0)
        ' The new patient gets the next number after the seed's MH01000001 and MH01000002.
        Assert.AreEqual("MH01000003", patient("PtNo"))
        ' The dob is read day first, so "02/03/1990" becomes 2 March 1990.
        Assert.AreEqual("1990-03-02", CDate(patient("Dob")).ToString("yyyy-MM-dd"))
        Assert.AreEqual("MH01000003", Site.Query("SELECT ApBk_PtNo FROM Appointment WHERE ApBk_SLNO = @p0", CLng(answer("BkSlno"))).Rows(0)(0))
        ' The new patient is linked, as active, to portal user 1, who is the signed-in user.
        Assert.AreEqual(1, Site.Query("SELECT COUNT(*) FROM PortalPatient WHERE PT_NO = 'MH01000003' AND PUN_SLNO = 1 AND PPN_ACTIVE = 1").Rows(0)(0), "linked to the user")
        StringAssert.Contains("Anu Joseph", Site.Mails().Single())
        data.Remove("Religion")
        ' Without Religion, registration fails and the answer is "Error".
        Assert.AreEqual("Error", p.PageMethod("SaveNewPatientAppointment", data))
    End Sub

End Class
