Partial Public Class UpdateCC

    '''<summary>
    '''Head1 control.
    '''</summary>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''divMessage control.
    '''</summary>
    Protected WithEvents divMessage As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divSuccessMessage control.
    '''</summary>
    Protected WithEvents divSuccessMessage As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hdPaymethodSelected control.
    '''</summary>
    Protected WithEvents hdPaymethodSelected As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdPaymentName control.
    '''</summary>
    Protected WithEvents hdPaymentName As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''companyLogo control.
    '''</summary>
    Protected WithEvents companyLogo As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''legendCardType control.
    '''</summary>
    Protected WithEvents legendCardType As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divTripID control.
    '''</summary>
    Protected WithEvents divTripID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divContactName control.
    '''</summary>
    Protected WithEvents divContactName As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hdCustCode control.
    '''</summary>
    Protected WithEvents hdCustCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdCustomerID control.
    '''</summary>
    Protected WithEvents hdCustomerID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdType control.
    '''</summary>
    Protected WithEvents hdType As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdtoken control.
    '''</summary>
    Protected WithEvents hdtoken As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdAccthistKey control.
    '''</summary>
    Protected WithEvents hdAccthistKey As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''divCardNumber control.
    '''</summary>
    Protected WithEvents divCardNumber As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtCardNumber control.
    '''</summary>
    Protected WithEvents txtCardNumber As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''cardImage control.
    '''</summary>
    Protected WithEvents cardImage As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''ddlHostedExpirationMonth control.
    '''</summary>
    Protected WithEvents ddlHostedExpirationMonth As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlHostedExpirationYear control.
    '''</summary>
    Protected WithEvents ddlHostedExpirationYear As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''divExpirationCard control.
    '''</summary>
    Protected WithEvents divExpirationCard As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divNameCard control.
    '''</summary>
    Protected WithEvents divNameCard As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NameOnAccount control.
    '''</summary>
    Protected WithEvents NameOnAccount As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''starStreet control.
    '''</summary>
    Protected WithEvents starStreet As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtCardBilling control.
    '''</summary>
    Protected WithEvents txtCardBilling As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''divBilling control.
    '''</summary>
    Protected WithEvents divBilling As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''starZip control.
    '''</summary>
    Protected WithEvents starZip As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Zip control.
    '''</summary>
    Protected WithEvents Zip As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''divPostal control.
    '''</summary>
    Protected WithEvents divPostal As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Span4 control.
    '''</summary>
    Protected WithEvents Span4 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ddlCountry control.
    '''</summary>
    Protected WithEvents ddlCountry As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbMessage control.
    '''</summary>
    Protected WithEvents lbMessage As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divCountry control.
    '''</summary>
    Protected WithEvents divCountry As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divInfoCard control.
    '''</summary>
    Protected WithEvents divInfoCard As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''loading control.
    '''</summary>
    Protected WithEvents loading As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnSubmit control.
    '''</summary>
    Protected WithEvents btnSubmit As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''divCreateCC control.
    '''</summary>
    Protected WithEvents divCreateCC As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hostedPaymentAccountIdform control.
    '''</summary>
    Protected WithEvents hostedPaymentAccountIdform As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''divcontain control.
    '''</summary>
    Protected WithEvents divcontain As Global.System.Web.UI.HtmlControls.HtmlGenericControl

End Class
