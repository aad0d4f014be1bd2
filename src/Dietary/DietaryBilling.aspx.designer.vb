Partial Public Class Dietary_DietaryBilling

    '''<summary>
    '''Head1 control.
    '''</summary>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''ScriptManager1 control.
    '''</summary>
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager

    '''<summary>
    '''updateProgress1 control.
    '''</summary>
    Protected WithEvents updateProgress1 As Global.System.Web.UI.UpdateProgress

    '''<summary>
    '''txtBill control.
    '''</summary>
    Protected WithEvents txtBill As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''cmbtype control.
    '''</summary>
    Protected WithEvents cmbtype As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cmbPaymentType control.
    '''</summary>
    Protected WithEvents cmbPaymentType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtdate control.
    '''</summary>
    Protected WithEvents txtdate As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''psId control.
    '''</summary>
    Protected WithEvents psId As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''txtPtno control.
    '''</summary>
    Protected WithEvents txtPtno As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''btnstSearch control.
    '''</summary>
    Protected WithEvents btnstSearch As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''txtpname control.
    '''</summary>
    Protected WithEvents txtpname As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtCustomer control.
    '''</summary>
    Protected WithEvents txtCustomer As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''hidCustmrCode control.
    '''</summary>
    Protected WithEvents hidCustmrCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidRateEdit control.
    '''</summary>
    Protected WithEvents hidRateEdit As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidIpno control.
    '''</summary>
    Protected WithEvents hidIpno As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidCustomer control.
    '''</summary>
    Protected WithEvents hidCustomer As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidStCode control.
    '''</summary>
    Protected WithEvents hidStCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidScCode control.
    '''</summary>
    Protected WithEvents hidScCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidgross control.
    '''</summary>
    Protected WithEvents hidgross As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hiddiscamt control.
    '''</summary>
    Protected WithEvents hiddiscamt As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidnetamt control.
    '''</summary>
    Protected WithEvents hidnetamt As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnbillslno control.
    '''</summary>
    Protected WithEvents hdnbillslno As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnempcode control.
    '''</summary>
    Protected WithEvents hdnempcode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdncanceltype control.
    '''</summary>
    Protected WithEvents hdncanceltype As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdncancelstat control.
    '''</summary>
    Protected WithEvents hdncancelstat As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnpaymentype control.
    '''</summary>
    Protected WithEvents hdnpaymentype As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''RptBillDetl control.
    '''</summary>
    Protected WithEvents RptBillDetl As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''UpdatePanel control.
    '''</summary>
    Protected WithEvents UpdatePanel As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''btnbillsearch control.
    '''</summary>
    Protected WithEvents btnbillsearch As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnclearbill control.
    '''</summary>
    Protected WithEvents btnclearbill As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btncancel control.
    '''</summary>
    Protected WithEvents btncancel As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btSave control.
    '''</summary>
    Protected WithEvents btSave As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btload control.
    '''</summary>
    Protected WithEvents btload As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btrptclear control.
    '''</summary>
    Protected WithEvents btrptclear As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnrpt control.
    '''</summary>
    Protected WithEvents btnrpt As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''lblTotPayable control.
    '''</summary>
    Protected WithEvents lblTotPayable As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtEmpid control.
    '''</summary>
    Protected WithEvents txtEmpid As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtalias control.
    '''</summary>
    Protected WithEvents txtalias As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtStname control.
    '''</summary>
    Protected WithEvents txtStname As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''btnser control.
    '''</summary>
    Protected WithEvents btnser As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnSOk control.
    '''</summary>
    Protected WithEvents btnSOk As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnSclose control.
    '''</summary>
    Protected WithEvents btnSclose As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''divEmpSearch control.
    '''</summary>
    Protected WithEvents divEmpSearch As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtBillDate control.
    '''</summary>
    Protected WithEvents txtBillDate As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtSbillno control.
    '''</summary>
    Protected WithEvents txtSbillno As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtSptno control.
    '''</summary>
    Protected WithEvents txtSptno As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtSname control.
    '''</summary>
    Protected WithEvents txtSname As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtSnetamt control.
    '''</summary>
    Protected WithEvents txtSnetamt As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''btnBsearch control.
    '''</summary>
    Protected WithEvents btnBsearch As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnclear control.
    '''</summary>
    Protected WithEvents btnclear As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnbok control.
    '''</summary>
    Protected WithEvents btnbok As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnbclose control.
    '''</summary>
    Protected WithEvents btnbclose As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''divbillsearch control.
    '''</summary>
    Protected WithEvents divbillsearch As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UpdatePanel2 control.
    '''</summary>
    Protected WithEvents UpdatePanel2 As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
End Class
