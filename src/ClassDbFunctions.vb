''' <summary>
''' The database helper of the BLLs: PostgreSQL through Npgsql, with the connection string
''' "EMR" from the configuration. Values are passed as parameters @p0, @p1, ... in their order.
''' </summary>
Public Class ClassDbFunctions

    Private ReadOnly Property ConnectionString As String
        Get
            Return System.Configuration.ConfigurationManager.ConnectionStrings("EMR").ConnectionString
        End Get
    End Property

    Public Function GetDataTable(ByVal sSql As String, ByVal ParamArray aValues() As Object) As DataTable
        Dim dTb As New DataTable
        Using oConn As New Npgsql.NpgsqlConnection(ConnectionString), oAdapter As New Npgsql.NpgsqlDataAdapter(CreateCommand(oConn, sSql, aValues))
            oAdapter.Fill(dTb)
        End Using
        Return dTb
    End Function

    Public Function ExecuteNonQuery(ByVal sSql As String, ByVal ParamArray aValues() As Object) As Integer
        Using oConn As New Npgsql.NpgsqlConnection(ConnectionString)
            oConn.Open()
            Return CreateCommand(oConn, sSql, aValues).ExecuteNonQuery()
        End Using
    End Function

    Private Function CreateCommand(ByVal oConn As Npgsql.NpgsqlConnection, ByVal sSql As String, ByVal aValues() As Object) As Npgsql.NpgsqlCommand
        Dim oCmd As New Npgsql.NpgsqlCommand(sSql, oConn)
        For nIndex As Integer = 0 To aValues.Length - 1
            oCmd.Parameters.AddWithValue("p" & nIndex, If(aValues(nIndex), DBNull.Value))
        Next
        Return oCmd
    End Function

End Class
