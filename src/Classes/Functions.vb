''' <summary>
''' Database look-ups shared by the pages. Each customer code has its own database, whose
''' connection string is kept in the LCS database named by connection string sqlConnectionStringLCS.
''' </summary>
Public Class Functions

    Public Shared Function GetConnectStringByCustCode(sCustCode As String) As String
        Return Utils.ObjectToString(ExecuteScalarQuery("select ConnectString from CustomerCodes where CustCode = @CustCode",
                                                       ConfigurationManager.ConnectionStrings("sqlConnectionStringLCS").ConnectionString, "@CustCode", sCustCode))
    End Function

    Public Shared Function GetILiveryWebServiceURL(sCustCode As String, sLCSConnectString As String) As String
        Return Utils.ObjectToString(ExecuteScalarQuery("select ILiveryWebServiceURL from CustomerCodes where CustCode = @CustCode",
                                                       sLCSConnectString, "@CustCode", sCustCode))
    End Function

    ''' <summary>The database clock.</summary>
    Public Shared Function GetDateTimeStamp(sConnectString As String) As Date
        Return CDate(ExecuteScalarQuery("select getdate()", sConnectString))
    End Function

    ''' <summary>How many hours a link lives after its ticket date (setting ExpireInHour).</summary>
    Public Shared Function GetExpireInHour(sConnectString As String) As Integer
        Return CInt(Utils.ObjectToDec(GetSetting("ExpireInHour", sConnectString)))
    End Function

    ''' <summary>The Country.Code of the customer's default country (setting DefaultCountry).</summary>
    Public Shared Function GetDefaultCountry(sConnectString As String) As String
        Return GetSetting("DefaultCountry", sConnectString)
    End Function

    ''' <summary>
    ''' Fills the list with the country names, valued by their GroundPay code. With iSelected 1,
    ''' sSelectedCode is a GroundPay code; with 0 it is a Country.Code such as the default country.
    ''' </summary>
    Public Shared Sub LoadCountryList(sConnectString As String, ddlCountry As DropDownList, sSelectedCode As String, iSelected As Integer)
        ddlCountry.Items.Clear()
        Dim table As DataTable = GetDataTable("select Code, Name, GroundPayCountry from Country order by Name", sConnectString)
        For Each row As DataRow In table.Rows
            Dim item As New ListItem(Utils.ObjectToString(row("Name")), Utils.ObjectToString(row("GroundPayCountry")))
            Dim sCode As String = Utils.ObjectToString(If(iSelected = 1, row("GroundPayCountry"), row("Code")))
            If sCode > "" AndAlso String.Equals(sCode, sSelectedCode, StringComparison.OrdinalIgnoreCase) Then
                ddlCountry.ClearSelection()
                item.Selected = True
            End If
            ddlCountry.Items.Add(item)
        Next
    End Sub

    Public Shared Function GetOwnerIDByTripID(sConnectString As String, sTripID As String) As Integer
        Return CInt(Utils.ObjectToDec(ExecuteScalarQuery("select OwnerID from Reservations where TripID = @TripID", sConnectString, "@TripID", sTripID)))
    End Function

    ''' <summary>
    ''' Runs sSQL and returns the first column of the first row, or Nothing. Parameters follow as
    ''' name and value pairs.
    ''' </summary>
    Public Shared Function ExecuteScalarQuery(sSQL As String, sConnectString As String, ParamArray parameters() As Object) As Object
        Using conn As New SqlConnection(sConnectString)
            conn.Open()
            Using cmd As SqlCommand = CreateCommand(sSQL, conn, parameters)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Friend Shared Function ExecuteNonQuery(sSQL As String, sConnectString As String, ParamArray parameters() As Object) As Integer
        Using conn As New SqlConnection(sConnectString)
            conn.Open()
            Using cmd As SqlCommand = CreateCommand(sSQL, conn, parameters)
                Return cmd.ExecuteNonQuery()
            End Using
        End Using
    End Function

    Friend Shared Function GetDataTable(sSQL As String, sConnectString As String, ParamArray parameters() As Object) As DataTable
        Dim table As New DataTable()
        Using conn As New SqlConnection(sConnectString)
            conn.Open()
            Using cmd As SqlCommand = CreateCommand(sSQL, conn, parameters)
                Using adapter As New SqlDataAdapter(cmd)
                    adapter.Fill(table)
                End Using
            End Using
        End Using
        Return table
    End Function

    ''' <summary>The first row that sSQL returns, or Nothing.</summary>
    Friend Shared Function GetDataRow(sSQL As String, sConnectString As String, ParamArray parameters() As Object) As DataRow
        Dim table As DataTable = GetDataTable(sSQL, sConnectString, parameters)
        Return If(table.Rows.Count > 0, table.Rows(0), Nothing)
    End Function

    Private Shared Function CreateCommand(sSQL As String, conn As SqlConnection, parameters() As Object) As SqlCommand
        Dim cmd As New SqlCommand(sSQL, conn)
        For i As Integer = 0 To parameters.Length - 2 Step 2
            cmd.Parameters.AddWithValue(CStr(parameters(i)), If(parameters(i + 1), DBNull.Value))
        Next
        Return cmd
    End Function

    Private Shared Function GetSetting(sName As String, sConnectString As String) As String
        Return Utils.ObjectToString(ExecuteScalarQuery("select Value from Settings where Name = @Name", sConnectString, "@Name", sName))
    End Function
End Class
