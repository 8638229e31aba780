Partial Public Class CreateCC

    '''<summary>
    '''Head1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''divMessage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divMessage As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divSuccessMessage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divSuccessMessage As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hdPaymethodSelected control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdPaymethodSelected As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdPaymentName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdPaymentName As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdPayMethod control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdPayMethod As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdPramOK control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdPramOK As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''companyLogo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents companyLogo As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''legendCardType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents legendCardType As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divTripID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divTripID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divContactName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divContactName As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hdTextInformationCardSelect control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdTextInformationCardSelect As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdTripID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdTripID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdCustCode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdCustCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdInvoiceNumReq control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdInvoiceNumReq As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdCustomerID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdCustomerID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdType As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdEntityID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdEntityID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdLcType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdLcType As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''divCardNumber control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divCardNumber As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divExpirationCard control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divExpirationCard As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divCVV control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divCVV As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divNameCard control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divNameCard As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NameOnAccount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents NameOnAccount As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''starStreet control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents starStreet As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtCardBilling control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCardBilling As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''divBilling control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divBilling As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''starZip control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents starZip As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Zip control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Zip As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''divPostal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divPostal As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Span4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Span4 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ddlCountry control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlCountry As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lbMessage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbMessage As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divCountry control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divCountry As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divInfoCard control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divInfoCard As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''loading control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents loading As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnSubmit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnSubmit As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''divCreateCC control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divCreateCC As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hostedPaymentAccountIdform control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hostedPaymentAccountIdform As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''divcontain control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divcontain As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
