Option Strict On
Option Explicit On


Partial Public Class DeviceStatus

    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected WithEvents Header1 As Global.LorvaLin.Header

    Protected WithEvents Menu1 As Global.LorvaLin.Menu

    Protected WithEvents txtCity As Global.System.Web.UI.WebControls.TextBox

    Protected WithEvents txtCS As Global.System.Web.UI.WebControls.TextBox

    Protected WithEvents txtSubscriber As Global.System.Web.UI.WebControls.TextBox

    Protected WithEvents btnAccount As Global.System.Web.UI.WebControls.Button

    Protected WithEvents txtDeviceID As Global.System.Web.UI.WebControls.TextBox

    Protected WithEvents btnDevice As Global.System.Web.UI.WebControls.Button

    Protected WithEvents lblNotFound As Global.System.Web.UI.WebControls.Label

    Protected WithEvents pnlResult As Global.System.Web.UI.WebControls.Panel

    Protected WithEvents Tabs As Global.LorvaLin.TabPanel

    Protected WithEvents divStatus As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents lblAccount As Global.System.Web.UI.WebControls.Label

    Protected WithEvents lblDeviceType As Global.System.Web.UI.WebControls.Label

    Protected WithEvents lblDeviceID As Global.System.Web.UI.WebControls.Label

    Protected WithEvents lblDeviceStatus As Global.System.Web.UI.WebControls.Label

    Protected WithEvents lblLastHeard As Global.System.Web.UI.WebControls.Label

    Protected WithEvents lblSupervision As Global.System.Web.UI.WebControls.Label

    Protected WithEvents lblCurrentStatus As Global.System.Web.UI.WebControls.Label

    Protected WithEvents lblStatusDetail As Global.System.Web.UI.WebControls.Label

    Protected WithEvents lblSoftwareVersion As Global.System.Web.UI.WebControls.Label

    Protected WithEvents lblLastIP As Global.System.Web.UI.WebControls.Label

    Protected WithEvents lblHostName As Global.System.Web.UI.WebControls.Label

    Protected WithEvents divEdit As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents EditReceiver1 As Global.LorvaLin.EditReceiver

    Protected WithEvents EditSubscriber1 As Global.LorvaLin.EditSubscriber

    Protected WithEvents ltlAlert As Global.System.Web.UI.WebControls.Literal
End Class
