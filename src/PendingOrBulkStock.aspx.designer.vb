Partial Public Class BloodBank_PendingOrBulkStock

    '''<summary>
    '''divPatientTitle control.
    '''</summary>
    Protected WithEvents divPatientTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ScriptManager1 control.
    '''</summary>
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager

    '''<summary>
    '''hidHeight control.
    '''</summary>
    Protected WithEvents hidHeight As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''SPANactiveMSG control.
    '''</summary>
    Protected WithEvents SPANactiveMSG As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''imgPhoto control.
    '''</summary>
    Protected WithEvents imgPhoto As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''UpdPanel2 control.
    '''</summary>
    Protected WithEvents UpdPanel2 As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''DRPcategory control.
    '''</summary>
    Protected WithEvents DRPcategory As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtEntryDate control.
    '''</summary>
    Protected WithEvents txtEntryDate As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtLabTech control.
    '''</summary>
    Protected WithEvents txtLabTech As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''hidLabTech control.
    '''</summary>
    Protected WithEvents hidLabTech As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtSupplier control.
    '''</summary>
    Protected WithEvents txtSupplier As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''hidSupplier control.
    '''</summary>
    Protected WithEvents hidSupplier As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''txtSupplerAddress control.
    '''</summary>
    Protected WithEvents txtSupplerAddress As Global.System.Web.UI.HtmlControls.HtmlTextArea

    '''<summary>
    '''txtMobPhone control.
    '''</summary>
    Protected WithEvents txtMobPhone As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''hdnMode control.
    '''</summary>
    Protected WithEvents hdnMode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''rptItemSelection control.
    '''</summary>
    Protected WithEvents rptItemSelection As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''updPanel1 control.
    '''</summary>
    Protected WithEvents updPanel1 As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''divRepeater control.
    '''</summary>
    Protected WithEvents divRepeater As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PRLeftDiv control.
    '''</summary>
    Protected WithEvents PRLeftDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtStockIDSearch control.
    '''</summary>
    Protected WithEvents txtStockIDSearch As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtEntryDateSearch control.
    '''</summary>
    Protected WithEvents txtEntryDateSearch As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtLabTechSearch control.
    '''</summary>
    Protected WithEvents txtLabTechSearch As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtSupplierSearch control.
    '''</summary>
    Protected WithEvents txtSupplierSearch As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''btnSearch control.
    '''</summary>
    Protected WithEvents btnSearch As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnClose control.
    '''</summary>
    Protected WithEvents btnClose As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''TxtInit control.
    '''</summary>
    Protected WithEvents TxtInit As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''grdSearchDetails control.
    '''</summary>
    Protected WithEvents grdSearchDetails As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''PNLinfo control.
    '''</summary>
    Protected WithEvents PNLinfo As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''btnUpdateExpiryDate control.
    '''</summary>
    Protected WithEvents btnUpdateExpiryDate As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnRegistration control.
    '''</summary>
    Protected WithEvents btnRegistration As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnViewStock control.
    '''</summary>
    Protected WithEvents btnViewStock As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnAddNew control.
    '''</summary>
    Protected WithEvents btnAddNew As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnRegClear control.
    '''</summary>
    Protected WithEvents btnRegClear As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnRegClose control.
    '''</summary>
    Protected WithEvents btnRegClose As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''hidEditval control.
    '''</summary>
    Protected WithEvents hidEditval As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidTotalBloodUtrilized control.
    '''</summary>
    Protected WithEvents hidTotalBloodUtrilized As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidbaggentype control.
    '''</summary>
    Protected WithEvents hidbaggentype As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''UPDpanel control.
    '''</summary>
    Protected WithEvents UPDpanel As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''btnCloseImgUpload control.
    '''</summary>
    Protected WithEvents btnCloseImgUpload As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
End Class
