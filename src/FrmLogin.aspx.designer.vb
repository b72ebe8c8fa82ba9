Option Strict On
Option Explicit On


Partial Public Class FrmLogin

    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected WithEvents TBAccount As Global.System.Web.UI.WebControls.TextBox

    Protected WithEvents TBPassword As Global.System.Web.UI.WebControls.TextBox

    Protected WithEvents BtnLogin As Global.System.Web.UI.WebControls.Button
End Class
