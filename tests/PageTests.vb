Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>The page as a signed-in portal user opens it and posts it back.</summary>
<TestFixture>
Public Class PageTests

    ''' <summary>
    ''' Only the reset runs here. Each test signs in itself, because one test needs a session that
    ''' has not signed in.
    ''' </summary>
    <SetUp>
    Public Sub FreshSeed()
        Site.ResetDb()
    End Sub

    <Test>
    Public Sub OpensWithEveryListFilled()
        Dim p = Portal.SignedIn()
        ' The "" entry is the family member, who has no patient number. The next assertion shows
        ' the member's data attributes.
        Assert.AreEqual({"MH01000001", ""}, p.Options("cmbPatient").Keys.ToArray(), "active linked patients")
        StringAssert.Contains("data-memberid=""1"" data-patname=""Meera Menon""", p.Html)
        Assert.AreEqual({"ALL", "CHENNAI", "KOCHI"}, p.Options("cmbLocation").Keys.ToArray())
        ' Both active hospitals are listed, MH02 first. The session's hospital, MH01, is the one
        ' selected.
        Assert.AreEqual({"MH02", "MH01"}, p.Options("cmbHospital").Keys.ToArray(), "active hospitals")
        Assert.AreEqual("MH01", p.Selected("cmbHospital"))
        ' "0" is the list's leading entry. Only the specialities of doctors in the doctor list
        ' follow it.
        Assert.AreEqual({"0", "CAR", "GEN"}, p.Options("cmbSpeciality").Keys.ToArray(), "specialities of the listed doctors")
        Assert.AreEqual({"0", "D001", "D002"}, p.Options("cmbDoctor").Keys.ToArray(), "web-enabled doctors")
        Assert.AreEqual("D001", p.Selected("cmbDoctor"), "the user's default doctor")
        ' The first offered date is one day after today.
        Assert.AreEqual(Site.Day(1), p.Value("txtDate"), "today plus the grace day")
        Assert.AreEqual("30", p.Value("hidadvbookdays"))
        Assert.AreEqual("S", p.Value("hidapptype"))
        ' Admin 50 + consultation 300 less 10% + registration 20; video: the doctor's 250 instead.
        Assert.AreEqual("340", p.Value("hdnFees"))
        ' For video the doctor's fee replaces the consultation: 50 + 250 + 20 = 320.
        Assert.AreEqual("320", p.Value("hdnVideoFees"))
        Assert.AreEqual("Y", p.Value("hdnTeleconsult"))
        ' The new-patient form's lists are filled on the same first load.
        Assert.AreEqual({"0", "MST", "MR", "MRS", "MS"}, p.Options("cmbTitle").Keys.ToArray(), "the new-patient form's lists")
        Assert.AreEqual(5, p.Options("cmbOccupation").Count)
        StringAssert.Contains("Anil Kumar", p.Html)
    End Sub

    <Test>
    Public Sub WithoutSignInGoesToSignIn()
        ' This Portal has never signed in. Redirects are not followed, so the 302 to the sign-in
        ' page is seen directly.
        Dim r = New Portal().Send(HttpMethod.Get, "/PP/NewAppointment.aspx")
        Assert.AreEqual(HttpStatusCode.Found, r.StatusCode)
        StringAssert.EndsWith("/Login.aspx", r.Headers.Location.ToString())
    End Sub

    <Test>
    Public Sub LocationListsItsHospitalsAndTheirDoctors()
        ' Only MH02's settings change, to amount 75 with fee type V, so the test can tell whose
        ' settings the page shows.
        Site.Exec("UPDATE PortalSettings SET PSN_APPAMOUNT = 75, PSC_APPFEETYPE = 'V' WHERE PSC_MHCODE = 'MH02'")
        Dim p = Portal.SignedIn()
        ' Raises the location list's autopostback. All other fields are posted as the current page
        ' holds them.
        p.PostBack("cmbLocation", New Dictionary(Of String, String) From {{"cmbLocation", "CHENNAI"}})
        Assert.AreEqual({"MH02"}, p.Options("cmbHospital").Keys.ToArray())
        Assert.AreEqual({"0", "D001", "D003"}, p.Options("cmbDoctor").Keys.ToArray(), "the doctors of the chosen hospital")
        ' After the postback, the page's script reloads the slots and the doctor data.
        StringAssert.Contains("FillSlots();LoadDrdata();", p.Html)
        ' Without distributed data, the chargeable amount stays MH01's 100 and not MH02's 75.
        Assert.AreEqual("100", Regex.Match(p.Html, "id=""spnchargeable"">([^<]*)<").Groups(1).Value, "the session's hospital keeps its settings")

        p.PostBack("cmbLocation", New Dictionary(Of String, String) From {{"cmbLocation", "ALL"}})
        Assert.AreEqual({"MH02", "MH01"}, p.Options("cmbHospital").Keys.ToArray(), "ALL lists every active hospital")

        ' Distributed data: the chosen hospital becomes the session's, its settings are loaded.
        Site.Exec("UPDATE PortalSettings SET PSC_DISTRIBUTED = 'Y'")
        ' A new sign-in gives a new session, started with the distributed setting on.
        p = Portal.SignedIn()
        p.PostBack("cmbLocation", New Dictionary(Of String, String) From {{"cmbLocation", "CHENNAI"}})
        Assert.AreEqual({"0", "D001", "D003"}, p.Options("cmbDoctor").Keys.ToArray())
        Assert.AreEqual("75", Regex.Match(p.Html, "id=""spnchargeable"">([^<]*)<").Groups(1).Value)
        Assert.AreEqual("V", p.Value("hdnAppFeeType"))
        ' Opening the page again shows that the choice was kept in the session and not only in the
        ' postback.
        p.Open()
        Assert.AreEqual("MH02", p.Selected("cmbHospital"), "the session's hospital is now the chosen one")
    End Sub

    <Test>
    Public Sub HospitalFillsItsDoctorsAndPatients()
        Dim p = Portal.SignedIn()
        ' The doctors follow the chosen hospital, but the patient list stays the user's.
        p.PostBack("cmbHospital", New Dictionary(Of String, String) From {{"cmbHospital", "MH02"}})
        Assert.AreEqual({"0", "D001", "D003"}, p.Options("cmbDoctor").Keys.ToArray())
        Assert.AreEqual({"MH01000001", ""}, p.Options("cmbPatient").Keys.ToArray())
        p.Open()
        ' A fresh GET shows the session's hospital unchanged.
        Assert.AreEqual("MH01", p.Selected("cmbHospital"), "without distributed data the session keeps its hospital")

        Site.Exec("UPDATE PortalSettings SET PSC_DISTRIBUTED = 'Y'")
        p = Portal.SignedIn()
        ' With distributed data on, choosing a hospital signs the user in again for that hospital.
        ' A reopened page then selects MH02.
        p.PostBack("cmbHospital", New Dictionary(Of String, String) From {{"cmbHospital", "MH02"}})
        Assert.AreEqual({"0", "D001", "D003"}, p.Options("cmbDoctor").Keys.ToArray())
        StringAssert.Contains("LoadDrdata();", p.Html)
        p.Open()
        Assert.AreEqual("MH02", p.Selected("cmbHospital"), "the user was validated again for the chosen hospital")
    End Sub

    <Test>
    Public Sub SpecialityListsItsDoctorsAndStaysChosen()
        Dim p = Portal.SignedIn()
        ' CAR has a single doctor, so the doctor list narrows to D002 and selects it.
        p.PostBack("cmbSpeciality", New Dictionary(Of String, String) From {{"cmbSpeciality", "CAR"}})
        Assert.AreEqual({"0", "D002"}, p.Options("cmbDoctor").Keys.ToArray())
        Assert.AreEqual("D002", p.Selected("cmbDoctor"), "a single doctor is chosen")
        Assert.AreEqual("CAR", p.Selected("cmbSpeciality"))
        Assert.AreEqual({"0", "CAR", "GEN"}, p.Options("cmbSpeciality").Keys.ToArray(), "the other specialities stay selectable")
        ' Choosing "0" brings back every web-enabled doctor.
        p.PostBack("cmbSpeciality", New Dictionary(Of String, String) From {{"cmbSpeciality", "0"}})
        Assert.AreEqual({"0", "D001", "D002"}, p.Options("cmbDoctor").Keys.ToArray())
    End Sub

    <Test>
    Public Sub FillDoctor_SlotModeTakesWebCountTokenModeTakesSessions()
        ' D002 loses its web time-slot count and D001 loses its token sessions, so each mode lists
        ' a different doctor.
        Site.Exec("UPDATE DoctorHospital SET DON_WEBTIMEAPPCOUNT = 0 WHERE DO_CODE = 'D002'")
        Site.Exec("DELETE FROM DoctorSession WHERE DO_CODE = 'D001'")
        Dim p = Portal.SignedIn()
        Assert.AreEqual({"0", "D001"}, p.Options("cmbDoctor").Keys.ToArray(), "slot mode: doctors with web slots")
        ' Reopening the page picks up token mode. The doctor list is then built from token
        ' sessions.
        Site.Exec("UPDATE HospitalSettings SET AppointmentMode = 1")
        p.Open()
        Assert.AreEqual("T", p.Value("hidapptype"))
        Assert.AreEqual({"0", "D002"}, p.Options("cmbDoctor").Keys.ToArray(), "token mode: doctors with token sessions")
    End Sub

    <Test>
    Public Sub DoctorPanelShowsTheChosenDoctor()
        Dim p = Portal.SignedIn()
        ' The doctor panel is refreshed by an async postback. The returned delta is searched as
        ' text.
        Dim delta = p.AsyncPostBack("btnloaddrdata", New Dictionary(Of String, String) From {{"cmbDoctor", "D002"}})
        StringAssert.Contains(">Beena Thomas</div>", delta)
        StringAssert.Contains(">Interventional cardiologist.</div>", delta)
        ' Without a photo, the panel shows img/nophoto.png.
        StringAssert.Contains("src=""img/nophoto.png"" id=""btnclptnt""", delta)
        StringAssert.Contains("id=""hidspeciality"" type=""hidden"" value=""Cardiology""", delta)
        StringAssert.Contains("$('#divShowDocProfile,#btnweekview').show();", delta)

        ' Doctor "0" hides the name, empties the profile and hides the profile and week-view
        ' buttons.
        delta = p.AsyncPostBack("btnloaddrdata", New Dictionary(Of String, String) From {{"cmbDoctor", "0"}})
        StringAssert.Contains("id=""docname"" style=""font-weight: bolder;display:none;""", delta)
        StringAssert.Contains("<div id=""txtprofile"" style=""height:100%;overflow:auto;""></div>", delta)
        StringAssert.Contains("$('#divShowDocProfile,#btnweekview').hide();", delta)
    End Sub

End Class
