Imports System.Configuration
Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl

    ' The project's data access: each call opens the connection it is given and closes it again.
    Public Class CDBUtil

        Public Function EstablishConnection() As MySqlConnection
            Return New MySqlConnection(ConfigurationManager.ConnectionStrings("POSMySQL").ConnectionString)
        End Function

        Public Function List(ByVal strSQL As String, ByVal objCnn As MySqlConnection) As DataTable
            Dim dtResult As New DataTable()
            ' Fill opens a closed connection and closes it again.
            Dim objAdapter As New MySqlDataAdapter(strSQL, objCnn)
            objAdapter.Fill(dtResult)
            Return dtResult
        End Function

        Public Sub sqlExecute(ByVal strSQL As String, ByVal objCnn As MySqlConnection, ByVal ParamArray objParams As MySqlParameter())
            Dim objCmd As New MySqlCommand(strSQL, objCnn)
            objCmd.Parameters.AddRange(objParams)
            objCnn.Open()
            Try
                objCmd.ExecuteNonQuery()
            Finally
                objCnn.Close()
            End Try
        End Sub

    End Class

End Namespace
