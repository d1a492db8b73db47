Imports System.Data.Common
Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Each public method opens its own connection through Db. Only Create and the private Save
    ''' share one connection and transaction.
    ''' </summary>
    Public Class PortalUserBLL

#Region "Portal user and settings"

        Public Function GetPortalSettings(ByVal hoCode As String) As DataTable
            ' The LEFT JOIN keeps a settings row whose default user has no Users row; USC_NAME is
            ' NULL then.
            Return Db.Table("SELECT P.*, U.USC_NAME FROM PortalSettings P LEFT JOIN Users U ON U.USC_CODE = P.PSC_DEFPORTALUSCODE WHERE P.PSC_MHCODE = @p0", hoCode)
        End Function

        Public Function GetAdvanceBookingParameter(ByVal hoCode As String) As DataTable
            ' Gives an empty table for an unknown hospital code.
            Return Db.Table("SELECT MHN_MAXFUTUREAPPOINTDAYS FROM MultiHospital WHERE MH_Code = @p0", hoCode)
        End Function

        ''' <summary>
        ''' Checks the portal user's name and password; Nothing when they are wrong. UserCode is
        ''' the default portal user of the session's hospital, "" when that hospital has no
        ''' portal settings.
        ''' </summary>
        Public Function ValidateAndInsertUser(ByVal uname As String, ByVal pwd As String) As PortalUserDto
            ' Both the name and the password are matched by equality in SQL. Only the first
            ' matching row is used.
            Dim dt = Db.Table("SELECT * FROM PortalUser WHERE PUC_USERNAME = @p0 AND PUC_PASSWORD = @p1", uname, pwd)
            If dt.Rows.Count = 0 Then Return Nothing
            Dim row = dt.Rows(0)
            ' Optional NULL columns fall back to "" or 0.0.
            Dim dto As New PortalUserDto With {.PunCode = row("PUN_SLNO"), .UserName = row("PUC_USERNAME"), .PatientNo = Db.Field(row, "PUC_PTNO", ""),
                                               .DisplayName = Db.Field(row, "PUC_DISPNAME", ""), .Balance = Db.Field(row, "PUN_BALANCE", 0.0)}
            Dim hoCode As Object = Nothing
            ' Outside a request, or without a session, hoCode stays Nothing. CStr then gives
            ' Nothing, Db binds it as NULL, and PSC_MHCODE = NULL matches no row, so UserCode
            ' stays "".
            If HttpContext.Current IsNot Nothing AndAlso HttpContext.Current.Session IsNot Nothing Then hoCode = HttpContext.Current.Session("HoCode")
            Dim settings = GetPortalSettings(CStr(hoCode))
            If settings.Rows.Count > 0 Then dto.UserCode = Db.Field(settings.Rows(0), "PSC_DEFPORTALUSCODE", "")
            Return dto
        End Function

        Public Function UserDetails(ByVal punCode As Object) As DataTable
            ' CLng throws when punCode is not numeric.
            Return Db.Table("SELECT PUN_SLNO, PUC_USERNAME, PUC_EMAIL, PUC_DISPNAME FROM PortalUser WHERE PUN_SLNO = @p0", CLng(punCode))
        End Function

        Public Function GetUsers(ByVal user As Object, ByVal status As Char) As DataTable
            ' The status character is bound as a one-character string.
            Return Db.Table("SELECT USC_CODE, USC_NAME FROM Users WHERE USC_CODE = @p0 AND USC_STATUS = @p1", CStr(user), CStr(status))
        End Function

        Public Function GetLinkedPatients(ByVal punCode As Object) As DataTable
            ' Without a Patient row, the LEFT JOIN falls back to the name stored on the link.
            ' Members come in PPL_SLNO order.
            Return Db.Table("SELECT L.PT_NO, COALESCE(P.PatientName, L.PTC_NAME) AS PatientName, L.PTC_PTNAME, L.PPN_ACTIVE, L.PPN_MEMBERSLNO " &
                            "FROM PortalPatient L LEFT JOIN Patient P ON P.PtNo = L.PT_NO WHERE L.PUN_SLNO = @p0 ORDER BY L.PPL_SLNO", CLng(punCode))
        End Function

        ''' <summary>A family member linked to the portal user, by member id.</summary>
        Public Function GetPortalPatientsData(ByVal punCode As String, ByVal memberId As String) As DataTable
            ' Val reads the leading number of memberId: "3" gives 3, "3a" gives 3 and "" gives 0.
            ' The date of birth comes back as dd/mm/yyyy text.
            Return Db.Table("SELECT PTC_NAME, PTC_MOBILE, PTC_LOPHONE, PTC_EMAIL, SA_CODE, PTC_ADD1, strftime('%d/%m/%Y', PTD_DOB) AS PTD_DOB, PTC_SEX " &
                            "FROM PortalPatient WHERE PUN_SLNO = @p0 AND PPN_MEMBERSLNO = @p1", CLng(punCode), Val(memberId))
        End Function

        Public Function GetDefaultSettingsForUser(ByVal punCode As Object, ByVal ptNo As String) As DataTable
            Return Db.Table("SELECT PUC_DOCODE FROM PortalUserDefault WHERE PUN_SLNO = @p0 AND PT_NO = @p1", CLng(punCode), ptNo)
        End Function

        Public Function GetInsurancemessage(ByVal key As String) As String
            ' Returns Nothing both when no message has the key and when the message is NULL.
            Dim msg = Db.Scalar("SELECT PMC_MESSAGE FROM PortalMessage WHERE PMC_KEY = @p0", key)
            If msg Is Nothing OrElse IsDBNull(msg) Then Return Nothing
            Return CStr(msg)
        End Function

        Public Function GetImagePath(ByVal key As String) As String
            ' Returns "" both when no row has the key and when the path is NULL.
            Dim path = Db.Scalar("SELECT IPC_PATH FROM ImagePath WHERE IPC_KEY = @p0", key)
            If path Is Nothing OrElse IsDBNull(path) Then Return ""
            Return CStr(path)
        End Function

        Public Function GetUploadedData(ByVal doctor As String) As DataTable
            Return Db.Table("SELECT D.DOC_IMAGEPATH AS doc_imagepath, D.DOC_PROFILE AS doc_profile, S.SpName AS SPC_DESC FROM Doctor D " &
                            "LEFT JOIN Speciality S ON S.SpCode = D.SpCode WHERE D.DO_CODE = @p0", doctor)
        End Function

        ''' <summary>Books the charge against the portal account and moves its balance.</summary>
        Public Function UpdatePortalFund(ByVal fund As PortalFund) As Boolean
            ' The insert and the update below run on separate connections, each committed on its
            ' own. PF_DATE is stored as ISO text.
            Db.Execute("INSERT INTO PortalFund (ApBk_SLNO, PtNo, MH_Code, PUN_SLNO, UserCode, NetBalance, PF_DATE) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                       fund.Bkslno, fund.PtNo, fund.MultiHospitalCode, fund.PortalNo, fund.UserCode, fund.NetBalance, Date.Now)
            ' True only when exactly one PortalUser row changed. A NULL balance counts as 0: a
            ' balance of 500 with a NetBalance of -200 becomes 300.
            Return Db.Execute("UPDATE PortalUser SET PUN_BALANCE = COALESCE(PUN_BALANCE, 0) + @p0 WHERE PUN_SLNO = @p1", fund.NetBalance, fund.PortalNo) = 1
        End Function

#End Region

#Region "Doctors, sessions and counts"

        ''' <summary>Doctors with token sessions at the hospital.</summary>
        Public Function GetAppointmentDoctorList(ByVal hospital As String) As DataTable
            ' Each doctor with at least one session at the hospital appears once.
            Return Db.Table("SELECT DISTINCT DO_CODE FROM DoctorSession WHERE SSC_MHCODE = @p0", hospital)
        End Function

        Public Function GetDoctorSessions(ByVal doctor As String, ByVal hospital As String) As DataTable
            ' The LEFT JOIN gives a NULL DOC_NONCON when the doctor has no DoctorHospital row.
            ' Sessions are ordered by their start time.
            Return Db.Table("SELECT S.CS_CODE, C.CSC_DESC, S.SSC_MHCODE, S.SSN_TOTAL AS Total, S.SSN_INETTOKEN, S.SSN_ADVSTEP, S.SSN_INETSTART, S.SSN_DURATION, " &
                            "H.DOC_NONCON, S.DOD_CON_STARTDT, C.CSN_STIME FROM DoctorSession S JOIN ConsultSession C ON C.CS_CODE = S.CS_CODE " &
                            "LEFT JOIN DoctorHospital H ON H.DO_CODE = S.DO_CODE AND H.MH_Code = S.SSC_MHCODE WHERE S.DO_CODE = @p0 AND S.SSC_MHCODE = @p1 ORDER BY C.CSN_STIME",
                            doctor, hospital)
        End Function

        ''' <summary>How many web bookings a user may hold with the doctor on one day.</summary>
        Public Function GetAppointmentCount(ByVal central As String, ByVal doctor As String, ByVal hospital As String) As Integer
            Dim count As Object
            ' Only "Y" reads the per-hospital count; any other value reads the count on the Doctor
            ' row.
            If central = "Y" Then
                count = Db.Scalar("SELECT DON_WEBTIMEAPPCOUNT FROM DoctorHospital WHERE DO_CODE = @p0 AND MH_Code = @p1", doctor, hospital)
            Else
                count = Db.Scalar("SELECT DON_WEBTIMEAPPCOUNT FROM Doctor WHERE DO_CODE = @p0", doctor)
            End If
            ' A missing row or a NULL count gives 0.
            If count Is Nothing OrElse IsDBNull(count) Then Return 0
            Return CInt(count)
        End Function

        Private Const Live As String = " AND ApBk_AppCancel = 'N' AND ApBk_DoctorCode = @p0 AND date(ApBk_AppDate) = date(@p1)"

        Public Function GetAppointmentCountForUser(ByVal user As Object, ByVal day As Date, ByVal doctor As String) As Integer
            ' @p2 comes first in the text but is bound as the third value; the user is passed as
            ' text.
            Return CInt(Db.Scalar("SELECT COUNT(*) FROM Appointment WHERE ApBk_AppUserCode = @p2" & Live, doctor, day, CStr(user)))
        End Function

        Public Function GetAppointmentCountForToken(ByVal session As String, ByVal day As Date, ByVal doctor As String) As Integer
            ' Counts the live bookings in the session on the day.
            Return CInt(Db.Scalar("SELECT COUNT(*) FROM Appointment WHERE ApBk_SessionCode = @p2" & Live, doctor, day, session))
        End Function

        Public Function GetAppointmentCountForUserInToken(ByVal user As Object, ByVal day As Date, ByVal session As String, ByVal doctor As String) As Integer
            ' Counts by both session and user; @p3 holds the user.
            Return CInt(Db.Scalar("SELECT COUNT(*) FROM Appointment WHERE ApBk_SessionCode = @p2 AND ApBk_AppUserCode = @p3" & Live, doctor, day, session, CStr(user)))
        End Function

        ''' <summary>
        ''' The first web token of the session (from SSN_INETSTART by SSN_ADVSTEP, SSN_INETTOKEN
        ''' of them) that has no booking on the day; 0 when all are taken.
        ''' </summary>
        Public Function GenerateToken(ByVal day As Date, ByVal doctor As String, ByVal session As String, ByVal hospital As String, ByVal user As Object) As Integer
            Dim dt = Db.Table("SELECT SSN_INETSTART, SSN_ADVSTEP, SSN_INETTOKEN FROM DoctorSession WHERE DO_CODE = @p0 AND CS_CODE = @p1 AND SSC_MHCODE = @p2", doctor, session, hospital)
            ' Without a settings row for the doctor, session and hospital, no token is given.
            If dt.Rows.Count = 0 Then Return 0
            ' A NULL start means token 1. The Long fallback narrows to Integer.
            Dim start As Integer = Db.Field(dt.Rows(0), "SSN_INETSTART", 1L)
            ' A step of 0 or less becomes 1, so the tokens tried are never repeated.
            Dim stepBy As Integer = Math.Max(1L, Db.Field(dt.Rows(0), "SSN_ADVSTEP", 1L))
            ' These are the tokens held by live bookings in this session on this day at this
            ' hospital.
            Dim taken = Db.Table("SELECT ApBk_AppToken FROM Appointment WHERE ApBk_SessionCode = @p2 AND ApBk_AppHospitalCode = @p3" & Live, doctor, day, session, hospital)
            ' A NULL token count means no iterations, so the result is 0. With start 5, step 2 and
            ' 3 tokens, the tokens tried are 5, 7 and 9; if 5 and 7 are taken, the result is 9.
            For k As Integer = 0 To CInt(Db.Field(dt.Rows(0), "SSN_INETTOKEN", 0L)) - 1
                If taken.Select("ApBk_AppToken = " & (start + k * stepBy)).Length = 0 Then Return start + k * stepBy
            Next
            Return 0
        End Function

#End Region

#Region "Bookings"

        ''' <summary>
        ''' Saves the booking unless its slot (or session token) is already booked; the saved
        ''' booking has ApBk_SLNO set, 0 when it was not saved.
        ''' </summary>
        Public Function GenerateNewAppointment(ByVal dto As AppointmentDto, ByVal bWaitList As Boolean, ByVal bOverBook As Boolean, ByVal trans As DbTransaction, ByVal remarks As String, ByVal fromPortal As String) As AppointmentDto
            ' An over-booking skips the clash check, so it is saved even when its slot or token is
            ' already held.
            Return SaveAlone(dto, Not bOverBook)
        End Function

        ''' <summary>Saves a booking that waits for its payment, as its cancel flag says.</summary>
        Public Function GenerateCancelledAppointment(ByVal dto As AppointmentDto) As AppointmentDto
            ' Never checks for a clash, so this save always inserts.
            Return SaveAlone(dto, False)
        End Function

        Private Function SaveAlone(ByVal dto As AppointmentDto, ByVal checkSlot As Boolean) As AppointmentDto
            Using con = Db.Open(), tr = con.BeginTransaction()
                ' Only a refused save goes uncommitted, and disposing the transaction then rolls
                ' it back. The DTO comes back with ApBk_SLNO set to 0.
                If Save(tr, dto, checkSlot) Then tr.Commit()
            End Using
            Return dto
        End Function

        ''' <summary>Registers the new patient, links it to the portal user and books it.</summary>
        Public Function Create(ByVal dto As PortalNewPatientDTO, ByVal bWaitList As Boolean, ByVal bOverBook As Boolean, ByVal trans As DbTransaction, ByVal remarks As String) As PortalNewPatientDTO
            ' The patient number, the patient row, the link and the booking share one transaction.
            ' When Save refuses the booking, none of them is kept.
            Using con = Db.Open(), tr = con.BeginTransaction()
                Dim hosp As String = dto.ApBk_AppHospitalCode
                ' Finds the largest number after the hospital prefix among patient numbers that
                ' start with it. With prefix "H1" and "H1000041" on file, the result is 41.
                Dim last = Db.Command(con, "SELECT MAX(CAST(substr(PtNo, length(@p0) + 1) AS INTEGER)) FROM Patient WHERE PtNo LIKE @p0 || '%'", {hosp}).ExecuteScalar()
                ' The next number is padded to six digits: 41 gives "H1000042", and no match gives
                ' "H1000001". Numbers from 1000000 upward take seven digits.
                Dim ptNo As String = hosp & (If(IsDBNull(last), 0L, CLng(last)) + 1).ToString("000000")
                Db.Command(con, "INSERT INTO Patient (PtNo, PatientName, SalutationCode, Gender, Dob, PTC_MOBILE, PTC_EMAIL, LoAdd1, LoAdd2, LoAdd3, LoAdd4, City, LoPin, " &
                           "PrAdd1, PrAdd2, PrAdd3, PrAdd4, PrPin, Nationality, Religion, Occupation, MaritalStatus, MultiHospitalCode) VALUES " &
                           "(@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17, @p18, @p19, @p20, @p21, @p22)",
                           {ptNo, dto.PtName, dto.Salutation, dto.Gender, dto.Dob, dto.Mobile, dto.Email, dto.Loadd1, dto.Loadd2, dto.Loadd3, dto.Loadd4, dto.City, dto.LoPin,
                            dto.Pradd1, dto.Pradd2, dto.Pradd3, dto.Pradd4, dto.PrPin, dto.Nationality, dto.Religion, dto.Occupation, dto.MaritialStat, hosp}).ExecuteNonQuery()
                ' The new patient is linked to the portal user as active (1).
                Db.Command(con, "INSERT INTO PortalPatient (PUN_SLNO, PT_NO, PPN_ACTIVE, PTC_PTNAME) VALUES (@p0, @p1, 1, @p2)", {dto.PunSlno, ptNo, dto.PtName}).ExecuteNonQuery()
                ' Copies the new patient's details into the booking fields, so Save stores them on
                ' the booking.
                dto.ApBk_PtNo = ptNo
                dto.ApBk_PtName = dto.PtName
                dto.ApBk_PtMobile = dto.Mobile
                dto.ApBk_PtEmail = dto.Email
                dto.ApBk_PtSalutationCode = dto.Salutation
                dto.ApBk_PtAddress = dto.Loadd1
                dto.AppBk_Dob = dto.Dob
                dto.AppBk_Gender = dto.Gender
                dto.PortalUserCode = dto.PunSlno
                ' The booking is checked unless bOverBook is set. A refused booking also undoes
                ' the patient and the link.
                If Save(tr, dto, Not bOverBook) Then tr.Commit()
            End Using
            Return dto
        End Function

        ''' <summary>
        ''' The caller owns the transaction and commits it only when this returns True.
        ''' </summary>
        Private Function Save(ByVal tr As DbTransaction, ByVal dto As AppointmentDto, ByVal checkSlot As Boolean) As Boolean
            Dim con = tr.Connection
            ' The booking starts on its own day.
            dto.ApBk_AppFrom = dto.ApBk_AppDate.Date.Add(dto.ApBk_AppFrom.TimeOfDay)
            ' Booked for 5 Mar with an ApBk_AppTo of 1 Jan 09:45, the end becomes 5 Mar 09:45.
            dto.ApBk_AppTo = dto.ApBk_AppDate.Date.Add(dto.ApBk_AppTo.TimeOfDay)
            ' Cleared first, so every refused return leaves 0.
            dto.ApBk_SLNO = 0
            Dim token As Boolean = (dto.ApBk_AppMode = HospitalSettingsDto.AppointmentModes.Token)
            If checkSlot Then
                ' A checked token booking needs a token above 0.
                If token AndAlso dto.ApBk_AppToken <= 0 Then Return False
                ' A token clash is the same session and token among mode-1 bookings. A slot clash
                ' is the same hour and minute of start among mode-0 bookings, so 09:30 meets 09:30
                ' whatever the end times are.
                Dim clash As String = If(token, " AND ApBk_AppMode = 1 AND ApBk_SessionCode = @p3 AND ApBk_AppToken = @p4",
                                                " AND ApBk_AppMode = 0 AND strftime('%H%M', ApBk_AppFrom) = strftime('%H%M', @p5)")
                ' All six values are bound, even though each clash text uses only some of @p3 to
                ' @p5.
                Dim taken = Db.Command(con, "SELECT COUNT(*) FROM Appointment WHERE ApBk_AppCancel = 'N' AND ApBk_DoctorCode = @p0 AND ApBk_AppHospitalCode = @p1 " &
                                       "AND date(ApBk_AppDate) = date(@p2)" & clash,
                                       {dto.ApBk_DoctorCode, dto.ApBk_AppHospitalCode, dto.ApBk_AppDate, dto.ApBk_SessionCode, dto.ApBk_AppToken, dto.ApBk_AppFrom}).ExecuteScalar()
                If CLng(taken) > 0 Then Return False
            End If
            ' An empty patient number is stored as NULL.
            Dim ptNo As Object = If(String.IsNullOrEmpty(dto.ApBk_PtNo), Nothing, dto.ApBk_PtNo)
            ' The 31 values bind @p0 to @p30 in the order of the column list, so the two lists
            ' must change together.
            Db.Command(con, "INSERT INTO Appointment (ApBk_DoctorCode, ApBk_PtNo, ApBk_PtName, ApBk_PtMobile, ApBk_PtPhone, ApBk_PtEmail, ApBk_PtSalutationCode, " &
                       "ApBk_PtAddress, AppBk_Dob, AppBk_Gender, ApBk_AppDate, ApBk_AppFrom, ApBk_AppTo, ApBk_ScheduleSerial, ApBk_AppMode, ApBk_AppToken, ApBk_SessionCode, " &
                       "ApBk_OPDCode, ApBk_AppHospitalCode, ApBk_LocalHospitalCode, ApBk_AppArrivalMark, ApBk_AppCancel, ApBk_AppCancelRemark, ApBk_AppRemarks, " &
                       "ApBk_AppUserCode, ApBk_AppStandBy, ApBk_AppFromModule, ApBk_Appteleconsultation, PortalUserCode, MemberSlno, UserCode) VALUES " &
                       "(@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17, @p18, @p19, @p20, @p21, @p22, @p23, " &
                       "@p24, @p25, @p26, @p27, @p28, @p29, @p30)",
                       {dto.ApBk_DoctorCode, ptNo, dto.ApBk_PtName, dto.ApBk_PtMobile, dto.ApBk_PtPhone, dto.ApBk_PtEmail, dto.ApBk_PtSalutationCode,
                        dto.ApBk_PtAddress, dto.AppBk_Dob, dto.AppBk_Gender, dto.ApBk_AppDate, dto.ApBk_AppFrom, dto.ApBk_AppTo, dto.ApBk_ScheduleSerial,
                        dto.ApBk_AppMode, dto.ApBk_AppToken, dto.ApBk_SessionCode, dto.ApBk_OPDCode, dto.ApBk_AppHospitalCode, dto.ApBk_LocalHospitalCode,
                        dto.ApBk_AppArrivalMark, dto.ApBk_AppCancel, dto.ApBk_AppCancelRemark, dto.ApBk_AppRemarks, dto.ApBk_AppUserCode, dto.ApBk_AppStandBy,
                        dto.ApBk_AppFromModule, dto.ApBk_Appteleconsultation, dto.PortalUserCode, dto.MemberSlno, dto.UserCode}).ExecuteNonQuery()
            ' last_insert_rowid is read on the same connection, so it gives the row just inserted
            ' here.
            dto.ApBk_SLNO = CLng(Db.Command(con, "SELECT last_insert_rowid()", {}).ExecuteScalar())
            Return True
        End Function

#End Region

    End Class

End Namespace
