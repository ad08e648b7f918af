Option Strict On
Option Explicit On


Partial Public Class EditReceiver

    '''<summary>
    '''ltlAlert control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ltlAlert As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''PageX control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PageX As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''PageY control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PageY As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''lbl_Account control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_Account As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtEditRecv control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtEditRecv As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtEditGroup control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtEditGroup As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''DropdownAuto control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DropdownAuto As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''chkFailToManual control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkFailToManual As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkSpecifyAutoIP control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkSpecifyAutoIP As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblAutoIPIP control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAutoIPIP As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtAutoIPIP control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtAutoIPIP As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblAutoIPPort control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAutoIPPort As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtAutoIPPort control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtAutoIPPort As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblBaudRate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblBaudRate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''DropDownBaudRate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DropDownBaudRate As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblFormat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblFormat As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''DropDownReportFormat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DropDownReportFormat As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''chkVPN control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkVPN As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblLineNumber control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLineNumber As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtEditLineNumber control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtEditLineNumber As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RXRange control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents RXRange As Global.System.Web.UI.WebControls.RangeValidator

    '''<summary>
    '''lblThisRecv control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblThisRecv As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''DropDownPCSMode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DropDownPCSMode As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblThisCSIP control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblThisCSIP As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtThisCSIP control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtThisCSIP As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chkSupportSupervision control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkSupportSupervision As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblOtherRecv control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblOtherRecv As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''DropDownOtherPCSMode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DropDownOtherPCSMode As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblOtherCSIP control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblOtherCSIP As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtOtherCSIP control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtOtherCSIP As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RolesDetail control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents RolesDetail As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''chkSpecifyListenIP control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkSpecifyListenIP As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblListenIP control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblListenIP As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtListenIP control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtListenIP As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblListenPort control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblListenPort As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtEditListenPort control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtEditListenPort As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chkSpecifyCompassIP control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkSpecifyCompassIP As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblCompassIP control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCompassIP As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtCompassIP control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCompassIP As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblCompassPort control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCompassPort As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtEditCompassPort control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtEditCompassPort As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblWebPort control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblWebPort As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtEditWebPort control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtEditWebPort As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Label4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''DropDownTornezo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DropDownTornezo As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblOldAlarmTime control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblOldAlarmTime As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''DropDownOldAlarmTime control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DropDownOldAlarmTime As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblSupervision control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblSupervision As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''DropDownSupervision control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DropDownSupervision As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''btnUpdate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnUpdate As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnExit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnExit As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''TabId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TabId As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ReceiverDetailsTable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ReceiverDetailsTable As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''Profile property.
    '''</summary>
    '''<remarks>
    '''Auto-generated property.
    '''</remarks>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance property.
    '''</summary>
    '''<remarks>
    '''Auto-generated property.
    '''</remarks>
    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property
End Class
