''' <summary>A stored card of a customer, a company or a billing account.</summary>
Public Class CustAcctHist
    ''' <summary>
    ''' Filled from the key column the caller names: AcctHistKey for CustAcctHist rows and ID for
    ''' CreditCardHolderUsedForBillingAccount rows.
    ''' </summary>
    Public AcctHistKey As Integer
    Public CustomerAcct As String = ""
    Public AcctName As String = ""
    ''' <summary>
    ''' Date.MinValue when the stored expiry is null.
    ''' </summary>
    Public Card_ExpDt As Date
    Public Card_Street As String = ""
    Public Card_zip As String = ""
    ''' <summary>
    ''' 0 when the stored value is null or not numeric.
    ''' </summary>
    Public PayMethod As Integer
    Public GroundPay_CountryCode As String = ""

    ''' <summary>
    ''' Maps one result row to a card. A Nothing row, which GetDataRow returns when no row matched,
    ''' gives Nothing. The row must have all seven card columns and the named key column, or the
    ''' DataRow indexer throws.
    ''' </summary>
    Friend Shared Function FromRow(row As DataRow, sKeyColumn As String) As CustAcctHist
        If row Is Nothing Then
            Return Nothing
        End If
        Dim hist As New CustAcctHist()
        ' ObjectToDec turns a null or non-numeric key into 0 before CInt, so a missing key reads
        ' as 0 instead of failing.
        hist.AcctHistKey = CInt(Utils.ObjectToDec(row(sKeyColumn)))
        hist.CustomerAcct = Utils.ObjectToString(row("CustomerAcct"))
        hist.AcctName = Utils.ObjectToString(row("AcctName"))
        ' Checked for DBNull first because CDate cannot convert DBNull.
        hist.Card_ExpDt = If(IsDBNull(row("Card_ExpDt")), Date.MinValue, CDate(row("Card_ExpDt")))
        hist.Card_Street = Utils.ObjectToString(row("Card_Street"))
        hist.Card_zip = Utils.ObjectToString(row("Card_zip"))
        hist.PayMethod = CInt(Utils.ObjectToDec(row("PayMethod")))
        hist.GroundPay_CountryCode = Utils.ObjectToString(row("GroundPay_CountryCode"))
        Return hist
    End Function
End Class

''' <summary>The card history of customers and companies (table CustAcctHist).</summary>
Public Class CustAcctHistService
    ''' <summary>
    ''' Both getters use this so they return the same columns. It ends with the table name and no
    ''' space, so each appended where clause must start with a space.
    ''' </summary>
    Private Const SelectColumns As String = "select AcctHistKey, CustomerAcct, AcctName, Card_ExpDt, Card_Street, Card_zip, PayMethod, GroundPay_CountryCode from CustAcctHist"

    ''' <summary>
    ''' Stores both the customer and the company on the row, so the card can be found later by
    ''' either one together with the token.
    ''' </summary>
    Public Shared Sub AddAcctHist(sTripID As String, sCustomerID As String, sConnectString As String, sNameOnCard As String, sCustomerAcct As String, dtExpDate As Date,
                                  sStreet As String, sZip As String, iPayMethod As Integer, sToken As String, dtTicket As Date, sInvoiceNumReq As String,
                                  sCompany As String, sCountryCode As String)
        Functions.ExecuteNonQuery("insert into CustAcctHist (TripID, CustomerID, AcctName, CustomerAcct, Card_ExpDt, Card_Street, Card_zip, PayMethod, Token, TicketDate, InvoiceNumReq, Company, GroundPay_CountryCode) " &
                                  "values (@TripID, @CustomerID, @AcctName, @CustomerAcct, @Card_ExpDt, @Card_Street, @Card_zip, @PayMethod, @Token, @TicketDate, @InvoiceNumReq, @Company, @CountryCode)",
                                  sConnectString, "@TripID", sTripID, "@CustomerID", sCustomerID, "@AcctName", sNameOnCard, "@CustomerAcct", sCustomerAcct,
                                  "@Card_ExpDt", dtExpDate, "@Card_Street", sStreet, "@Card_zip", sZip, "@PayMethod", iPayMethod, "@Token", sToken,
                                  "@TicketDate", dtTicket, "@InvoiceNumReq", sInvoiceNumReq, "@Company", sCompany, "@CountryCode", sCountryCode)
    End Sub

    Public Shared Function GetCustAcctHist(sCustomerID As String, sToken As String, sConnectString As String) As CustAcctHist
        Return CustAcctHist.FromRow(Functions.GetDataRow(SelectColumns & " where CustomerID = @CustomerID and Token = @Token",
                                                         sConnectString, "@CustomerID", sCustomerID, "@Token", sToken), "AcctHistKey")
    End Function

    ''' <summary>
    ''' Works like GetCustAcctHist but matches on Company. It returns Nothing when no row matches
    ''' and the first row when several do.
    ''' </summary>
    Public Shared Function GetCustAcctHistByCompany(sCompany As String, sToken As String, sConnectString As String) As CustAcctHist
        Return CustAcctHist.FromRow(Functions.GetDataRow(SelectColumns & " where Company = @Company and Token = @Token",
                                                         sConnectString, "@Company", sCompany, "@Token", sToken), "AcctHistKey")
    End Function

    ''' <summary>
    ''' Matches on AcctHistKey alone, not on a token, so the key must come from an earlier lookup.
    ''' CustomerAcct, PayMethod and Token keep their stored values.
    ''' </summary>
    Public Shared Sub UpdateAcctHist(sAcctHistKey As String, sConnectString As String, sNameOnCard As String, dtExpDate As Date, sStreet As String, sZip As String, sCountryCode As String)
        Functions.ExecuteNonQuery("update CustAcctHist set AcctName = @AcctName, Card_ExpDt = @Card_ExpDt, Card_Street = @Card_Street, Card_zip = @Card_zip, GroundPay_CountryCode = @CountryCode where AcctHistKey = @AcctHistKey",
                                  sConnectString, "@AcctName", sNameOnCard, "@Card_ExpDt", dtExpDate, "@Card_Street", sStreet, "@Card_zip", sZip,
                                  "@CountryCode", sCountryCode, "@AcctHistKey", sAcctHistKey)
    End Sub
End Class
