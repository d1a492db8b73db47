Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain

    Public Class AppointmentBLL
        Private Shared ReadOnly Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

        ''' <summary>
        ''' Bookings of the doctor at the hospital between the two days, with the times as HHmm
        ''' numbers, the day as a date and as dd/MM/yyyy text.
        ''' </summary>
        Public Function GetAppointmentAsDt(ByVal doctor As String, ByVal dFrom As Date, ByVal dTo As Date, ByVal hospital As String) As DataTable
            Dim dt = Db.Table("SELECT ApBk_SLNO, ApBk_DoctorCode, ApBk_PtNo, ApBk_PtName, ApBk_AppCancel, ApBk_AppFrom, ApBk_AppTo, ApBk_AppDate AS BookedOn, " &
                              "ApBk_SessionCode AS APBK_SESSIONCODE, ApBk_AppToken AS APBK_APPTOKEN, ApBk_LocalHospitalCode, ApBk_AppRemarks FROM Appointment " &
                              "WHERE ApBk_DoctorCode = @p0 AND ApBk_AppHospitalCode = @p1 AND date(ApBk_AppDate) BETWEEN date(@p2) AND date(@p3) ORDER BY ApBk_SLNO",
                              doctor, hospital, dFrom, dTo)
            Db.AddColumn(dt, "ApBk_AppNFrom", GetType(Integer), Function(r) Db.HHmm(r("ApBk_AppFrom")))
            Db.AddColumn(dt, "ApBk_AppNTo", GetType(Integer), Function(r) Db.HHmm(r("ApBk_AppTo")))
            Db.AddColumn(dt, "APBK_APPDATE", GetType(Date), Function(r) CDate(r("BookedOn")).Date)
            Db.AddColumn(dt, "APBK_CAPPDATE", GetType(String), Function(r) CDate(r("BookedOn")).ToString("dd/MM/yyyy", Inv))
            Return dt
        End Function

        Public Function GetAppointmentAsDtForApi(ByVal doctor As String, ByVal dFrom As Date, ByVal dTo As Date, ByVal hospital As String) As DataTable
            Return GetAppointmentAsDt(doctor, dFrom, dTo, hospital)
        End Function

        ''' <summary>The doctor's leave on the day, with its times also as HHmm numbers.</summary>
        Public Function GetDoctorsLeaveFortheDay(ByVal doctor As String, ByVal day As Date, ByVal hospital As String) As DataTable
            Dim dt = Db.Table("SELECT DO_CODE, CS_CODE, CSN_STIME, CSN_ETIME, DOC_REMARKS FROM DoctorLeave " &
                              "WHERE DO_CODE = @p0 AND MH_Code = @p1 AND date(LeaveDate) = date(@p2)", doctor, hospital, day)
            Db.AddColumn(dt, "ST_TIME", GetType(Integer), Function(r) Db.HHmm(r("CSN_STIME")))
            Db.AddColumn(dt, "EN_TIME", GetType(Integer), Function(r) Db.HHmm(r("CSN_ETIME")))
            Return dt
        End Function

        Public Function GetHospitalHolidays(ByVal hospital As String) As DataTable
            Return Db.Table("SELECT HOD_DATE, HOC_DESC FROM Holiday WHERE MH_Code = @p0 ORDER BY HOD_DATE", hospital)
        End Function

        Public Function GetNonConsultingDays(ByVal doctor As String, ByVal hospital As String) As DataTable
            Return Db.Table("SELECT DOC_NONCON FROM DoctorHospital WHERE DO_CODE = @p0 AND MH_Code = @p1", doctor, hospital)
        End Function

        Public Function GetDocTokenSettings(ByVal doctor As String, ByVal hospital As String, ByVal session As String) As DataTable
            Return Db.Table("SELECT S.DO_CODE, S.CS_CODE, C.CSC_DESC, C.CSN_STIME, S.SSN_ADVBOOK FROM DoctorSession S JOIN ConsultSession C ON C.CS_CODE = S.CS_CODE " &
                            "WHERE S.DO_CODE = @p0 AND S.SSC_MHCODE = @p1 AND (@p2 = '' OR S.CS_CODE = @p2)", doctor, hospital, session)
        End Function

        ''' <summary>The booking with its doctor and speciality, for the slip.</summary>
        Public Function GetAppointmentInfo(ByVal slno As String, ByVal hospital As String, ByVal s1 As String, ByVal s2 As String) As DataTable
            Return Db.Table("SELECT A.ApBk_SLNO, A.ApBk_PtName, A.ApBk_PtNo, strftime('%d/%m/%Y', A.ApBk_AppDate) AS ApBk_CAppDate, A.ApBk_AppToken AS ApBk_APPTOKEN, " &
                            "A.ApBk_AppFrom, D.DocName AS DOC_NAME, A.ApBk_PtMobile AS ApBk_PTMobile, S.SpName AS SPC_DESC FROM Appointment A " &
                            "LEFT JOIN Doctor D ON D.DO_CODE = A.ApBk_DoctorCode LEFT JOIN Speciality S ON S.SpCode = D.SpCode " &
                            "WHERE A.ApBk_SLNO = @p0 AND A.ApBk_AppHospitalCode = @p1", CLng(slno), hospital)
        End Function

        ''' <summary>
        ''' The fee rows (AD admin, CN consultation, RN registration) of the hospital for the
        ''' module and consult type in force on the required date; a row for the doctor comes
        ''' after the hospital's general row of the same type.
        ''' </summary>
        Public Function GetFeesForPatient(ByVal patient As PatientDto, ByVal feeCalc As AppFeeCalcDTO, ByVal moduleName As String, ByVal consultType As String) As DataTable
            Return Db.Table("SELECT TYP, PD_CODE, FEE, FeesColumn FROM AppFee WHERE AF_MHCODE = @p0 AND AF_MODULE = @p1 AND (AF_DOCODE IS NULL OR AF_DOCODE = @p2) " &
                            "AND (AF_CONSULTTYPE IS NULL OR AF_CONSULTTYPE = @p3) AND date(AF_FROMDATE) <= date(@p4) ORDER BY TYP, AF_DOCODE IS NOT NULL",
                            patient.MultiHospitalCode, moduleName, feeCalc.Doctor, consultType, feeCalc.RequiredDate)
        End Function

        ''' <summary>The doctor's video consultation fee at the hospital (0 when none).</summary>
        Public Function GetTeleconsultFeesForPatient(ByVal hospital As String, ByVal doctor As String, ByVal scheme As String) As DataTable
            Return Db.Table("SELECT COALESCE((SELECT DON_TELEFEE FROM DoctorHospital WHERE MH_Code = @p0 AND DO_CODE = @p1), 0) AS ConsultFee", hospital, doctor)
        End Function
    End Class

End Namespace
