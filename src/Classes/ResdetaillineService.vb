''' <summary>The card fields of one line of a trip.</summary>
Public Class ResDetailLine
    ''' <summary>
    ''' Date.MinValue when the stored pick-up date is null; Card_ExpDt works the same way.
    ''' </summary>
    Public PickUpDate As Date
    Public CustomerAcct As String = ""
    Public AcctName As String = ""
    Public Card_ExpDt As Date
    Public Card_Street As String = ""
    Public Card_Zip As String = ""
End Class

Public Class ResdetaillineService

    ''' <summary>The trip's line iLineNo, or Nothing when there is none.</summary>
    Public Shared Function GetTripByID(sTripID As String, sConnectString As String, iLineNo As Integer) As ResDetailLine
        ' Filters on trip and line number together; if several rows match, only the first row the
        ' query returns is read.
        Dim row As DataRow = Functions.GetDataRow("select PickUpDate, CustomerAcct, AcctName, Card_ExpDt, Card_Street, Card_Zip from ResDetailLine where TripID = @TripID and LineNo = @LineNo",
                                                  sConnectString, "@TripID", sTripID, "@LineNo", iLineNo)
        If row Is Nothing Then
            Return Nothing
        End If
        Dim line As New ResDetailLine()
        ' Checked for DBNull first because CDate cannot convert DBNull. The string fields go
        ' through ObjectToString, which gives "" for null.
        line.PickUpDate = If(IsDBNull(row("PickUpDate")), Date.MinValue, CDate(row("PickUpDate")))
        line.CustomerAcct = Utils.ObjectToString(row("CustomerAcct"))
        line.AcctName = Utils.ObjectToString(row("AcctName"))
        line.Card_ExpDt = If(IsDBNull(row("Card_ExpDt")), Date.MinValue, CDate(row("Card_ExpDt")))
        line.Card_Street = Utils.ObjectToString(row("Card_Street"))
        line.Card_Zip = Utils.ObjectToString(row("Card_Zip"))
        Return line
    End Function

    ''' <summary>
    ''' The where clause uses TripID only, so every line of the trip gets the same card data, unlike
    ''' GetTripByID, which reads a single line. PayMethod is written here, but ResDetailLine does
    ''' not read it back.
    ''' </summary>
    Public Shared Sub UpdateCCInfo(sTripID As String, sNameOnCard As String, sCustomerAcct As String, dtExpDate As Date, sStreet As String, sZip As String, iPayMethod As Integer, sConnectString As String)
        Functions.ExecuteNonQuery("update ResDetailLine set AcctName = @AcctName, CustomerAcct = @CustomerAcct, Card_ExpDt = @Card_ExpDt, Card_Street = @Card_Street, Card_Zip = @Card_Zip, PayMethod = @PayMethod where TripID = @TripID",
                                  sConnectString, "@AcctName", sNameOnCard, "@CustomerAcct", sCustomerAcct, "@Card_ExpDt", dtExpDate, "@Card_Street", sStreet,
                                  "@Card_Zip", sZip, "@PayMethod", iPayMethod, "@TripID", sTripID)
    End Sub
End Class
