Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Spectacle prescriptions, kept in the eye record table. An empty value is stored as NULL and a
    ''' signed value keeps its sign. A prescription of type "Old" is also written to the legacy
    ''' columns, sign and value apart.
    ''' </summary>
    Public Class SpectacleBLL

        ''' <summary>Every column of the eye records that the filter picks, newest first.</summary>
        Public Function GetSpectaclePrescription(where As String, Optional parameters As IDictionary(Of String, Object) = Nothing) As DataTable
            Return Query("SELECT * FROM eye_record WHERE " & where & " ORDER BY eye_code DESC", parameters)
        End Function

        ''' <summary>The admission's IP records with their date and doctor's name, oldest first.</summary>
        Public Function GetVisitDates(ptNo As String, doCode As String, ipNo As String) As DataTable
            Return Query("SELECT e.eec_date AS VisitDate, d.doc_name AS DOC_NAME, e.eye_code AS EYE_CODE FROM eye_record e LEFT JOIN doctor d ON d.do_code = e.do_code " &
                         "WHERE e.pat_type = 'I' AND e.pt_no = @ptNo AND e.do_code = @doCode AND e.ip_no = @ipNo ORDER BY e.eye_code",
                         New Dictionary(Of String, Object) From {{"ptNo", ptNo}, {"doCode", doCode}, {"ipNo", ipNo}})
        End Function

        ''' <summary>Stores a new prescription: an OP one under the visit's keys, an IP one under the IP consultation's.</summary>
        Public Function Create(spectacle As SpectacleDto, opConsult As OpConsultDto, transaction As String, entryFrom As String, type As String, ipConsult As IPConsultDto) As Boolean
            Dim values = PrescriptionValues(spectacle, type)
            values("pat_type") = spectacle.Pat_type
            values("pt_no") = spectacle.ptno
            values("do_code") = spectacle.docode
            values("ho_code") = spectacle.HospitalCode
            If spectacle.Pat_type = "I" Then
                values("ip_no") = spectacle.IPNo
                values("opn_key") = ipConsult.OpnKey
            Else
                values("vsc_slno") = spectacle.vsc_slno
                values("opn_key") = spectacle.opn_key
            End If
            spectacle.eye_code = Execute("INSERT INTO eye_record (" & String.Join(", ", values.Keys) & ") VALUES (@" & String.Join(", @", values.Keys) & ") RETURNING eye_code", values)
            Return True
        End Function

        ''' <summary>Updates the prescription named by its eye code.</summary>
        Public Function Save(spectacle As SpectacleDto, opConsult As OpConsultDto, transaction As String, entryFrom As String, type As String) As Boolean
            Dim values = PrescriptionValues(spectacle, type)
            Dim assignments = String.Join(", ", values.Keys.Select(Function(column) column & " = @" & column))
            values("eye_code") = spectacle.eye_code
            Return Execute("UPDATE eye_record SET " & assignments & " WHERE eye_code = @eye_code RETURNING eye_code", values) IsNot Nothing
        End Function

        Private Shared Function PrescriptionValues(spectacle As SpectacleDto, type As String) As Dictionary(Of String, Object)
            Dim values As New Dictionary(Of String, Object) From {
                {"us_code", spectacle.us_code},
                {"eec_dvrsph", Text(spectacle.sphdvR_value)}, {"eec_dvrcyl", Text(spectacle.cyldvR_value)},
                {"een_dvraxis", Text(spectacle.AxisDVR)}, {"eec_dvrvision", Text(spectacle.visionDVR)},
                {"eec_nvrsph", Text(spectacle.sphnvR_value)}, {"eec_nvrcyl", Text(spectacle.cylnvR_value)},
                {"een_nvraxis", Text(spectacle.AxisNVR)}, {"eec_nvrvision", Text(spectacle.visionNVR)},
                {"eec_dvlsph", Text(spectacle.sphdvL_value)}, {"eec_dvlcyl", Text(spectacle.cyldvL_value)},
                {"een_dvlaxis", Text(spectacle.AxisDVL)}, {"eec_dvlvision", Text(spectacle.visionDVL)},
                {"eec_nvlsph", Text(spectacle.sphnvL_value)}, {"eec_nvlcyl", Text(spectacle.cylnvL_value)},
                {"een_nvlaxis", Text(spectacle.AxisNVL)}, {"eec_nvlvision", Text(spectacle.visionNVL)},
                {"eec_increasefact", Text(spectacle.IncrFactor)}, {"eec_bifocals", Text(spectacle.Bifical)},
                {"eec_ipd", Text(spectacle.IPD)}, {"eec_tint", Text(spectacle.Tint)}, {"eec_advice", Text(spectacle.Advice)}}
            If type = "Old" Then
                LegacyValues(values, "right", spectacle.sphdvR_value, spectacle.cyldvR_value, spectacle.AxisDVR, spectacle.sphnvR_value)
                LegacyValues(values, "left", spectacle.sphdvL_value, spectacle.cyldvL_value, spectacle.AxisDVL, spectacle.sphnvL_value)
            End If
            ' The page doubles each quote of what was typed, as for a literal in SQL text; the
            ' parameters take the text as typed.
            For Each column In values.Keys.ToList()
                If TypeOf values(column) Is String Then values(column) = CStr(values(column)).Replace("''", "'")
            Next
            Return values
        End Function

        ''' <summary>
        ''' The legacy format of one eye: sign and value apart, and one cylinder and axis for distance and
        ''' near alike. Its values are never NULL, since the page reads some of them without a NULL check.
        ''' </summary>
        Private Shared Sub LegacyValues(values As Dictionary(Of String, Object), eye As String, sphere As String, cylinder As String, axis As String, nearSphere As String)
            values("sph" & eye & "_plus") = Sign(sphere)
            values("sp_" & eye & "_val") = Unsigned(sphere)
            values("cyl" & eye & "_plus") = Sign(cylinder)
            values("cyl_" & eye & "_val") = Unsigned(cylinder)
            values("cyl_" & eye & "_axis") = If(axis, "")
            values("near_" & eye & "_plus") = Sign(nearSphere)
            values(eye & "_near") = Unsigned(nearSphere)
        End Sub

        ''' <summary>The text, or NULL for an empty one.</summary>
        Private Shared Function Text(value As String) As Object
            If String.IsNullOrEmpty(value) Then Return DBNull.Value
            Return value
        End Function

        Private Shared Function Sign(value As String) As Object
            If Not String.IsNullOrEmpty(value) AndAlso (value(0) = "+"c OrElse value(0) = "-"c) Then Return value(0).ToString()
            Return DBNull.Value
        End Function

        Private Shared Function Unsigned(value As String) As String
            Return If(value, "").TrimStart("+"c, "-"c)
        End Function
    End Class
End Namespace
