Partial Public Class EMR_SpectaclePrescription

    '''<summary>
    '''hdnkeyvalue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnkeyvalue As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdntxtcylNVL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdntxtcylNVL As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdntxtsphNVL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdntxtsphNVL As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdntxtcylL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdntxtcylL As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdntxtsphDVL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdntxtsphDVL As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdntxtcylNVR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdntxtcylNVR As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdntxtsphNVR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdntxtsphNVR As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdntxtcylDVR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdntxtcylDVR As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdntxtsphDVR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdntxtsphDVR As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnstat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnstat As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidEyeCode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hidEyeCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnPrevEyecode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnPrevEyecode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ScriptManager1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager

    '''<summary>
    '''lblstatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblstatus As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''tblstat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tblstat As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''ddlsphDVR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlsphDVR As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlcylDVR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlcylDVR As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtaxisDVR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtaxisDVR As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''ddlvisionnDVR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlvisionnDVR As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlSphNVR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlSphNVR As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlcylNVR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlcylNVR As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtaxisNVR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtaxisNVR As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''ddlvisionnNVR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlvisionnNVR As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlsphDVL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlsphDVL As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlcylL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlcylL As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtaxisDVL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtaxisDVL As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''ddlvisionDVL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlvisionDVL As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlsphNVL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlsphNVL As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlcylNVL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlcylNVL As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtaxisNVL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtaxisNVL As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''ddlvisionNVL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlvisionNVL As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''hdnChanged control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnChanged As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidMode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hidMode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtincreasingfactor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtincreasingfactor As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''ddlbifocals control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlbifocals As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtipd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtipd As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txttint control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txttint As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtadvice control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtadvice As Global.System.Web.UI.HtmlControls.HtmlTextArea

    '''<summary>
    '''divPrevData control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divPrevData As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnLoad control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnLoad As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnPrint control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnPrint As Global.System.Web.UI.HtmlControls.HtmlButton

    '''<summary>
    '''btSave control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btSave As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''spectacleprescription control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents spectacleprescription As Global.System.Web.UI.HtmlControls.HtmlForm
End Class
