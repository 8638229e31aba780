''' <summary>One test a job, through the pages as the started site serves them.</summary>
<TestFixture>
Public Class JobTests

    ''' <summary>
    ''' Loads the link's page first so its hidden fields go back as the site rendered them, then
    ''' overrides the card and billing fields and posts the form to the same link. A real account id
    ''' comes from Site.RegisterCard, and any other string serves to test a decline.
    ''' </summary>
    Private Shared Function PostCard(sLink As String, sAccountId As String, sStreet As String) As Site
        Dim form As Dictionary(Of String, String) = Site.Open(sLink).Form()
        form("HostedPaymentsAccountId") = sAccountId
        form("txtCardBilling") = sStreet
        form("Zip") = "02110"
        form("NameOnAccount") = "Jane Card"
        form("hdPayMethod") = "0"
        Return Site.Open(sLink, form)
    End Function

    <Test>
    Public Sub CreateCC_Link_FillsThePageOrEndsOnResult()
        ' Site.Link puts the current time after the first three fields, so this link is fresh. The
        ' tests below query 5002 as a TripID and 1002 as a customer id.
        Dim page As Site = Site.Open(Site.Link("CreateCC", "5002", "1002", "LIMO1", "REQ-101"))
        StringAssert.Contains("5002", page.Body)
        StringAssert.Contains("Maria Lopez", page.Body)
        StringAssert.Contains("<option selected=""selected"" value=""USA"">United States</option>", page.Body)
        ' Built by hand in the same layout Site.Link produces, but with a time 49 hours old, so
        ' only the age differs and the page is expected to redirect with code 0.
        Dim expired As String = "CreateCC.aspx?Info=" & ProjectTools.Encrypt("5002[[!]]1002[[!]]LIMO1[[!]]" & DateTime.Now.AddHours(-49).ToString("yyyy-MM-dd HH:mm:ss") & "[[!]]REQ-101")
        Assert.AreEqual(0, Site.Open(expired).ResultCode())
        ' A value that cannot be decrypted and a missing Info both expect the same code 0 as an
        ' expired link.
        Assert.AreEqual(0, Site.Open("CreateCC.aspx?Info=not-a-link").ResultCode())
        Assert.AreEqual(0, Site.Open("CreateCC.aspx").ResultCode())
        ' Same trip, customer and company, but request ids REQ-200 and REQ-400 expect codes 2 and
        ' 3, so these outcomes are tied to the request id.
        Assert.AreEqual(2, Site.Open(Site.Link("CreateCC", "5002", "1002", "LIMO1", "REQ-200")).ResultCode())
        Assert.AreEqual(3, Site.Open(Site.Link("CreateCC", "5002", "1002", "LIMO1", "REQ-400")).ResultCode())
    End Sub

    <Test>
    Public Sub CreateCC_HostedCard_IsStoredForTheLinkType()
        ' On success the card is stored masked as first four, XXX, last four: 5555555555554444
        ' becomes 5555XXX4444.
        Dim page As Site = PostCard(Site.Link("CreateCC", "5003", "1001", "LIMO1", "REQ-B1"), Site.RegisterCard("5555555555554444"), "5 Elm St")
        Assert.AreEqual(1, page.ResultCode())
        Assert.AreEqual("5555XXX4444", Site.Query("select CustomerAcct from ResDetailLine where TripID = 5003"))
        Assert.AreEqual("Client Submitted Card", Site.Query("select FromData from EventLog where TripID = '5003'"))
        ' MasterCard is stored as PayMethod 2, the same code GetPaymentMethodByCardType gives in
        ' RuleTests. The Amex card further down gets 1.
        Assert.AreEqual(2, CInt(Site.Query("select PayMethod from CustAcctHist where TripID = '5003'")))

        ' Empty trip and customer plus two extra fields make a billing-account link. Link still
        ' puts the time at index 3, so the fields become "", "", LIMO1, time, REQ-B2, 2, BA-200.
        page = PostCard(Site.Link("CreateCC", "", "", "LIMO1", "REQ-B2", "2", "BA-200"), Site.RegisterCard("378282246310005"), "1 Ledger Way")
        Assert.AreEqual(1, page.ResultCode())
        Assert.AreEqual(1, CInt(Site.Query("select PayMethod from CreditCardHolderUsedForBillingAccount where BillingAccountID = 'BA-200'")))

        ' 999999 was never registered, so a decline is expected. The REQ-B3 link is reused because
        ' neither of these posts stores a card.
        page = PostCard(Site.Link("CreateCC", "5002", "1002", "LIMO1", "REQ-B3"), "999999", "5 Elm St")
        StringAssert.Contains("declined", page.Body)
        page = PostCard(Site.Link("CreateCC", "5002", "1002", "LIMO1", "REQ-B3"), Site.RegisterCard("4111111111111111"), "")
        StringAssert.Contains("are required", page.Body)
        ' Neither failed post for trip 5002 may leave a CustAcctHist row.
        Assert.AreEqual(0, CInt(Site.Query("select count(*) from CustAcctHist where TripID = '5002'")))
    End Sub

    <Test>
    Public Sub AuthenticationKey_IsRenderedOrMinus9999()
        ' A valid CreateCC or InvoicePayment link renders eBalance as 32 lowercase hex characters,
        ' and InvoicePayment without Info renders -9999.
        StringAssert.IsMatch("eBalance = ""[0-9a-f]{32}""", Site.Open(Site.Link("CreateCC", "5001", "1001", "LIMO1", "REQ-C1")).Body)
        StringAssert.IsMatch("eBalance = ""[0-9a-f]{32}""", Site.Open(Site.Link("InvoicePayment", "5001", "1001", "LIMO1")).Body)
        StringAssert.Contains("eBalance = ""-9999""", Site.Open("InvoicePayment.aspx").Body)
    End Sub

    <Test>
    Public Sub UpdateCC_Link_ShowsTheStoredCard()
        ' UpdateCC links carry company, a kind, an owner and a token, with no time added. Kind 1
        ' goes with customer 1001, 2 with billing account BA-100 and 3 with Acme Corp.
        Dim page As Site = Site.Open(Site.Link("UpdateCC", "LIMO1", "1", "1001", "4111seedtoken1111"))
        ' The stored token is shown masked, and the card image follows its brand.
        StringAssert.Contains("4111XXX1111", page.Body)
        StringAssert.Contains("Image/visa_new.svg", page.Body)
        StringAssert.Contains("<option selected=""selected"" value=""05"">05</option>", page.Body)
        page = Site.Open(Site.Link("UpdateCC", "LIMO1", "3", "Acme Corp", "5555seedtoken4444"))
        StringAssert.Contains("9 Dock Rd", page.Body)
        page = Site.Open(Site.Link("UpdateCC", "LIMO1", "2", "BA-100", "3782seedtoken0005"))
        StringAssert.Contains("<option selected=""selected"" value=""CAN"">Canada</option>", page.Body)
        ' A token with no stored card expects code 0.
        Assert.AreEqual(0, Site.Open(Site.Link("UpdateCC", "LIMO1", "1", "1001", "no-such-token")).ResultCode())
        Assert.AreEqual(0, Site.Open("UpdateCC.aspx").ResultCode())
    End Sub

    <Test>
    Public Sub UpdateCC_Submit_UpdatesTheRecord()
        Dim sLink As String = Site.Link("UpdateCC", "LIMO1", "2", "BA-100", "3782seedtoken0005")
        ' Starting from the rendered form posts the stored values back unchanged, apart from the
        ' three fields set here.
        Dim form As Dictionary(Of String, String) = Site.Open(sLink).Form()
        form("ddlHostedExpirationMonth") = "02"
        form("ddlHostedExpirationYear") = "2028"
        form("txtCardBilling") = "2 Ledger Way"
        ' Code 4 is the "has been updated" result, as the Result test checks.
        Assert.AreEqual(4, Site.Open(sLink, form).ResultCode())
        ' Month 02 of 2028 is stored as the last day of that month, 29 February, because 2028 is a
        ' leap year.
        Assert.AreEqual(#2/29/2028#, CDate(Site.Query("select Card_ExpDt from CreditCardHolderUsedForBillingAccount where BillingAccountID = 'BA-100'")))
        ' Blanking the name on the same form must be refused with the required-fields message.
        form("NameOnAccount") = ""
        StringAssert.Contains("are required", Site.Open(sLink, form).Body)
    End Sub

    <Test>
    Public Sub InvoicePayment_Link_ShowsTheInvoice()
        Dim page As Site = Site.Open(Site.Link("InvoicePayment", "5002", "1002", "LIMO1"))
        ' The total is printed with the dollar sign after the amount.
        StringAssert.Contains("Total: 89.99$", page.Body)
        StringAssert.Contains("Invoice: #5002", page.Body)
        StringAssert.Contains("Toronto,ON,M5V1K4", page.Body)
        ' Clears the company of customer 1001 directly in the database before opening its invoice,
        ' which is then expected to show the New York address.
        Site.Query("update customer set company = null where customerid = 1001")
        StringAssert.Contains("New York,NY,10001", Site.Open(Site.Link("InvoicePayment", "5001", "1001", "LIMO1")).Body)
        ' InvoicePayment links have only four fields and no request id. A time three days old
        ' expects code 0.
        Dim expired As String = "InvoicePayment.aspx?Info=" & ProjectTools.Encrypt("5002[[!]]1002[[!]]LIMO1[[!]]" & DateTime.Now.AddDays(-3).ToString("yyyy-MM-dd HH:mm:ss"))
        Assert.AreEqual(0, Site.Open(expired).ResultCode())
        ' With no Info at all, the message is expected in the page body itself.
        StringAssert.Contains("Your Link Is Invalid!.", Site.Open("InvoicePayment.aspx").Body)
    End Sub

    <Test>
    Public Sub InvoicePayment_Charge_LogsTheCardChanges()
        Dim sLink As String = Site.Link("InvoicePayment", "5002", "1002", "LIMO1")
        Dim form As Dictionary(Of String, String) = Site.Open(sLink).Form()
        ' Discover test number. The event log is expected to record the new account masked to
        ' seven X and the last four, as HideCardNumber does in RuleTests.
        form("HostedPaymentsAccountId") = Site.RegisterCard("6011111111111117")
        form("txtCardBilling") = "400 King St"
        form("Zip") = "M5V1K4"
        form("NameOnAccount") = "Maria Lopez"
        StringAssert.Contains("Your credit card has already been added.", Site.Open(sLink, form).Body)
        StringAssert.Contains("CustomerAcct = XXXXXXX1117", CStr(Site.Query("select ToData from EventLog where TripID = '5002' and Category = 'Update Paymethod'")))
    End Sub

    <Test>
    Public Sub Result_ShowsTheMessageForEachCode()
        Dim messages As New List(Of String)
        ' The Result value is company, code and three more fields, separated by a single [!].
        ' ResultCode reads the second of these fields.
        For Each iCode In {0, 1, 2, 3, 4, 5, 6}
            messages.Add(Site.Open("Result.aspx?result=" & ProjectTools.Encrypt($"LIMO1[!]{iCode}[!]0[!][!]")).Body)
        Next
        StringAssert.Contains("invalid or has expired", messages(0))
        StringAssert.Contains("has been updated", messages(4))
        ' The seven codes must produce seven different pages.
        Assert.AreEqual(7, messages.Distinct().Count())
    End Sub
End Class
