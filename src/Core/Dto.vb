Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' Base of the data objects: the user code that a save is made under.
    ''' </summary>
    Public Class DTO
        ''' <summary>
        ''' Save writes this value into the booking's UserCode column, and UpdatePortalFund writes
        ''' it into the fund row. ValidateAndInsertUser fills it from the default portal user of the
        ''' session's hospital.
        ''' </summary>
        Public Property UserCode As String = ""
    End Class

    Public Class PortalUserDto
        Inherits DTO
        ''' <summary>
        ''' Filled from PUN_SLNO by ValidateAndInsertUser.
        ''' </summary>
        Public Property PunCode As Long
        Public Property UserName As String = ""
        Public Property PatientNo As String = ""
        Public Property DisplayName As String = ""
        ''' <summary>
        ''' Read from PUN_BALANCE, and 0 when that column is NULL.
        ''' </summary>
        Public Property Balance As Double
    End Class

    Public Class HospitalDto
        Inherits DTO
        Public Property HospitalCode As String = ""
        ''' <summary>
        ''' True only when the Hospital column holds exactly "Y". A NULL value reads as "N".
        ''' </summary>
        Public Property CentralHospital As Boolean
    End Class

    Public Class HospitalSettingsDto
        Inherits DTO
        ''' <summary>
        ''' A slot booking is stored as 0 and a token booking as 1. The page's slot mode
        ''' (StandardOnly) and the slot views (Slots) are the same mode.
        ''' </summary>
        Public Enum AppointmentModes
            ''' <summary>
            ''' StandardOnly, Slots and Schedule share the value 0, so they are equal to one
            ''' another. Save compares a booking's mode only with Token: any mode other than 1 is
            ''' checked against the slot bookings stored with mode 0.
            ''' </summary>
            StandardOnly = 0
            Slots = 0
            Schedule = 0
            Token = 1
        End Enum
        ''' <summary>
        ''' SettingsBLL sets this from the AppointmentMode column. It stays 0 (slot) when the
        ''' settings table has no row.
        ''' </summary>
        Public Property AppointmentMode As AppointmentModes
        ''' <summary>
        ''' "24" is also the value used when the TimeformatCAS column is NULL.
        ''' </summary>
        Public Property TimeformatCAS As String = "24"
        Public Property FtpImagePath As String = ""
        Public Property WebImagePath As String = ""
    End Class

    Public Class DoctorDto
        Inherits DTO
        Public Property DoCode As String = ""
        Public Property DocName As String = ""
        Public Property Speciality As String = ""
    End Class

    Public Class PatientDto
        Inherits DTO
        Public Property MultiHospitalCode As String = ""
        Public Property SchemeCode As String = ""
    End Class

    Public Class AppFeeCalcDTO
        Inherits DTO
        ''' <summary>
        ''' GetFeesForPatient keeps only the fee rows whose from-date falls on or before this day.
        ''' Doctor is matched against AF_DOCODE.
        ''' </summary>
        Public Property RequiredDate As Date
        Public Property Doctor As String = ""
    End Class

    Public Class AppointmentDto
        Inherits DTO
        ''' <summary>
        ''' Save sets this to 0 before it checks anything, then to the rowid of the inserted row. A
        ''' 0 after a save therefore means the booking was refused.
        ''' </summary>
        Public Property ApBk_SLNO As Long
        ''' <summary>
        ''' This has no default. Save stores NULL when it is Nothing or empty.
        ''' </summary>
        Public Property ApBk_PtNo As String
        Public Property ApBk_PtName As String = ""
        Public Property ApBk_PtMobile As String = ""
        Public Property ApBk_PtPhone As String = ""
        Public Property ApBk_PtEmail As String = ""
        Public Property ApBk_PtSalutationCode As String = ""
        Public Property ApBk_PtAddress As String = ""
        Public Property AppBk_Dob As Date
        Public Property AppBk_Gender As String = ""
        Public Property PortalUserCode As Long
        Public Property MemberSlno As Long
        ''' <summary>
        ''' Save keeps only the time of day of ApBk_AppFrom and ApBk_AppTo and places both on this
        ''' date.
        ''' </summary>
        Public Property ApBk_AppDate As Date
        Public Property ApBk_AppFrom As Date
        Public Property ApBk_AppTo As Date
        Public Property ApBk_ScheduleSerial As String = ""
        ''' <summary>
        ''' Compared with AppointmentModes.Token (1) to choose between the token check and the slot
        ''' check.
        ''' </summary>
        Public Property ApBk_AppMode As Integer
        ''' <summary>
        ''' For a checked token booking this must be above 0, or Save refuses the booking.
        ''' </summary>
        Public Property ApBk_AppToken As Integer
        Public Property ApBk_SessionCode As String = ""
        Public Property ApBk_OPDCode As String = ""
        Public Property ApBk_AppHospitalCode As String = ""
        Public Property ApBk_LocalHospitalCode As String = ""
        Public Property ApBk_DoctorCode As String = ""
        Public Property ApBk_AppArrivalMark As String = "N"
        ''' <summary>
        ''' Only rows holding 'N' count as live in the clash checks and in the booking counts.
        ''' </summary>
        Public Property ApBk_AppCancel As String = "N"
        Public Property ApBk_AppCancelRemark As String = ""
        Public Property ApBk_AppRemarks As String = ""
        Public Property ApBk_AppUserCode As String = ""
        Public Property ApBk_AppStandBy As String = "N"
        Public Property ApBk_AppFromModule As String = ""
        Public Property ApBk_Appteleconsultation As String = "N"
    End Class

    ''' <summary>
    ''' A patient registered from the portal together with the booking made for it.
    ''' </summary>
    Public Class PortalNewPatientDTO
        Inherits AppointmentDto
        ''' <summary>
        ''' Create copies PtName, Mobile, Email, Salutation, Loadd1, Dob and Gender into the ApBk_
        ''' fields before it books. Only Loadd1 becomes the booking address.
        ''' </summary>
        Public Property PtName As String = ""
        Public Property Salutation As String = ""
        Public Property Gender As String = ""
        Public Property Dob As Date
        Public Property Loadd1 As String = ""
        Public Property Loadd2 As String = ""
        Public Property Loadd3 As String = ""
        Public Property Loadd4 As String = ""
        Public Property City As String = ""
        Public Property LoPin As String = ""
        Public Property Pradd1 As String = ""
        Public Property Pradd2 As String = ""
        Public Property Pradd3 As String = ""
        Public Property Pradd4 As String = ""
        Public Property PrPin As String = ""
        Public Property Nationality As String = ""
        Public Property Religion As String = ""
        Public Property Occupation As String = ""
        Public Property MaritialStat As String = ""
        Public Property Mobile As String = ""
        Public Property Email As String = ""
        ''' <summary>
        ''' This is the portal user the new patient is linked to. It also becomes the booking's
        ''' PortalUserCode.
        ''' </summary>
        Public Property PunSlno As Long
    End Class

    Public Class PortalFund
        Inherits DTO
        ''' <summary>
        ''' Stored in the fund row as ApBk_SLNO.
        ''' </summary>
        Public Property Bkslno As Long
        Public Property PtNo As String = ""
        Public Property MultiHospitalCode As String = ""
        ''' <summary>
        ''' Matched against PUN_SLNO when the balance is moved.
        ''' </summary>
        Public Property PortalNo As Integer
        ''' <summary>
        ''' Added as it stands to PUN_BALANCE, so a negative amount lowers the balance.
        ''' </summary>
        Public Property NetBalance As Double
    End Class

    Public Class UserRightsDto
        Inherits DTO
        Public Property Add As Boolean
    End Class

End Namespace
