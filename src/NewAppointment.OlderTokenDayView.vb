Imports System.Data
Imports System.Web
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.Script.Serialization
Imports System.Web.Configuration
Imports System.IO

Partial Public Class PPortal_NewAppointment
    Inherits System.Web.UI.Page
#Region "Book Slots"

    ''' <summary>
    ''' Builds the HTML for one day of token slots. Data must hold "Date", "Doctor" and "Hospital".
    ''' Each consulting doctor gets a title, then each of their sessions lists tokens 1 to
    ''' SSN_ADVBOOK as booked or free boxes, or a leave notice for that session.
    ''' </summary>
    Private Shared Function AppToken_DayView(ByVal Data As Dictionary(Of String, String)) As String
        Dim sReturn As String
        Dim objGen As New GenFunction
        Dim objAppBLL As New AppointmentBLL
        Dim dtSlotSettings As New DataTable
        Dim dtDoctorApp As New DataTable
        Dim lstDoc As New List(Of DoctorDto)
        Dim dDate As Date
        Dim objDocBLL As New DoctorBLL
        Dim sbAppToken As New System.Text.StringBuilder
        Dim iMinusToken As Integer = 0

        Dim sADate As String
        Dim sImgRes As String = ""
        Dim sDocImg As String

        Dim Docrights As New UserRightsDto
        Dim objHosp As New HospitalDto
        Dim objHospBLL As New HospitalBLL
        Dim objCriteria As New Criteria
        Dim sDocRemarks As String = ""

        Dim bSlotLeave As Boolean = False
        Dim dtFill As New DataTable


        Dim iSessionSlno As Integer = 0

        Try

            ' The first row of an unfiltered hospital lookup supplies the code for the
            ' consultation check, so that check does not use Data("Hospital"). With no rows,
            ' indexing throws and the method rethrows.
            objHosp = objHospBLL.Retrieve(objCriteria)(0)
            ' An empty date, or one that does not parse as dd/MM/yyyy, falls back to today.
            If Data("Date") = "" Then
                dDate = Date.Today
            ElseIf Not objGen.ConvertToDate(Data("Date"), dDate, "dd/MM/yyyy") Then
                dDate = Date.Today
            End If
            dtSlotSettings = objAppBLL.GetDocTokenSettings(Data("Doctor"), Data("Hospital"), "")
            ' Appointments are loaded for the single day dDate to dDate, so the booked-slot
            ' lookups below only see that day.
            dtDoctorApp = objAppBLL.GetAppointmentAsDt(Data("Doctor"), dDate, dDate, Data("Hospital"))
            lstDoc = objDocBLL.GetDoctorHaveAppCession(Data("Doctor"))
            dtFill = New AppointmentBLL().GetDoctorsLeaveFortheDay(Data("Doctor"), dDate, Data("Hospital"))
            sbAppToken.Append("<div style='width:100%; overflow:auto'>")

            ' iSessionSlno counts consulting doctors and is appended to each slot id.
            iSessionSlno = 0

            ' The "No Slots Available" message appears only when the doctor lookup returns
            ' nothing. Doctors who exist but do not consult that day are skipped without a
            ' message.
            If lstDoc.Count > 0 Then
                For Each objDoc As DoctorDto In lstDoc
                    ' A doctor whose non-consulting days include this weekday is left out of the
                    ' view.
                    If (DoctorHaveConsultation(objDoc.DoCode, dDate, objHosp.HospitalCode) = True) Then
                        iSessionSlno = iSessionSlno + 1
                        ' ProperCase is applied to the name and speciality before the closing
                        ' bracket is added. A speciality of "GENERAL MEDICINE" shows as "(General
                        ' Medicine)".
                        sbAppToken.AppendLine("<div title='Dr. " & StrConv(objDoc.DocName.Trim & " (" & objDoc.Speciality.Trim, VbStrConv.ProperCase) & ")' class='ScheduleTitle'>Dr. " & StrConv(objDoc.DocName.Trim & " (" & objDoc.Speciality.Trim, VbStrConv.ProperCase) & ") on " & objGen.GetDateString(dDate, "dd MMMM yyyy, dddd") & "</div>")

                        Dim TokenRow As DataRow
                        ' Sessions come from the token settings for this doctor, ordered by start
                        ' time CSN_STIME.
                        For Each TokenRow In dtSlotSettings.Select("[DO_CODE]='" & objDoc.DoCode & "'", " CSN_STIME ASC")

                            If (dtFill.Rows.Count > 0) Then
                                ' Leave is matched per doctor and session code, so one session can
                                ' show leave while others still list tokens.
                                Dim rows As DataRow() = dtFill.Select("[DO_CODE]='" & objDoc.DoCode & "' AND [CS_CODE]='" & TokenRow("CS_CODE") & "'")
                                If (rows.Count > 0) Then
                                    bSlotLeave = True
                                    sDocRemarks = rows(0)("DOC_REMARKS").ToString()
                                End If

                            End If

                            ' Token numbering restarts at 1 for each session.
                            iMinusToken = 0
                            sbAppToken.AppendLine("<div class='WCPer green' style='float:left;'>" & TokenRow("CSC_DESC") & "</div>")
                            If bSlotLeave = True Then
                                sbAppToken.AppendLine("    <div class='NoSlots leavediv' style='text-align: center;background-color: rgba(235, 235, 235, 0.62); width:97%;color:black;font-size:15px;font-weight:bold;' id='Doc01Div'>")
                                sbAppToken.AppendLine("Doctor on Leave")
                                sbAppToken.AppendLine("    </div>")
                                ' The flag is cleared after the notice is written, so leave found
                                ' for one session does not carry into the next.
                                bSlotLeave = False 'resett to continue with other section
                            Else

                                ' Tokens run from 1 to SSN_ADVBOOK inclusive. A value of 3 gives
                                ' tokens 1, 2 and 3. A value of 0 gives no boxes.
                                While iMinusToken < TokenRow("SSN_ADVBOOK")
                                    Dim zs As String = ""
                                    iMinusToken = iMinusToken + 1
                                    ' A token counts as booked only if a non-cancelled appointment
                                    ' exists for this doctor, session code and token number.
                                    zs = "[ApBk_DoctorCode]='" & objDoc.DoCode & "' and  [ApBk_AppCancel]='N' and "
                                    zs = zs & " [APBK_SESSIONCODE]='" & TokenRow("cs_code") & "' and [APBK_APPTOKEN]=" & iMinusToken
                                    Dim ApptRows As DataRow() = dtDoctorApp.Select(zs)
                                    If ApptRows.Count > 0 Then
                                        ''Immunization and OP-App Slots
                                        sADate = "data-date='" & dDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "'"

                                        sADate = sADate & " data-doc='" & TokenRow("DO_CODE") & "'"
                                        ' Mode 'A' marks a booked box. data-app carries the
                                        ' booking serial for the client.
                                        sADate = sADate & " data-mode='A'"
                                        sADate = sADate & " data-session='" & TokenRow("cs_code") & "'"
                                        ' The id joins the date as yyyyMMdd, the session code, the
                                        ' token number and the doctor counter without separators.
                                        sADate = sADate & " id='divSlot" & dDate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & TokenRow("cs_code") & iMinusToken & iSessionSlno & "'"
                                        sADate = sADate & " data-token='" & iMinusToken & "'"
                                        sADate = sADate & " data-app='" & ApptRows(0)("ApBk_SLNO") & "'"
                                        sADate = sADate & " data-tooltip='" & ApptRows(0)("ApBk_SLNO") & "'"
                                        sADate = sADate & " data-Lh='" & ApptRows(0)("ApBk_LocalHospitalCode") & "'"
                                        sADate = sADate & " id='divSlot" & dDate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & TokenRow("cs_code") & iMinusToken & iSessionSlno & "'"
                                        sADate = sADate & " data-token='" & iMinusToken & "'"
                                        ' Remarks are HTML-encoded before going into the
                                        ' attribute. A DBNull remark leaves out data-Remarks
                                        ' altogether, while a blank one writes it empty.
                                        If IsDBNull(ApptRows(0)("ApBk_AppRemarks")) = False Then
                                            If (Len(Trim(ApptRows(0)("ApBk_AppRemarks"))) > 0) Then
                                                sADate = sADate & " data-Remarks='" & HttpUtility.HtmlEncode(ApptRows(0)("ApBk_AppRemarks")) & "'"
                                            Else
                                                sADate = sADate & " data-Remarks=''"
                                            End If
                                        End If

                                        ' The title reads "Booked", followed by non-blank remarks
                                        ' in brackets. A remark "Review" gives title 'Booked [
                                        ' Review ]'.
                                        sADate = sADate & " title='Booked"
                                        If IsDBNull(ApptRows(0)("ApBk_AppRemarks")) = False Then
                                            If (Len(Trim(ApptRows(0)("ApBk_AppRemarks"))) > 0) Then
                                                sADate = sADate & " [ " & HttpUtility.HtmlEncode(ApptRows(0)("ApBk_AppRemarks")) & " ]"
                                            End If
                                        End If
                                        sADate = sADate & "' "
                                        sImgRes = ""
                                        sImgRes = sImgRes & "<span class='css_slot'>" & iMinusToken & "</span> "
                                        sImgRes = sImgRes & "<span class='InfoText'>" & "Booked" & "</span>"
                                        sDocImg = "slot_box_text_2"

                                        sbAppToken.AppendLine("<div class='" & sDocImg & "'  " & sADate & ">" & sImgRes & "</div>")

                                    Else
                                        ''Immunization and OP-App Slots
                                        sADate = "data-date='" & dDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "'"

                                        sADate = sADate & " data-doc='" & TokenRow("DO_CODE") & "'"
                                        ' Mode 'F' marks a free token that the client can book.
                                        sADate = sADate & " data-mode='F'"
                                        sADate = sADate & " data-session='" & TokenRow("cs_code") & "'"
                                        sADate = sADate & " id='divSlot" & dDate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & TokenRow("cs_code") & iMinusToken & iSessionSlno & "'"
                                        sADate = sADate & " data-token='" & iMinusToken & "'"
                                        sDocImg = "slot_box_text_2"
                                        ' The NewEvent class is added only when the Add right is
                                        ' set and the day is today or later. Otherwise the box is
                                        ' shown without it.
                                        If Docrights.Add AndAlso dDate >= Date.Today Then 'change slot colour when Add is not access and old days
                                            sDocImg = sDocImg & " NewEvent"
                                        End If
                                        sbAppToken.AppendLine("<div class='" & sDocImg & "'  " & sADate & "><span class='css_slot'>" & iMinusToken & "</span>")
                                        ' The link target is "#" followed by the token number.
                                        sbAppToken.AppendLine("<div id='ios-arrow-left' style='float:right;'><a href='#" & iMinusToken & "' class='BookNow'>Book Now</a></div>")
                                        sbAppToken.AppendLine("<div class='clear'></div></div>")

                                    End If

                                End While
                            End If
                        Next

                        ' A spacer box is written after each consulting doctor's sessions.
                        sbAppToken.AppendLine("<div class='slot_box_text_2' style='height:50px;float:left;'>&nbsp;</div>")
                        sbAppToken.AppendLine("    </div>")
                        sbAppToken.AppendLine("</div>")

                    End If
                Next

            Else
                sbAppToken.AppendLine("<div  class='slot_box_text'>Appointment For </div>")
                sbAppToken.Append("<div class='NoSlots'>No Slots Available !</div>")
            End If
            sReturn = sbAppToken.ToString
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            ' The error is logged and then rethrown, so the caller receives the exception rather
            ' than partial HTML.
            Throw
        End Try
        Return sReturn
    End Function

    ''' <summary>
    ''' Returns False when the date's weekday appears in the doctor's DOC_NONCON text, and True
    ''' otherwise. No rows or a null value count as consulting every day. Any exception returns
    ''' False, so the doctor is left out of the view.
    ''' </summary>
    Private Shared Function DoctorHaveConsultation(ByVal sDoCode As String, ByVal dDate As Date, ByVal sHospital As String) As Boolean
        Dim objAppBLL As New AppointmentBLL
        Dim objGen As New GenFunction
        Dim sNonCons As String = ""
        Dim dtNonConDays As DataTable
        Dim sDate As String = ""
        Try
            dtNonConDays = objAppBLL.GetNonConsultingDays(sDoCode, sHospital)
            ' InvariantCulture keeps the weekday abbreviation in English, then it is upper-cased
            ' to match DOC_NONCON. A Saturday gives "SAT".
            sDate = dDate.ToString("ddd", System.Globalization.CultureInfo.InvariantCulture).ToUpper

            ' And evaluates both sides, so a Nothing table throws here and the catch returns
            ' False. Only the first row is read.
            If Not IsNothing(dtNonConDays) And dtNonConDays.Rows.Count > 0 Then
                If Not IsDBNull(dtNonConDays.Rows(0)("DOC_NONCON")) Then
                    sNonCons = dtNonConDays.Rows(0)("DOC_NONCON").ToString.ToUpper
                Else
                    sNonCons = ""
                End If

            End If

            ' This is a plain substring test. DOC_NONCON "SUN,SAT" with a Saturday date finds
            ' "SAT" and returns False.
            If sNonCons.IndexOf(sDate) >= 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return False
        End Try

    End Function

#End Region

End Class
