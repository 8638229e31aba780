''' <summary>
''' The card requests sent by mail (table iDataCustomerReq) and the card data kept beside a trip
''' (table ResDetailExtension).
''' </summary>
Public Class ResdetailExtensionService

    ''' <summary>
    ''' The request's status: 0 open, 1 card stored, 4 closed by the office; an unknown request
    ''' number is 0.
    ''' </summary>
    Public Shared Function CheckiDataCustomerReq(sInvoiceNumReq As String, sConnectString As String, dtTicket As Date) As Integer
        Return CInt(Utils.ObjectToDec(Functions.ExecuteScalarQuery("select Status from iDataCustomerReq where InvoiceNumReq = @InvoiceNumReq",
                                                                   sConnectString, "@InvoiceNumReq", sInvoiceNumReq)))
    End Function

    ''' <summary>Marks the request handled (status 1).</summary>
    Public Shared Sub UpdateiDataCustomer(sInvoiceNumReq As String, sConnectString As String)
        Functions.ExecuteNonQuery("update iDataCustomerReq set Status = 1, HandledDate = getdate() where InvoiceNumReq = @InvoiceNumReq",
                                  sConnectString, "@InvoiceNumReq", sInvoiceNumReq)
    End Sub

    ''' <summary>Keeps the card token and country with the trip and marks its card as added from the mail.</summary>
    Public Shared Sub updateEncryptedCCDataResdetailExtensionbytripID(sTripID As String, sCardToken As String, sCountryCode As String, sConnectString As String)
        Dim iRows As Integer = Functions.ExecuteNonQuery("update ResDetailExtension set EncryptedCCData = @EncryptedCCData, GroundPay_CountryCode = @CountryCode, AddCardFromMail = '1' where TripID = @TripID",
                                                         sConnectString, "@EncryptedCCData", sCardToken, "@CountryCode", sCountryCode, "@TripID", sTripID)
        If iRows = 0 Then
            Functions.ExecuteNonQuery("insert into ResDetailExtension (TripID, EncryptedCCData, GroundPay_CountryCode, AddCardFromMail) values (@TripID, @EncryptedCCData, @CountryCode, '1')",
                                      sConnectString, "@TripID", sTripID, "@EncryptedCCData", sCardToken, "@CountryCode", sCountryCode)
        End If
    End Sub

    ''' <summary>"1" once a card for the trip came in from a mailed link, else "".</summary>
    Public Shared Function GetAddCardFromMailbyTripID(sTripID As String, sConnectString As String) As String
        Return Utils.ObjectToString(Functions.ExecuteScalarQuery("select AddCardFromMail from ResDetailExtension where TripID = @TripID",
                                                                 sConnectString, "@TripID", sTripID))
    End Function
End Class
