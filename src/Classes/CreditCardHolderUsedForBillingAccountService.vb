''' <summary>The cards stored for billing accounts (table CreditCardHolderUsedForBillingAccount).</summary>
Public Class CreditCardHolderUsedForBillingAccountService

    ''' <summary>
    ''' Adds a new row on every call without checking for an existing row with the same billing
    ''' account and token. A Nothing string is stored as DBNull, because CreateCommand replaces
    ''' Nothing values with DBNull.Value.
    ''' </summary>
    Public Shared Sub AddCreditCardHolderUsedForBillingAccount(sBillingAccountID As String, sConnectString As String, sNameOnCard As String, sCustomerAcct As String,
                                                               dtExpDate As Date, sStreet As String, sZip As String, iPayMethod As Integer, sToken As String,
                                                               dtTicket As Date, sInvoiceNumReq As String, sCountryCode As String)
        Functions.ExecuteNonQuery("insert into CreditCardHolderUsedForBillingAccount (BillingAccountID, AcctName, CustomerAcct, Card_ExpDt, Card_Street, Card_zip, PayMethod, Token, TicketDate, InvoiceNumReq, GroundPay_CountryCode) " &
                                  "values (@BillingAccountID, @AcctName, @CustomerAcct, @Card_ExpDt, @Card_Street, @Card_zip, @PayMethod, @Token, @TicketDate, @InvoiceNumReq, @CountryCode)",
                                  sConnectString, "@BillingAccountID", sBillingAccountID, "@AcctName", sNameOnCard, "@CustomerAcct", sCustomerAcct,
                                  "@Card_ExpDt", dtExpDate, "@Card_Street", sStreet, "@Card_zip", sZip, "@PayMethod", iPayMethod, "@Token", sToken,
                                  "@TicketDate", dtTicket, "@InvoiceNumReq", sInvoiceNumReq, "@CountryCode", sCountryCode)
    End Sub

    ''' <summary>
    ''' Looks up the card by billing account and token together, and returns Nothing when no row
    ''' matches. If several rows match, only the first row the query returns is used. This table's
    ''' key column is ID, which FromRow stores in AcctHistKey.
    ''' </summary>
    Public Shared Function GetCreditCardHolderUsedForBillingAccount(sBillingAccountID As String, sToken As String, sConnectString As String) As CustAcctHist
        Return CustAcctHist.FromRow(Functions.GetDataRow("select ID, CustomerAcct, AcctName, Card_ExpDt, Card_Street, Card_zip, PayMethod, GroundPay_CountryCode from CreditCardHolderUsedForBillingAccount where BillingAccountID = @BillingAccountID and Token = @Token",
                                                         sConnectString, "@BillingAccountID", sBillingAccountID, "@Token", sToken), "ID")
    End Function

    ''' <summary>
    ''' Changes only the name, expiry, street, zip and country; CustomerAcct, PayMethod and the
    ''' ticket fields keep their stored values. If no row has this billing account and token,
    ''' nothing changes and no error is raised, because the affected-row count is discarded.
    ''' </summary>
    Public Shared Sub UpdateCreditCardHolderUsedForBillingAccount(sBillingAccountID As String, sConnectString As String, sNameOnCard As String, dtExpDate As Date,
                                                                  sStreet As String, sZip As String, sToken As String, sCountryCode As String)
        Functions.ExecuteNonQuery("update CreditCardHolderUsedForBillingAccount set AcctName = @AcctName, Card_ExpDt = @Card_ExpDt, Card_Street = @Card_Street, Card_zip = @Card_zip, GroundPay_CountryCode = @CountryCode where BillingAccountID = @BillingAccountID and Token = @Token",
                                  sConnectString, "@AcctName", sNameOnCard, "@Card_ExpDt", dtExpDate, "@Card_Street", sStreet, "@Card_zip", sZip,
                                  "@CountryCode", sCountryCode, "@BillingAccountID", sBillingAccountID, "@Token", sToken)
    End Sub
End Class
