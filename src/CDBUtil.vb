Namespace POSMySQL.POSControl

    ''' <summary>
    ''' Data access of the back office on MySQL/MariaDB, through the connection string "POS" of Web.config.
    ''' </summary>
    Public Class CDBUtil

        ''' <summary>
        ''' Returns a connection to the database. It is left closed: List and sqlExecute open it for
        ''' each statement and close it again, so a page that never closes it holds no connection.
        ''' </summary>
        Public Function EstablishConnection() As MySqlConnection
            Return New MySqlConnection(ConfigurationManager.ConnectionStrings("POS").ConnectionString)
        End Function

        ''' <summary>
        ''' Runs a statement and returns its rows (an empty table for a statement that returns none).
        ''' </summary>
        Public Function List(ByVal sql As String, ByVal objCnn As MySqlConnection) As DataTable
            Dim objDTB As New DataTable
            Dim objAdapter As New MySqlDataAdapter(sql, objCnn)
            objAdapter.Fill(objDTB)
            Return objDTB
        End Function

        Public Sub sqlExecute(ByVal sql As String, ByVal objCnn As MySqlConnection)
            objCnn.Open()
            Try
                Dim objCmd As New MySqlCommand(sql, objCnn)
                objCmd.ExecuteNonQuery()
            Finally
                objCnn.Close()
            End Try
        End Sub
    End Class
End Namespace
