Namespace Cylaza.Mediware.CAS.Core

    Public Class HospitalBLL
        ''' <summary>
        ''' Builds one HospitalDto per hospital row in code order; mhn_decimal is converted to
        ''' Integer on assignment, so a null there throws instead of being skipped.
        ''' </summary>
        Public Function Retrieve(ByVal criteria As Criteria) As List(Of HospitalDto)
            Dim list As New List(Of HospitalDto)
            For Each row As DataRow In SqlHelper.GetTable("SELECT mhn_decimal FROM hospital ORDER BY mh_code").Rows
                list.Add(New HospitalDto With {.HospitalDecimal = row("mhn_decimal")})
            Next
            Return list
        End Function
    End Class

    Public Class SettingsBLL
        Public Function GetHospitalSettings() As HospitalSettingsDto
            Return New HospitalSettingsDto With {.WebImagePath = SqlHelper.GetValue("SELECT mhc_webimagepath FROM hospital ORDER BY mh_code LIMIT 1")}
        End Function
    End Class

    Public Class BillingBLL
        Public Function GetAssameBillType(ByVal hocode As String) As DataTable
            Return SqlHelper.GetTable("SELECT mhc_usercashshift, mhc_digitalbill FROM hospital WHERE mh_code = @p0", hocode)
        End Function

        ' "0" when the user has a cash shift open at that time.
        Public Function CheckUserShift(ByVal at As Date, ByVal usercode As String, ByVal hocode As String) As String
            ' A shift covers the moment when it started at or before it and has no end yet or
            ' ended at or after it; the count comes back as text, so "0" means no such shift.
            Dim open As String = SqlHelper.GetValue("SELECT count(*) FROM user_shift WHERE us_code = @p0 AND mh_code = @p1 AND ush_start <= @p2 AND (ush_end IS NULL OR ush_end >= @p2)", usercode, hocode, at)
            Return If(open = "0", "No cash shift is open for this user", "0")
        End Function
    End Class

    Public Class PatientBLL
        ' Patient numbers are stored as 10 digits: a shorter number typed is completed with leading zeros.
        Public Function PatientNumberConvert(ByVal typed As String) As String
            ' Example: " 101 " becomes "0000000101"; a number of ten or more characters is
            ' returned trimmed but not cut, and Nothing throws on Trim.
            Return typed.Trim().PadLeft(10, "0"c)
        End Function
    End Class

    Public Class RegistrationBLL
        ' "0" while no death is recorded for the patient.
        Public Function CheckDeathOfPatient(ByVal ptno As String, ByVal screenCode As Integer) As String
            ' Matches on the patient number alone, so any count above zero, returned as text,
            ' means a death date is recorded.
            Return SqlHelper.GetValue("SELECT count(*) FROM patient WHERE pt_no = @p0 AND ptd_death IS NOT NULL", ptno)
        End Function
    End Class

    Public Class InPatientBLL
        Public Function GetCurrentIpNumber(ByVal ptno As String, ByVal hocode As String) As String
            ' Looks for the admission with no discharge date; if several match, ExecuteScalar
            ' keeps the first row returned.
            Dim ipno As String = SqlHelper.GetValue("SELECT ip_no FROM ip_admission WHERE pt_no = @p0 AND mh_code = @p1 AND ipd_discharge IS NULL", ptno, hocode)
            ' No open admission gives an empty string from GetValue, which becomes "N" so callers
            ' test one marker instead of emptiness.
            Return If(ipno = "", "N", ipno)
        End Function

        Public Function GetOutletIp(ByVal hocode As String) As DataTable
            Return SqlHelper.GetTable("SELECT ou_code FROM outlet WHERE mh_code = @p0 AND ouc_type = 'IP'", hocode)
        End Function
    End Class

    Public Class IPAdmissionBLL
        Public Function GetDischargedIpNumber(ByVal ptno As String, ByVal hocode As String) As String
            ' Newest discharge first, so LIMIT 1 picks the latest discharged admission; "N" again
            ' stands for none found.
            Dim ipno As String = SqlHelper.GetValue("SELECT ip_no FROM ip_admission WHERE pt_no = @p0 AND mh_code = @p1 AND ipd_discharge IS NOT NULL ORDER BY ipd_discharge DESC LIMIT 1", ptno, hocode)
            Return If(ipno = "", "N", ipno)
        End Function

        ' Cash taken as advance for one admission is limited by the hospital's cash limit.
        ' Mode "A": is the limit already reached; mode "B": would this amount, in place of the amount before, pass it.
        ' "0" when within the limit, else the message.
        Public Function CheckCashLimit(ByVal amount As Decimal, ByVal mode As String, ByVal ipno As String, ByVal hocode As String, ByVal before As Decimal) As String
            Dim limit As String = SqlHelper.GetValue("SELECT mhn_cashlimit FROM hospital WHERE mh_code = @p0", hocode)
            ' No admission number, or no limit set for the hospital, means nothing is checked and
            ' the advance is allowed.
            If ipno = "" Or limit = "" Then
                Return "0"
            End If
            ' Only the cash part of advances that are not cancelled counts; coalesce makes an
            ' admission without advances read as 0.
            Dim received As Decimal = SqlHelper.GetValue("SELECT coalesce(sum(arn_cash), 0) FROM advance WHERE ip_no = @p0 AND arc_cancel IS NULL", ipno)
            If mode = "A" And received >= CDec(limit) Then
                Return "Cash limit of " & limit & " reached for IP " & ipno
            ElseIf mode = "B" And received - before + amount > CDec(limit) Then
                Return "Cash limit of " & limit & " exceeded for IP " & ipno & ": " & received & " already received in cash"
            End If
            Return "0"
        End Function
    End Class

    Public Class OPBillBLL
        Public Function GetRPBlockPatient(ByVal ptno As String) As DataTable
            ' Returns rows only for a patient who has a stop message, exposed under the alias msg,
            ' so an empty table means no block.
            Return SqlHelper.GetTable("SELECT ptc_stop, ptc_stopmsg AS msg FROM patient WHERE pt_no = @p0 AND ptc_stopmsg IS NOT NULL", ptno)
        End Function

        Public Function GetLabOutlet(ByVal hocode As String) As DataTable
            Return New OPBillDAL().GetLabOutlet(hocode)
        End Function
    End Class

    Public Class MenuBLL
        Public Function GetUserMenuData(ByVal hocode As String, ByVal usercode As String, ByVal username As String, ByVal moduleName As String, ByVal menuType As String, ByVal parent As String) As DataTable
            Return SqlHelper.GetTable("SELECT cmenu_uniqueid FROM user_menu WHERE mh_code = @p0 AND us_code = @p1 AND cmenu_module = @p2", hocode, usercode, moduleName)
        End Function
    End Class

End Namespace
