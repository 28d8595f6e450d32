Option Strict On
Option Explicit On

Partial Public Class ucMessage

    '''<summary>
    '''twMessage 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，請將欄位宣告從設計器檔案移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents twMessage As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''enMessage 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，請將欄位宣告從設計器檔案移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents enMessage As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnSave 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，請將欄位宣告從設計器檔案移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents btnSave As Global.System.Web.UI.WebControls.Button
End Class
