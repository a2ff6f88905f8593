
''' <summary>
''' Gathers database work behind one object: the constructor passes one connection string to four
''' table helpers exposed as public fields, and the class itself runs bulk deletes and ad-hoc
''' queries. Its connection and command are Shared, so every instance uses the ones from the latest
''' constructor call. Each method opens the connection itself and closes it in a Finally, so none
''' expects it to be open beforehand.
''' </summary>
Public Class DatabaseAccess
    Private Shared Connection As OleDbConnection
    Private Shared cmd As OleDbCommand
    Public Location As LocationData
    Public Link As LinkData
    Public Element As ElementData
    Public Lightpath As LightpathData

    Public Sub New(ByVal ConnectionString As String)
        Connection = New OleDbConnection(ConnectionString)
        cmd = New OleDbCommand
        cmd.Connection = Connection
        cmd.CommandType = CommandType.Text
        Location = New LocationData(ConnectionString)
        Link = New LinkData(ConnectionString)
        Element = New ElementData(ConnectionString)
        Lightpath = New LightpathData(ConnectionString)
    End Sub

    Sub ClearAllData()
        Try
            Connection.Open()
            ' Tables are emptied from Placement and Path down to Location, so rows that refer to
            ' others go before the rows they refer to. No transaction wraps the six statements, so
            ' a failure part way leaves the earlier tables already empty.
            cmd.CommandText = "DELETE FROM Placement"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "DELETE FROM Path"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "DELETE FROM Lightpath"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "DELETE FROM Link"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "DELETE FROM Element"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "DELETE FROM Location"
            cmd.ExecuteNonQuery()
        Finally
            Connection.Close()
        End Try
    End Sub

    Sub ClearLightpaths()
        Try
            Connection.Open()
            cmd.CommandText = "DELETE FROM Path"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "DELETE FROM Lightpath"
            cmd.ExecuteNonQuery()
        Finally
            Connection.Close()
        End Try
    End Sub

    Public Sub GetData(ByRef DataSet As DataSet, ByVal Query As String, Optional ByVal TableName As String = "Table")
        Try
            Dim adapter As OleDbDataAdapter
            adapter = New OleDbDataAdapter(Query, Connection)
            Connection.Open()
            ' Fill adds rows to any table already named TableName instead of replacing it, so
            ' repeated calls with one name collect their results together.
            adapter.Fill(DataSet, TableName)
        Catch ex As Exception
            Throw ex
        Finally
            Connection.Close()
        End Try
    End Sub

    Public Function GetValue(ByVal Query As String) As Integer
        Try
            Connection.Open()
            cmd.CommandText = Query
            ' A query returning no rows gives Nothing, which becomes 0 on the conversion to
            ' Integer.
            Return cmd.ExecuteScalar
        Catch ex As Exception
            Throw ex
        Finally
            Connection.Close()
        End Try
    End Function
End Class
