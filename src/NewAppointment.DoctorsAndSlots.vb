' Fills the new-appointment page's doctor, location and hospital-dependent lists, and exposes two
' page methods that return appointment HTML for a chosen date. FillDoctor loads doctors for the
' selected hospital, filters them by the hidapptype value, binds cmbDoctor and pre-selects the
' user's saved default doctor. It then rebuilds the speciality list from the doctors it found and
' finishes by calling btnloaddrdata_ServerClick. The location and speciality change handlers
' refill the lists in a fixed order, location, then hospital, then doctor. FillSlots and
' FillWeekSlots are shared and rely only on their Data argument and the hospital settings.
Imports System.Web
Imports System.Web.Services
Imports System.Web.UI.WebControls
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain

Partial Class PPortal_NewAppointment
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' An empty SpecialityCode means no speciality filter. Any exception is logged and swallowed,
    ''' so cmbDoctor can be left cleared or only partly filled.
    ''' </summary>
    Private Sub FillDoctor(Optional ByVal SpecialityCode As String = "")
        Try
            Dim _doctors As DataTable
            Dim _webDoctors As DataTable
            Dim _drdata As DataTable
            Dim _doctorBll As New DoctorBLL
            Dim _criteria As New Cylaza.Mediware.CAS.Core.Criteria

            _criteria.Clear()
            ' Takes the first hospital returned for an empty criteria set. If none is returned,
            ' indexing (0) throws and the catch block logs it.
            Dim _hospital As Cylaza.Mediware.CAS.Core.HospitalDto = New Cylaza.Mediware.CAS.Domain.HospitalBLL().Retrieve(_criteria)(0)
            ' The same criteria object is reused for the doctor query, so it must be empty again
            ' before speciality or status conditions are added.
            _criteria.Clear()

            cmbDoctor.Items.Clear()

            ' The central-hospital path asks GetMultiHospitalDoctors for the hospital in
            ' cmbHospital. The other path filters the doctor table directly on Active and
            ' DOC_NOTINAPPOIMENT.
            If _hospital.CentralHospital Then
                If SpecialityCode.Length > 0 Then
                    _criteria.Add("SpCode", "=", SpecialityCode, "")
                End If
                _drdata = _doctorBll.GetMultiHospitalDoctors(_criteria, cmbHospital.SelectedValue)
                If Not IsNothing(_drdata) Then
                    If _drdata.Rows.Count > 0 Then
                        If hidapptype.Value = "S" Then
                            ' Type "S" keeps only doctors with a positive DON_WEBTIMEAPPCOUNT who
                            ' are in appointments and web-enabled, sorted by DocName. If no row
                            ' matches, DataSource is left unset and only the placeholder item
                            ' appears.
                            Dim _row As DataRow() = _drdata.Select("[DON_WEBTIMEAPPCOUNT] > 0 AND [DOC_NOTINAPPOIMENT]='N' AND [DOC_ENABLEWEBAPP]='Y'", "DocName")
                            If Not IsNothing(_row) Then
                                If _row.Count > 0 Then
                                    _webDoctors = _row.CopyToDataTable()
                                    cmbDoctor.DataSource = _webDoctors
                                End If
                            End If
                        ElseIf hidapptype.Value = "T" Then
                            Dim _DoctorList As String = ""
                            Dim dt As DataTable
                            dt = New PortalUserBLL().GetAppointmentDoctorList(cmbHospital.SelectedValue)
                            For Each drw As DataRow In dt.Rows
                                ' Builds a quoted IN list. For example, codes A1 and B2 become
                                ' "A1,B2,", then "A1','B2','" after Replace, then "A1','B2" after
                                ' TrimEnd, and finally "'A1','B2'". With no rows the result is
                                ' "''", which matches no doctor.
                                _DoctorList = _DoctorList & "" & drw("DO_CODE") & ","
                            Next
                            _DoctorList = _DoctorList.Replace(",", "','")
                            Dim _trimChars = New Char() {","c, "'"c}
                            _DoctorList = _DoctorList.TrimEnd(_trimChars)
                            _DoctorList = "'" & _DoctorList & "'"
                            If _drdata.Rows.Count > 0 Then
                                Dim _row As DataRow() = _drdata.Select("[DoCode] IN (" + _DoctorList + ") AND [DOC_NOTINAPPOIMENT]='N' AND [DOC_ENABLEWEBAPP]='Y'", "DocName")
                                If Not IsNothing(_row) Then
                                    If _row.Count > 0 Then
                                        cmbDoctor.DataSource = _row.CopyToDataTable()
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                If SpecialityCode.Length > 0 Then
                    ' The last condition gets an empty joiner and the others get " AND ", so the
                    ' Criteria object can chain them. Without a speciality, the second condition
                    ' ends the chain instead.
                    _criteria.Add("Active", "=", "Y", " AND ")
                    _criteria.Add("DOC_NOTINAPPOIMENT", "=", "N", " AND ")
                    _criteria.Add("SpCode", "=", SpecialityCode, "")
                Else
                    _criteria.Add("Active", "=", "Y", " AND ")
                    _criteria.Add("DOC_NOTINAPPOIMENT", "=", "N", " ")
                End If
                _doctors = _doctorBll.RetrieveAsDt(_criteria, "")
                If Not IsNothing(_doctors) Then
                    If _doctors.Rows.Count > 0 Then
                        If hidapptype.Value = "S" Then
                            ' On this path the criteria already exclude doctors who are not in
                            ' appointments, so only the web count is filtered here.
                            Dim _row As DataRow() = _doctors.Select("[DON_WEBTIMEAPPCOUNT] > 0")
                            If Not IsNothing(_row) Then
                                If _row.Count > 0 Then
                                    _webDoctors = _row.CopyToDataTable()
                                    cmbDoctor.DataSource = _webDoctors
                                End If
                            End If
                        ElseIf hidapptype.Value = "T" Then
                            Dim _DoctorList As String = ""
                            Dim dt As DataTable

                            dt = New PortalUserBLL().GetAppointmentDoctorList(cmbHospital.SelectedValue)
                            For Each drw As DataRow In dt.Rows
                                _DoctorList = _DoctorList & "" & drw("DO_CODE") & ","
                            Next
                            _DoctorList = _DoctorList.Replace(",", "','")
                            Dim _trimChars = New Char() {","c, "'"c}
                            _DoctorList = _DoctorList.TrimEnd(_trimChars)
                            _DoctorList = "'" & _DoctorList & "'"

                            If _doctors.Rows.Count > 0 Then
                                Dim _row As DataRow() = _doctors.Select("[DoCode] IN (" + _DoctorList + ") AND [DOC_NOTINAPPOIMENT]='N' ", "DocName")

                                If Not IsNothing(_row) Then
                                    If _row.Count > 0 Then
                                        cmbDoctor.DataSource = _row.CopyToDataTable()
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            cmbDoctor.DataTextField = "DocName"
            cmbDoctor.DataValueField = "DoCode"
            cmbDoctor.DataBind()
            ' Index 0 is always the placeholder with value "0". Later checks on SelectedIndex = 0
            ' rely on this.
            cmbDoctor.Items.Insert(0, New ListItem("--Select Doctor--", "0"))
            cmbDoctor.SelectedIndex = 0

            Dim _userDefaults As DataTable = New PortalUserBLL().GetDefaultSettingsForUser(Session("PortalUserCode"), cmbPatient.SelectedValue)

            ' Holds whatever table was bound. It is Nothing when no branch found matching doctors,
            ' and the default-doctor and speciality steps skip that case.
            Dim _resultDoc As DataTable = cmbDoctor.DataSource
            If Not IsNothing(_userDefaults) Then
                If _userDefaults.Rows.Count > 0 Then
                    If Not IsDBNull(_userDefaults.Rows(0)("PUC_DOCODE")) Then
                        If Not IsNothing(_resultDoc) Then
                            ' The saved default doctor is checked against the bound rows first,
                            ' because setting SelectedValue to a value missing from the list
                            ' throws.
                            Dim result As Integer = _resultDoc.Select("[DOCODE]='" & _userDefaults.Rows(0)("PUC_DOCODE") & "'").Count()
                            If (result > 0) Then
                                cmbDoctor.SelectedValue = _userDefaults.Rows(0)("PUC_DOCODE")
                            End If
                        End If
                    Else
                        cmbDoctor.SelectedIndex = 0
                    End If
                End If
            End If

            ' With the placeholder plus exactly one doctor, that doctor is selected automatically.
            If cmbDoctor.SelectedIndex = 0 And cmbDoctor.Items.Count = 2 Then
                cmbDoctor.SelectedIndex = 1
            End If

            Dim _speList As String = ""
            If Not IsNothing(_resultDoc) Then
                For Each row As DataRow In _resultDoc.Rows
                    ' Collects each bound doctor's SpCode as a quoted, comma-separated list. Rows
                    ' "01" and "02" give "'01', '02', ", which TrimEnd turns into "'01', '02'".
                    ' Duplicates are kept.
                    _speList = _speList & "'" & row("SpCode").ToString() & "', "
                Next
            End If
            Dim trimChars = New Char() {","c, " "c}
            _speList = _speList.TrimEnd(trimChars)
            FillSpeciality(_speList)

            ' When a speciality was chosen, the speciality list is rebuilt from all of the
            ' hospital's doctors rather than only the filtered ones. This happens only for type
            ' "S", so the user can still switch to another speciality.
            If SpecialityCode.Trim.Length > 0 Then
                _criteria.Clear()
                Dim _hospitalDoctors As DataTable = _doctorBll.GetMultiHospitalDoctors(_criteria, cmbHospital.SelectedValue)
                If hidapptype.Value = "S" Then
                    Dim _row As DataRow() = _hospitalDoctors.Select("[DON_WEBTIMEAPPCOUNT] > 0 AND [DOC_NOTINAPPOIMENT]='N'")
                    If Not IsNothing(_row) Then
                        If _row.Count > 0 Then
                            _webDoctors = _row.CopyToDataTable()
                            cmbDoctor.DataSource = _webDoctors

                            Dim _webSpeList As String = ""
                            For Each row As DataRow In _webDoctors.Rows
                                _webSpeList = _webSpeList & "'" & row("SpCode").ToString() & "', "
                            Next
                            Dim _trimChars = New Char() {","c, " "c}
                            _webSpeList = _webSpeList.TrimEnd(_trimChars)
                            FillSpeciality(_webSpeList)
                        End If
                    End If
                End If
            End If

            ' Passes Nothing for sender and event args, so that handler must not depend on them.
            btnloaddrdata_ServerClick(Nothing, Nothing)
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Location text is used as both display text and value. The "ALL" entry inserted at index 0 is
    ''' what cmbLocation_SelectedIndexChanged treats as no location filter.
    ''' </summary>
    Private Sub FillLocation()
        Try
            Dim _multihospitalBLL As New MultiHospitalBLL
            Dim cmd As String = ""
            cmbLocation.DataSource = _multihospitalBLL.GetLocation(cmd)
            cmbLocation.DataTextField = "location"
            cmbLocation.DataValueField = "location"
            cmbLocation.DataBind()
            cmbLocation.Items.Insert(0, "ALL")

        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' The hospital list is refilled before the doctors, because FillDoctor reads
    ''' cmbHospital.SelectedValue.
    ''' </summary>
    Protected Sub cmbLocation_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLocation.SelectedIndexChanged
        Try
            If cmbLocation.SelectedIndex > 0 Then
                FillHospital(cmbLocation.SelectedValue)
                cmbHospital.Focus()
            Else
                FillHospital("")
                cmbHospital.Focus()
            End If
            ' With a distributed database, the chosen hospital is stored in Session("HoCode")
            ' first. The user is then validated again with the stored credentials and the session
            ' values are refreshed before LoadSettings and FillDoctor. Only the non-distributed
            ' paths queue the client FillSlots and LoadDrdata scripts.
            If Not IsNothing(ViewState("_DistributedDB")) Then
                If ViewState("_DistributedDB") = "Y" Then
                    Session("HoCode") = cmbHospital.SelectedValue
                    Dim _portalUser As PortalUserDto
                    _portalUser = New PortalUserBLL().ValidateAndInsertUser(Session("Uname").ToString.Trim, Session("Pwd").ToString.Trim)

                    If Not IsNothing(_portalUser) Then
                        If _portalUser.UserCode <> "" Then
                            Session.Add("PortalUserCode", _portalUser.PunCode)
                            Session.Add("PortalUserName", _portalUser.UserName)
                            ' PatientNo is added only when it is not DBNull. Otherwise any earlier
                            ' PortalPatient value stays in the session.
                            If Not IsDBNull(_portalUser.PatientNo) Then Session.Add("PortalPatient", _portalUser.PatientNo)
                            Session.Add("PortalDispName", _portalUser.DisplayName)
                            Session("Balance") = _portalUser.Balance
                            LoadSettings()
                            FillDoctor()
                        Else
                            FillDoctor()
                        End If
                    Else
                        FillDoctor()
                    End If
                Else
                    FillDoctor()
                    _genFun.RunScript(Me, "FillSlots();LoadDrdata();", False)
                End If
            Else
                FillDoctor()
                _genFun.RunScript(Me, "FillSlots();LoadDrdata();", False)
            End If
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Index 0 is the placeholder, so it reloads doctors without a speciality filter.
    ''' </summary>
    Protected Sub cmbSpeciality_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSpeciality.SelectedIndexChanged
        If cmbSpeciality.SelectedIndex > 0 Then
            ' The choice is kept in hidspcode and restored after FillDoctor, because FillDoctor
            ' passes a new list to FillSpeciality, which refills this dropdown.
            hidspcode.Value = cmbSpeciality.SelectedValue
            FillDoctor(cmbSpeciality.SelectedValue)
            cmbDoctor.Focus()
            cmbSpeciality.SelectedValue = hidspcode.Value
        Else
            FillDoctor()
            cmbDoctor.Focus()
        End If
    End Sub

    <WebMethod()> _
    Public Shared Function FillSlots(ByVal Data As Dictionary(Of String, String)) As String
        Dim _SetBll As New SettingsBLL
        Dim _hospSetting As HospitalSettingsDto
        Dim _genFun As New GenFunction
        Dim _APdate As Date
        Dim _strText As String
        ' An empty date skips the check. Any other date is parsed as dd/MM/yyyy, and because the
        ' comparison is <=, a date equal to today is rejected along with past dates.
        If Not Data("Date") = "" Then
            _genFun.ConvertToDate(Data("Date"), _APdate, "dd/MM/yyyy")
            If _APdate <= Date.Today Then
                _strText = "<div class='NoSlots'>Invalid date selection, Appointment only for future date</div>"
                Return _strText
            End If
        End If

        _hospSetting = _SetBll.GetHospitalSettings()

        ' The hospital's appointment mode decides the renderer. Slots mode uses AppDayView and
        ' every other mode uses the token day view; both receive the hospital's time format.
        If _hospSetting.AppointmentMode = Cylaza.Mediware.CAS.Core.HospitalSettingsDto.AppointmentModes.Slots Then
            _strText = AppDayView(Data, _hospSetting.TimeformatCAS)
        Else
            _strText = AppToken_DayView_New(Data, _hospSetting.TimeformatCAS)
        End If
        Return _strText
    End Function

    <WebMethod()> _
    Public Shared Function FillWeekSlots(ByVal Data As Dictionary(Of String, String)) As String
        Dim _SetBll As New SettingsBLL
        Dim _hospSetting As HospitalSettingsDto
        Dim _genFun As New GenFunction
        Dim _APdate As Date
        Dim _strText As String
        If Not Data("Date") = "" Then
            _genFun.ConvertToDate(Data("Date"), _APdate, "dd/MM/yyyy")
            If _APdate <= Date.Today Then
                _strText = "<div class='NoSlots'>Invalid date selection, Appointment only for future date</div>"
                Return _strText
            End If
        End If

        _hospSetting = _SetBll.GetHospitalSettings()

        If _hospSetting.AppointmentMode = Cylaza.Mediware.CAS.Core.HospitalSettingsDto.AppointmentModes.Slots Then
            _strText = AppWeekView(Data, _hospSetting.TimeformatCAS)
        Else
            _strText = AppWeek_Token_View(Data, _hospSetting.TimeformatCAS)
        End If
        Return _strText
    End Function

End Class
