Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain

    Public Class OpConsultBLL

        ''' <summary>The visit's OP consultation; OpnKey 0 when the visit has none yet.</summary>
        Public Function GetOpConsultation(visitNo As String, ptNo As String, doCode As String, status As String) As OpConsultDto
            ' ExecuteScalar gives Nothing when no row matches, which the If below turns into 0;
            ' with several matches the key of whichever row comes first is taken.
            Dim opnKey = Execute("SELECT opn_key FROM op_consult WHERE vsc_slno = @visitNo AND pt_no = @ptNo AND do_code = @doCode",
                                 New Dictionary(Of String, Object) From {{"visitNo", visitNo}, {"ptNo", ptNo}, {"doCode", doCode}})
            Return New OpConsultDto With {.OpnKey = If(opnKey, 0), .VisitSlNo = visitNo, .PatientNo = ptNo, .DoctorCode = doCode}
        End Function

        Public Function Save(consult As OpConsultDto) As Boolean
            ' RETURNING makes the insert yield the new row's key, and it is written back into the
            ' passed object, so the caller holds it after the call.
            consult.OpnKey = Execute("INSERT INTO op_consult (vsc_slno, pt_no, do_code, visit_date, us_code) VALUES (@visitNo, @ptNo, @doCode, @visitDate, @userCode) RETURNING opn_key",
                                     New Dictionary(Of String, Object) From {{"visitNo", consult.VisitSlNo}, {"ptNo", consult.PatientNo}, {"doCode", consult.DoctorCode}, {"visitDate", consult.VisitDate}, {"userCode", consult.UserCode}})
            ' True whenever the insert returns; a failing insert throws from Execute instead of
            ' returning False.
            Return True
        End Function
    End Class

    Public Class IPConsultBLL

        ''' <summary>The admission's IP consultation; OpnKey 0 when none matches.</summary>
        Public Function GetIPConsultation(ipNo As String, ptNo As String, doCode As String, admitDate As DateTime, cvSlno As String, trSlno As String, consultDate As DateTime) As IPConsultDto
            ' Only the date part of the admit date is sent, so a time of day in the passed value
            ' is dropped before the comparison; all six values must match.
            Dim opnKey = Execute("SELECT opn_key FROM ip_consult WHERE ip_no = @ipNo AND pt_no = @ptNo AND do_code = @doCode AND admit_date = @admitDate AND cv_slno = @cvSlno AND tr_slno = @trSlno",
                                 New Dictionary(Of String, Object) From {{"ipNo", ipNo}, {"ptNo", ptNo}, {"doCode", doCode}, {"admitDate", admitDate.Date}, {"cvSlno", cvSlno}, {"trSlno", trSlno}})
            ' The result echoes the search values back, with VisitSlNo carrying the IP number and
            ' VisitDate the admit date as passed, time of day included.
            Return New IPConsultDto With {.OpnKey = If(opnKey, 0), .VisitSlNo = ipNo, .PatientNo = ptNo, .DoctorCode = doCode, .VisitDate = admitDate, .CVSlno = cvSlno, .TRSlno = trSlno}
        End Function
    End Class
End Namespace
