' Builds the server control tree for the card-entry page laid out in CreateCC.aspx and renders it,
' so that the CreateCC base class can work with named fields for the messages, hidden values, text
' boxes, country list and Save button. The constructor loads a shared string resource and a
' dependency list once for the type. FrameworkInitialize then points the page at that resource and
' calls __BuildControlTree, which nests each element through its own builder and stores it in the
' matching inherited field, before registering dependencies and turning on request validation.
' __Render__control1 writes the fixed outer HTML around the four top-level controls and inserts
' GetAuthenticationKey into the closing script. Many elements get a static client id because the
' inline script finds them with getElementById and jQuery selectors.
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
    ''' <summary>
    ''' Fields such as Head1, divMessage, hdTripID and btnSubmit are assigned through Me but are not
    ''' declared here, so they come from the CreateCC base class. Each builder stores its element in
    ''' one of those fields, which lets handlers there read posted values and set text on the same
    ''' objects that get rendered.
    ''' </summary>
    Public Class createcc_aspx
        Inherits Global.CreateCC

        ''' <summary>
        ''' Once-per-type guard, shared by every instance in the application domain. The constructor
        ''' sets it only after both the string resource and the dependency list are stored.
        ''' </summary>
        Private Shared __initialized As Boolean
        ''' <summary>
        ''' The page's string resource, read once by ReadStringResource. Every offset and length
        ''' passed to CreateResourceBasedLiteralControl and WriteUTF8ResourceString indexes into
        ''' this object, so those numbers only have meaning together with it.
        ''' </summary>
        Private Shared __stringResource As Object
        ''' <summary>
        ''' Wrapped form of the two virtual paths built in the constructor. FrameworkInitialize
        ''' hands it to AddWrappedFileDependencies for every instance.
        ''' </summary>
        Private Shared __fileDependencies As Object

        ''' <summary>
        ''' Runs for every request because each request gets a new page instance. The virtual path
        ''' is set on every instance, but the resource and dependency setup runs only while the
        ''' shared guard is still False.
        ''' </summary>
        <DebuggerNonUserCode()>
        Public Sub New()
            MyBase.New()
            Me.AppRelativeVirtualPath = "~/CreateCC.aspx"
            ' Trace: on the first request the guard is False, so the resource and paths are loaded
            ' and the guard is set to True. On the second request the guard is already True, the
            ' block is skipped, and the new instance reuses the same shared objects.
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' A VB array declared with (1) has upper bound 1, so it holds exactly two entries:
                ' the markup file and its code-behind file.
                Dim dependencies(1) As String
                dependencies(0) = "~/CreateCC.aspx"
                dependencies(1) = "~/CreateCC.aspx.vb"
                __fileDependencies = GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
        End Sub

        ''' <summary>
        ''' Returning False matches AutoEventWireup="false" in the page directive. Page_Load-style
        ''' methods in CreateCC are not bound by name, so they only run if they are attached with
        ''' Handles or AddHandler.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Sets the charset through the attribute accessor because HtmlMeta exposes Name, Content
        ''' and HttpEquiv but has no charset property. The head builder adds this meta first.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControl__control2() As HtmlMeta
            Dim element As New HtmlMeta()
            CType(element, IAttributeAccessor).SetAttribute("charset", "utf-8")
            Return element
        End Function

        ''' <summary>
        ''' Viewport meta, using the Name and Content properties. It is added second in the head,
        ''' after the charset meta.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControl__control3() As HtmlMeta
            Dim element As New HtmlMeta()
            element.Name = "viewport"
            element.Content = "width=device-width, initial-scale=1.0"
            Return element
        End Function

        ''' <summary>
        ''' Builds the title element with the fixed text "Add Credit Card" as a literal child. The
        ''' page's Title property is set separately, in __BuildControlTree.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControl__control4() As HtmlTitle
            Dim element As New HtmlTitle()
            Dim parser As IParserAccessor = element
            parser.AddParsedSubObject(New LiteralControl("Add Credit Card"))
            Return element
        End Function

        ''' <summary>
        ''' Stylesheet link. The version query string makes the browser treat a changed value as a
        ''' new URL, so it fetches the updated CSS instead of using a cached copy.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControl__control5() As HtmlLink
            Dim element As New HtmlLink()
            element.Href = "Css/LC.css?version=1.0"
            CType(element, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            Return element
        End Function

        ''' <summary>
        ''' Assembles the head in rendered order: charset meta, viewport meta, the script tags,
        ''' title, stylesheet. Storing the element in Head1 makes it reachable from CreateCC. The
        ''' head becomes Controls(0), which __Render__control1 writes before the body.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlHead1() As HtmlHead
            Dim element As New HtmlHead("head")
            Me.Head1 = element
            element.ID = "Head1"
            Dim charsetMeta As HtmlMeta = Me.__BuildControl__control2()
            Dim viewportMeta As HtmlMeta
            Dim pageTitle As HtmlTitle
            Dim styleLink As HtmlLink
            Dim parser As IParserAccessor = element
            parser.AddParsedSubObject(charsetMeta)
            viewportMeta = Me.__BuildControl__control3()
            parser.AddParsedSubObject(viewportMeta)
            ' The script tags are plain literal text, not server controls. jQuery loads before the
            ' gateway's hosted-controls script, and both load before the body's inline script.
            ' That script calls $ and FullsteamHostedControls.validateCreditCard or validateAch,
            ' so these tags must stay ahead of it.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    " & vbCrLf & "    <script src=""Javascript/jquery-3.5.1.min.js""></script>" & vbCrLf & "    <script src=""https://hostedpayments-ext.fullsteampay.net/js/hostedcontrols/2.0.0/fullsteam.hostedcontrols.js"" type=""text/javascript""></script>" & vbCrLf & "    "))
            pageTitle = Me.__BuildControl__control4()
            parser.AddParsedSubObject(pageTitle)
            styleLink = Me.__BuildControl__control5()
            parser.AddParsedSubObject(styleLink)
            Return element
        End Function

        ''' <summary>
        ''' Red message area, empty when built, which CreateCC can fill. It is the second top-level
        ''' control, Controls(1) in the render. Its static id keeps the client id as "divMessage".
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControldivMessage() As HtmlGenericControl
            Dim element As New HtmlGenericControl("div")
            Me.divMessage = element
            CType(element, IAttributeAccessor).SetAttribute("style", "color: red; font-size: 14pt; text-align: center; margin-top: 40px; font-weight: bold")
            element.ClientIDMode = ClientIDMode.Static
            element.ID = "divMessage"
            Return element
        End Function

        ''' <summary>
        ''' Green success area, built empty like divMessage. It is Controls(2) in the render.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControldivSuccessMessage() As HtmlGenericControl
            Dim element As New HtmlGenericControl("div")
            Me.divSuccessMessage = element
            CType(element, IAttributeAccessor).SetAttribute("style", "color: green; font-size: 14pt; text-align: center; margin-top: 40px; margin-bottom: -40px; margin-left: -415px; font-weight: bold")
            element.ClientIDMode = ClientIDMode.Static
            element.ID = "divSuccessMessage"
            Return element
        End Function

        ''' <summary>
        ''' Hidden inputs are posted back with the form, and their Value can be read or set in
        ''' CreateCC. The static id keeps the rendered id equal to the ID so script can use
        ''' getElementById on it.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlhdPaymethodSelected() As HtmlInputHidden
            Dim element As New HtmlInputHidden()
            Me.hdPaymethodSelected = element
            element.ID = "hdPaymethodSelected"
            element.ClientIDMode = ClientIDMode.Static
            CType(element, IAttributeAccessor).SetAttribute("type", "hidden")
            Return element
        End Function

        ''' <summary>
        ''' Hidden input for a payment name, posted with the form. It has a static id like the other
        ''' hidden fields.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlhdPaymentName() As HtmlInputHidden
            Dim element As New HtmlInputHidden()
            Me.hdPaymentName = element
            element.ID = "hdPaymentName"
            element.ClientIDMode = ClientIDMode.Static
            CType(element, IAttributeAccessor).SetAttribute("type", "hidden")
            Return element
        End Function

        ''' <summary>
        ''' ErrorAMeri reads this value to pick the gateway call. Number(value) === 2 calls
        ''' FullsteamHostedControls.validateAch; any other value calls validateCreditCard. Example:
        ''' "2" gives ACH. An empty value gives Number("") = 0, so the card path is used.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlhdPayMethod() As HtmlInputHidden
            Dim element As New HtmlInputHidden()
            Me.hdPayMethod = element
            CType(element, IAttributeAccessor).SetAttribute("type", "hidden")
            element.ID = "hdPayMethod"
            element.ClientIDMode = ClientIDMode.Static
            Return element
        End Function

        ''' <summary>
        ''' Hidden input with a static id, posted with the form like the others in this group.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlhdPramOK() As HtmlInputHidden
            Dim element As New HtmlInputHidden()
            Me.hdPramOK = element
            CType(element, IAttributeAccessor).SetAttribute("type", "hidden")
            element.ID = "hdPramOK"
            element.ClientIDMode = ClientIDMode.Static
            Return element
        End Function

        ''' <summary>
        ''' Logo image with a relative Src, resolved against the page's folder. It has no static
        ''' client id. It sits directly under the page, which is the only naming container, so its
        ''' rendered id stays "companyLogo".
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlcompanyLogo() As HtmlImage
            Dim element As New HtmlImage()
            Me.companyLogo = element
            element.Src = "Image/companyLogoP.jpg"
            element.ID = "companyLogo"
            element.Alt = "Livery logo"
            CType(element, IAttributeAccessor).SetAttribute("class", "logo-image")
            Return element
        End Function

        ''' <summary>
        ''' Legend with the heading text "Credit Card Information" as a literal child. The static id
        ''' and the field let CreateCC or script change the heading.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControllegendCardType() As HtmlGenericControl
            Dim element As New HtmlGenericControl("legend")
            Me.legendCardType = element
            CType(element, IAttributeAccessor).SetAttribute("style", "color: blue; font-size: 35px; padding-top: 20px; margin-left: 15px;")
            element.ClientIDMode = ClientIDMode.Static
            element.ID = "legendCardType"
            Dim parser As IParserAccessor = element
            parser.AddParsedSubObject(New LiteralControl("Credit Card Information"))
            Return element
        End Function

        ''' <summary>
        ''' Right-aligned div, empty at build time. Only text that CreateCC or script puts into it
        ''' appears on the page.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControldivTripID() As HtmlGenericControl
            Dim element As New HtmlGenericControl("div")
            Me.divTripID = element
            element.ID = "divTripID"
            CType(element, IAttributeAccessor).SetAttribute("style", "color: black; font-size: 17px; text-align: right")
            element.ClientIDMode = ClientIDMode.Static
            Return element
        End Function

        ''' <summary>
        ''' Contact-name line, built empty. nowrap keeps a long name on one line.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControldivContactName() As HtmlGenericControl
            Dim element As New HtmlGenericControl("div")
            Me.divContactName = element
            element.ID = "divContactName"
            CType(element, IAttributeAccessor).SetAttribute("style", "color: black; font-size: 17px; text-align: right; white-space: nowrap;")
            element.ClientIDMode = ClientIDMode.Static
            Return element
        End Function

        ''' <summary>
        ''' The eight hidden inputs from here to hdLcType are all placed at the top of divInfoCard,
        ''' in the same order as these builders. Each has a static id and is posted back with the
        ''' form.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlhdTextInformationCardSelect() As HtmlInputHidden
            Dim element As New HtmlInputHidden()
            Me.hdTextInformationCardSelect = element
            element.ID = "hdTextInformationCardSelect"
            element.ClientIDMode = ClientIDMode.Static
            CType(element, IAttributeAccessor).SetAttribute("type", "hidden")
            Return element
        End Function

        ''' <summary>
        ''' Hidden input whose static id "hdTripID" lets script read it directly.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlhdTripID() As HtmlInputHidden
            Dim element As New HtmlInputHidden()
            Me.hdTripID = element
            element.ID = "hdTripID"
            element.ClientIDMode = ClientIDMode.Static
            CType(element, IAttributeAccessor).SetAttribute("type", "hidden")
            Return element
        End Function

        ''' <summary>
        ''' Hidden input posted back with the form, with a static id.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlhdCustCode() As HtmlInputHidden
            Dim element As New HtmlInputHidden()
            Me.hdCustCode = element
            element.ID = "hdCustCode"
            element.ClientIDMode = ClientIDMode.Static
            CType(element, IAttributeAccessor).SetAttribute("type", "hidden")
            Return element
        End Function

        ''' <summary>
        ''' Hidden input posted back with the form, with a static id.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlhdInvoiceNumReq() As HtmlInputHidden
            Dim element As New HtmlInputHidden()
            Me.hdInvoiceNumReq = element
            element.ID = "hdInvoiceNumReq"
            element.ClientIDMode = ClientIDMode.Static
            CType(element, IAttributeAccessor).SetAttribute("type", "hidden")
            Return element
        End Function

        ''' <summary>
        ''' Hidden input posted back with the form, with a static id.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlhdCustomerID() As HtmlInputHidden
            Dim element As New HtmlInputHidden()
            Me.hdCustomerID = element
            element.ID = "hdCustomerID"
            element.ClientIDMode = ClientIDMode.Static
            CType(element, IAttributeAccessor).SetAttribute("type", "hidden")
            Return element
        End Function

        ''' <summary>
        ''' Hidden input posted back with the form, with a static id.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlhdType() As HtmlInputHidden
            Dim element As New HtmlInputHidden()
            Me.hdType = element
            element.ID = "hdType"
            element.ClientIDMode = ClientIDMode.Static
            CType(element, IAttributeAccessor).SetAttribute("type", "hidden")
            Return element
        End Function

        ''' <summary>
        ''' Hidden input posted back with the form, with a static id.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlhdEntityID() As HtmlInputHidden
            Dim element As New HtmlInputHidden()
            Me.hdEntityID = element
            element.ID = "hdEntityID"
            element.ClientIDMode = ClientIDMode.Static
            CType(element, IAttributeAccessor).SetAttribute("type", "hidden")
            Return element
        End Function

        ''' <summary>
        ''' Last of the eight hidden fields added to divInfoCard. Its rendered id is "hdLcType".
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlhdLcType() As HtmlInputHidden
            Dim element As New HtmlInputHidden()
            Me.hdLcType = element
            element.ID = "hdLcType"
            element.ClientIDMode = ClientIDMode.Static
            CType(element, IAttributeAccessor).SetAttribute("type", "hidden")
            Return element
        End Function

        ''' <summary>
        ''' Holds only the "Card number" label and its required marker. No input for the number is
        ''' built here; the page gets the card details from the gateway through
        ''' FullsteamHostedControls.validateCreditCard.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControldivCardNumber() As HtmlGenericControl
            Dim element As New HtmlGenericControl("div")
            Me.divCardNumber = element
            element.ID = "divCardNumber"
            CType(element, IAttributeAccessor).SetAttribute("class", "info-label")
            element.ClientIDMode = ClientIDMode.Static
            Dim parser As IParserAccessor = element
            parser.AddParsedSubObject(New LiteralControl("Card number:<span id=""Span1"" class=""Require"">* </span>"))
            Return element
        End Function

        ''' <summary>
        ''' In the markup, the month and year selects inside this div are plain HTML without runat.
        ''' That means CreateCC has no fields for them, and window.onload fills the year list in the
        ''' browser.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControldivExpirationCard() As HtmlGenericControl
            Dim element As New HtmlGenericControl("div")
            Me.divExpirationCard = element
            element.ID = "divExpirationCard"
            CType(element, IAttributeAccessor).SetAttribute("class", "info-group")
            element.ClientIDMode = ClientIDMode.Static
            Dim parser As IParserAccessor = element
            ' The div's inner content is a literal taken from the shared string resource at the
            ' given start and length, not an inline string.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(5312, 869, True))
            Return element
        End Function

        ''' <summary>
        ''' The CVV input in the markup is plain HTML. validateInput checks it through $('#cvv'),
        ''' and on blur checkInputBlur('cvv') adds a message when it is empty.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControldivCVV() As HtmlGenericControl
            Dim element As New HtmlGenericControl("div")
            Me.divCVV = element
            element.ID = "divCVV"
            CType(element, IAttributeAccessor).SetAttribute("class", "info-group")
            element.ClientIDMode = ClientIDMode.Static
            Dim parser As IParserAccessor = element
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(6181, 468, True))
            Return element
        End Function

        ''' <summary>
        ''' Label for the name-on-card input, which is built separately and added after this label.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControldivNameCard() As HtmlGenericControl
            Dim element As New HtmlGenericControl("div")
            Me.divNameCard = element
            element.ID = "divNameCard"
            CType(element, IAttributeAccessor).SetAttribute("class", "info-label")
            element.ClientIDMode = ClientIDMode.Static
            Dim parser As IParserAccessor = element
            parser.AddParsedSubObject(New LiteralControl("Name on card:<span id=""Span3"" class=""Require"">* </span>"))
            Return element
        End Function

        ''' <summary>
        ''' The id must stay "NameOnAccount". The gateway callback in ErrorAMeri writes errors into
        ''' "#fullsteam-hosted-" + error[i].control + "-error", and validateInput writes to
        ''' #fullsteam-hosted-NameOnAccount-error and reads $('#NameOnAccount'). The blur handler
        ''' adds "Please enter a value" when the box is empty.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlNameOnAccount() As HtmlInputText
            Dim element As New HtmlInputText()
            Me.NameOnAccount = element
            CType(element, IAttributeAccessor).SetAttribute("type", "text")
            CType(element, IAttributeAccessor).SetAttribute("class", "hosted-control")
            element.ID = "NameOnAccount"
            element.Name = "NameOnAccount"
            CType(element, IAttributeAccessor).SetAttribute("autocomplete", "off")
            CType(element, IAttributeAccessor).SetAttribute("onblur", "checkInputBlur('NameOnAccount')")
            element.ClientIDMode = ClientIDMode.Static
            Return element
        End Function

        ''' <summary>
        ''' Required-marker span for the street field. Because it is a server control, CreateCC can
        ''' alter or hide the marker; the label text around it is literal.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlstarStreet() As HtmlGenericControl
            Dim element As New HtmlGenericControl("span")
            Me.starStreet = element
            element.ID = "starStreet"
            CType(element, IAttributeAccessor).SetAttribute("class", "Require")
            Dim parser As IParserAccessor = element
            parser.AddParsedSubObject(New LiteralControl("* "))
            Return element
        End Function

        ''' <summary>
        ''' ApplyStyleSheetSkin runs before the other properties are set, so any stylesheet-theme
        ''' skin is applied first and the explicit values below override it. There is no static
        ''' client id, but the page is the only naming container, so the rendered id is still
        ''' "txtCardBilling", which validateInput selects.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControltxtCardBilling() As TextBox
            Dim element As New TextBox()
            Me.txtCardBilling = element
            element.ApplyStyleSheetSkin(Me)
            element.ID = "txtCardBilling"
            element.CssClass = "hosted-control"
            CType(element, IAttributeAccessor).SetAttribute("autocomplete", "off")
            CType(element, IAttributeAccessor).SetAttribute("Style", "width: 100%")
            CType(element, IAttributeAccessor).SetAttribute("onblur", "checkInputBlur('txtCardBilling')")
            Return element
        End Function

        ''' <summary>
        ''' Builds the billing group in rendered order: label text, star span, closing literal, text
        ''' box, then the error span. The error span is literal markup, so only the script can reach
        ''' it, through its fixed id.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControldivBilling() As HtmlGenericControl
            Dim element As New HtmlGenericControl("div")
            Me.divBilling = element
            element.ID = "divBilling"
            CType(element, IAttributeAccessor).SetAttribute("class", "info-group")
            element.ClientIDMode = ClientIDMode.Static
            Dim streetStar As HtmlGenericControl
            Dim billingBox As TextBox
            Dim parser As IParserAccessor = element
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        <div class=""info-label"">Card billing street address:"))
            streetStar = Me.__BuildControlstarStreet()
            parser.AddParsedSubObject(streetStar)
            parser.AddParsedSubObject(New LiteralControl("</div>" & vbCrLf & "                                        <div class=""info-input"">" & vbCrLf & "                                            " & vbCrLf & "                                            "))
            billingBox = Me.__BuildControltxtCardBilling()
            parser.AddParsedSubObject(billingBox)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "                                        </div>" & vbCrLf & "                                        <span class=""text-danger"" id=""fullsteam-hosted-txtCardBilling-error""></span>" & vbCrLf & "                                    "))
            Return element
        End Function

        ''' <summary>
        ''' Required-marker span for the postal field, reachable from CreateCC in the same way as
        ''' starStreet.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlstarZip() As HtmlGenericControl
            Dim element As New HtmlGenericControl("span")
            Me.starZip = element
            element.ID = "starZip"
            CType(element, IAttributeAccessor).SetAttribute("class", "Require")
            Dim parser As IParserAccessor = element
            parser.AddParsedSubObject(New LiteralControl("* "))
            Return element
        End Function

        ''' <summary>
        ''' Same setup as txtCardBilling: the skin is applied first, and the rendered id is "Zip"
        ''' because no naming container sits between it and the page. validateInput reads $('#Zip')
        ''' and reports an empty value.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlZip() As TextBox
            Dim element As New TextBox()
            Me.Zip = element
            element.ApplyStyleSheetSkin(Me)
            element.ID = "Zip"
            element.CssClass = "hosted-control"
            CType(element, IAttributeAccessor).SetAttribute("autocomplete", "off")
            CType(element, IAttributeAccessor).SetAttribute("Style", "width: 100px")
            CType(element, IAttributeAccessor).SetAttribute("onblur", "checkInputBlur('Zip')")
            Return element
        End Function

        ''' <summary>
        ''' Builds the label, star and text box, then closes the group with a literal read from the
        ''' shared resource instead of an inline string.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControldivPostal() As HtmlGenericControl
            Dim element As New HtmlGenericControl("div")
            Me.divPostal = element
            element.ID = "divPostal"
            CType(element, IAttributeAccessor).SetAttribute("class", "info-group")
            element.ClientIDMode = ClientIDMode.Static
            Dim zipStar As HtmlGenericControl
            Dim zipBox As TextBox
            Dim parser As IParserAccessor = element
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        <div class=""info-label"">Zip/Postal code:"))
            zipStar = Me.__BuildControlstarZip()
            parser.AddParsedSubObject(zipStar)
            parser.AddParsedSubObject(New LiteralControl("</div>" & vbCrLf & "                                        <div class=""info-input"">" & vbCrLf & "                                            "))
            zipBox = Me.__BuildControlZip()
            parser.AddParsedSubObject(zipBox)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(6649, 281, True))
            Return element
        End Function

        ''' <summary>
        ''' Required-marker span for the country field, kept as a server control like the other
        ''' markers.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlSpan4() As HtmlGenericControl
            Dim element As New HtmlGenericControl("span")
            Me.Span4 = element
            element.ID = "Span4"
            CType(element, IAttributeAccessor).SetAttribute("class", "Require")
            Dim parser As IParserAccessor = element
            parser.AddParsedSubObject(New LiteralControl("* "))
            Return element
        End Function

        ''' <summary>
        ''' The list is created with no items. Any countries it shows must be added after
        ''' construction, and the posted selection is read through the ddlCountry field.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlddlCountry() As DropDownList
            Dim element As New DropDownList()
            Me.ddlCountry = element
            element.ApplyStyleSheetSkin(Me)
            element.ID = "ddlCountry"
            element.CssClass = "hosted-control"
            CType(element, IAttributeAccessor).SetAttribute("Style", "width: 200px")
            Return element
        End Function

        ''' <summary>
        ''' Static message span with class text-danger. When the gateway reports form errors, the
        ''' tokenData callback runs $(".text-danger").empty(), which also clears any text in this
        ''' span.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControllbMessage() As HtmlGenericControl
            Dim element As New HtmlGenericControl("span")
            Me.lbMessage = element
            CType(element, IAttributeAccessor).SetAttribute("class", "text-danger")
            element.ID = "lbMessage"
            element.ClientIDMode = ClientIDMode.Static
            Return element
        End Function

        ''' <summary>
        ''' Builds, in order: country label literal, star span, drop-down list, closing literal,
        ''' message span. All of them are kept inside the same info-group div.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControldivCountry() As HtmlGenericControl
            Dim element As New HtmlGenericControl("div")
            Me.divCountry = element
            element.ID = "divCountry"
            CType(element, IAttributeAccessor).SetAttribute("class", "info-group")
            element.ClientIDMode = ClientIDMode.Static
            Dim countryStar As HtmlGenericControl
            Dim countryList As DropDownList
            Dim messageSpan As HtmlGenericControl
            Dim parser As IParserAccessor = element
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        <div class=""info-label"">Country:"))
            countryStar = Me.__BuildControlSpan4()
            parser.AddParsedSubObject(countryStar)
            parser.AddParsedSubObject(New LiteralControl("</div>" & vbCrLf & "                                        <div class=""info-input"">" & vbCrLf & "                                            "))
            countryList = Me.__BuildControlddlCountry()
            parser.AddParsedSubObject(countryList)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            " & vbCrLf & "                                        </div>" & vbCrLf & "                                        "))
            messageSpan = Me.__BuildControllbMessage()
            parser.AddParsedSubObject(messageSpan)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            Return element
        End Function

        ''' <summary>
        ''' Children are added in rendered order: the eight hidden fields, a resource literal, the
        ''' card number label, another resource literal, then expiration, CVV, the name group,
        ''' billing, postal, country and a spacer div. Changing the order of these calls changes the
        ''' page layout.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControldivInfoCard() As HtmlGenericControl
            Dim element As New HtmlGenericControl("div")
            Me.divInfoCard = element
            element.ID = "divInfoCard"
            element.ClientIDMode = ClientIDMode.Static
            CType(element, IAttributeAccessor).SetAttribute("style", "clear: both; width: 98%; padding-top: 10px; padding-left: 10px; text-align: left;")
            Dim cardSelectHidden As HtmlInputHidden
            Dim expirationDiv, cvvDiv, nameCardDiv As HtmlGenericControl
            Dim nameOnAccountInput As HtmlInputText
            Dim billingDiv, postalDiv, countryDiv As HtmlGenericControl
            Dim tripIdHidden, custCodeHidden, invoiceNumReqHidden, customerIdHidden, typeHidden, entityIdHidden, lcTypeHidden As HtmlInputHidden
            Dim cardNumberDiv As HtmlGenericControl
            Dim parser As IParserAccessor = element
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            cardSelectHidden = Me.__BuildControlhdTextInformationCardSelect()
            parser.AddParsedSubObject(cardSelectHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            tripIdHidden = Me.__BuildControlhdTripID()
            parser.AddParsedSubObject(tripIdHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            custCodeHidden = Me.__BuildControlhdCustCode()
            parser.AddParsedSubObject(custCodeHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            invoiceNumReqHidden = Me.__BuildControlhdInvoiceNumReq()
            parser.AddParsedSubObject(invoiceNumReqHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            customerIdHidden = Me.__BuildControlhdCustomerID()
            parser.AddParsedSubObject(customerIdHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            typeHidden = Me.__BuildControlhdType()
            parser.AddParsedSubObject(typeHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            entityIdHidden = Me.__BuildControlhdEntityID()
            parser.AddParsedSubObject(entityIdHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            lcTypeHidden = Me.__BuildControlhdLcType()
            parser.AddParsedSubObject(lcTypeHidden)
            ' Literal read from the shared resource by offset and length, placed between the last
            ' hidden field and the card number label.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(6930, 863, True))
            cardNumberDiv = Me.__BuildControldivCardNumber()
            parser.AddParsedSubObject(cardNumberDiv)
            ' Second resource literal, placed between the card number label and the expiration
            ' group.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(7793, 826, True))
            expirationDiv = Me.__BuildControldivExpirationCard()
            parser.AddParsedSubObject(expirationDiv)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            cvvDiv = Me.__BuildControldivCVV()
            parser.AddParsedSubObject(cvvDiv)
            ' divNameOnCard has no runat, so it is literal text. Only its children, divNameCard
            ' and NameOnAccount, exist as server controls.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    <div id=""divNameOnCard"" class=""info-group"">" & vbCrLf & "                                        "))
            nameCardDiv = Me.__BuildControldivNameCard()
            parser.AddParsedSubObject(nameCardDiv)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        <div class=""info-input"">" & vbCrLf & vbCrLf & "                                            "))
            nameOnAccountInput = Me.__BuildControlNameOnAccount()
            parser.AddParsedSubObject(nameOnAccountInput)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "                                        </div>" & vbCrLf & "                                        <span class=""text-danger"" id=""fullsteam-hosted-NameOnAccount-error""></span>" & vbCrLf & "                                    </div>" & vbCrLf & "                                    "))
            billingDiv = Me.__BuildControldivBilling()
            parser.AddParsedSubObject(billingDiv)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & vbCrLf & vbCrLf & "                                    "))
            postalDiv = Me.__BuildControldivPostal()
            parser.AddParsedSubObject(postalDiv)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            countryDiv = Me.__BuildControldivCountry()
            parser.AddParsedSubObject(countryDiv)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    <div style=""width: 100%; height: 10px; clear: both;"">&nbsp;</div>" & vbCrLf & "                                "))
            Return element
        End Function

        ''' <summary>
        ''' Static id "loading" is required because ErrorAMeri calls $('#loading').show() before
        ''' asking the gateway to validate.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlloading() As HtmlGenericControl
            Dim element As New HtmlGenericControl("div")
            Me.loading = element
            CType(element, IAttributeAccessor).SetAttribute("class", "loading")
            element.ID = "loading"
            element.ClientIDMode = ClientIDMode.Static
            Dim parser As IParserAccessor = element
            parser.AddParsedSubObject(New LiteralControl("Processing..."))
            Return element
        End Function

        ''' <summary>
        ''' CheckValid returns false on every path, so clicking Save never submits the form to the
        ''' server directly. When validateInput passes, CheckValid calls ErrorAMeri, which has the
        ''' gateway tokenize the entry and sends the token to FullsteamPay.aspx with $.post. A
        ''' server Click handler for this button is not reached by that path.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlbtnSubmit() As Button
            Dim element As New Button()
            Me.btnSubmit = element
            element.ApplyStyleSheetSkin(Me)
            element.Text = "Save"
            element.ID = "btnSubmit"
            element.OnClientClick = "return CheckValid()"
            CType(element, IAttributeAccessor).SetAttribute("class", "btn btn-primary")
            Return element
        End Function

        ''' <summary>
        ''' Wraps the logo, heading, trip and contact lines, divInfoCard, the loading div and the
        ''' button row in the literal fieldset. The builders are called in the order their elements
        ''' appear.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControldivCreateCC() As HtmlGenericControl
            Dim element As New HtmlGenericControl("div")
            Me.divCreateCC = element
            element.ID = "divCreateCC"
            element.ClientIDMode = ClientIDMode.Static
            CType(element, IAttributeAccessor).SetAttribute("style", "clear: both; width: 100%; margin-top: 10px; text-align: left;")
            Dim logoImage As HtmlImage
            Dim cardTypeLegend, tripIdDiv, contactNameDiv, infoCardDiv, loadingDiv As HtmlGenericControl
            Dim submitButton As Button
            Dim parser As IParserAccessor = element
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        <fieldset style=""border: hidden; margin-left: 15px; margin-top: 0px"">" & vbCrLf & "                            <div class=""logo-container"">" & vbCrLf & "                                "))
            logoImage = Me.__BuildControlcompanyLogo()
            parser.AddParsedSubObject(logoImage)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            </div>" & vbCrLf & "                            <div class=""flex-container"">" & vbCrLf & "                                <div class=""legend-container"">" & vbCrLf & "                                    "))
            cardTypeLegend = Me.__BuildControllegendCardType()
            parser.AddParsedSubObject(cardTypeLegend)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "                                </div>" & vbCrLf & "                                <div style=""clear: both; margin-top: 10px; width: 100%; float: right; padding-right: 35px"">" & vbCrLf & "                                    "))
            tripIdDiv = Me.__BuildControldivTripID()
            parser.AddParsedSubObject(tripIdDiv)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            contactNameDiv = Me.__BuildControldivContactName()
            parser.AddParsedSubObject(contactNameDiv)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                </div>" & vbCrLf & "                            </div>" & vbCrLf & "                            <div style=""clear: both; width: 100%; text-align: left;"">" & vbCrLf & "                                "))
            infoCardDiv = Me.__BuildControldivInfoCard()
            parser.AddParsedSubObject(infoCardDiv)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "                            </div>" & vbCrLf & "                            "))
            loadingDiv = Me.__BuildControlloading()
            parser.AddParsedSubObject(loadingDiv)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            <div class=""button-container"" style=""padding-bottom:15px"">" & vbCrLf & "                                "))
            submitButton = Me.__BuildControlbtnSubmit()
            parser.AddParsedSubObject(submitButton)
            ' The Cancel button is literal HTML that calls CloseWindow in the browser. It is not a
            ' server control and raises no server event.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                <button onclick=""CloseWindow();"" autopostback=""false"" class=""btn btn-secondary"">Cancel</button>" & vbCrLf & "                            </div>" & vbCrLf & vbCrLf & "                        </fieldset>" & vbCrLf & "                    "))
            Return element
        End Function

        ''' <summary>
        ''' The page's single server form. It holds four hidden server inputs, a literal hidden
        ''' input and divCreateCC, so every posted field from the page comes from inside it.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControlhostedPaymentAccountIdform() As HtmlForm
            Dim element As New HtmlForm()
            Me.hostedPaymentAccountIdform = element
            element.ID = "hostedPaymentAccountIdform"
            CType(element, IAttributeAccessor).SetAttribute("style", "width: 100%;")
            Dim paymethodSelectedHidden, paymentNameHidden, payMethodHidden, pramOkHidden As HtmlInputHidden
            Dim createCcDiv As HtmlGenericControl
            Dim parser As IParserAccessor = element
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                <div>" & vbCrLf & "                    "))
            paymethodSelectedHidden = Me.__BuildControlhdPaymethodSelected()
            parser.AddParsedSubObject(paymethodSelectedHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
            paymentNameHidden = Me.__BuildControlhdPaymentName()
            parser.AddParsedSubObject(paymentNameHidden)
            ' HostedPaymentsAccountId is literal markup with a fixed name and id. It has no server
            ' field, so CreateCC can only see it as a posted form value.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    <input type=""hidden"" id=""HostedPaymentsAccountId"" name=""HostedPaymentsAccountId"" />" & vbCrLf & "                    "))
            payMethodHidden = Me.__BuildControlhdPayMethod()
            parser.AddParsedSubObject(payMethodHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
            pramOkHidden = Me.__BuildControlhdPramOK()
            parser.AddParsedSubObject(pramOkHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
            createCcDiv = Me.__BuildControldivCreateCC()
            parser.AddParsedSubObject(createCcDiv)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "                </div>" & vbCrLf & vbCrLf & vbCrLf & vbCrLf & "            "))
            Return element
        End Function

        ''' <summary>
        ''' Bordered outer container holding the form. It becomes Controls(3), the last control
        ''' __Render__control1 writes before the trailing resource text.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Function __BuildControldivcontain() As HtmlGenericControl
            Dim element As New HtmlGenericControl("div")
            Me.divcontain = element
            element.ID = "divcontain"
            CType(element, IAttributeAccessor).SetAttribute("style", "width: 100%; border: 1px solid black; margin-top: 50px;")
            Dim paymentForm As HtmlForm
            Dim parser As IParserAccessor = element
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            paymentForm = Me.__BuildControlhostedPaymentAccountIdform()
            parser.AddParsedSubObject(paymentForm)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            Return element
        End Function

        ''' <summary>
        ''' Sets the title, then calls InitializeCulture before any control is built so the culture
        ''' settings are in place during construction. It then adds the head, divMessage,
        ''' divSuccessMessage and divcontain in that order; __Render__control1 reads them as
        ''' Controls(0) to Controls(3), so inserting another top-level control would shift those
        ''' indexes.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As createcc_aspx)
            __ctrl.Title = "GroundPay"
            Me.InitializeCulture()
            Dim head As HtmlHead = Me.__BuildControlHead1()
            Dim messageDiv, successMessageDiv, containDiv As HtmlGenericControl
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(head)
            messageDiv = Me.__BuildControldivMessage()
            parser.AddParsedSubObject(messageDiv)
            successMessageDiv = Me.__BuildControldivSuccessMessage()
            parser.AddParsedSubObject(successMessageDiv)
            containDiv = Me.__BuildControldivcontain()
            parser.AddParsedSubObject(containDiv)
            ' Literal text outside the four server controls is not in the Controls collection.
            ' Installing this delegate makes __Render__control1 write that text, instead of the
            ' default rendering, which would only emit the children.
            __ctrl.SetRenderMethodDelegate(New RenderMethod(AddressOf Me.__Render__control1))
        End Sub

        ''' <summary>
        ''' Writes the doctype and html tag, the head, the opening body and container, then each of
        ''' the three top-level divs separated by whitespace. It finishes with the resource text,
        ''' the authentication key and more resource text. The sequence follows the markup exactly.
        ''' </summary>
        Private Sub __Render__control1(ByVal __w As HtmlTextWriter, ByVal parameterContainer As Control)
            __w.Write(vbCrLf & vbCrLf & "<!DOCTYPE html>" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf)
            parameterContainer.Controls(0).RenderControl(__w)
            __w.Write(vbCrLf & "<body>" & vbCrLf & vbCrLf & "    <div class=""container"">" & vbCrLf & "        ")
            parameterContainer.Controls(1).RenderControl(__w)
            __w.Write(vbCrLf & "        ")
            parameterContainer.Controls(2).RenderControl(__w)
            __w.Write(vbCrLf & "        ")
            parameterContainer.Controls(3).RenderControl(__w)
            ' The text before and after the key is read from the string resource as UTF-8.
            ' GetAuthenticationKey is called on every render, and its result lands where the
            ' markup assigns eBalance inside the inline script.
            Me.WriteUTF8ResourceString(__w, 8619, 1444, True)
            __w.Write(GetAuthenticationKey())
            Me.WriteUTF8ResourceString(__w, 10063, 3202, True)
        End Sub

        ''' <summary>
        ''' Order matters here. SetStringResourcePointer must come before the tree is built, because
        ''' several builders create resource-based literals. Dependencies are added after the tree
        ''' exists, and ValidateInput comes last.
        ''' </summary>
        <DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            Me.SetStringResourcePointer(__stringResource, 0)
            Me.__BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
            ' ValidateInput turns on request validation, so later reads of Form, QueryString or
            ' Cookies that contain potentially dangerous markup throw
            ' HttpRequestValidationException instead of returning the value.
            Me.Request.ValidateInput()
        End Sub

        ''' <summary>
        ''' Returns a fixed integer for this page type. The Page base class uses this value when it
        ''' checks view state.
        ''' </summary>
        <DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return 967279847
        End Function

        <DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
