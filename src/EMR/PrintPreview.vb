Imports System.Web
Imports System.Web.SessionState
Imports Cylaza.Mediware.CAS.Domain

''' <summary>
''' The print preview that the prescription page's Print button opens. Page=SpectaclePrescription
''' shows the newest prescription of the OP visit or IP admission; Page=SpectaclePrescriptionOld shows
''' the record named by EyeCode from its legacy columns. The browser's print starts once it is shown.
''' </summary>
Public Class EMR_PrintPreview
    Implements IHttpHandler, IRequiresSessionState

    ''' <summary>
    ''' The handler keeps no state in fields, so ASP.NET may serve many requests with one instance.
    ''' </summary>
    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(context As HttpContext) Implements IHttpHandler.ProcessRequest
        ' A visitor without a user code in the session is sent to sign-in; Response.Redirect ends
        ' the response by default, so what follows runs only for a signed-in visitor.
        Call New GenFunction().CheckSession()
        Dim request As HttpRequest = context.Request
        Dim old As Boolean = request("Page") = "SpectaclePrescriptionOld"
        ' Any Page value other than these two gets 404 with an empty body.
        If Not old AndAlso request("Page") <> "SpectaclePrescription" Then
            context.Response.StatusCode = 404
            Return
        End If
        Dim filter As String
        ' Missing query values go in as NULL, and an equality with NULL matches no row, so the
        ' not-found page follows.
        Dim values As New Dictionary(Of String, Object) From {{"visitNo", request("VisitNo")}, {"ptNo", request("Pt_No")}, {"doCode", request("DoCode")}}
        If old Then
            filter = "eye_code = @eyeCode"
            ' Val reads the leading number, so "12abc" gives 12 and an empty or non-numeric
            ' EyeCode gives 0.
            values("eyeCode") = CInt(Val(request("EyeCode")))
        ElseIf request("OPIP") = "OP" Then
            filter = "vsc_slno = @visitNo AND pt_no = @ptNo AND do_code = @doCode"
        Else
            filter = "pat_type = 'I' AND ip_no = @visitNo AND pt_no = @ptNo AND do_code = @doCode"
        End If
        ' Rows come newest first, so rows(0) below is the latest prescription of the visit or
        ' admission.
        Dim rows As DataRowCollection = New SpectacleBLL().GetSpectaclePrescription(filter, values).Rows

        Dim html As New Text.StringBuilder("<!DOCTYPE html><html><head><title>Spectacle Prescription</title><link href=""../css/NSStyle.css"" rel=""stylesheet"" type=""text/css"" /></head>")
        If rows.Count = 0 Then
            html.Append("<body><p>Spectacle prescription not found.</p>")
        Else
            Dim row As DataRow = rows(0)
            ' Only a found prescription gets the onload print, so the not-found page opens no
            ' print dialog.
            html.Append("<body onload=""window.print()""><h3>Spectacle Prescription</h3>")
            html.Append("<p>Patient No: " & Encode(row("pt_no")) & " &nbsp; Date: " & New GenFunction().GetDateString(row("eec_date"), "dd/MM/yyyy") & "</p>")
            html.Append("<table class=""CommonTable""><tr><th></th><th></th><th>Sphere</th><th>Cylinder</th><th>Axis</th><th>Vision</th></tr>")
            ' Code builds the new column names (r gives eec_dvrsph) and Word the legacy ones
            ' (right gives sphright_plus).
            For Each eye In {New With {.Name = "Right Eye (OD)", .Code = "r", .Word = "right"}, New With {.Name = "Left Eye (OS)", .Code = "l", .Word = "left"}}
                For Each distance In {"dv", "nv"}
                    ' The DV row starts with the eye's name spanning two rows; the NV row leaves
                    ' that cell out, so both rows line up under the same headers.
                    html.Append("<tr>" & If(distance = "dv", "<td rowspan=""2"">" & eye.Name & "</td>", "") & "<td>" & distance.ToUpper() & "</td>")
                    If old Then
                        ' The legacy format keeps one cylinder and axis per eye, for distance and near alike.
                        Dim sphere As String = If(distance = "dv", "sph" & eye.Word & "_plus", "near_" & eye.Word & "_plus")
                        Dim sphereValue As String = If(distance = "dv", "sp_" & eye.Word & "_val", eye.Word & "_near")
                        ' Sign and value are joined: "-" and "4.00" show as "-4.00", and a NULL
                        ' sign shows the value bare.
                        html.Append(Cell(row(sphere).ToString() & row(sphereValue).ToString()))
                        html.Append(Cell(row("cyl" & eye.Word & "_plus").ToString() & row("cyl_" & eye.Word & "_val").ToString()))
                        html.Append(Cell(row("cyl_" & eye.Word & "_axis")))
                    Else
                        Dim prefix As String = distance & eye.Code
                        html.Append(Cell(row("eec_" & prefix & "sph")) & Cell(row("eec_" & prefix & "cyl")) & Cell(row("een_" & prefix & "axis")))
                    End If
                    ' Vision comes from the new columns in both formats.
                    html.Append(Cell(row("eec_" & distance & eye.Code & "vision")) & "</tr>")
                Next
            Next
            html.Append("</table><p>Lens Type: " & Encode(row("eec_bifocals")) & "</p><p>Increasing Factor: " & Encode(row("eec_increasefact")) & "</p>")
            html.Append("<p>IPD: " & Encode(row("eec_ipd")) & "</p><p>Tint: " & Encode(row("eec_tint")) & "</p><p>Advice: " & Encode(row("eec_advice")) & "</p>")
        End If
        context.Response.ContentType = "text/html"
        context.Response.Write(html.Append("</body></html>").ToString())
    End Sub

    Private Shared Function Encode(value As Object) As String
        ' A NULL column arrives as DBNull, whose text is empty, so it shows as a blank.
        Return HttpUtility.HtmlEncode(value.ToString())
    End Function

    Private Shared Function Cell(value As Object) As String
        Return "<td>" & Encode(value) & "</td>"
    End Function
End Class
