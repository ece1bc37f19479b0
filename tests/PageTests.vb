Imports System.IO
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The prescription page's jobs, through the running site as a signed-in visitor reaches them.</summary>
Public Class PageTests
    Private Const Page As String = "/EMR/SpectaclePrescription.aspx"
    Private ReadOnly visitor As Visitor = Visitor.SignedIn()
    ''' <summary>
    ''' Fresh keys per instance, and xUnit makes one instance per test, so each test sees only the
    ''' rows it made itself.
    ''' </summary>
    Private ReadOnly visit As String = NewKey("V"), patient As String = NewKey("P"), admission As String = NewKey("IP")

    ''' <summary>
    ''' Dates use dd/MM/yyyy; the default 14/12/2026 is checked later as visit_date 2026-12-14, and
    ''' an empty type keeps the new format.
    ''' </summary>
    Private Function OpUrl(Optional visitDate As String = "14/12/2026", Optional type As String = "") As String
        Return Page & "?OPIP=OP&VisitNo=" & visit & "&pt_no=" & patient & "&DoCode=D1&VisitDate=" & visitDate & "&Type=" & type
    End Function

    ''' <summary>An IP consultation of this test's admission, and the page's address for it.</summary>
    Private Function IpUrl(ByRef opnKey As Integer, Optional admitDate As String = "10/12/2026") As String
        ' ON CONFLICT DO NOTHING lets every test insert the same doctor, whose name the IP listing
        ' shows.
        Query("INSERT INTO doctor VALUES ('D1', 'Dr. Rao') ON CONFLICT DO NOTHING")
        ' The consultation's key goes back through opnKey so a test can match it against the saved
        ' record; cv_slno 1 and tr_slno 2 match the CvSlno and TrSlno in the address below.
        opnKey = Query("INSERT INTO ip_consult (ip_no, pt_no, do_code, admit_date, cv_slno, tr_slno) VALUES (@p0, @p1, 'D1', '2026-12-10', '1', '2') RETURNING opn_key", admission, patient).Rows(0)(0)
        ' The default admit date 10/12/2026 names the same day as the inserted 2026-12-10.
        Return Page & "?OPIP=IP&IPno=" & admission & "&pt_no=" & patient & "&DoCode=D1&Admitdate=" & admitDate & "&CvSlno=1&TrSlno=2"
    End Function

    Private Function Save(url As String, changes As Dictionary(Of String, String)) As String
        ' Tests then read the returned markup for the script the save registers, such as
        ' ShowSuccess();NextPage();.
        Return visitor.PostBack(url, "btSave", changes)
    End Function

    Private Function Record(Optional columns As String = "*") As DataTable
        ' Ordered by eye_code, so Rows(0) is the first record saved for this patient.
        Return Query("SELECT " & columns & " FROM eye_record WHERE pt_no = @p0 ORDER BY eye_code", patient)
    End Function

    Private Shared Function Options(page As String, list As String) As String()
        ' Singleline lets .*? run over line breaks, and being lazy it stops at the list's own
        ' closing tag; option texts come back as they stand in the markup, so < arrives as &lt;.
        Dim markup = Regex.Match(page, "<select name=""" & list & """.*?</select>", RegexOptions.Singleline).Value
        Return Regex.Matches(markup, "<option[^>]*>([^<]*)</option>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    <Fact>
    Public Sub VisitorSignsInAndComesBackToThePage()
        ' A new visitor has no session, so the page must redirect it to sign-in.
        Dim stranger As New Visitor()
        Dim signIn = stranger.GetPage(OpUrl())
        Assert.StartsWith("/SignIn.aspx?ReturnUrl=", stranger.LastUrl)
        Assert.DoesNotContain("btSave", signIn)
        ' Posting the codes to the sign-in address, which still carries ReturnUrl, must land back
        ' on the exact page address.
        Dim page = stranger.Post(stranger.LastUrl, New Dictionary(Of String, String) From {{"UserCode", "U1"}, {"HoCode", "H1"}})
        Assert.Equal(OpUrl(), stranger.LastUrl)
        Assert.Contains("id=""btSave""", page)
    End Sub

    <Fact>
    Public Sub NewOpFormHasEmptyListsAndNoPrintOrStatus()
        Dim page = visitor.GetPage(OpUrl())
        ' Every control, in the order of the form: each visible value box follows its sign list.
        Dim positions = {"statdiv", "tblstat", "ddlsphDVR", "txtsphDVR", "ddlcylDVR", "txtcylDVR", "txtaxisDVR", "ddlvisionnDVR", "ddlSphNVR", "txtsphNVR", "ddlcylNVR", "txtcylNVR", "txtaxisNVR", "ddlvisionnNVR",
                         "ddlsphDVL", "txtsphDVL", "ddlcylL", "txtcylL", "txtaxisDVL", "ddlvisionDVL", "ddlsphNVL", "txtsphNVL", "ddlcylNVL", "txtcylNVL", "txtaxisNVL", "ddlvisionNVL",
                         "hdnChanged", "hidMode", "txtincreasingfactor", "ddlbifocals", "txtipd", "txttint", "txtadvice", "divPrevData", "btnLoad", "btSave"}.Select(Function(id) page.IndexOf("id=""" & id & """"))
        ' IndexOf gives -1 for an id the page lacks; ascending positions then prove the form's
        ' order.
        Assert.DoesNotContain(-1, positions)
        Assert.Equal(positions.OrderBy(Function(p) p), positions)
        ' 25 distance vision choices, counting Select.
        Assert.Equal(25, Options(page, "ddlvisionnDVR").Length)
        Assert.Equal({"Select", "6/6"}, Options(page, "ddlvisionDVL").Take(2))
        Assert.Equal({"Select", "N6", "N8", "N10", "N12", "N18", "N24", "N36", "&lt;N36", "NI"}, Options(page, "ddlvisionNVL"))
        ' A new form has no print button, and its status block is hidden by script.
        Assert.DoesNotContain("id=""btnPrint""", page)
        Assert.Contains("$('#statdiv').hide();", page)
    End Sub

    <Theory>
    <InlineData("P", "Billing Pending")>
    <InlineData("B", "Billed")>
    <InlineData("D", "Delivered")>
    Public Sub SavedOpPrescriptionLoadsWithItsStatus(status As String, label As String)
        ' The status letter P, B or D must show as its label, and each signed value splits into a
        ' sign list and an unsigned hidden box: "+1.25" gives + and 1.25.
        Query("INSERT INTO eye_record (pt_no, do_code, vsc_slno, eec_status, eec_dvrsph, eec_dvrcyl, een_dvraxis, eec_dvrvision, eec_nvlsph, eec_nvlvision, eec_increasefact, eec_bifocals, eec_ipd, eec_tint, eec_advice) " &
              "VALUES (@p0, 'D1', @p1, @p2, '+1.25', '-0.50', '90', '6/9', '-2.00', 'N8', '1', 'Progressive', '63.5', 'Brown', 'Daily')", patient, visit, status)
        Dim page = visitor.GetPage(OpUrl())
        Dim form = Visitor.Form(page)
        Assert.Contains(">" & label & "</span>", page)
        Assert.Contains("id=""btnPrint""", page)
        For Each field In {"ddlsphDVR=+", "hdntxtsphDVR=1.25", "ddlcylDVR=-", "hdntxtcylDVR=0.50", "txtaxisDVR=90", "ddlvisionnDVR=6/9", "ddlsphNVL=-", "hdntxtsphNVL=2.00", "ddlvisionNVL=N8",
                               "txtincreasingfactor=1", "ddlbifocals=Progressive", "txtipd=63.5", "txttint=Brown", "txtadvice=Daily", "hdnstat=Y", "hidMode=E"}
            ' Comparing name=value text makes a failure show which field differs.
            Assert.Equal(field, field.Split("="c)(0) & "=" & form(field.Split("="c)(0)))
        Next
    End Sub

    <Fact>
    Public Sub NewRecordTakesTheAcceptedRefraction()
        ' The record holds the accepted refraction and one distance-left sphere, but no other
        ' prescription values.
        Query("INSERT INTO eye_record (pt_no, do_code, vsc_slno, eec_accodsph, eec_accodcyl, eec_accodaxis, eec_accod, eec_accaddod1, eec_accaddod2, eec_accossph, eec_accaddos1, eec_dvlsph) " &
              "VALUES (@p0, 'D1', @p1, '-1.50', '-0.75', '170', '6/9', '+2.00', 'N6', '+0.50', '+1.75', '-3.00')", patient, visit)
        Dim form = Visitor.Form(visitor.GetPage(OpUrl()))
        ' Distance right comes straight from the accepted columns; for near, -1.50 plus the add
        ' +2.00 gives +0.50, checked below as + and 0.5, with N6 from the second add column.
        Assert.Equal({"-", "1.50", "-", "0.75", "170", "6/9"}, {form("ddlsphDVR"), form("hdntxtsphDVR"), form("ddlcylDVR"), form("hdntxtcylDVR"), form("txtaxisDVR"), form("ddlvisionnDVR")})
        ' Near: the accepted sphere plus the add, and the distance cylinder and axis.
        Assert.Equal({"+", "0.5", "-", "0.75", "170", "N6"}, {form("ddlSphNVR"), form("hdntxtsphNVR"), form("ddlcylNVR"), form("hdntxtcylNVR"), form("txtaxisNVR"), form("ddlvisionnNVR")})
        ' A value the record holds already is kept, and the near sphere adds to no accepted sphere.
        Assert.Equal({"3.00", "1.75"}, {form("hdntxtsphDVL"), form("hdntxtsphNVL")})
    End Sub

    <Fact>
    Public Sub SavingANewOpPrescriptionStoresItAndTheConsultation()
        ' The advice holds a quote, which must be stored as typed.
        Dim page = Save(OpUrl(), New Dictionary(Of String, String) From {{"ddlsphDVR", "+"}, {"hdntxtsphDVR", "1.25"}, {"txtaxisDVR", "90"}, {"ddlvisionnDVR", "6/9"}, {"txtadvice", "Don't drive"}})
        Assert.Contains("ShowSuccess();NextPage();", page)
        Dim row = Record().Rows.Cast(Of DataRow)().Single()
        ' pat_type O marks an OP record; the user and hospital codes are checked along with the
        ' values.
        Assert.Equal({"O", visit, "+1.25", "90", "6/9", "Don't drive", "U1", "H1"}, {"pat_type", "vsc_slno", "eec_dvrsph", "een_dvraxis", "eec_dvrvision", "eec_advice", "us_code", "ho_code"}.Select(Function(c) row(c)))
        ' What was left empty or unselected is stored as NULL.
        Assert.All({"eec_dvlsph", "een_dvlaxis", "eec_nvlvision", "eec_bifocals", "eec_tint"}, Sub(c) Assert.True(IsDBNull(row(c)), c))
        ' Saving also creates one OP consultation, dated by the address's VisitDate 14/12/2026.
        Assert.Equal(1, Query("SELECT count(*) FROM op_consult WHERE vsc_slno = @p0 AND pt_no = @p1 AND visit_date = '2026-12-14'", visit, patient).Rows(0)(0))
        ' Reloading shows the stored "+1.25" without its sign.
        Assert.Equal("1.25", Visitor.Form(visitor.GetPage(OpUrl()))("hdntxtsphDVR"))
    End Sub

    <Fact>
    Public Sub SavingChangesUpdatesTheRecord()
        ' Status P still allows a change, unlike B.
        Query("INSERT INTO eye_record (pt_no, do_code, vsc_slno, eec_status, eec_dvrsph, eec_tint) VALUES (@p0, 'D1', @p1, 'P', '-1.00', 'Grey')", patient, visit)
        ' Only the box is posted, so the stored sign "-" stays and -1.00 becomes -2.25; the
        ' emptied tint becomes NULL.
        Dim page = Save(OpUrl(), New Dictionary(Of String, String) From {{"hdntxtsphDVR", "2.25"}, {"txttint", ""}})
        Assert.Contains("ShowSuccess();NextPage();", page)
        ' The page returned by the save already shows the new value.
        Assert.Equal("2.25", Visitor.Form(page)("hdntxtsphDVR"))
        Assert.Equal({"-2.25", DBNull.Value}, Record("eec_dvrsph, eec_tint").Rows.Cast(Of DataRow)().Single().ItemArray)
    End Sub

    <Theory>
    <InlineData("OP", "Invalid Visit Date")>
    <InlineData("IP", "Invalid Admit Date")>
    Public Sub SaveOnABadDateStoresNothingAndLogsWhy(opip As String, reason As String)
        Dim opnKey As Integer
        ' 31/02/2026 is no date, and the IP address gets 2026-12-10, which is not in the page's
        ' dd/MM/yyyy form.
        Dim url = If(opip = "OP", OpUrl("31/02/2026"), IpUrl(opnKey, "2026-12-10"))
        Dim page = Save(url, New Dictionary(Of String, String) From {{"hdntxtsphDVR", "1.00"}})
        Assert.Contains("ShowError('Error','Failed to Save Spectacle Prescription.');", page)
        Assert.Equal(0, Record().Rows.Count)
        ' The site's log file, reached from the test's output folder.
        Dim log = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../site/App_Data/error.log"))
        ' The log line names the method, the reason and the address that failed.
        Assert.Contains("Method : Save , Exception: " & reason & " Exception Path : " & url, log)
    End Sub

    <Fact>
    Public Sub IpPrescriptionIsSavedUnderItsConsultationAndListed()
        Dim opnKey As Integer
        Dim url = IpUrl(opnKey)
        ' Before any save, the admission's list of records is empty.
        Assert.Contains(">Data Not Found</div>", visitor.GetPage(url))
        Assert.Contains("ShowSuccess();NextPage();", Save(url, New Dictionary(Of String, String) From {{"ddlsphDVL", "-"}, {"hdntxtsphDVL", "2.00"}}))
        Dim row = Record().Rows.Cast(Of DataRow)().Single()
        ' An IP record stores the IP number as ip_no and the key of the consultation IpUrl
        ' inserted.
        Assert.Equal({"I", admission, opnKey, "-2.00"}, {row("pat_type"), row("ip_no"), row("opn_key"), row("eec_dvlsph")})
        Dim page = visitor.GetPage(url)
        Assert.Equal("2.00", Visitor.Form(page)("hdntxtsphDVL"))
        ' The listing row: serial 1, the record's date, the doctor's name and an edit icon
        ' carrying the record's eye code.
        Assert.Matches("<td>1</td>\s*<td>\d\d/\d\d/\d{4}</td>\s*<td>Dr. Rao</td>\s*<td><img src='../img/edit.png' class='NewButton clsEditData' data-eyecode='" & row("eye_code").ToString() & "' />", page)
    End Sub

    <Fact>
    Public Sub EditIconLoadsAPreviousIpRecord()
        Dim opnKey As Integer
        Dim url = IpUrl(opnKey)
        ' The earlier record carries opn_key 0 rather than the consultation's key, and the page
        ' must first load the record stored under that key instead.
        Dim earlier = Query("INSERT INTO eye_record (pt_no, do_code, pat_type, ip_no, opn_key, eec_tint) VALUES (@p0, 'D1', 'I', @p1, 0, 'Earlier') RETURNING eye_code", patient, admission).Rows(0)(0)
        Query("INSERT INTO eye_record (pt_no, do_code, pat_type, ip_no, opn_key, eec_tint) VALUES (@p0, 'D1', 'I', @p1, @p2, 'Current')", patient, admission, opnKey)
        Assert.Equal("Current", Visitor.Form(visitor.GetPage(url))("txttint"))
        ' Posting btnLoad with hdnPrevEyecode loads the named record, and hidEyeCode then names it
        ' too.
        Dim page = visitor.PostBack(url, "btnLoad", New Dictionary(Of String, String) From {{"hdnPrevEyecode", earlier.ToString()}})
        Assert.Equal("Earlier", Visitor.Form(page)("txttint"))
        Assert.Equal(earlier.ToString(), Visitor.Form(page)("hidEyeCode"))
    End Sub

    <Fact>
    Public Sub OldFormatIsWrittenToTheLegacyColumnsAndReadBack()
        ' The left eye gets a value but no sign.
        Dim changes As New Dictionary(Of String, String) From {{"ddlsphDVR", "-"}, {"hdntxtsphDVR", "1.75"}, {"ddlcylDVR", "+"}, {"hdntxtcylDVR", "0.25"}, {"txtaxisDVR", "45"},
                                                               {"ddlSphNVR", "+"}, {"hdntxtsphNVR", "1.00"}, {"hdntxtsphDVL", "0.50"}}
        Assert.Contains("ShowSuccess();NextPage();", Save(OpUrl(type:="Old"), changes))
        ' Signs and values land apart, so "-1.75" becomes - and 1.75; the unsigned left sphere
        ' stores a NULL sign, and the left near value, never typed, is stored as an empty text
        ' rather than NULL.
        Assert.Equal({"-", "1.75", "+", "0.25", "45", "+", "1.00", DBNull.Value, "0.50", ""},
                     Record("sphright_plus, sp_right_val, cylright_plus, cyl_right_val, cyl_right_axis, near_right_plus, right_near, sphleft_plus, sp_left_val, left_near").Rows(0).ItemArray)
        ' A record with no status still loads to the end.
        Query("UPDATE eye_record SET eec_status = NULL WHERE pt_no = @p0", patient)
        ' Reading back rejoins sign and value into the same fields that were posted.
        Dim form = Visitor.Form(visitor.GetPage(OpUrl(type:="Old")))
        For Each field In changes
            Assert.Equal(field.Value, form(field.Key))
        Next
        ' The legacy format's near cylinder and axis are the distance ones.
        Assert.Equal({"0.25", "45"}, {form("hdntxtcylNVR"), form("txtaxisNVR")})
    End Sub

    <Fact>
    Public Sub PrintPreviewShowsTheSavedPrescription()
        ' One record holds both formats: the new columns give +1.25, and the legacy ones give -
        ' and 4.00.
        Dim eyeCode = Query("INSERT INTO eye_record (pt_no, do_code, vsc_slno, eec_dvrsph, eec_nvlvision, eec_bifocals, sphright_plus, sp_right_val) VALUES (@p0, 'D1', @p1, '+1.25', 'N8', 'Prism', '-', '4.00') RETURNING eye_code", patient, visit).Rows(0)(0)
        Dim preview = "/EMR/PrintPreview.aspx?Pt_No=" & patient & "&VisitNo=" & visit & "&DoCode=D1&OPIP=OP"
        ' Pt_No, VisitNo, DoCode and OPIP=OP pick the visit's newest record.
        Dim page = visitor.GetPage(preview & "&Page=SpectaclePrescription&type=")
        Assert.Contains("window.print()", page)
        Assert.Contains("<td>+1.25</td>", page)
        Assert.Contains("<td>N8</td></tr></table><p>Lens Type: Prism</p>", page)
        ' The old format reads the record by EyeCode and joins sign and value into -4.00.
        Assert.Contains("<td>-4.00</td>", visitor.GetPage(preview & "&Page=SpectaclePrescriptionOld&Popup=Y&EyeCode=" & eyeCode.ToString()))
        ' EyeCode 0 matches no record.
        Assert.Contains("not found", visitor.GetPage(preview & "&Page=SpectaclePrescriptionOld&Popup=Y&EyeCode=0"))
    End Sub
End Class
