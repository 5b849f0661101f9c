Option Strict On
Option Explicit On


Partial Public Class FrmActPayeePay

    '''<summary>
    '''form1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改它會移動至設計者檔案。
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Table1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改它會移動至設計者檔案。
    '''</remarks>
    Protected WithEvents Table1 As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''ctl_AceWordNum 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改它會移動至設計者檔案。
    '''</remarks>
    Protected WithEvents ctl_AceWordNum As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnList 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改它會移動至設計者檔案。
    '''</remarks>
    Protected WithEvents btnList As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnOK 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改它會移動至設計者檔案。
    '''</remarks>
    Protected WithEvents btnOK As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''ctl_SessionID 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改它會移動至設計者檔案。
    '''</remarks>
    Protected WithEvents ctl_SessionID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''GridView1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改它會移動至設計者檔案。
    '''</remarks>
    Protected WithEvents GridView1 As Global.System.Web.UI.WebControls.GridView
End Class
