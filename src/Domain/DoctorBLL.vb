Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Each method runs one query through Db and returns the rows, or a list built from them.
    ''' </summary>
    Public Class DoctorBLL
        ''' <summary>Doctors of the local doctor table.</summary>
        Public Function RetrieveAsDt(ByVal criteria As Criteria, ByVal filter As String) As DataTable
            ' TableWhere wraps this SELECT in a subquery, so Criteria fields must name its output
            ' columns: DoCode, not DO_CODE.
            Return Db.TableWhere("SELECT DO_CODE AS DoCode, DocName, SpCode, Active, DOC_NOTINAPPOIMENT, DOC_ENABLEWEBAPP, DON_WEBTIMEAPPCOUNT FROM Doctor", criteria, "DocName")
        End Function

        ''' <summary>Doctors working at the given hospital, with that hospital's web count.</summary>
        Public Function GetMultiHospitalDoctors(ByVal criteria As Criteria, ByVal hospital As String) As DataTable
            ' The hospital is bound as @p0 and Criteria values as @c0, @c1 and so on, so the two
            ' never collide. The web count here is the per-hospital value from DoctorHospital, not
            ' the one in Doctor.
            Return Db.TableWhere("SELECT D.DO_CODE AS DoCode, D.DocName, D.SpCode, D.Active, H.DON_WEBTIMEAPPCOUNT, D.DOC_NOTINAPPOIMENT, D.DOC_ENABLEWEBAPP " &
                                 "FROM Doctor D JOIN DoctorHospital H ON H.DO_CODE = D.DO_CODE WHERE H.MH_Code = @p0 AND D.Active = 'Y'", criteria, "DocName", hospital)
        End Function

        ''' <summary>
        ''' Doctors with their speciality; subWhere is a condition on the doctor table A, and a
        ''' hospital, when given, keeps the doctors working there.
        ''' </summary>
        Public Function GetDatatable(Optional ByVal subWhere As String = "", Optional ByVal hospital As String = "", Optional ByVal s1 As String = "", Optional ByVal s2 As String = "") As DataTable
            ' An empty hospital makes the first test true, so no hospital filter applies. EXISTS
            ' keeps each doctor to one row even when several DoctorHospital rows match.
            Dim sql As String = "SELECT A.DO_CODE AS DoCode, A.DocName, S.SpName AS DocSpeciality, A.DOC_TELECONSULT FROM Doctor A LEFT JOIN Speciality S ON S.SpCode = A.SpCode " &
                                "WHERE (@p0 = '' OR EXISTS (SELECT 1 FROM DoctorHospital H WHERE H.DO_CODE = A.DO_CODE AND H.MH_Code = @p0))"
            ' subWhere goes into the SQL text as it stands, after the hospital condition. It may
            ' use the aliases A and S, and text made only of blanks adds nothing.
            If subWhere.Trim().Length > 0 Then sql &= " AND " & subWhere
            Return Db.Table(sql & " ORDER BY A.DocName", hospital)
        End Function

        ''' <summary>The doctor, when it has token sessions.</summary>
        Public Function GetDoctorHaveAppCession(ByVal doctor As String) As List(Of DoctorDto)
            Dim list As New List(Of DoctorDto)
            ' The EXISTS test looks for a session at any hospital. A doctor without one gives an
            ' empty list.
            For Each row As DataRow In Db.Table("SELECT D.DO_CODE, D.DocName, S.SpName FROM Doctor D LEFT JOIN Speciality S ON S.SpCode = D.SpCode " &
                                                "WHERE D.DO_CODE = @p0 AND EXISTS (SELECT 1 FROM DoctorSession X WHERE X.DO_CODE = D.DO_CODE)", doctor).Rows
                ' The LEFT JOIN leaves SpName NULL when the doctor has no speciality, and
                ' Speciality then becomes "".
                list.Add(New DoctorDto With {.DoCode = row("DO_CODE"), .DocName = row("DocName"), .Speciality = Db.Field(row, "SpName", "")})
            Next
            Return list
        End Function
    End Class

    Public Class ScheduleBLL
        ''' <summary>
        ''' The doctor's weekly schedule at the hospital turned into a row per block per day from
        ''' dFrom to dTo, with the times as date-times of that day.
        ''' </summary>
        Public Function GetScheduleForDoctor(ByVal doctor As String, ByVal dFrom As Date, ByVal dTo As Date, ByVal hospital As String) As DataTable
            ' Each weekly row has a WeekDay value that is matched below against three-letter
            ' upper-case day names.
            Dim week = Db.Table("SELECT * FROM Schedule WHERE DO_CODE = @p0 AND MH_Code = @p1 ORDER BY FromTime", doctor, hospital)
            Dim dt As New DataTable
            For Each name As String In {"DocCode", "datestring", "ScheduleTitle", "ScheduleCode", "OPDC_CODE"}
                dt.Columns.Add(name, GetType(String))
            Next
            For Each name As String In {"fromTime", "ToTime", "BreakStartTime", "BreakEndTime"}
                dt.Columns.Add(name, GetType(Date))
            Next
            dt.Columns.Add("SlotDuation", GetType(Integer))
            Dim inv = Globalization.CultureInfo.InvariantCulture
            ' Both end days are included: 1 Mar to 3 Mar gives three days. When dFrom is after
            ' dTo, the table comes back empty.
            Dim day As Date = dFrom.Date
            While day <= dTo.Date
                ' Invariant "ddd" gives "Mon", and ToUpper makes it "MON". Other cultures would
                ' give other names, which would match no WeekDay.
                Dim weekDay As String = day.ToString("ddd", inv).ToUpper()
                ' DataTable.Select filters the weekly rows in memory and sorts each day's blocks
                ' by FromTime.
                For Each sch As DataRow In week.Select("WeekDay = '" & weekDay & "'", "FromTime")
                    ' Turns stored time text into a time on the current day. For example, "09:30"
                    ' becomes that day at 09:30. Text that TimeSpan.Parse cannot read throws.
                    Dim at = Function(hhmm As Object) day.Add(TimeSpan.Parse(hhmm.ToString(), inv))
                    Dim row = dt.NewRow()
                    row("DocCode") = sch("DO_CODE")
                    row("datestring") = day.ToString("dd/MM/yyyy", inv)
                    row("fromTime") = at(sch("FromTime"))
                    row("ToTime") = at(sch("ToTime"))
                    ' Without a break the break is empty: it starts and ends at the first slot.
                    row("BreakStartTime") = at(Db.Field(sch, "BreakStart", sch("FromTime").ToString()))
                    row("BreakEndTime") = at(Db.Field(sch, "BreakEnd", sch("FromTime").ToString()))
                    ' The column is named SlotDuation; readers of this table must use that name as
                    ' spelled.
                    row("SlotDuation") = sch("SlotDuration")
                    row("ScheduleTitle") = sch("ScheduleTitle")
                    row("ScheduleCode") = sch("ScheduleCode")
                    row("OPDC_CODE") = sch("OPDC_CODE")
                    dt.Rows.Add(row)
                Next
                day = day.AddDays(1)
            End While
            Return dt
        End Function
    End Class

    Public Class AppBlockBLL
        ''' <summary>Blocked slots and tokens of the doctor between the two days.</summary>
        Public Function GetAppSlotBlockingForDoctor(ByVal hospital As String, ByVal doctor As String, ByVal dFrom As Date, ByVal dTo As Date) As DataTable
            Dim dt = Db.Table("SELECT AB_DoctorCode, AB_Date, AB_AppFrom, AB_AppTo, AB_SessionCode, APN_FROMTOKEN, APN_TOTOKEN FROM AppBlock " &
                              "WHERE AB_MHCode = @p0 AND AB_DoctorCode = @p1 AND date(AB_Date) BETWEEN date(@p2) AND date(@p3)", hospital, doctor, dFrom, dTo)
            ' Each time becomes an HHmm number: 09:30 gives 930 and 14:05 gives 1405. NULL stays
            ' NULL.
            Db.AddColumn(dt, "AB_AppNFrom", GetType(Integer), Function(r) Db.HHmm(r("AB_AppFrom")))
            Db.AddColumn(dt, "AB_AppNTo", GetType(Integer), Function(r) Db.HHmm(r("AB_AppTo")))
            Return dt
        End Function
    End Class

End Namespace
