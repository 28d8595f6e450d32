Option Strict On
Option Explicit On


Partial Public Class ucLogViewer

    '''<summary>
    '''btnExport 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，請將欄位宣告從設計器檔案移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents btnExport As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnCompact 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，請將欄位宣告從設計器檔案移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents btnCompact As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnSaveDB 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，請將欄位宣告從設計器檔案移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents btnSaveDB As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''LogDbDropdownlist1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，請將欄位宣告從設計器檔案移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents LogDbDropdownlist1 As Global.WebFtp.LogDbDropdownlist

    '''<summary>
    '''litSize 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，請將欄位宣告從設計器檔案移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents litSize As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''litLogRange 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，請將欄位宣告從設計器檔案移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents litLogRange As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''litRowCount 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，請將欄位宣告從設計器檔案移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents litRowCount As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ddlPageSize 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，請將欄位宣告從設計器檔案移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ddlPageSize As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''NoDataMsg 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，請將欄位宣告從設計器檔案移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents NoDataMsg As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''MyGridView1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告位置，請將欄位宣告從設計器檔案移到程式碼後置檔案。
    '''</remarks>
    Protected WithEvents MyGridView1 As Global.WebFtp.MyGridView

End Class
