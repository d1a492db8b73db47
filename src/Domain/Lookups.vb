Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' A list whose item past the end is Nothing, so that Retrieve(...)(0) tells "none found".
    ''' </summary>
    Public Class DtoList(Of T As Class)
        Inherits List(Of T)
        ''' <summary>
        ''' This indexer is used only through a DtoList-typed reference; through List(Of T) the
        ''' normal indexer throws past the end. An index at or past Count returns Nothing, so an
        ''' empty list gives Nothing for (0). A negative index still reaches MyBase.Item and throws.
        ''' </summary>
        Default Public Shadows ReadOnly Property Item(ByVal index As Integer) As T
            Get
                If index < Count Then Return MyBase.Item(index)
                Return Nothing
            End Get
        End Property
    End Class

    Public Class HospitalBLL
        ''' <summary>The installation's hospital comes first.</summary>
        Public Function Retrieve(ByVal criteria As Criteria) As DtoList(Of HospitalDto)
            ' The rows come ordered by HospitalSlno, lowest first, so (0) is the hospital with the
            ' lowest number.
            Dim list As New DtoList(Of HospitalDto)
            For Each row As DataRow In Db.TableWhere("SELECT HospitalCode, CentralHospital, HospitalSlno FROM Hospital", criteria, "HospitalSlno").Rows
                ' CentralHospital is True only for "Y", and a NULL reads as "N".
                list.Add(New HospitalDto With {.HospitalCode = row("HospitalCode"), .CentralHospital = (Db.Field(row, "CentralHospital", "N") = "Y")})
            Next
            Return list
        End Function

        Public Function RetrieveAsDt() As DataTable
            ' Returns every column, unfiltered.
            Return Db.Table("SELECT * FROM Hospital ORDER BY HospitalSlno")
        End Function
    End Class

    Public Class MultiHospitalBLL
        Public Function RetrieveAsDt(ByVal criteria As Criteria) As DataTable
            ' Criteria fields must be one of the four selected columns.
            Return Db.TableWhere("SELECT MH_Code, MultiHospitalName, Location, Active FROM MultiHospital", criteria, "MultiHospitalName")
        End Function

        ''' <summary>The locations of the active hospitals.</summary>
        Public Function GetLocation(ByVal cmd As String) As DataTable
            ' DISTINCT lists each location once, and only active hospitals count. The column comes
            ' back named in lower case.
            Return Db.Table("SELECT DISTINCT Location AS location FROM MultiHospital WHERE Active = 'Y' ORDER BY Location")
        End Function
    End Class

    Public Class SettingsBLL
        Public Function GetHospitalSettings() As HospitalSettingsDto
            Dim dto As New HospitalSettingsDto
            ' Only the first settings row is read. With no row, the defaults stay: slot mode, "24"
            ' and empty paths.
            Dim dt = Db.Table("SELECT * FROM HospitalSettings")
            If dt.Rows.Count > 0 Then
                Dim row = dt.Rows(0)
                ' CInt needs a value here; this column is not guarded against NULL as the others
                ' are.
                dto.AppointmentMode = CInt(row("AppointmentMode"))
                dto.TimeformatCAS = Db.Field(row, "TimeformatCAS", "24")
                dto.FtpImagePath = Db.Field(row, "FtpImagePath", "")
                dto.WebImagePath = Db.Field(row, "WebImagePath", "")
            End If
            Return dto
        End Function

        ''' <summary>All nationalities, or the one whose code is given.</summary>
        Public Function GetNationality(ByVal code As String, ByVal listType As String, ByVal filter As String) As DataTable
            ' @p0 appears twice and is bound once. An empty code makes the first test true and
            ' lists every nationality.
            Return Db.Table("SELECT NC_CODE, NCC_NATION FROM Nationality WHERE @p0 = '' OR NC_CODE = @p0 ORDER BY NCC_NATION", code)
        End Function

        Public Function GetRegion(ByVal code As String, ByVal listType As String) As DataTable
            ' As in GetNationality, an empty code lists every region.
            Return Db.Table("SELECT RG_CODE, RGC_DESC FROM Region WHERE @p0 = '' OR RG_CODE = @p0 ORDER BY RGC_DESC", code)
        End Function

        Public Function GetReligion(ByVal code As String, ByVal listType As String, ByVal filter As String) As DataTable
            ' An empty code lists every religion.
            Return Db.Table("SELECT RELIGIONCODE, RELIGION FROM Religion WHERE @p0 = '' OR RELIGIONCODE = @p0 ORDER BY RELIGION", code)
        End Function
    End Class

    Public Class PatientHistoryBLL
        Public Function GetOccupations(ByVal code As String) As DataTable
            ' An empty code lists every occupation.
            Return Db.Table("SELECT OccupationCode, OccupationName FROM Occupation WHERE @p0 = '' OR OccupationCode = @p0 ORDER BY OccupationName", code)
        End Function

        Public Function GetMaritalStatus(ByVal code As String, ByVal filter As String) As DataTable
            ' An empty code lists every marital status.
            Return Db.Table("SELECT MaritalStatusCode, MaritalStatus FROM MaritalStatus WHERE @p0 = '' OR MaritalStatusCode = @p0 ORDER BY MaritalStatus", code)
        End Function
    End Class

    Public Class SalutationBLL
        Public Function RetrieveAsDt(ByVal criteria As Criteria) As DataTable
            Return Db.TableWhere("SELECT SaCode, SaAlias, Active FROM Salutation", criteria, "SaAlias")
        End Function
    End Class

    Public Class SpecialityBLL
        Public Function RetrieveAsDt(ByVal criteria As Criteria) As DataTable
            Return Db.TableWhere("SELECT SpCode, SpName, Active FROM Speciality", criteria, "SpName")
        End Function
    End Class

    Public Class PatientBLL
        Public Function GetPatientById(ByVal ptNo As String, Optional ByVal s1 As String = "", Optional ByVal s2 As String = "", Optional ByVal s3 As String = "", Optional ByVal s4 As String = "") As DataTable
            ' Only ptNo goes into the query. The result is empty when no patient has that number.
            Return Db.Table("SELECT PtNo, PatientName, PTC_MOBILE, PTC_LOPHONE, PTC_EMAIL, SalutationCode, PatientPhoto FROM Patient WHERE PtNo = @p0", ptNo)
        End Function

        Public Function Retrieve(ByVal criteria As Criteria) As DtoList(Of PatientDto)
            Dim list As New DtoList(Of PatientDto)
            ' PtNo is selected so that Criteria can filter on it and the rows can be sorted by it,
            ' but it is not copied into the DTO.
            For Each row As DataRow In Db.TableWhere("SELECT PtNo, MultiHospitalCode, SchemeCode FROM Patient", criteria, "PtNo").Rows
                ' NULL hospital or scheme codes become "". With no match the list is empty, and
                ' (0) gives Nothing.
                list.Add(New PatientDto With {.MultiHospitalCode = Db.Field(row, "MultiHospitalCode", ""), .SchemeCode = Db.Field(row, "SchemeCode", "")})
            Next
            Return list
        End Function
    End Class

End Namespace
