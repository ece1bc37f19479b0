Imports Cylaza.Mediware.CAS.Domain

Partial Class EMR_SpectaclePrescription
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs before any click handler on the page. On the first request it checks the session, hides
    ''' Print, fills the controls from the stored prescription, and for IP requests also renders the
    ''' list of earlier visits. On every later postback it only sets hdnChanged to "1". Save and
    ''' LoadData set hdnChanged back to "N" when they succeed.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Dim objRef As New Cylaza.Mediware.CAS.Domain.SpectacleBLL
        If Not IsPostBack Then
            ' FillAddVision must bind the two add-vision lists before LoadData runs, because
            ' LoadData assigns SelectedValue on ddlvisionnNVR and ddlvisionNVL and needs their
            ' items to be there already.
            FillAddVision()
            Dim lobjGenFun As New GenFunction
            lobjGenFun.CheckSession()
            ' Print starts hidden. LoadData makes it visible only when it finds one of the stored
            ' values that turn it on.
            btnPrint.Visible = False
            LoadData()
            ' The table of earlier visits is built only for IP requests. OP requests never call
            ' loadPrevdata.
            If Request.Item("OPIP") = "IP" Then
                loadPrevdata()
            End If
            ' Marks the freshly loaded page as unchanged. LoadData sets the same value again when
            ' it finds a row.
            hdnChanged.Value = "N"
        Else
            ' This runs on every postback, including the Save and Load clicks. A handler that
            ' succeeds sets the value back to "N" afterwards.
            hdnChanged.Value = "1"
        End If
    End Sub

    ''' <summary>
    ''' Finds one prescription row and copies it into the page controls, reading only the first row
    ''' returned. The row is found in one of three ways: for OP, by visit, patient and doctor; for
    ''' IP with a positive hdnPrevEyecode, by that eye code; otherwise by the OpnKey of the IP
    ''' consultation. The direct columns are copied first. When the status is "N", empty fields are
    ''' then filled from the eec_acc* columns. When Type is "Old", the legacy columns overwrite
    ''' everything. Any exception is logged, and the controls keep whatever had been set before it.
    ''' </summary>
    Private Sub LoadData()
        Dim objRef As New Cylaza.Mediware.CAS.Domain.SpectacleBLL
        Dim objOpConsultDto As New Cylaza.Mediware.CAS.Core.OpConsultDto()
        Dim objopconsultblo As New Cylaza.Mediware.CAS.Domain.OpConsultBLL()
        Dim dt As New DataTable()
        Dim AccAdd2 As Double = 0, AccAdd1 As Double = 0, NVR As Double = 0, NVL As Double = 0, accnvr As Double = 0, accnvl As Double = 0

        Dim objipdto As New Cylaza.Mediware.CAS.Core.IPConsultDto
        Dim objipBLL As New Cylaza.Mediware.CAS.Domain.IPConsultBLL
        Dim objgen As New GenFunction
        Try
            If Request.Item("OPIP") = "OP" Then
                ' Single quotes in each request value are doubled before being put into the filter
                ' string passed to GetSpectaclePrescription.
                dt = objRef.GetSpectaclePrescription("VSC_SLNO='" & Replace(Request.Item("VisitNo"), "'", "''") & "' AND PT_NO='" & Replace(Request.Item("pt_no"), "'", "''") & "' AND DO_CODE='" & Replace(Request.Item("DoCode"), "'", "''") & "'")
            ElseIf Val(hdnPrevEyecode.Value) > 0 Then
                dt = objRef.GetSpectaclePrescription("EYE_CODE=" & Val(hdnPrevEyecode.Value) & " and PAT_TYPE='I' and IP_NO='" & Replace(Request.Item("IPno"), "'", "''") & "'")
                ' Cleared after use, so the next LoadData call, such as the one after an update in
                ' Save, goes back to the admission-based lookup instead of reloading the same
                ' earlier record.
                hdnPrevEyecode.Value = ""
            Else
                Dim dtDate As DateTime
                ' The admit date must parse as dd/MM/yyyy. If it does not, the exception goes to
                ' the catch below, which only logs it, and no controls are filled.
                If Not objgen.ConvertToDate(Request.Item("Admitdate"), dtDate, "dd/MM/yyyy") Then Throw New Exception("Invalid Admit Date")
                ' The IP consultation is fetched only for its OpnKey, which becomes the filter on
                ' the next line.
                objipdto = objipBLL.GetIPConsultation(Request.Item("IPno"), Request.Item("pt_no"), Request.Item("DoCode"), dtDate, Request.Item("CvSlno"), Request.Item("TrSlno"), DateTime.MinValue)
                dt = objRef.GetSpectaclePrescription("OPN_KEY=" & objipdto.OpnKey & " and PAT_TYPE='I' and IP_NO='" & Replace(Request.Item("IPno"), "'", "''") & "'")
            End If
            ' Finding a row puts the page in edit mode. With hidMode set to "E", Save updates the
            ' record instead of creating one.
            If dt.Rows.Count > 0 Then
                hidMode.Value = "E"
                ' Status "P", "B" and "D" show a label and set hdnstat to "Y". "N" clears the
                ' label and sets hdnstat to "N". Any other value, or a null, leaves both as they
                ' were.
                If Not IsDBNull(dt.Rows(0)("eec_status")) Then
                    Dim sts As String = dt.Rows(0)("eec_status")
                    If sts.Trim = "P" Then
                        lblstatus.Text = "Billing Pending"
                        hdnstat.Value = "Y"
                    ElseIf sts.Trim = "B" Then
                        lblstatus.Text = "Billed"
                        hdnstat.Value = "Y"
                    ElseIf sts.Trim = "D" Then
                        lblstatus.Text = "Delivered"
                        hdnstat.Value = "Y"
                    ElseIf sts.Trim = "N" Then
                        lblstatus.Text = ""
                        hdnstat.Value = "N"
                    End If
                End If

                ' Each signed value is split into a sign list and a magnitude. Values above zero
                ' select "+", while zero and negatives select "-". The magnitude is the stored
                ' text with + and - trimmed from both ends. For example, -1.25 gives "-" and
                ' "1.25", and 0 gives "-" and "0".
                If Not IsDBNull(dt.Rows(0)("eec_dvrsph")) Then
                    If Convert.ToDecimal(dt.Rows(0)("eec_dvrsph")) > 0 Then
                        ddlsphDVR.SelectedValue = "+"
                    Else
                        ddlsphDVR.SelectedValue = "-"
                    End If
                    hdntxtsphDVR.Value = dt.Rows(0)("eec_dvrsph").ToString.Trim("+"c, "-"c)
                    btnPrint.Visible = True
                End If
                If Not IsDBNull(dt.Rows(0)("eye_code")) Then
                    ' The eye code is kept in a hidden field so that Save can send it as eye_code
                    ' when updating.
                    hidEyeCode.Value = dt.Rows(0)("eye_code")
                End If
                If Not IsDBNull(dt.Rows(0)("eec_dvrcyl")) Then
                    If Convert.ToDecimal(dt.Rows(0)("eec_dvrcyl")) > 0 Then
                        ddlcylDVR.SelectedValue = "+"
                    Else
                        ddlcylDVR.SelectedValue = "-"
                    End If

                    hdntxtcylDVR.Value = dt.Rows(0)("eec_dvrcyl").ToString.Trim("+"c, "-"c)
                    btnPrint.Visible = True
                End If
                If Not IsDBNull(dt.Rows(0)("een_dvrAxis")) Then
                    ' Axis values are copied as stored, with no sign split.
                    txtaxisDVR.Value = dt.Rows(0)("een_dvrAxis")
                    btnPrint.Visible = True
                End If
                If Not IsDBNull(dt.Rows(0)("eec_dvrVision")) Then
                    ' Setting SelectedValue to a value that has no matching item throws. The catch
                    ' then ends loading, and every field after this one stays unset.
                    ddlvisionnDVR.SelectedValue = dt.Rows(0)("eec_dvrVision")
                    btnPrint.Visible = True
                End If
                If Not IsDBNull(dt.Rows(0)("eec_nvrsph")) Then
                    If Convert.ToDecimal(dt.Rows(0)("eec_nvrsph")) > 0 Then
                        ddlSphNVR.SelectedValue = "+"
                    Else
                        ddlSphNVR.SelectedValue = "-"
                    End If
                    hdntxtsphNVR.Value = dt.Rows(0)("eec_nvrsph").ToString.Trim("+"c, "-"c)
                    btnPrint.Visible = True
                End If
                If Not IsDBNull(dt.Rows(0)("eec_nvrcyl")) Then
                    If Convert.ToDecimal(dt.Rows(0)("eec_nvrcyl")) > 0 Then
                        ddlcylNVR.SelectedValue = "+"
                    Else
                        ddlcylNVR.SelectedValue = "-"
                    End If
                    hdntxtcylNVR.Value = dt.Rows(0)("eec_nvrcyl").ToString.Trim("+"c, "-"c)
                    btnPrint.Visible = True
                End If
                If Not IsDBNull(dt.Rows(0)("een_nvrAxis")) Then
                    txtaxisNVR.Value = dt.Rows(0)("een_nvrAxis")
                    btnPrint.Visible = True
                End If
                If Not IsDBNull(dt.Rows(0)("eec_nvrVision")) Then
                    ddlvisionnNVR.SelectedValue = dt.Rows(0)("eec_nvrVision")
                    btnPrint.Visible = True
                End If

                If Not IsDBNull(dt.Rows(0)("eec_dvlsph")) Then
                    If Convert.ToDecimal(dt.Rows(0)("eec_dvlsph")) > 0 Then
                        ddlsphDVL.SelectedValue = "+"
                    Else
                        ddlsphDVL.SelectedValue = "-"
                    End If
                    hdntxtsphDVL.Value = dt.Rows(0)("eec_dvlsph").ToString.Trim("+"c, "-"c)
                    btnPrint.Visible = True
                End If
                If Not IsDBNull(dt.Rows(0)("eec_dvlcyl")) Then
                    If Convert.ToDecimal(dt.Rows(0)("eec_dvlcyl")) > 0 Then
                        ddlcylL.SelectedValue = "+"
                    Else
                        ddlcylL.SelectedValue = "-"
                    End If
                    hdntxtcylL.Value = dt.Rows(0)("eec_dvlcyl").ToString.Trim("+"c, "-"c)
                    btnPrint.Visible = True
                End If
                If Not IsDBNull(dt.Rows(0)("een_dvlAxis")) Then
                    txtaxisDVL.Value = dt.Rows(0)("een_dvlAxis")
                    btnPrint.Visible = True
                End If
                If Not IsDBNull(dt.Rows(0)("eec_dvlVision")) Then
                    ' This vision value is copied without changing the visibility of Print.
                    ddlvisionDVL.SelectedValue = dt.Rows(0)("eec_dvlVision")
                End If
                If Not IsDBNull(dt.Rows(0)("eec_nvlsph")) Then
                    If Convert.ToDecimal(dt.Rows(0)("eec_nvlsph")) > 0 Then
                        ddlsphNVL.SelectedValue = "+"
                    Else
                        ddlsphNVL.SelectedValue = "-"
                    End If
                    hdntxtsphNVL.Value = dt.Rows(0)("eec_nvlsph").ToString.Trim("+"c, "-"c)
                    btnPrint.Visible = True

                End If
                If Not IsDBNull(dt.Rows(0)("eec_nvlcyl")) Then
                    If Convert.ToDecimal(dt.Rows(0)("eec_nvlcyl")) > 0 Then
                        ddlcylNVL.SelectedValue = "+"
                    Else
                        ddlcylNVL.SelectedValue = "-"
                    End If
                    hdntxtcylNVL.Value = dt.Rows(0)("eec_nvlcyl").ToString.Trim("+"c, "-"c)
                    btnPrint.Visible = True
                End If
                If Not IsDBNull(dt.Rows(0)("een_nvlAxis")) Then
                    txtaxisNVL.Value = dt.Rows(0)("een_nvlAxis")
                    btnPrint.Visible = True
                End If
                If Not IsDBNull(dt.Rows(0)("eec_nvlVision")) Then
                    ddlvisionNVL.SelectedValue = dt.Rows(0)("eec_nvlVision")
                    btnPrint.Visible = True
                End If
                ' The remaining free-text and list fields are copied as they are and do not affect
                ' Print.
                If Not IsDBNull(dt.Rows(0)("eec_IncreaseFact")) Then
                    txtincreasingfactor.Value = dt.Rows(0)("eec_IncreaseFact")
                End If
                If Not IsDBNull(dt.Rows(0)("eec_Bifocals")) Then
                    ddlbifocals.SelectedValue = dt.Rows(0)("eec_Bifocals")
                End If
                If Not IsDBNull(dt.Rows(0)("eec_Advice")) Then
                    txtadvice.Value = dt.Rows(0)("eec_Advice")
                End If
                If Not IsDBNull(dt.Rows(0)("eec_ipd")) Then
                    txtipd.Value = dt.Rows(0)("eec_ipd")
                End If
                If Not IsDBNull(dt.Rows(0)("eec_Tint")) Then
                    txttint.Value = dt.Rows(0)("eec_Tint")
                End If

                ' Only for status "N", any field still empty after the direct columns is filled
                ' from the eec_acc* columns. Fields already filled are kept. ToString on a null
                ' status gives "", so a null status skips this block without error.
                If dt.Rows(0)("eec_status").ToString.Trim = "N" Then

                    ' The distance sphere value is taken from eec_accodsph only when eec_dvrsph
                    ' left it blank.
                    If hdntxtsphDVR.Value = "" Then
                        If Not IsDBNull(dt.Rows(0)("eec_accodsph")) Then
                            If Convert.ToDecimal(dt.Rows(0)("eec_accodsph")) > 0 Then
                                ddlsphDVR.SelectedValue = "+"
                            Else
                                ddlsphDVR.SelectedValue = "-"
                            End If

                            hdntxtsphDVR.Value = dt.Rows(0)("eec_accodsph").ToString.Trim("+"c, "-"c)
                            ' The signed value is also kept for the near calculation below. accnvr
                            ' stays 0 when the distance field was already filled or the column is
                            ' null.
                            accnvr = Convert.ToDouble(dt.Rows(0)("eec_accodsph").ToString)
                        End If
                    End If

                    ' The left side repeats the right-side fallback, using eec_accossph and
                    ' keeping its signed value in accnvl.
                    If hdntxtsphDVL.Value = "" Then
                        If Not IsDBNull(dt.Rows(0)("eec_accossph")) Then
                            If Convert.ToDecimal(dt.Rows(0)("eec_accossph")) > 0 Then
                                ddlsphDVL.SelectedValue = "+"
                            Else
                                ddlsphDVL.SelectedValue = "-"
                            End If

                            hdntxtsphDVL.Value = dt.Rows(0)("eec_accossph").ToString.Trim("+"c, "-"c)
                            accnvl = Convert.ToDouble(dt.Rows(0)("eec_accossph").ToString)
                        End If
                    End If


                    ' An eec_accodcyl value fills the distance cylinder and, if that is also
                    ' empty, the near cylinder on the same side.
                    If hdntxtcylDVR.Value = "" Then
                        If Not IsDBNull(dt.Rows(0)("eec_accodcyl")) Then
                            If Convert.ToDecimal(dt.Rows(0)("eec_accodcyl")) > 0 Then
                                ddlcylDVR.SelectedValue = "+"
                            Else
                                ddlcylDVR.SelectedValue = "-"
                            End If

                            hdntxtcylDVR.Value = dt.Rows(0)("eec_accodcyl").ToString.Trim("+"c, "-"c)
                            If hdntxtcylNVR.Value = "" Then
                                If Convert.ToDecimal(dt.Rows(0)("eec_accodcyl")) > 0 Then
                                    ddlcylNVR.SelectedValue = "+"
                                Else
                                    ddlcylNVR.SelectedValue = "-"
                                End If
                                hdntxtcylNVR.Value = dt.Rows(0)("eec_accodcyl").ToString.Trim("+"c, "-"c)
                            End If
                        End If
                    End If

                    ' The left cylinder works the same way, seeding hdntxtcylL and then
                    ' hdntxtcylNVL when each is empty.
                    If hdntxtcylL.Value = "" Then
                        If Not IsDBNull(dt.Rows(0)("eec_accoscyl")) Then
                            If Convert.ToDecimal(dt.Rows(0)("eec_accoscyl")) > 0 Then
                                ddlcylL.SelectedValue = "+"
                            Else
                                ddlcylL.SelectedValue = "-"
                            End If

                            hdntxtcylL.Value = dt.Rows(0)("eec_accoscyl").ToString.Trim("+"c, "-"c)
                            If hdntxtcylNVL.Value = "" Then
                                If Convert.ToDecimal(dt.Rows(0)("eec_accoscyl")) > 0 Then
                                    ddlcylNVL.SelectedValue = "+"
                                Else
                                    ddlcylNVL.SelectedValue = "-"
                                End If
                                hdntxtcylNVL.Value = dt.Rows(0)("eec_accoscyl").ToString.Trim("+"c, "-"c)
                            End If
                        End If
                    End If
                    ' The axis fallback also copies into the near axis when that is empty, just as
                    ' the cylinder does.
                    If txtaxisDVR.Value = "" Then
                        If Not IsDBNull(dt.Rows(0)("eec_accodaxis")) Then
                            txtaxisDVR.Value = dt.Rows(0)("eec_accodaxis")
                            If txtaxisNVR.Value = "" Then
                                txtaxisNVR.Value = dt.Rows(0)("eec_accodaxis")
                            End If
                        End If
                    End If
                    If txtaxisDVL.Value = "" Then
                        If Not IsDBNull(dt.Rows(0)("eec_accosaxis")) Then
                            txtaxisDVL.Value = dt.Rows(0)("eec_accosaxis")
                            If txtaxisNVL.Value = "" Then
                                txtaxisNVL.Value = dt.Rows(0)("eec_accosaxis")
                            End If
                        End If
                    End If

                    ' "Select" is the placeholder text. A vision list is filled from the fallback
                    ' column only while it still shows the placeholder.
                    If ddlvisionnDVR.SelectedItem.Text = "Select" Then
                        If Not IsDBNull(dt.Rows(0)("eec_accod")) Then
                            ddlvisionnDVR.SelectedValue = dt.Rows(0)("eec_accod")
                        End If
                    End If
                    If ddlvisionDVL.SelectedItem.Text = "Select" Then
                        If Not IsDBNull(dt.Rows(0)("eec_accos")) Then
                            ddlvisionDVL.SelectedValue = dt.Rows(0)("eec_accos")
                        End If
                    End If
                    ' The near vision lists take their fallback from the eec_accadd*2 columns.
                    ' Those values must match an item added by FillAddVision, or SelectedValue
                    ' throws.
                    If ddlvisionnNVR.SelectedItem.Text = "Select" Then
                        If Not IsDBNull(dt.Rows(0)("eec_accaddod2")) Then
                            ddlvisionnNVR.SelectedValue = dt.Rows(0)("eec_accaddod2")
                        End If
                    End If
                    If ddlvisionNVL.SelectedItem.Text = "Select" Then
                        If Not IsDBNull(dt.Rows(0)("eec_accaddos2")) Then
                            ddlvisionNVL.SelectedValue = dt.Rows(0)("eec_accaddos2")
                        End If
                    End If

                    ' The add amounts from eec_accaddod1 and eec_accaddos1 default to 0 when null.
                    If Not IsDBNull(dt.Rows(0)("eec_accaddod1")) Then
                        AccAdd2 = Convert.ToDouble(dt.Rows(0)("eec_accaddod1").ToString)
                    Else
                        AccAdd2 = 0
                    End If

                    If Not IsDBNull(dt.Rows(0)("eec_accaddos1")) Then
                        AccAdd1 = Convert.ToDouble(dt.Rows(0)("eec_accaddos1").ToString)
                    Else
                        AccAdd1 = 0
                    End If

                    ' Near sphere is the fallback distance sphere plus the add. For example,
                    ' accnvr -1.5 with AccAdd2 2.0 gives 0.5, which becomes "+" and "0.5"; -1.5
                    ' with 1.0 gives -0.5, which becomes "-" and "0.5". If the distance value came
                    ' from eec_dvrsph, accnvr is 0 and the result is the add alone.
                    NVR = accnvr + AccAdd2
                    NVL = accnvl + AccAdd1

                    ' The computed near value is used only when no near sphere was loaded from
                    ' eec_nvrsph or eec_nvlsph.
                    If hdntxtsphNVR.Value.Trim = "" Then
                        If Convert.ToDecimal(NVR) > 0 Then
                            ddlSphNVR.SelectedValue = "+"
                        Else
                            ddlSphNVR.SelectedValue = "-"
                        End If
                        ' Double.ToString formats with the current culture, and both signs are
                        ' trimmed so only the magnitude goes into the hidden field.
                        hdntxtsphNVR.Value = NVR.ToString.Trim("+"c, "-"c)
                    End If
                    If hdntxtsphNVL.Value.Trim = "" Then
                        If Convert.ToDecimal(NVL) > 0 Then
                            ddlsphNVL.SelectedValue = "+"
                        Else
                            ddlsphNVL.SelectedValue = "-"
                        End If
                        hdntxtsphNVL.Value = NVL.ToString.Trim("+"c, "-"c)
                    End If
                End If

                ' For Type "Old", the legacy columns overwrite the fields set above. Each *_PLUS
                ' column chooses the sign, but only a value of exactly "+" after trimming counts
                ' as plus. When the marker is null, the value is still copied and the sign list
                ' stays unchanged.
                If Request.Item("Type") = "Old" Then
                    If Not IsDBNull(dt.Rows(0)("SPHRIGHT_PLUS")) Then

                        If dt.Rows(0)("SPHRIGHT_PLUS").ToString.Trim = "+" Then
                            ddlsphDVR.SelectedValue = "+"
                            hdntxtsphDVR.Value = dt.Rows(0)("SP_RIGHT_VAL")
                        Else
                            ddlsphDVR.SelectedValue = "-"
                            hdntxtsphDVR.Value = dt.Rows(0)("SP_RIGHT_VAL")
                        End If
                        btnPrint.Visible = True
                    Else
                        hdntxtsphDVR.Value = dt.Rows(0)("SP_RIGHT_VAL")
                    End If

                    If Not IsDBNull(dt.Rows(0)("eye_code")) Then
                        hidEyeCode.Value = dt.Rows(0)("eye_code")
                    End If
                    If Not IsDBNull(dt.Rows(0)("CYLRIGHT_PLUS")) Then

                        If dt.Rows(0)("CYLRIGHT_PLUS").ToString.Trim = "+" Then
                            ddlcylDVR.SelectedValue = "+"
                            hdntxtcylDVR.Value = dt.Rows(0)("CYL_RIGHT_VAL").ToString
                        Else
                            ddlcylDVR.SelectedValue = "-"
                            hdntxtcylDVR.Value = dt.Rows(0)("CYL_RIGHT_VAL").ToString
                        End If
                        btnPrint.Visible = True
                    Else
                        hdntxtcylDVR.Value = dt.Rows(0)("CYL_RIGHT_VAL").ToString
                    End If
                    If Not IsDBNull(dt.Rows(0)("CYL_RIGHT_AXIS")) Then
                        ' An axis is copied only when Val reads it as non-zero. A zero or
                        ' non-numeric legacy axis keeps the axis already loaded.
                        If Val(dt.Rows(0)("CYL_RIGHT_AXIS")) <> 0 Then
                            txtaxisDVR.Value = dt.Rows(0)("CYL_RIGHT_AXIS")
                            btnPrint.Visible = True
                        End If
                    End If

                    If Not IsDBNull(dt.Rows(0)("NEAR_RIGHT_PLUS")) Then
                        If dt.Rows(0)("NEAR_RIGHT_PLUS").ToString.Trim = "+" Then
                            ddlSphNVR.SelectedValue = "+"
                            hdntxtsphNVR.Value = dt.Rows(0)("RIGHT_NEAR").ToString

                        Else
                            ddlSphNVR.SelectedValue = "-"
                            hdntxtsphNVR.Value = dt.Rows(0)("RIGHT_NEAR").ToString
                        End If
                        btnPrint.Visible = True
                    Else
                        hdntxtsphNVR.Value = dt.Rows(0)("RIGHT_NEAR").ToString
                    End If

                    ' The single right cylinder value and axis fill both the distance and the near
                    ' right fields.
                    If Not IsDBNull(dt.Rows(0)("CYLRIGHT_PLUS")) Then

                        If dt.Rows(0)("CYLRIGHT_PLUS").ToString.Trim = "+" Then
                            ddlcylNVR.SelectedValue = "+"
                            hdntxtcylNVR.Value = dt.Rows(0)("CYL_RIGHT_VAL").ToString
                        Else
                            ddlcylNVR.SelectedValue = "-"
                            hdntxtcylNVR.Value = dt.Rows(0)("CYL_RIGHT_VAL").ToString
                        End If
                        btnPrint.Visible = True
                    Else
                        hdntxtcylNVR.Value = dt.Rows(0)("CYL_RIGHT_VAL").ToString
                    End If
                    If Not IsDBNull(dt.Rows(0)("CYL_RIGHT_AXIS")) Then
                        If Val(dt.Rows(0)("CYL_RIGHT_AXIS")) <> 0 Then
                            txtaxisNVR.Value = dt.Rows(0)("CYL_RIGHT_AXIS")
                            btnPrint.Visible = True
                        End If
                    End If


                    ' The left side follows the same pattern with the SP_LEFT, CYL_LEFT and
                    ' LEFT_NEAR columns. The left cylinder value and axis also feed both distance
                    ' and near fields.
                    If Not IsDBNull(dt.Rows(0)("SPHLEFT_PLUS")) Then
                        If dt.Rows(0)("SPHLEFT_PLUS").ToString.Trim = "+" Then
                            ddlsphDVL.SelectedValue = "+"
                            hdntxtsphDVL.Value = dt.Rows(0)("SP_LEFT_VAL")
                        Else
                            ddlsphDVL.SelectedValue = "-"
                            hdntxtsphDVL.Value = dt.Rows(0)("SP_LEFT_VAL")
                        End If
                        btnPrint.Visible = True
                    Else
                        hdntxtsphDVL.Value = dt.Rows(0)("SP_LEFT_VAL")
                    End If

                    If Not IsDBNull(dt.Rows(0)("CYLLEFT_PLUS")) Then
                        If dt.Rows(0)("CYLLEFT_PLUS").ToString.Trim = "+" Then
                            ddlcylNVL.SelectedValue = "+"
                            hdntxtcylL.Value = dt.Rows(0)("CYL_LEFT_VAL").ToString
                        Else
                            ddlcylNVL.SelectedValue = "-"
                            hdntxtcylL.Value = dt.Rows(0)("CYL_LEFT_VAL").ToString
                        End If
                        btnPrint.Visible = True
                    Else
                        hdntxtcylL.Value = dt.Rows(0)("CYL_LEFT_VAL").ToString
                    End If
                    If Not IsDBNull(dt.Rows(0)("CYL_LEFT_AXIS")) Then
                        If Val(dt.Rows(0)("CYL_LEFT_AXIS")) <> 0 Then
                            txtaxisDVL.Value = dt.Rows(0)("CYL_LEFT_AXIS")
                            btnPrint.Visible = True
                        End If
                    End If

                    If Not IsDBNull(dt.Rows(0)("NEAR_LEFT_PLUS")) Then

                        If dt.Rows(0)("NEAR_LEFT_PLUS").ToString.Trim = "+" Then
                            ddlsphNVL.SelectedValue = "+"
                            hdntxtsphNVL.Value = dt.Rows(0)("LEFT_NEAR")
                        Else
                            ddlsphNVL.SelectedValue = "-"
                            hdntxtsphNVL.Value = dt.Rows(0)("LEFT_NEAR")
                        End If
                        btnPrint.Visible = True
                    Else
                        hdntxtsphNVL.Value = dt.Rows(0)("LEFT_NEAR")
                    End If

                    If Not IsDBNull(dt.Rows(0)("CYLLEFT_PLUS")) Then
                        If dt.Rows(0)("CYLLEFT_PLUS").ToString.Trim = "+" Then
                            ddlcylL.SelectedValue = "+"
                            hdntxtcylNVL.Value = dt.Rows(0)("CYL_LEFT_VAL").ToString
                        Else
                            ddlcylL.SelectedValue = "-"
                            hdntxtcylNVL.Value = dt.Rows(0)("CYL_LEFT_VAL").ToString
                        End If
                        btnPrint.Visible = True
                    Else
                        hdntxtcylNVL.Value = dt.Rows(0)("CYL_LEFT_VAL").ToString
                    End If
                    If Not IsDBNull(dt.Rows(0)("CYL_LEFT_AXIS")) Then
                        If Val(dt.Rows(0)("CYL_LEFT_AXIS")) <> 0 Then
                            txtaxisNVL.Value = dt.Rows(0)("CYL_LEFT_AXIS")
                            btnPrint.Visible = True
                        End If
                    End If

                End If

                ' The form now matches what was just loaded, so it is marked unchanged.
                hdnChanged.Value = "N"
            Else
                ' When no row is found, hidMode is left untouched. On a first load it stays empty,
                ' so Save creates a new record. The status area is hidden through client script.
                btnPrint.Visible = False
                objgen.RunScript(Me, "$('#statdiv').hide();", True)
            End If
        Catch ex As System.Exception
            Dim msg As String
            msg = "Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " " & "Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl
            objgen.AddToLogFile(msg, ex, "", "")
        End Try


    End Sub

    ''' <summary>
    ''' The Boolean returned by Save is not used here. Save reports success or failure to the user
    ''' through client script.
    ''' </summary>
    Protected Sub btSave_Click(sender As Object, e As EventArgs) Handles btSave.Click
        Dim lobjGenFun As New GenFunction
        Save()
    End Sub

    ''' <summary>
    ''' Builds a SpectacleDto from the controls and either creates or updates the record, depending
    ''' on hidMode. hidMode is empty when LoadData found no row and "E" when it did. Returns True
    ''' only when the BLL call succeeds. Every failure path shows the same error message, and the
    ''' Finally block always re-enables the save button.
    ''' </summary>
    Private Function Save() As Boolean
        Dim objRef As New Cylaza.Mediware.CAS.Domain.SpectacleBLL
        Dim objOpConsultDto As New Cylaza.Mediware.CAS.Core.OpConsultDto()
        Dim objopconsultblo As New Cylaza.Mediware.CAS.Domain.OpConsultBLL()
        Dim objSpectaclepre As New Cylaza.Mediware.CAS.Core.SpectacleDto
        Dim lobjGenFun As New GenFunction
        Dim objipdto As New Cylaza.Mediware.CAS.Core.IPConsultDto
        Dim objipBLL As New Cylaza.Mediware.CAS.Domain.IPConsultBLL
        Try
            If Request.Item("OPIP") = "OP" Then
                ' For OP, the stored consultation is fetched so its OpnKey can go into the DTO.
                ' For IP, objOpConsultDto stays the newly constructed instance, and the IP
                ' consultation goes separately as objipdto, which only Create receives.
                objOpConsultDto = objopconsultblo.GetOpConsultation(Request.Item("VisitNo"), Request.Item("pt_no"), Request.Item("DoCode"), "N")

                objSpectaclepre.Pat_type = "O"
            Else
                Dim dtDate As DateTime
                ' The admit date must parse as dd/MM/yyyy. If not, the catch shows the failure
                ' message and nothing is saved.
                If Not lobjGenFun.ConvertToDate(Request.Item("Admitdate"), dtDate, "dd/MM/yyyy") Then Throw New Exception("Invalid Admit Date")
                objipdto = objipBLL.GetIPConsultation(Request.Item("IPno"), Request.Item("pt_no"), Request.Item("DoCode"), dtDate, Request.Item("CvSlno"), Request.Item("TrSlno"), DateTime.MinValue)

                objSpectaclepre.Pat_type = "I"
            End If

            objSpectaclepre.ptno = Request.Item("PT_NO")
            objSpectaclepre.docode = Request.Item("DoCode")
            ' The user and, further down, the hospital code come from session values set
            ' elsewhere.
            objSpectaclepre.us_code = Session("UserCode")
            objSpectaclepre.opn_key = objOpConsultDto.OpnKey
            objSpectaclepre.VisitSlNo = Request.Item("VisitNo")
            objSpectaclepre.vsc_slno = Request.Item("VisitNo")
            objSpectaclepre.IPNo = Request.Item("IPno")

            ' A stored value is the sign text followed by the trimmed magnitude. For example, "-"
            ' and "1.25" become "-1.25", and a list item whose text is a single space adds no
            ' sign. An empty magnitude leaves the DTO property unset.
            If hdntxtsphDVR.Value <> "" Then
                ' Single quotes are doubled here, before the value reaches the BLL, just as the
                ' filters in LoadData double them.
                objSpectaclepre.sphdvR_value = IIf(ddlsphDVR.SelectedItem.Text = " ", "", ddlsphDVR.SelectedItem.Text) & hdntxtsphDVR.Value.Trim.Replace("'", "''")
            Else
                hdntxtsphDVR.Value = ""
            End If
            If hdntxtsphDVL.Value <> "" Then
                objSpectaclepre.sphdvL_value = IIf(ddlsphDVL.SelectedItem.Text = " ", "", ddlsphDVL.SelectedItem.Text) & hdntxtsphDVL.Value.Trim.Replace("'", "''")
            Else
                hdntxtsphDVL.Value = ""
            End If
            If hdntxtcylDVR.Value <> "" Then
                objSpectaclepre.cyldvR_value = IIf(ddlcylDVR.SelectedItem.Text = " ", "", ddlcylDVR.SelectedItem.Text) & hdntxtcylDVR.Value.Trim.Replace("'", "''")
            Else
                hdntxtcylDVR.Value = ""
            End If
            If hdntxtcylL.Value <> "" Then
                objSpectaclepre.cyldvL_value = IIf(ddlcylL.SelectedItem.Text = " ", "", ddlcylL.SelectedItem.Text) & hdntxtcylL.Value.Trim.Replace("'", "''")
            Else
                hdntxtcylL.Value = ""
            End If

            ' A blank axis becomes "". Otherwise the trimmed text is stored with quotes doubled.
            objSpectaclepre.AxisDVR = IIf(txtaxisDVR.Value.Trim = "", "", txtaxisDVR.Value.Trim.Replace("'", "''"))
            objSpectaclepre.AxisDVL = IIf(txtaxisDVL.Value.Trim = "", "", txtaxisDVL.Value.Trim.Replace("'", "''"))
            objSpectaclepre.AxisNVL = IIf(txtaxisNVL.Value.Trim = "", "", txtaxisNVL.Value.Trim.Replace("'", "''"))
            objSpectaclepre.AxisNVR = IIf(txtaxisNVR.Value.Trim = "", "", txtaxisNVR.Value.Trim.Replace("'", "''"))

            ' Vision is stored as the selected item's text, and the "Select" placeholder is stored
            ' as "".
            objSpectaclepre.visionDVR = IIf(ddlvisionnDVR.SelectedItem.Text = "Select", "", ddlvisionnDVR.SelectedItem.Text)
            objSpectaclepre.visionDVL = IIf(ddlvisionDVL.SelectedItem.Text = "Select", "", ddlvisionDVL.SelectedItem.Text)
            objSpectaclepre.visionNVR = IIf(ddlvisionnNVR.SelectedItem.Text = "Select", "", ddlvisionnNVR.SelectedItem.Text)
            objSpectaclepre.visionNVL = IIf(ddlvisionNVL.SelectedItem.Text = "Select", "", ddlvisionNVL.SelectedItem.Text)

            ' The near sphere values are built the same way, but this check treats an empty item
            ' text, not a single space, as having no sign.
            If hdntxtsphNVR.Value <> "" Then
                objSpectaclepre.sphnvR_value = IIf(ddlSphNVR.SelectedItem.Text = "", "", ddlSphNVR.SelectedItem.Text) & hdntxtsphNVR.Value.Trim.Replace("'", "''")
            Else
                hdntxtsphNVR.Value = ""
            End If
            If hdntxtsphNVL.Value <> "" Then
                objSpectaclepre.sphnvL_value = IIf(ddlsphNVL.SelectedItem.Text = "", "", ddlsphNVL.SelectedItem.Text) & hdntxtsphNVL.Value.Trim.Replace("'", "''")
            Else
                hdntxtsphNVL.Value = ""
            End If
            If hdntxtcylNVR.Value <> "" Then
                objSpectaclepre.cylnvR_value = IIf(ddlcylNVR.SelectedItem.Text = " ", "", ddlcylNVR.SelectedItem.Text) & hdntxtcylNVR.Value.Trim.Replace("'", "''")
            Else
                hdntxtcylNVR.Value = ""
            End If
            If hdntxtcylNVL.Value <> "" Then
                objSpectaclepre.cylnvL_value = IIf(ddlcylNVL.SelectedItem.Text = " ", "", ddlcylNVL.SelectedItem.Text) & hdntxtcylNVL.Value.Trim.Replace("'", "''")
            Else
                hdntxtcylNVL.Value = ""
            End If

            ' The free-text fields are trimmed and have quotes doubled. A "Select" bifocal choice
            ' becomes "".
            objSpectaclepre.IncrFactor = IIf(txtincreasingfactor.Value.Trim = "", "", txtincreasingfactor.Value.Trim.Replace("'", "''"))
            objSpectaclepre.Bifical = IIf(ddlbifocals.SelectedItem.Text = "Select", "", ddlbifocals.SelectedItem.Text)
            objSpectaclepre.IPD = IIf(txtipd.Value.Trim = "", "", txtipd.Value.Trim.Replace("'", "''"))
            objSpectaclepre.Tint = IIf(txttint.Value.Trim = "", "", txttint.Value.Trim.Replace("'", "''"))
            objSpectaclepre.Advice = IIf(txtadvice.Value.Trim = "", "", txtadvice.Value.Trim.Replace("'", "''"))

            objSpectaclepre.ptno = Request.Item("Pt_No")
            objSpectaclepre.HospitalCode = Session.Item("HoCode")

            ' The consultation DTO for the chosen mode is filled for the BLL. For OP, the visit
            ' date must parse as dd/MM/yyyy, or the exception reaches the catch.
            If Request.Item("OPIP") = "OP" Then
                objOpConsultDto.DoctorCode = Request.Item("DoCode")
                objOpConsultDto.VisitSlNo = Request.Item("VisitNo")
                objOpConsultDto.PatientNo = Request.Item("pt_no")
                objOpConsultDto.UserCode = Session.Item("UserCode")
                Dim dtDate As DateTime
                If lobjGenFun.ConvertToDate(Request.Item("VisitDate"), dtDate, "dd/MM/yyyy") = False Then
                    Throw New Exception("Invalid Visit Date")
                Else
                    objOpConsultDto.VisitDate = dtDate
                End If

            Else
                ' For IP, the admission date, IP number and serial numbers go on objipdto. CvSlno
                ' comes from the request, while TrSlno comes from the session.
                Dim dtDate As DateTime
                If Not lobjGenFun.ConvertToDate(Request.Item("Admitdate"), dtDate, "dd/MM/yyyy") Then Throw New Exception("Invalid Admit Date")
                objipdto.VisitDate = dtDate
                objipdto.DoctorCode = Request.Item("DoCode")
                objipdto.VisitSlNo = Request.Item("IPno")
                objipdto.PatientNo = Request.Item("pt_no")
                objipdto.UserCode = Session.Item("UserCode")
                objipdto.CVSlno = Request.Item("CvSlno")
                objipdto.TRSlno = Session.Item("TrSlno")
            End If
            ' An empty hidMode means LoadData found no stored row, so a new record is created.
            ' Otherwise the existing record is updated.
            If hidMode.Value = "" Then
                ' Create receives both consultation DTOs together with EntryFrom and Type from the
                ' request. Its Boolean result decides whether the page goes on to the success
                ' path.
                If objRef.Create(objSpectaclepre, objOpConsultDto, "", Request.Item("EntryFrom"), Request.Item("Type"), objipdto) Then
                    hdnChanged.Value = "N"
                    ' After a successful create, the mode switches to "E", so a further click on
                    ' the same page takes the update path.
                    hidMode.Value = "E"

                    btnPrint.Visible = True

                    ' Unless the entry came from "CD", an OP save checks that a consultation
                    ' record exists. If the re-read returns OpnKey 0, one is saved from the
                    ' request values. Both branches then show success and return True.
                    If Request.Item("EntryFrom") <> "CD" Then

                        If Request.Item("OPIP") = "OP" Then
                            objOpConsultDto = objopconsultblo.GetOpConsultation(objOpConsultDto.VisitSlNo, objOpConsultDto.PatientNo, objOpConsultDto.DoctorCode, "N")
                            If objOpConsultDto.OpnKey = 0 Then
                                Dim dtDate As DateTime
                                If lobjGenFun.ConvertToDate(Request.Item("VisitDate"), dtDate, "dd/MM/yyyy") = False Then
                                    Throw New Exception("Invalid Visit Date")
                                Else
                                    objOpConsultDto.VisitDate = dtDate
                                End If
                                objOpConsultDto.DoctorCode = Request.Item("DoCode")
                                objOpConsultDto.VisitSlNo = Request.Item("VisitNo")
                                objOpConsultDto.PatientNo = Request.Item("pt_no")
                                objOpConsultDto.UserCode = Session.Item("UserCode")
                                objopconsultblo.Save(objOpConsultDto)
                            End If
                        End If
                        hdnChanged.Value = "N"
                        ' ShowSuccess and NextPage are client-side functions, registered here to
                        ' run when the response loads.
                        RunScript("ShowSuccess();NextPage();")
                        Return True
                    Else
                        hdnChanged.Value = "N"
                        RunScript("ShowSuccess();NextPage();")
                        Return True
                    End If
                End If

            Else
                ' A blank eye code is sent as 0. A non-numeric value makes Convert.ToInt32 throw,
                ' and the catch reports failure.
                objSpectaclepre.eye_code = If(hidEyeCode.Value <> "", Convert.ToInt32(hidEyeCode.Value), 0)
                If objRef.Save(objSpectaclepre, objOpConsultDto, "", Request.Item("EntryFrom"), Request.Item("Type")) Then
                    btnPrint.Visible = True
                    ' The page is reloaded after an update so the controls show the stored values.
                    ' LoadData chooses its lookup from the request, because hdnPrevEyecode was
                    ' cleared when it was last used.
                    LoadData()
                    hdnChanged.Value = "N"
                    RunScript("ShowSuccess();NextPage();")
                    Return True
                End If
            End If
            ' Reached when Create or Save returns False, or when the create path falls through
            ' without returning.
            RunScript("ShowError('Error','Failed to Save Spectacle Prescription.');")
            Return False
        Catch ex As Exception
            Dim msg As String
            msg = "Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " " & "Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl
            lobjGenFun.AddToLogFile(msg, ex, "", "")
            RunScript("ShowError('Error','Failed to Save Spectacle Prescription.');")
            Return False
        Finally
            ' Finally runs on every exit, including after a Return, so the client-side save button
            ' is always enabled again.
            RunScript("$('#btSave').removeAttr('disabled');")
        End Try
    End Function

    Private Sub RunScript(ByVal Script As String)
        ' The key combines the time to the second with a value from Rnd. Because of that, two
        ' scripts registered in the same request get different keys and both run, instead of the
        ' second being dropped as a duplicate of the same type and key. The last argument makes
        ' the manager add the script tags.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & Rnd(1500).ToString(), Script, True)
    End Sub

    ''' <summary>
    ''' Binds the same ten fixed entries to both near add-vision lists. The first entry, "Select",
    ''' is the placeholder that LoadData and Save compare against. This runs only on the first
    ''' request, so the items must be in place before LoadData assigns stored values.
    ''' </summary>
    Sub FillAddVision()
        Dim items As ListItem() = New ListItem(9) {}
        items(0) = New ListItem("Select", "0")
        items(1) = New ListItem("N6", "N6")
        items(2) = New ListItem("N8", "N8")
        items(3) = New ListItem("N10", "N10")
        items(4) = New ListItem("N12", "N12")
        items(5) = New ListItem("N18", "N18")
        items(6) = New ListItem("N24", "N24")
        items(7) = New ListItem("N36", "N36")
        items(8) = New ListItem("<N36", "<N36")
        items(9) = New ListItem("NI", "NI")

        ddlvisionnNVR.DataSource = items
        ddlvisionNVL.DataSource = items

        ddlvisionnNVR.DataBind()
        ddlvisionNVL.DataBind()


    End Sub

    ''' <summary>
    ''' Renders an HTML table of earlier visits for this patient, doctor and IP number, and puts it
    ''' into divPrevData. Each row shows a running number, the date as dd/MM/yyyy, the doctor's
    ''' name, and an edit image whose data-eyecode attribute carries that record's EYE_CODE for
    ''' client-side use. Errors are logged, and the div is left as it was.
    ''' </summary>
    Public Sub loadPrevdata()
        Dim objRef As New Cylaza.Mediware.CAS.Domain.SpectacleBLL
        Dim dt As New DataTable
        Dim sb As New Text.StringBuilder
        Dim objgen As New GenFunction
        Try
            dt = objRef.GetVisitDates(Request.Item("pt_no"), Request.Item("DoCode"), Request.Item("IPno"))
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<table class='CommonTable' style='width:100%;'>")
                sb.AppendLine("<tr>")
                sb.AppendLine("<th>Sl#</th>")
                sb.AppendLine("<th>Date</th>")
                sb.AppendLine("<th>Doctor</th>")
                sb.AppendLine("<th></th>")
                sb.AppendLine("</tr>")
                ' Row numbers start at 1 and follow the order in which GetVisitDates returns the
                ' rows.
                Dim n As Integer = 0
                For Each row As DataRow In dt.Rows
                    n = n + 1
                    sb.AppendLine("<tr>")
                    sb.AppendLine("<td>" & n & "</td>")
                    ' Row values are joined into the HTML as they are, and GetDateString formats
                    ' the visit date.
                    sb.AppendLine("<td>" & objgen.GetDateString(row.Item("VisitDate"), "dd/MM/yyyy") & "</td>")
                    sb.AppendLine("<td>" & row.Item("DOC_NAME") & "</td>")
                    sb.AppendLine("<td>" & "<img src='../img/edit.png' class='NewButton clsEditData' data-eyecode='" & row.Item("EYE_CODE") & "' />" & "</td>")
                    sb.AppendLine("</tr>")
                Next
                sb.AppendLine("</table>")
                divPrevData.InnerHtml = sb.ToString
            Else
                ' With no earlier visits, plain text replaces the table.
                divPrevData.InnerHtml = "Data Not Found"
            End If
        Catch ex As Exception
            Dim msg As String
            msg = "Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " " & "Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl
            objgen.AddToLogFile(msg, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Reruns LoadData on demand. In IP mode, a positive number in hdnPrevEyecode loads that
    ''' earlier record, and LoadData then clears the field. Page_Load has already set hdnChanged to
    ''' "1", and LoadData sets it to "N" only when it finds a row.
    ''' </summary>
    Protected Sub btnLoad_ServerClick(sender As Object, e As EventArgs) Handles btnLoad.ServerClick
        LoadData()
    End Sub
End Class
