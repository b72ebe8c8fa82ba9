Option Strict On
Option Explicit On

Partial Public Class FrmSysEnv

    '''<summary>
    '''Form1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要進行修改，請將宣告從設計工具檔移到程式碼後置檔。
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''DDLDefYear 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要進行修改，請將宣告從設計工具檔移到程式碼後置檔。
    '''</remarks>
    Protected WithEvents DDLDefYear As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DDLDefMonth 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要進行修改，請將宣告從設計工具檔移到程式碼後置檔。
    '''</remarks>
    Protected WithEvents DDLDefMonth As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''BtnSave 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要進行修改，請將宣告從設計工具檔移到程式碼後置檔。
    '''</remarks>
    Protected WithEvents BtnSave As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnClear 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要進行修改，請將宣告從設計工具檔移到程式碼後置檔。
    '''</remarks>
    Protected WithEvents BtnClear As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''DDLChangeDep 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要進行修改，請將宣告從設計工具檔移到程式碼後置檔。
    '''</remarks>
    Protected WithEvents DDLChangeDep As Global.System.Web.UI.WebControls.DropDownList

End Class
