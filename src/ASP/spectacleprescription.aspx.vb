' Builds the server control tree for a prescription entry page and writes its head script with
' request values placed inside it. The constructor loads the shared string resource and file
' dependencies on its first run. FrameworkInitialize then points the page at that resource and
' calls BuildControlTree, which adds the doctype, the head from BuildHead and the form from
' BuildForm in that order. Static markup comes from resource slices whose offsets run back to
' back, so the order of every AddParsedSubObject and WriteUTF8ResourceString call must stay
' matched to the resource layout. Most Build helpers create one control and store it in an
' inherited field.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
<System.Runtime.CompilerServices.CompilerGlobalScope()>
Public Class emr_spectacleprescription_aspx
    Inherits EMR_SpectaclePrescription
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Shared flags and data are set by the first instance's constructor and reused by every later
    ''' instance of the page type.
    ''' </summary>
    Private Shared initialized As Boolean
    Private Shared stringResource As Object
    Private Shared fileDependencies As Object

    ''' <summary>
    ''' Options for the vision lists, in display order; each entry is used as both the text and the
    ''' value. There are 24 entries, so a filled list holds 25 items with "Select".
    ''' </summary>
    Private Shared ReadOnly VisionValues As String() = {"6/6", "6/9", "6/12", "6/18", "6/24", "6/60", "5/60", "4/60", "3/60", "2/60", "1/60", "6/6p", "6/9p", "6/12p", "6/18p", "6/24p", "6/36p", "6/36", "1/2/60", "CF CF", "HM+", "PL+", "PR+", "NOPL"}

    ''' <summary>
    ''' Options for the lens type list; each entry is used as both the text and the value, after a
    ''' leading "Select" item.
    ''' </summary>
    Private Shared ReadOnly LensTypes As String() = {"SV(Single Vision)", "KBF(Kryptoc Bifocal)", "DBF(D - Bifocals)", "Progressive", "Progressive/Bifocal", "Prism"}

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New()
        ' Both the path and the dependency list use the app-relative "~/" form, so they resolve
        ' against the application root rather than the current folder.
        Me.AppRelativeVirtualPath = "~/EMR/SpectaclePrescription.aspx"
        ' Only the first construction reads the resource and dependency list; FrameworkInitialize
        ' relies on both shared fields already being set.
        If Not initialized Then
            stringResource = Me.ReadStringResource()
            fileDependencies = Me.GetWrappedFileDependencies({"~/EMR/SpectaclePrescription.aspx", "~/EMR/SpectaclePrescription.aspx.vb"})
            initialized = True
        End If
        ' ScriptTimeout is measured in seconds, and this runs on every construction, not only the
        ' first.
        Server.ScriptTimeout = 30000000
    End Sub

    Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
        Get
            ' Returning False turns off automatic wiring of page events by method name, so
            ' handlers must be attached explicitly.
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Writes a raw attribute through IAttributeAccessor. It is used for attributes such as class,
    ''' style and onkeypress that the control types here expose no typed property for, and for
    ''' "type" on the input controls.
    ''' </summary>
    Private Shared Sub SetControlAttribute(control As IAttributeAccessor, name As String, value As String)
        control.SetAttribute(name, value)
    End Sub

    ''' <summary>
    ''' Looks the key up with Request(key), which searches query string, form, cookies and server
    ''' variables. It escapes the result for a JavaScript string so it can sit between the single
    ''' quotes that RenderHead writes around it.
    ''' </summary>
    Private Function ScriptValue(key As String) As String
        Return HttpUtility.JavaScriptStringEncode(Request(key))
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Shared Function BuildStyleSheetLink(href As String) As HtmlLink
        Dim link As New HtmlLink()
        link.Href = href
        SetControlAttribute(link, "rel", "stylesheet")
        SetControlAttribute(link, "type", "text/css")
        Return link
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function BuildHead() As HtmlHead
        Dim head As New HtmlHead("head")
        Dim parser As IParserAccessor = head
        parser.AddParsedSubObject(BuildStyleSheetLink("../css/EMRPatientRecord.css"))
        parser.AddParsedSubObject(BuildStyleSheetLink("../css/NSStyle.css"))
        parser.AddParsedSubObject(BuildStyleSheetLink("../css/EMRStyle.css"))
        parser.AddParsedSubObject(BuildStyleSheetLink("../jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css"))
        parser.AddParsedSubObject(BuildStyleSheetLink("../CSS/jquery.datetimepicker.css"))
        ' Replacing the render method means the head's children are output only as RenderHead
        ' writes them, not by the default child loop.
        head.SetRenderMethodDelegate(AddressOf RenderHead)
        Return head
    End Function

    ''' <summary>
    ''' Writes the head as a mix of stylesheet links, resource slices and escaped request values.
    ''' Each slice starts where the previous one ended: 0+636=636, 636+283=919, 919+1115=2034,
    ''' 2034+8838=10872. The last slice ends at 10872+3562=14434, where BuildForm's first slice
    ''' begins.
    ''' </summary>
    Private Sub RenderHead(writer As HtmlTextWriter, container As Control)
        container.Controls(0).RenderControl(writer)
        container.Controls(1).RenderControl(writer)
        container.Controls(2).RenderControl(writer)
        container.Controls(3).RenderControl(writer)
        ' Four links are written before the first slice and the fifth after it, so the slice lands
        ' between them in the head.
        Me.WriteUTF8ResourceString(writer, 0, 636, True)
        container.Controls(4).RenderControl(writer)
        Me.WriteUTF8ResourceString(writer, 636, 283, True)
        writer.Write(ScriptValue("OPIP"))
        Me.WriteUTF8ResourceString(writer, 919, 1115, True)
        writer.Write(ScriptValue("NV"))
        ' After this slice, the next values complete a script branch: when OPIP equals "OP",
        ' VstIpNo takes VisitNo, and otherwise it takes IpNo. For example, OPIP=OP and VisitNo=12
        ' give VstIpNo '12'.
        Me.WriteUTF8ResourceString(writer, 2034, 8838, True)
        writer.Write(ScriptValue("OPIP"))
        writer.Write("' == ""OP"") {" & vbCrLf & "                    VstIpNo = '")
        writer.Write(ScriptValue("VisitNo"))
        writer.Write("';" & vbCrLf & "                }" & vbCrLf & "                else {" & vbCrLf & "                    VstIpNo = '")
        writer.Write(ScriptValue("IpNo"))
        ' The written text resets hdnChanged to "N" when this code path runs in the browser.
        writer.Write("';" & vbCrLf & "                }" & vbCrLf & "                $(""#hdnChanged"").val(""N"");" & vbCrLf & "                //window.parent.$(""#divTreatmentprint"").attr(""src"", '../EMR/PrintPreview.aspx?Page=SpectaclePrescription&type=' + '")
        writer.Write(ScriptValue("type"))
        writer.Write("' + '&Pt_No=' + '")
        writer.Write(ScriptValue("pt_no"))
        writer.Write("' + '&VisitNo=' + VstIpNo + '&DoCode=' + '")
        writer.Write(ScriptValue("DoCode"))
        writer.Write("' + '&OPIP=' + '")
        writer.Write(ScriptValue("OPIP"))
        ' The script starts url empty, then builds one of two PrintPreview addresses from the same
        ' pt_no, DoCode and OPIP values.
        writer.Write("');" & vbCrLf & "                var url = """";" & vbCrLf & "                if ('")
        writer.Write(ScriptValue("Type"))
        ' When Type equals "Old", the address uses Page=SpectaclePrescriptionOld and adds Popup=Y
        ' and EyeCode. EyeCode is read from the hidEyeCode hidden field at the time the script
        ' runs.
        writer.Write("' == ""Old"") {" & vbCrLf & "                    Typeold = ""Old"";" & vbCrLf & "                }" & vbCrLf & "                if (Typeold == ""Old"") {" & vbCrLf & "                    url = ""../EMR/PrintPreview.aspx?Page=SpectaclePrescriptionOld&Pt_No="" + '")
        writer.Write(ScriptValue("pt_no"))
        writer.Write("' + ""&VisitNo="" + VstIpNo + ""&DoCode="" + '")
        writer.Write(ScriptValue("DoCode"))
        writer.Write("' + ""&OPIP="" + '")
        writer.Write(ScriptValue("OPIP"))
        ' The other branch uses Page=SpectaclePrescription with the type value, and its ending and
        ' the rest of the script come from the final resource slice.
        writer.Write("' + ""&Popup=Y&EyeCode="" + $(""#hidEyeCode"").val();" & vbCrLf & vbCrLf & "                }" & vbCrLf & "                else {" & vbCrLf & "                    url = ""../EMR/PrintPreview.aspx?Page=SpectaclePrescription&type="" + '")
        writer.Write(ScriptValue("type"))
        writer.Write("' + ""&Pt_No="" + '")
        writer.Write(ScriptValue("pt_no"))
        writer.Write("' + ""&VisitNo="" + VstIpNo + ""&DoCode="" + '")
        writer.Write(ScriptValue("DoCode"))
        writer.Write("' + ""&OPIP="" + '")
        writer.Write(ScriptValue("OPIP"))
        Me.WriteUTF8ResourceString(writer, 10872, 3562, True)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Shared Function BuildHiddenField(controlId As String) As HtmlInputHidden
        Dim field As New HtmlInputHidden()
        SetControlAttribute(field, "type", "hidden")
        field.ID = controlId
        Return field
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function BuildStatusTable() As HtmlTable
        tblstat = New HtmlTable()
        tblstat.ID = "tblstat"
        SetControlAttribute(tblstat, "class", "HundredPerW stat")
        SetControlAttribute(tblstat, "style", "border: thin solid #0066FF;" & vbCrLf & "                            width: 30%; float: right;")

        Dim row As New HtmlTableRow()

        Dim captionCell As New HtmlTableCell("td")
        SetControlAttribute(captionCell, "style", "text-align: right; color: #000000;")
        Dim captionParser As IParserAccessor = captionCell
        captionParser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    Status:" & vbCrLf & "                                "))
        row.Cells.Add(captionCell)

        Dim statusCell As New HtmlTableCell("td")
        Dim statusParser As IParserAccessor = statusCell
        statusParser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
        lblstatus = New Label()
        ' The skin is applied before ForeColor is set, so the red colour set afterwards takes
        ' precedence over any skin value.
        lblstatus.ApplyStyleSheetSkin(Me)
        lblstatus.ID = "lblstatus"
        lblstatus.ForeColor = System.Drawing.Color.Red
        statusParser.AddParsedSubObject(lblstatus)
        statusParser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                "))
        row.Cells.Add(statusCell)

        tblstat.Rows.Add(row)
        Return tblstat
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function BuildSignDropDown(controlId As String) As DropDownList
        Dim list As New DropDownList()
        list.ApplyStyleSheetSkin(Me)
        list.ID = controlId
        SetControlAttribute(list, "class", "dropdownh")
        list.Items.Add(New ListItem("", "0"))
        list.Items.Add(New ListItem("+", "+"))
        list.Items.Add(New ListItem("-", "-"))
        Return list
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function BuildVisionDropDown(controlId As String, withValues As Boolean) As DropDownList
        Dim list As New DropDownList()
        list.ApplyStyleSheetSkin(Me)
        list.ID = controlId
        list.AutoPostBack = False
        list.Width = New Unit(70.0R, UnitType.Pixel)
        If withValues Then
            list.Items.Add(New ListItem("Select", "0"))
            For Each vision As String In VisionValues
                list.Items.Add(New ListItem(vision, vision))
            Next
        End If
        Return list
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Shared Function BuildAxisTextBox(controlName As String, controlId As String) As HtmlInputText
        Dim box As New HtmlInputText()
        SetControlAttribute(box, "type", "text")
        box.Name = controlName
        box.ID = controlId
        box.MaxLength = 3
        SetControlAttribute(box, "onkeypress", " return NumbersOnly(event)")
        SetControlAttribute(box, "style", "width: 50px;")
        SetControlAttribute(box, "class", "clstxtAxis")
        Return box
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Shared Function BuildIncreasingFactorTextBox() As HtmlInputText
        Dim box As New HtmlInputText()
        SetControlAttribute(box, "type", "text")
        box.Name = "txtincreasingfactor"
        box.MaxLength = 25
        box.ID = "txtincreasingfactor"
        SetControlAttribute(box, "style", "width: 50%")
        Return box
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function BuildLensTypeDropDown() As DropDownList
        Dim list As New DropDownList()
        list.ApplyStyleSheetSkin(Me)
        list.ID = "ddlbifocals"
        list.AutoPostBack = False
        SetControlAttribute(list, "Style", "width: 51%")
        list.Items.Add(New ListItem("Select", "0"))
        For Each lensType As String In LensTypes
            list.Items.Add(New ListItem(lensType, lensType))
        Next
        Return list
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Shared Function BuildIpdTextBox() As HtmlInputText
        Dim box As New HtmlInputText()
        SetControlAttribute(box, "type", "text")
        box.Name = "txtipd"
        box.ID = "txtipd"
        box.MaxLength = 6
        SetControlAttribute(box, "onkeypress", " return numDotOnly(event)")
        SetControlAttribute(box, "style", "width: 20%")
        Return box
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Shared Function BuildTintTextBox() As HtmlInputText
        Dim box As New HtmlInputText()
        SetControlAttribute(box, "type", "text")
        box.Name = "txttint"
        box.ID = "txttint"
        box.MaxLength = 25
        SetControlAttribute(box, "style", "width: 50%")
        Return box
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Shared Function BuildAdviceTextArea() As HtmlTextArea
        Dim area As New HtmlTextArea()
        area.ID = "txtadvice"
        area.Cols = 20
        SetControlAttribute(area, "maxlength", "500")
        area.Name = "txtadvice"
        area.Rows = 1
        SetControlAttribute(area, "style", "width: 50%; height: 50px; margin-top: 3px;")
        Return area
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Shared Function BuildPreviousDataDiv() As HtmlGenericControl
        Dim div As New HtmlGenericControl("div")
        div.ID = "divPrevData"
        SetControlAttribute(div, "style", "display: none;")
        Dim parser As IParserAccessor = div
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        Return div
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Shared Function BuildLoadButton() As HtmlInputButton
        Dim button As New HtmlInputButton()
        SetControlAttribute(button, "type", "button")
        button.ID = "btnLoad"
        button.Value = "View Previous"
        SetControlAttribute(button, "class", "NewButton")
        SetControlAttribute(button, "style", "width: 100px;" & vbCrLf & "            height: 30px; display: none;")
        Return button
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Shared Function BuildPrintButton() As HtmlButton
        Dim button As New HtmlButton()
        button.ID = "btnPrint"
        SetControlAttribute(button, "accesskey", "p")
        SetControlAttribute(button, "class", "NewButton")
        SetControlAttribute(button, "style", "font-weight: bold;" & vbCrLf & "            width: 100px; height: 30px;")
        Dim parser As IParserAccessor = button
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            Print[Alt+P]"))
        Return button
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function BuildSaveButton() As Button
        Dim button As New Button()
        button.ApplyStyleSheetSkin(Me)
        button.ID = "btSave"
        button.AccessKey = "s"
        button.CssClass = "NewButton"
        button.Text = "Save[Alt+S]"
        SetControlAttribute(button, "Style", "margin-right: 2%; width: 100px; height: 30px;")
        ' With UseSubmitBehavior False, the button renders as a non-submit button that posts back
        ' through client script instead of a form submit.
        button.UseSubmitBehavior = False
        Return button
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Function BuildForm() As HtmlForm
        spectacleprescription = New HtmlForm()
        spectacleprescription.ID = "spectacleprescription"
        Dim parser As IParserAccessor = spectacleprescription

        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        ' Each hidden field is stored in its field before being added, so later code can read or
        ' set its value.
        hdnkeyvalue = BuildHiddenField("hdnkeyvalue")
        parser.AddParsedSubObject(hdnkeyvalue)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        hdntxtcylNVL = BuildHiddenField("hdntxtcylNVL")
        parser.AddParsedSubObject(hdntxtcylNVL)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        hdntxtsphNVL = BuildHiddenField("hdntxtsphNVL")
        parser.AddParsedSubObject(hdntxtsphNVL)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        hdntxtcylL = BuildHiddenField("hdntxtcylL")
        parser.AddParsedSubObject(hdntxtcylL)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        hdntxtsphDVL = BuildHiddenField("hdntxtsphDVL")
        parser.AddParsedSubObject(hdntxtsphDVL)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        hdntxtcylNVR = BuildHiddenField("hdntxtcylNVR")
        parser.AddParsedSubObject(hdntxtcylNVR)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        hdntxtsphNVR = BuildHiddenField("hdntxtsphNVR")
        parser.AddParsedSubObject(hdntxtsphNVR)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        hdntxtcylDVR = BuildHiddenField("hdntxtcylDVR")
        parser.AddParsedSubObject(hdntxtcylDVR)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        hdntxtsphDVR = BuildHiddenField("hdntxtsphDVR")
        parser.AddParsedSubObject(hdntxtsphDVR)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        hdnstat = BuildHiddenField("hdnstat")
        parser.AddParsedSubObject(hdnstat)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        hidEyeCode = BuildHiddenField("hidEyeCode")
        parser.AddParsedSubObject(hidEyeCode)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        hdnPrevEyecode = BuildHiddenField("hdnPrevEyecode")
        parser.AddParsedSubObject(hdnPrevEyecode)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <div>" & vbCrLf & "        <div id=""SummaryDiv"" style=""margin-top: 36px; width: 100%; height: 100%; box-sizing: border-box;"">" & vbCrLf & "            "))

        ' The ScriptManager is placed inside the server form, where ASP.NET requires it.
        ScriptManager1 = New ScriptManager()
        ScriptManager1.ID = "ScriptManager1"
        parser.AddParsedSubObject(ScriptManager1)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(14434, 322, True))
        parser.AddParsedSubObject(BuildStatusTable())
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(14756, 2752, True))

        ' Four groups follow, DVR, NVR, DVL and NVL, each with two sign lists, an axis box and a
        ' vision list, built the same way in this order.
        ddlsphDVR = BuildSignDropDown("ddlsphDVR")
        parser.AddParsedSubObject(ddlsphDVR)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(17508, 379, True))
        ddlcylDVR = BuildSignDropDown("ddlcylDVR")
        parser.AddParsedSubObject(ddlcylDVR)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(17887, 396, True))
        txtaxisDVR = BuildAxisTextBox("txtaxisDVR", "txtaxisDVR")
        parser.AddParsedSubObject(txtaxisDVR)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    </td>" & vbCrLf & "                                    <td align="""" nowrap class=""style10"" style=""height: 40px"">" & vbCrLf & "                                        "))
        ddlvisionnDVR = BuildVisionDropDown("ddlvisionnDVR", True)
        parser.AddParsedSubObject(ddlvisionnDVR)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(18283, 502, True))

        ddlSphNVR = BuildSignDropDown("ddlSphNVR")
        parser.AddParsedSubObject(ddlSphNVR)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(18785, 392, True))
        ddlcylNVR = BuildSignDropDown("ddlcylNVR")
        parser.AddParsedSubObject(ddlcylNVR)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(19177, 389, True))
        txtaxisNVR = BuildAxisTextBox("txtaxisDVR1", "txtaxisNVR")
        parser.AddParsedSubObject(txtaxisNVR)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    </td>" & vbCrLf & "                                    <td align="""" class=""style10"">" & vbCrLf & "                                        "))
        ' The NVR and NVL vision lists are built with withValues False, so they render empty.
        ddlvisionnNVR = BuildVisionDropDown("ddlvisionnNVR", False)
        parser.AddParsedSubObject(ddlvisionnNVR)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(19566, 2428, True))

        ddlsphDVL = BuildSignDropDown("ddlsphDVL")
        parser.AddParsedSubObject(ddlsphDVL)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(21994, 407, True))
        ddlcylL = BuildSignDropDown("ddlcylL")
        parser.AddParsedSubObject(ddlcylL)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(22401, 414, True))
        txtaxisDVL = BuildAxisTextBox("txtaxisDVL", "txtaxisDVL")
        parser.AddParsedSubObject(txtaxisDVL)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    </td>" & vbCrLf & "                                    <td align="""" nowrap class=""style10"" style=""height: 40px"">" & vbCrLf & "                                        "))
        ddlvisionDVL = BuildVisionDropDown("ddlvisionDVL", True)
        parser.AddParsedSubObject(ddlvisionDVL)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(22815, 500, True))

        ddlsphNVL = BuildSignDropDown("ddlsphNVL")
        parser.AddParsedSubObject(ddlsphNVL)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(23315, 374, True))
        ddlcylNVL = BuildSignDropDown("ddlcylNVL")
        parser.AddParsedSubObject(ddlcylNVL)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(23689, 416, True))
        txtaxisNVL = BuildAxisTextBox("txtaxisNVL", "txtaxisNVL")
        parser.AddParsedSubObject(txtaxisNVL)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    </td>" & vbCrLf & "                                    <td align="""" class=""style10"" nowrap>" & vbCrLf & "                                        "))
        ddlvisionNVL = BuildVisionDropDown("ddlvisionNVL", False)
        parser.AddParsedSubObject(ddlvisionNVL)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    </td>" & vbCrLf & "                                </tr>" & vbCrLf & "                            </table>" & vbCrLf & "                        </td>" & vbCrLf & "                    </tr>" & vbCrLf & "                </table>" & vbCrLf & "                "))

        ' hdnChanged is the field that the head script sets to "N".
        hdnChanged = BuildHiddenField("hdnChanged")
        parser.AddParsedSubObject(hdnChanged)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                "))
        hidMode = BuildHiddenField("hidMode")
        parser.AddParsedSubObject(hidMode)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(24105, 840, True))

        txtincreasingfactor = BuildIncreasingFactorTextBox()
        parser.AddParsedSubObject(txtincreasingfactor)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(24945, 433, True))
        ddlbifocals = BuildLensTypeDropDown()
        parser.AddParsedSubObject(ddlbifocals)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(25378, 464, True))
        txtipd = BuildIpdTextBox()
        parser.AddParsedSubObject(txtipd)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(25842, 473, True))
        txttint = BuildTintTextBox()
        parser.AddParsedSubObject(txttint)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(26315, 467, True))
        txtadvice = BuildAdviceTextArea()
        parser.AddParsedSubObject(txtadvice)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(26782, 332, True))
        divPrevData = BuildPreviousDataDiv()
        parser.AddParsedSubObject(divPrevData)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(27114, 476, True))
        btnLoad = BuildLoadButton()
        parser.AddParsedSubObject(btnLoad)
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(27590, 323, True))
        btnPrint = BuildPrintButton()
        parser.AddParsedSubObject(btnPrint)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        btSave = BuildSaveButton()
        parser.AddParsedSubObject(btSave)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    </div>" & vbCrLf & "    "))
        Return spectacleprescription
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Private Sub BuildControlTree(page As emr_spectacleprescription_aspx)
        ' Culture is set before any control is created, so culture-dependent parsing and
        ' formatting in the tree use it.
        InitializeCulture()
        Dim parser As IParserAccessor = page
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE HTML>" & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
        parser.AddParsedSubObject(BuildHead())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
        parser.AddParsedSubObject(BuildForm())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        Me.SetStringResourcePointer(stringResource, 0)
        BuildControlTree(Me)
        Me.AddWrappedFileDependencies(fileDependencies)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Overrides Function GetTypeHashCode() As Integer
        Return -352954358
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Overrides Sub ProcessRequest(context As HttpContext)
        MyBase.ProcessRequest(context)
    End Sub
End Class
End Namespace
