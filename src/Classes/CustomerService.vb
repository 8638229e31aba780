''' <summary>
''' Reads single fields of one customer row by customer id, and each call opens its own connection
''' through Functions. An unknown id or a null column gives "" instead of an error, because every
''' value passes through Utils.ObjectToString. Customer carries only Country, and GetCustomerByID
''' returns a new Customer even when no row matches.
''' </summary>
Public Class Customer
    Public Country As String
End Class

Public Class CustomerService

    Public Shared Function GetContactNameByCustomerID(sCustomerID As String, sConnectString As String) As String
        Return Utils.ObjectToString(Functions.ExecuteScalarQuery("select ContactName from customer where customerid = @customerid",
                                                                 sConnectString, "@customerid", sCustomerID))
    End Function

    ''' <summary>First and last name joined by a space.</summary>
    Public Shared Function GetNameByCustomerID(sCustomerID As String, sConnectString As String) As String
        Dim row As DataRow = Functions.GetDataRow("select first_name, last_name from customer where customerid = @customerid",
                                                  sConnectString, "@customerid", sCustomerID)
        If row Is Nothing Then
            Return ""
        End If
        ' Trim removes the joining space when one name is empty, so a first name with a null last
        ' name gives the first name alone.
        Return Trim(Utils.ObjectToString(row("first_name")) & " " & Utils.ObjectToString(row("last_name")))
    End Function

    Public Shared Function GetCustomerByID(sCustomerID As String, sConnectString As String) As Customer
        Dim customer As New Customer()
        customer.Country = Utils.ObjectToString(Functions.ExecuteScalarQuery("select country from customer where customerid = @customerid",
                                                                             sConnectString, "@customerid", sCustomerID))
        Return customer
    End Function
End Class
