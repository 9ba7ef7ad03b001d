Imports System.Configuration
Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl
    ''' <summary>
    ''' Opens MySQL connections from the "POS" connection string and runs parameterized queries into
    ''' DataTables. EstablishConnection returns the connection already open, and closing it is left
    ''' to the caller.
    ''' </summary>
    Public Class CDBUtil

        'An open connection to the database that Web.config names
        Public Function EstablishConnection() As MySqlConnection
            Dim objCnn As New MySqlConnection(ConfigurationManager.ConnectionStrings("POS").ConnectionString)
            objCnn.Open()
            Return objCnn
        End Function

        'Runs a query that takes its values as @p0, @p1, ...
        Public Function List(ByVal strSQL As String, ByVal objCnn As MySqlConnection, ByVal ParamArray values() As Object) As DataTable
            Dim objCmd As New MySqlCommand(strSQL, objCnn)
            For idx As Integer = 0 To values.Length - 1
                ' The index of each value becomes its name, so the SQL must number its
                ' placeholders from @p0 in the order the values are passed.
                objCmd.Parameters.AddWithValue("@p" & idx, values(idx))
            Next
            Dim dtTable As New DataTable
            ' Fill copies the whole result into the new table. Only the adapter is disposed here;
            ' the connection stays as the caller gave it.
            Using objAdapter As New MySqlDataAdapter(objCmd)
                objAdapter.Fill(dtTable)
            End Using
            Return dtTable
        End Function

    End Class
End Namespace
