' Writes and reads Location rows through one shared OleDb connection and command; each row has an
' ID, a name, a population, and X and Y coordinates taken from the LOCATION value's Location
' member. Statements are built as text, with single quotes in the name doubled, and each method
' opens and closes the connection itself. GetData fills a DataSet table with query results. NewID
' proposes the next ID from the highest one stored.
Imports System.Collections

Public Class LocationData
    Private Shared Connection As OleDbConnection
    Private Shared cmd As OleDbCommand

    Public Sub New(ByVal ConnectionString As String)
        Connection = New OleDbConnection(ConnectionString)
        cmd = New OleDbCommand
        cmd.Connection = Connection
        cmd.CommandType = CommandType.Text
    End Sub
    ''' <summary>
    ''' Replaces the shared connection, for every instance, with one that has no connection string.
    ''' </summary>
    Public Sub New()
        Connection = New OleDbConnection()
        cmd = New OleDbCommand
        cmd.Connection = Connection
        cmd.CommandType = CommandType.Text
    End Sub
    Sub Clear()
        Connection.Open()
        cmd.CommandText = "DELETE FROM Location"
        cmd.ExecuteNonQuery()
        Connection.Close()
    End Sub

    Sub Add(ByVal Location As LOCATION)
        ' Doubling single quotes keeps the name inside its literal, so A'B is written as 'A''B'.
        ' The numbers are appended in their text form.
        cmd.CommandText = "INSERT INTO Location (LocationID, Name, Population, X, Y) " _
              & " VALUES  (" & Location.LocationID & ", '" & Replace(Location.Name, "'", "''") _
              & "', " & Location.Population & ", " & Location.Location.X _
              & " , " & Location.Location.Y & " )"
        Try
            Connection.Open()
            cmd.ExecuteNonQuery()
        Finally
            Connection.Close()
        End Try
    End Sub

    Sub AddRange(ByRef Collection As ArrayList)
        Try
            ' One open connection serves every insert. An error stops the loop and leaves the
            ' earlier rows stored.
            Connection.Open()
            For Each Location As LOCATION In Collection
                cmd.CommandText = "INSERT INTO Location (LocationID, Name, Population, X, Y) " _
                  & " VALUES  (" & Location.LocationID & ", '" & Replace(Location.Name, "'", "''") _
                  & "', " & Location.Population & ", " & Location.Location.X _
                  & " , " & Location.Location.Y & " )"
                cmd.ExecuteNonQuery()
            Next
        Finally
            Connection.Close()
        End Try
    End Sub
    Sub Delete(ByVal ID As Integer)
        Try
            Connection.Open()
            ' Only the Location row is removed; rows in other tables that carry this LocationID
            ' are left as they are.
            cmd.CommandText = " DELETE FROM Location " _
            & " WHERE(Location.LocationID = " & ID & ")"
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw
        Finally
            Connection.Close()
        End Try
    End Sub

    Sub GetData(ByRef DataSet As DataSet)
        GetData(DataSet, "SELECT * FROM Location ", "Location")
    End Sub

    Sub GetData(ByRef DataSet As DataSet, ByVal Query As String, Optional ByVal TableName As String = "Location")
        Dim adapter As OleDbDataAdapter
        adapter = New OleDbDataAdapter(Query, Connection)
        Connection.Open()
        adapter.Fill(DataSet, TableName)
        Connection.Close()
    End Sub

    Sub Update(ByVal Location As LOCATION)
        ' Every column but LocationID is overwritten from the value. An ID with no row changes
        ' nothing.
        cmd.CommandText = "UPDATE    Location " _
        & " SET  Name = '" & Replace(Location.Name, "'", "''") & "', Population = " & Location.Population _
        & ", X = " & Location.Location.X & " , Y = " & Location.Location.Y _
        & " WHERE  (LocationID = " & Location.LocationID & " )"
        Connection.Open()
        cmd.ExecuteNonQuery()
        Connection.Close()
    End Sub

    ReadOnly Property Count() As Integer
        Get
            Connection.Open()
            cmd.CommandText = "SELECT COUNT(*) AS cnt FROM(Location)"
            Dim result As Integer = cmd.ExecuteScalar
            Connection.Close()
            Return result
        End Get
    End Property

    Function NewID() As Integer
        Dim ID As Integer = 0
        ' Returns the highest LocationID plus one, or 0 when the table is empty and MAX yields
        ' NULL.
        cmd.CommandText = "SELECT MAX(LocationID) AS cnt FROM(Location)"
        Connection.Open()
        Dim DataReader As OleDbDataReader = cmd.ExecuteReader
        DataReader.Read()
        If Not DataReader.IsDBNull(0) Then ID = DataReader.GetInt32(0) + 1
        DataReader.Close()
        Connection.Close()
        Return ID
    End Function
End Class
