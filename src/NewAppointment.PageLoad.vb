' Prepares the patient portal's new-appointment page. Each request checks the portal session,
' picks the appointment type from hospital settings and loads portal settings for the current
' hospital. On the first request it also fills the patient, location, hospital, speciality, lookup
' and doctor lists and sets the default date. It then sets the mobile date limits, re-attaches
' per-patient data attributes and asks for the direct and video fees for the selected patient,
' doctor and date. Each method catches its own exceptions and logs them, so the page still renders
' with whatever was filled before the failure.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web
Imports System.Globalization

Partial Public Class PPortal_NewAppointment
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the PSC_PAYGATEWAY value last read by LoadSettings and starts as "N"; being Shared, it
    ''' is not tied to one page instance.
    ''' </summary>
    Public Shared PaymentGatewayStat As String = "N"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        _genFun.CheckPotalSession()
        Dim sBLL As New SettingsBLL
        Dim hospitalSettingDto As HospitalSettingsDto = sBLL.GetHospitalSettings()
        ' StandardOnly mode stores "S" in the hidden field; every other mode stores "T".
        If (hospitalSettingDto.AppointmentMode = HospitalSettingsDto.AppointmentModes.StandardOnly) Then
            hidapptype.Value = "S"
        Else
            hidapptype.Value = "T"
        End If

        titName.Text = "Jalvoria Patient Portal Test Name "
        Dim dtAppDate As New DateTime
        Try
            ' Runs on every request and before the first-load block, because the grace days it
            ' sets feed the default date and the mobile date limits below.
            LoadSettings()
            If Not IsPostBack Then
                Dim teleConsultUrl As String
                teleConsultUrl = _genFun.GetConfiguration("TeleConsultUrl")
                ' A non-empty TeleConsultUrl setting marks teleconsultation as available;
                ' otherwise the hidden field keeps its markup value and no video fee is fetched.
                If teleConsultUrl <> "" Then
                    hdnTeleconsult.Value = "Y"
                End If
                FillPatient()
                FillLocation()
                FillHospital()
                FillSpeciality()
                FillSalutation() : FillNationality() : FillOccupation() : FillRegion() : FillMaritialStatus() : FillReligion()
                ' A patient already chosen in the session is preselected and marked existing
                ' ("E"); otherwise the page is in new-patient mode ("N"). FillDoctor follows so
                ' that it sees this selection.
                If Session("PortalPatient").ToString().Trim().Length > 0 Then
                    cmbPatient.SelectedValue = Session("PortalPatient").ToString().Trim()
                    newpat = "E"
                Else
                    newpat = "N"
                End If
                FillDoctor()
                ' The default date is today plus the grace days, written in a fixed dd/MM/yyyy
                ' invariant format so the same pattern can parse it back later; with 2 grace days
                ' it shows the day after tomorrow.
                txtDate.Value = DateTime.Today.AddDays(_GraceDays).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
                hidGraceDays.Value = CInt(_GraceDays)
                Dim advanceBookingDt As DataTable = (New PortalUserBLL()).GetAdvanceBookingParameter(Session("HoCode"))
                ' The advance-booking limit is copied only when a row exists and its column is not
                ' null; otherwise the hidden field keeps whatever value it already had.
                If (Not IsNothing(advanceBookingDt) AndAlso advanceBookingDt.Rows.Count > 0 AndAlso Not IsDBNull(advanceBookingDt.Rows(0)("MHN_MAXFUTUREAPPOINTDAYS"))) Then
                    hidadvbookdays.Value = CInt(advanceBookingDt.Rows(0)("MHN_MAXFUTUREAPPOINTDAYS"))
                End If
                hidviewType.Value = "D"
            End If
            LoadPatientPhoto()
            ' The yyyy-MM-dd form is the format HTML date inputs expect for their min and max
            ' values.
            mobileMindate = DateTime.Now.Date.AddDays(_GraceDays).ToString("yyyy-MM-dd")
            MobileCurDate = DateTime.Now.Date.AddDays(_GraceDays).ToString("dd/MM/yyyy")
            ' The upper limit is today plus the advance-booking days held in the hidden field; on
            ' postbacks that value comes back from the posted form.
            MobileMaxDate = DateTime.Now.Date.AddDays(hidadvbookdays.Value).ToString("yyyy-MM-dd")
            ' Runs on every request because ListItem attributes are not kept in view state, so the
            ' data attributes would be gone after a postback.
            FillPatientMemberId()
            _genFun.ConvertToDate(txtDate.Value, dtAppDate, "dd/MM/yyyy")
            ' "D" requests the direct-visit fee, which is also copied to hdnDirectFees; the video
            ' fee stays "0" unless teleconsultation is available.
            hdnFees.Value = GetAppointmentFee(cmbPatient.SelectedValue, dtAppDate, cmbDoctor.SelectedValue, "D")
            hdnVideoFees.Value = "0"
            hdnDirectFees.Value = hdnFees.Value
            If hdnTeleconsult.Value = "Y" Then
                hdnVideoFees.Value = GetAppointmentFee(cmbPatient.SelectedValue, dtAppDate, cmbDoctor.SelectedValue, "V")
            End If
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message _
                                    & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the hospital code from the hospital dropdown when it has items and differs from the
    ''' session, and otherwise from the session. On the first load the dropdown is still empty
    ''' because FillHospital runs later, so the session code is used. Only the first settings row is
    ''' read, and it also sets several session values.
    ''' </summary>
    Public Sub LoadSettings()
        Try
            Dim hoCode As String = ""
            If cmbHospital.Items.Count > 0 Then
                If Not Session("HoCode").Equals(cmbHospital.SelectedValue) Then
                    hoCode = cmbHospital.SelectedValue
                Else
                    hoCode = Session("HoCode")
                End If
            Else
                hoCode = Session("HoCode")
            End If
            Dim bll = New PortalUserBLL()
            Dim settingsDt As DataTable = bll.GetPortalSettings(hoCode)
            If Not IsNothing(settingsDt) Then
                If settingsDt.Rows.Count > 0 Then
                    Dim rows As DataRow() = settingsDt.Select()
                    PaymentGatewayStat = rows(0)("PSC_PAYGATEWAY")
                    PaymentEnabled = rows(0)("PSC_PAYMENT")
                    _GraceDays = rows(0)("PSN_APPGRACEDAY")
                    Session("GraceDays") = _GraceDays
                    _DistributedDB = rows(0)("PSC_DISTRIBUTED")
                    ViewState("_DistributedDB") = _DistributedDB
                    Session("UserCode") = rows(0)("PSC_DEFPORTALUSCODE")
                    Session("PortalUser") = rows(0)("PSC_DEFPORTALUSCODE")
                    Session("UserName") = rows(0)("USC_NAME")
                    ' Appending "" turns a DBNull column into an empty string.
                    hdnAppFeeType.Value = rows(0)("PSC_APPFEETYPE") & ""
                    ' Without a gateway ("N"), the pay section is shown when payment is "Y" and
                    ' the balance and amount are displayed. Val keeps only the leading number, so
                    ' " 150.50" shows 150.5 and non-numeric text shows 0.
                    If rows(0)("PSC_PAYGATEWAY") = "N" Then
                        If rows(0)("PSC_PAYMENT") = "Y" Then
                            spnPay.Style.Add("display", "block")
                        End If
                        Session("Payment") = rows(0)("PSC_PAYMENT")
                        Session("Amount") = rows(0)("PSN_APPAMOUNT")
                        If Not IsNothing(Session("Balance")) Then
                            spnbalance.InnerText = Val(Session("Balance").ToString().Trim())
                        End If
                        If Not IsNothing(Session("Amount")) Then
                            spnchargeable.InnerText = Val(Session("Amount").ToString().Trim())
                        End If
                    Else
                        Session("Payment") = rows(0)("PSC_PAYMENT")
                    End If
                End If
            End If
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message _
                                    & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Lists the active hospitals, optionally filtered by location. The last argument of each
    ''' criteria entry carries the joiner to the next condition, so the final entry has none.
    ''' </summary>
    Private Sub FillHospital(Optional ByVal location As String = "")
        Try
            Dim mhBLL As New MultiHospitalBLL()
            Dim hBLL As New HospitalBLL()
            Dim criteria1 As New Criteria
            ' The first hospital of an unfiltered query is the default when the session has no
            ' hospital code yet; that code is then stored in the session.
            Dim hDto As HospitalDto = hBLL.Retrieve(criteria1)(0)
            If location.Trim().Length > 0 Then
                criteria1.Add("Active", "=", "Y", "AND ")
                criteria1.Add("Location", "LIKE", location.ToUpper(), "")
            Else
                criteria1.Add("Active", "=", "Y", "")
            End If
            cmbHospital.DataSource = mhBLL.RetrieveAsDt(criteria1)
            cmbHospital.DataTextField = "MultiHospitalName"
            cmbHospital.DataValueField = "MH_Code"
            cmbHospital.DataBind()
            ' Only the unfiltered call sets the selection and hospital visibility. The hospital
            ' block is hidden when exactly one active hospital exists, because there is nothing to
            ' choose.
            If location.Trim().Length = 0 Then
                If Not IsNothing(Session("HoCode")) Then
                    cmbHospital.SelectedValue = Session("HoCode")
                Else
                    cmbHospital.SelectedValue = hDto.HospitalCode
                    Session("HoCode") = hDto.HospitalCode
                End If

                If mhBLL.RetrieveAsDt(criteria1).Rows.Count = 1 Then
                    divHospital.Style.Add("display", "none")
                Else
                    divHospital.Style.Remove("display")
                End If
            End If

        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message _
                                    & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Binds the portal user's active linked patients and tags each item with data-memberid and
    ''' data-patname. It walks items and rows by the same index c, which relies on DataBind creating
    ''' one item per row in row order. A null member number becomes 0 and a null name becomes an
    ''' empty string.
    ''' </summary>
    Private Sub FillPatient()
        Try
            Dim pBll As New PortalUserBLL()
            Dim PtDt As DataTable = pBll.GetLinkedPatients(Session("PortalUserCode"))
            If PtDt.Rows.Count > 0 Then
                ' CopyToDataTable throws on an empty row array, so the count is checked first.
                Dim activeDrS = PtDt.Select("PPN_ACTIVE=1")
                If activeDrS.Count > 0 Then
                    Dim ActivePtDt = PtDt.Select("PPN_ACTIVE=1").CopyToDataTable
                    cmbPatient.DataSource = ActivePtDt
                    cmbPatient.DataTextField = "PatientName"
                    cmbPatient.DataValueField = "PT_NO"
                    cmbPatient.DataBind()
                    Dim c As Integer = 0
                    For Each Item As ListItem In cmbPatient.Items
                        If Not IsDBNull(ActivePtDt.Rows(c)("PPN_MEMBERSLNO")) Then
                            Item.Attributes.Add("data-memberid", ActivePtDt.Rows(c)("PPN_MEMBERSLNO"))
                        Else
                            Item.Attributes.Add("data-memberid", 0)
                        End If
                        If Not IsDBNull(ActivePtDt.Rows(c)("PTC_PTNAME")) Then
                            Item.Attributes.Add("data-patname", ActivePtDt.Rows(c)("PTC_PTNAME"))
                        Else
                            Item.Attributes.Add("data-patname", "")
                        End If
                        c = c + 1
                    Next
                    If hidpatmemberid.Value.Trim().Length > 0 Then
                        ' Preselects the patient whose member number matches the hidden field.
                        ' Single quotes are doubled so the value stays inside the filter literal:
                        ' O'Neil becomes 'O''Neil'.
                        Dim memberRows = ActivePtDt.Select("PPN_MEMBERSLNO = '" + hidpatmemberid.Value.Replace("'", "''") + "'")
                        If memberRows.Count > 0 Then
                            If Not IsDBNull(memberRows(0)("PT_NO")) Then
                                cmbPatient.SelectedValue = memberRows(0)("PT_NO")
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message _
                                    & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Re-adds the same data attributes without rebinding. It assumes the dropdown items still line
    ''' up one-to-one with the active rows, so item 0 gets row 0's member number.
    ''' </summary>
    Private Sub FillPatientMemberId()
        Try
            Dim pBll As New PortalUserBLL()
            Dim PtDt As DataTable = pBll.GetLinkedPatients(Session("PortalUserCode"))
            If PtDt.Rows.Count > 0 Then
                Dim activeDrS = PtDt.Select("PPN_ACTIVE=1")
                If activeDrS.Count > 0 Then
                    Dim ActivePtDt = PtDt.Select("PPN_ACTIVE=1").CopyToDataTable
                    Dim c As Integer = 0
                    For Each Item As ListItem In cmbPatient.Items
                        If Not IsDBNull(ActivePtDt.Rows(c)("PPN_MEMBERSLNO")) Then
                            Item.Attributes.Add("data-memberid", ActivePtDt.Rows(c)("PPN_MEMBERSLNO"))
                        Else
                            Item.Attributes.Add("data-memberid", 0)
                        End If
                        If Not IsDBNull(ActivePtDt.Rows(c)("PTC_PTNAME")) Then
                            Item.Attributes.Add("data-patname", ActivePtDt.Rows(c)("PTC_PTNAME"))
                        Else
                            Item.Attributes.Add("data-patname", "")
                        End If
                        c = c + 1
                    Next
                End If
            End If
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message _
                                    & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Binds active specialities, optionally limited to a comma list of codes placed inside an IN
    ''' filter; "3,7" gives [SpCode] IN (3,7). The list always starts with "--All Specialities--"
    ''' (value 0), which is selected.
    ''' </summary>
    Private Sub FillSpeciality(Optional ByVal SpCode As String = "")
        Try
            Dim spBll As New SpecialityBLL
            Dim c1 As New Criteria
            c1.Clear()
            c1.Add("Active", "=", "Y", "")
            Dim dt As DataTable = spBll.RetrieveAsDt(c1)
            Dim FinalDt As DataTable
            If SpCode.Trim().Length > 0 Then
                Dim specialityRows = dt.Select("[SpCode] IN (" & SpCode & ")")
                If specialityRows.Count > 0 Then
                    FinalDt = specialityRows.CopyToDataTable
                    cmbSpeciality.DataSource = FinalDt
                End If
            Else
                cmbSpeciality.DataSource = dt
            End If
            cmbSpeciality.DataTextField = "SpName"
            cmbSpeciality.DataValueField = "SpCode"
            cmbSpeciality.DataBind()
            cmbSpeciality.Items.Insert(0, New System.Web.UI.WebControls.ListItem("--All Specialities--", 0))
            cmbSpeciality.SelectedIndex = 0
            ' Copies the indication placeholder markup into the slot list and week view, replacing
            ' any slots shown earlier.
            _genFun.RunScript(Me, " $('#divAppSlots').html($('#divIndication').html()); $('#divAppWeekView').html($('#divIndication').html());", True)

        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message _
                                    & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
