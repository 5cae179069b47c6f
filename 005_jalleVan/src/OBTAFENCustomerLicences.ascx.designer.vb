Option Strict Off
Option Explicit On

Partial Public Class OBTAFENCustomerLicences

    '''<summary>
    '''txtEcoLicense control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtEcoLicense As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtMembershipID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtMembershipID As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtFuelNotes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtFuelNotes As Global.System.Web.UI.HtmlControls.HtmlTextArea

    '''<summary>
    '''txtFuelCardNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtFuelCardNo As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtAccountNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtAccountNo As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtRegoNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtRegoNo As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtSupplier control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSupplier As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtServiceType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtServiceType As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtPhoneNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPhoneNo As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtCustomerNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCustomerNo As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''dgFuelCard control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dgFuelCard As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''dgPhones control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dgPhones As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''txtBuilding control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtBuilding As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtPlumbing control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPlumbing As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtGas control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtGas As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtElectrical control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtElectrical As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtEcoSmart control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtEcoSmart As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''hdnFound control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnFound As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
