Option Strict On
Option Explicit On


Partial Public Class TabPanel

    '''<summary>
    '''displayTabs control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents displayTabs As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''litInitTab control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litInitTab As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ContainerIdList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ContainerIdList As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''AddtlIdList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents AddtlIdList As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''SelectedDataContainerId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SelectedDataContainerId As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
