' Keeps the Link table in step with the program's LINK values over one shared OleDb connection and
' command; each row joins a source and a destination ID with a weight. Writes build SQL text with
' String.Format, reads go through a data reader or a DataAdapter, and each method opens and closes
' the connection on its own. GetLinkID finds the link between two IDs regardless of direction.
' NewID gives the next number above the highest stored ID.
Imports System.Collections
Imports System.Math

Public Class LinkData
    Private Shared Connection As OleDbConnection
    Private Shared cmd As OleDbCommand

    Public Sub New(ByVal ConnectionString As String)
        Connection = New OleDbConnection(ConnectionString)
        cmd = New OleDbCommand
        cmd.Connection = Connection
        cmd.CommandType = CommandType.Text
    End Sub
    ''' <summary>
    ''' Replaces the shared connection, for all instances, with one that has no connection string.
    ''' </summary>
    Public Sub New()
        Connection = New OleDbConnection()
        cmd = New OleDbCommand
        cmd.Connection = Connection
        cmd.CommandType = CommandType.Text
    End Sub

    Sub Clear()
        Connection.Open()
        cmd.CommandText = "DELETE FROM Link"
        cmd.ExecuteNonQuery()
        Connection.Close()
    End Sub
    Sub Add(ByVal Link As LINK)
        ' The weight is always written as 1 here, whatever Link.Weight holds, as it is in
        ' AddRange. Update is the only method that stores a given weight.
        cmd.CommandText = String.Format("INSERT INTO Link " _
                                        & " (ID, SrcID, DestID, Weight) " _
                                        & " VALUES ({0}, {1}, {2}, {3})", Link.ID, Link.Source, Link.Destination, 1)
        Try
            Connection.Open()
            cmd.ExecuteNonQuery()
        Finally
            Connection.Close()
        End Try
    End Sub

    Sub AddRange(ByRef Collection As ArrayList)
        Try
            Connection.Open()
            For Each Link As LINK In Collection
                cmd.CommandText = String.Format("INSERT INTO Link " _
                                                & " (ID, SrcID, DestID, Weight) " _
                                                & " VALUES ({0}, {1}, {2}, {3})", Link.ID, Link.Source, Link.Destination, 1)
                cmd.ExecuteNonQuery()
            Next
        Finally
            Connection.Close()
        End Try
    End Sub

    Sub Delete(ByVal ID As Integer)
        Try
            Connection.Open()
            cmd.CommandText = " DELETE FROM Link " _
            & " WHERE(Link.ID = " & ID & ")"
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw
        Finally
            Connection.Close()
        End Try
    End Sub

    Sub GetData(ByRef DataSet As DataSet)
        GetData(DataSet, "SELECT * FROM Link ", "BackboneLink")
    End Sub
    ''' <summary>
    ''' Fill adds rows to the named table, BackboneLink unless another name is given, rather than
    ''' replacing what the table already holds.
    ''' </summary>
    Sub GetData(ByRef DataSet As DataSet, ByVal Query As String, Optional ByVal TableName As String = "BackboneLink")
        Dim adapter As OleDbDataAdapter
        adapter = New OleDbDataAdapter(Query, Connection)
        Connection.Open()
        adapter.Fill(DataSet, TableName)
        Connection.Close()
    End Sub

    Function GetLink(ByVal ID As Integer) As LINK
        cmd.CommandText = "SELECT " _
                        & "    ID, SrcID, DestID, Weight " _
                        & " FROM(Link) " _
                        & " WHERE(ID = " & ID & ")"
        Dim link As LINK
        Connection.Open()
        Dim DataReader As OleDbDataReader = cmd.ExecuteReader
        ' HasRows tells whether the query matched anything. When it did not, the reader and the
        ' connection are closed before the ArgumentException, so the shared connection is not left
        ' open.
        DataReader.Read()
        If DataReader.HasRows Then
            link.ID = DataReader.GetInt32(0)
            link.Source = DataReader.GetInt32(1)
            link.Destination = DataReader.GetInt32(2)
            link.Weight = DataReader.GetInt32(3)
        Else
            DataReader.Close()
            Connection.Close()
            Throw New ArgumentException("The specified ID does not exist")
        End If
        DataReader.Close()
        Connection.Close()
        Return link
    End Function
    Function GetLinkID(ByVal ElementID1 As Integer, ByVal ElementID2 As Integer) As Integer
        Dim strSQL As String = ""
        ' AND binds tighter than OR, so the condition matches a link stored in either direction:
        ' IDs 4 and 9 find a row with SrcID 4 and DestID 9, or one with SrcID 9 and DestID 4. Only
        ' the first matching row is read.
        strSQL = String.Format("SELECT ID FROM(LINK) WHERE " _
                               & " (SrcID = {0}) AND (DestID = {1}) OR (SrcID = {1}) AND (DestID = {0})", _
                                ElementID1, ElementID2)
        Dim DataReader As OleDbDataReader = Nothing
        Try
            Connection.Open()
            cmd.CommandText = strSQL
            DataReader = cmd.ExecuteReader
            DataReader.Read()
            If DataReader.IsDBNull(0) Then Throw New Exception("No link exsists")
            Return DataReader.GetInt32(0)
        Catch ex As Exception
            Throw ex
        Finally
            If DataReader IsNot Nothing Then DataReader.Close()
            Connection.Close()
        End Try
    End Function

    Sub Update(ByVal Link As LINK)
        Dim cmdText As String = ""
        Dim strSQL2 As String = " UPDATE    Link " _
        & " SET SrcID = {1}, DestID = {2}, Weight = {3} " _
        & " WHERE (Link.ID = {0}) "
        Dim ex As Exception
        ' Placeholder {0} is the ID used in WHERE, and {1} to {3} fill SET. A link with ID 5,
        ' source 2, destination 3 and weight 4 gives SET SrcID = 2, DestID = 3, Weight = 4 WHERE
        ' (Link.ID = 5).
        cmdText = String.Format(strSQL2, Link.ID, Link.Source, Link.Destination, Link.Weight)
        cmd.CommandText = cmdText
        Try
            Connection.Open()
            cmd.ExecuteNonQuery()
        Catch ex
            Throw ex
        Finally
            Connection.Close()
        End Try
    End Sub

    ReadOnly Property Count() As Integer
        Get
            Connection.Open()
            cmd.CommandText = "SELECT COUNT(*) AS cnt FROM(Link)"
            Dim result As Integer = cmd.ExecuteScalar
            Connection.Close()
            Return result
        End Get
    End Property

    Function NewID() As Integer
        Dim ID As Integer = 0
        ' MAX returns NULL on an empty table, so the first link gets ID 0; otherwise the result is
        ' the highest ID plus one, which is not reserved until it is inserted.
        cmd.CommandText = "SELECT MAX(ID) AS cnt FROM(Link)"
        Connection.Open()
        Dim DataReader As OleDbDataReader = cmd.ExecuteReader
        DataReader.Read()
        If Not DataReader.IsDBNull(0) Then ID = DataReader.GetInt32(0) + 1
        DataReader.Close()
        Connection.Close()
        Return ID
    End Function


End Class
