' Computes the amount a patient pays when booking through the patient portal. It loads the
' patient, asks the appointment layer for fee rows for the chosen hospital, date, doctor and
' consultation type, and sums those rows. Admin (AD), consultation (CN) and registration (RN) rows
' are read, and a consultation discount is subtracted. The hospital is read from the page's
' cmbHospital control, so the function must run while that control holds the booking's selection.
Imports Cylaza.Mediware.CAS
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Linq
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.UI.Page
Imports System.Web.UI.Control

Partial Public Class PPortal_NewAppointment
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' ConsultType defaults to "D". Passing "V" first tries the teleconsultation fee lookup for the
    ''' consultation amount.
    ''' </summary>
    Private Function GetAppointmentFee(ByVal Ptno As String, ByVal dAppdate As Date, ByVal Docode As String, Optional ByVal ConsultType As String = "D") As Double
        Dim objPatient As Core.PatientDto = New Core.PatientDto
        Dim calcFee As Double = 0
        Dim adminFee As Double = 0
        Dim Ptfee As Double = 0
        Dim Consultfee As Decimal = 0
        Dim ProFee As Double = 0
        Dim registrationFee As String = 0
        Dim objPatientBll As PatientBLL = New PatientBLL
        Dim objCriteria As Criteria = New Criteria
        Dim objAppFeeCalcDTO As AppFeeCalcDTO = New AppFeeCalcDTO


        Try

            objCriteria.Add("PtNo", "=", Ptno)

            ' Only the first retrieved patient is used. A Nothing result becomes an empty
            ' PatientDto, so the fee lookup still runs.
            objPatient = objPatientBll.Retrieve(objCriteria)(0)
            If IsNothing(objPatient) Then
                objPatient = New Core.PatientDto()
            End If

            ' The hospital comes from the page's combo box, not from the stored patient, and the
            ' teleconsult lookup below reuses it.
            objPatient.MultiHospitalCode = cmbHospital.SelectedValue
            objAppFeeCalcDTO.RequiredDate = dAppdate
            objAppFeeCalcDTO.Doctor = Docode
            ' A row whose PD_CODE is DBNull contributes nothing for its TYP.
            Dim TbPatientType As DataTable = New AppointmentBLL().GetFeesForPatient(objPatient, objAppFeeCalcDTO, "PATIENTPORTAL", ConsultType)
            Dim feesarray As String()
            Dim grossConsultFee As String = 0
            If Not IsNothing(TbPatientType) Then
                If TbPatientType.Rows.Count > 0 Then
                    ' Each type's fee is assigned rather than added, so when two rows share a TYP,
                    ' the later row wins.
                    For p As Integer = 0 To TbPatientType.Rows.Count - 1
                        If (TbPatientType.Rows(p).Item("TYP") = "AD") Then
                            If IsDBNull(TbPatientType.Rows(p).Item("PD_CODE")) = False Then
                                adminFee = Val(TbPatientType.Rows(p).Item("FEE"))
                            Else
                                adminFee = 0
                            End If
                        End If

                        If (TbPatientType.Rows(p).Item("TYP") = "CN") Then
                            If IsDBNull(TbPatientType.Rows(p).Item("PD_CODE")) = False Then
                                ' FeesColumn is comma-separated. With no comma, index 1 is out of
                                ' range and the catch returns 0. Blank first or second entries
                                ' become "0" so that Convert.ToDecimal can parse them.
                                feesarray = TbPatientType.Rows(p).Item("FeesColumn").Split(",")
                                If feesarray(0) = "" Then
                                    feesarray(0) = "0"
                                End If
                                If feesarray(1) = "" Then
                                    feesarray(1) = "0"
                                End If

                                ' Only an eight-entry list carries the eighth entry, a flat
                                ' discount. Any other length uses the percentage discount in the
                                ' outer Else.
                                If feesarray.Count = 8 Then
                                    If feesarray(7) = "" Then
                                        feesarray(7) = "0"
                                    End If

                                    If ConsultType = "V" Then
                                        Dim dtConsultFee As DataTable = New AppointmentBLL().GetTeleconsultFeesForPatient(objPatient.MultiHospitalCode, Docode, objPatient.SchemeCode)
                                        ' A positive teleconsult fee replaces the gross fee
                                        ' outright, and ProFee is not set here. No discount is
                                        ' subtracted unless an earlier CN row set one.
                                        If Not IsNothing(dtConsultFee) AndAlso dtConsultFee.Rows.Count > 0 AndAlso Val(dtConsultFee.Rows(0)("ConsultFee").ToString()) > 0 Then
                                            Consultfee = Val(dtConsultFee.Rows(0)("ConsultFee").ToString())
                                            grossConsultFee = Val(dtConsultFee.Rows(0)("ConsultFee").ToString())
                                        Else
                                            ' The percentage discount is the first entry times the
                                            ' second entry over 100. Entries 150 and 10 give a
                                            ' ProFee of 15, which is subtracted from a FEE of 200.
                                            Consultfee = Val(TbPatientType.Rows(p).Item("FEE")) - (Convert.ToDecimal(feesarray(0)) * Convert.ToDecimal(feesarray(1)) / 100)
                                            Ptfee = FormatNumber(feesarray(1), 2)
                                            ProFee = FormatNumber((Convert.ToDecimal(feesarray(0)) * Convert.ToDecimal(feesarray(1)) / 100), 2)
                                            grossConsultFee = Val(TbPatientType.Rows(p).Item("FEE"))
                                        End If
                                    Else
                                        ' A non-zero eighth entry replaces the percentage
                                        ' discount. For example, "150,10,...,25" gives a ProFee of
                                        ' 25 instead of 15.
                                        If feesarray(7) <> "0" Then
                                            Consultfee = Val(TbPatientType.Rows(p).Item("FEE")) - Convert.ToDecimal(feesarray(7))
                                            ProFee = FormatNumber(feesarray(7), 2)
                                        Else
                                            Consultfee = Val(TbPatientType.Rows(p).Item("FEE")) - (Convert.ToDecimal(feesarray(0)) * Convert.ToDecimal(feesarray(1)) / 100)
                                            Ptfee = FormatNumber(feesarray(1), 2)
                                            ProFee = FormatNumber((Convert.ToDecimal(feesarray(0)) * Convert.ToDecimal(feesarray(1)) / 100), 2)
                                        End If
                                        grossConsultFee = Val(TbPatientType.Rows(p).Item("FEE"))
                                    End If

                                Else
                                    Consultfee = Val(TbPatientType.Rows(p).Item("FEE")) - (Convert.ToDecimal(feesarray(0)) * Convert.ToDecimal(feesarray(1)) / 100)

                                    Ptfee = FormatNumber(feesarray(1), 2)

                                    ProFee = FormatNumber((Convert.ToDecimal(feesarray(0)) * Convert.ToDecimal(feesarray(1)) / 100), 2)
                                    grossConsultFee = Val(TbPatientType.Rows(p).Item("FEE"))
                                End If
                            Else
                                ' Val("") yields 0, so a CN row without a PD_CODE adds no
                                ' consultation fee to the total.
                                grossConsultFee = ""
                            End If


                        End If

                        If (TbPatientType.Rows(p).Item("TYP") = "RN") Then
                            If IsDBNull(TbPatientType.Rows(p).Item("PD_CODE")) = False Then
                                ' The registration fee is held as a string, and "" likewise sums
                                ' as 0.
                                registrationFee = Val(TbPatientType.Rows(p).Item("FEE"))
                            Else
                                registrationFee = ""
                            End If
                        End If
                    Next
                End If
            End If

            ' ProFee is the discount on the gross consultation fee. Admin 50,
            ' fee 200, registration 30 and discount 20 give 260.
            calcFee = Val(adminFee + Val(grossConsultFee) + Val(registrationFee)) - ProFee

        Catch ex As Exception
            ' Any error, including a malformed fee list or a failed lookup, is logged with the
            ' method name, message and requested URL. The caller then receives 0 instead of an
            ' exception.
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message &
                                 " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex)
            calcFee = 0
        End Try
        ' A result of 0 can mean either a free appointment or a failure, since both paths return
        ' the same value.
        Return calcFee
    End Function

End Class
