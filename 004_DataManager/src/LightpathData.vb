
''' <summary>
''' Stores each lightpath as one Lightpath row plus one Path row per route step, where each Path row
''' holds the link and fiber used, and removes or replaces both kinds of row together. The Shared
''' connection and command are rebuilt by each constructor, so every LightpathData uses the latest
''' one. Add and AddRange build statement text with String.Format. Update binds parameters on the
''' shared command and clears them afterwards, so the text-only methods never see leftover
''' parameters.
''' </summary>
Public Class LightpathData
    Private Shared Connection As OleDbConnection
    Private Shared cmd As OleDbCommand

    Public Sub New(ByVal ConnectionString As String)
        Connection = New OleDbConnection(ConnectionString)
        cmd = New OleDbCommand
        cmd.Connection = Connection
        cmd.CommandType = CommandType.Text
    End Sub
    ''' <summary>
    ''' Builds the shared connection without a connection string, replacing the one the other
    ''' constructor set for every instance.
    ''' </summary>
    Public Sub New()
        Connection = New OleDbConnection()
        cmd = New OleDbCommand
        cmd.Connection = Connection
        cmd.CommandType = CommandType.Text
    End Sub

    Sub Add(ByVal newLightpath As Lightpath)
        With newLightpath
            ' The Lightpath row goes in before its Path rows. All statements run on one open
            ' connection without a transaction, so a failing route insert leaves the lightpath and
            ' the earlier routes stored.
            cmd.CommandText = String.Format("INSERT INTO Lightpath " _
                                                       & " (LightpathID, SrcNodeID, DestNodeID, Wavelength, " _
                                                       & "Identifier)" _
                                                       & " VALUES({0},{1} ,{2} ,{3}, {4} )", _
                    .LightpathID, .SourceID, .DestinationID, .Wavelength, .Identifier)
        End With
        Try
            Connection.Open()
            cmd.ExecuteNonQuery()
            Dim Route As LightpathRoute
            For Each Route In newLightpath.Path

                cmd.CommandText = String.Format("INSERT INTO Path (LightpathID, LinkID, Fiber) " _
                                                & "VALUES ({0},{1},{2})", newLightpath.LightpathID, Route.LinkID, Route.Fiber)
                cmd.ExecuteNonQuery()
            Next
        Finally
            Connection.Close()
        End Try
    End Sub

    Sub AddRange(ByVal lightpaths As Lightpath())
        Dim Lightpath As Lightpath
        Dim Route As LightpathRoute
        Try
            Connection.Open()
            For Each Lightpath In lightpaths
                With Lightpath
                    cmd.CommandText = String.Format("INSERT INTO Lightpath " _
                                                           & " (LightpathID, SrcNodeID, DestNodeID, Wavelength, " _
                                                           & "Identifier)" _
                                                           & " VALUES({0},{1} ,{2} ,{3}, {4} )", _
                            .LightpathID, .SourceID, .DestinationID, .Wavelength, .Identifier)
                End With
                cmd.ExecuteNonQuery()
            Next
            ' Path rows are written in a second pass, after every Lightpath row exists: two
            ' lightpaths with three and two routes give two inserts, then five.
            For Each Lightpath In lightpaths
                For Each Route In Lightpath.Path
                    cmd.CommandText = String.Format("INSERT INTO Path (LightpathID, LinkID, Fiber) " _
                                                    & "VALUES ({0},{1},{2})", Lightpath.LightpathID, Route.LinkID, Route.Fiber)
                    cmd.ExecuteNonQuery()
                Next
            Next
        Finally
            Connection.Close()
        End Try
    End Sub
    Sub Delete(ByVal ID As Integer)
        Try
            Connection.Open()
            ' A lightpath and its Path rows are removed together. An ID that matches nothing
            ' deletes nothing and raises no error.
            cmd.CommandText = " DELETE FROM Lightpath " _
            & " WHERE(Lightpath.LightpathID = " & ID & ")"
            cmd.ExecuteNonQuery()
            cmd.CommandText = " DELETE FROM Path " _
            & " WHERE(Path.LightpathID = " & ID & ")"
            cmd.ExecuteNonQuery()
        Catch
            Throw
        Finally
            Connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The Lightpath row takes the new values, and its Path rows are replaced by the route.
    ''' </summary>
    Sub Update(ByVal lightpath As Lightpath)
        Try
            Connection.Open()
            cmd.CommandText = "UPDATE Lightpath SET SrcNodeID = @Source, DestNodeID = @Destination, " _
                            & "Wavelength = @Wavelength, Identifier = @Identifier WHERE LightpathID = @ID"
            cmd.Parameters.AddWithValue("@ID", lightpath.LightpathID)
            cmd.Parameters.AddWithValue("@Source", lightpath.SourceID)
            cmd.Parameters.AddWithValue("@Destination", lightpath.DestinationID)
            cmd.Parameters.AddWithValue("@Wavelength", lightpath.Wavelength)
            cmd.Parameters.AddWithValue("@Identifier", lightpath.Identifier)
            cmd.ExecuteNonQuery()
            cmd.CommandText = "DELETE FROM Path WHERE LightpathID = @ID"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "INSERT INTO Path (LightpathID, LinkID, Fiber) VALUES (@ID, @LinkID, @Fiber)"
            ' The two route parameters are created once, and only their values change per route,
            ' so each pass of the loop reruns the same insert.
            Dim linkID = cmd.Parameters.Add("@LinkID", DbType.Int32)
            Dim fiber = cmd.Parameters.Add("@Fiber", DbType.Int32)
            For Each Route As LightpathRoute In lightpath.Path
                linkID.Value = Route.LinkID
                fiber.Value = Route.Fiber
                cmd.ExecuteNonQuery()
            Next
        Finally
            ' The command is Shared, so its parameters are cleared even after a failure. This
            ' leaves the command empty for the next method, which sets only CommandText.
            cmd.Parameters.Clear()
            Connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Declared without a type, so the count is returned as Object.
    ''' </summary>
    ReadOnly Property Count()
        Get
            Connection.Open()
            cmd.CommandText = "SELECT COUNT(*) AS cnt FROM(Lightpath)"
            Dim result As Integer = cmd.ExecuteScalar
            Connection.Close()
            Return result
        End Get
    End Property

    Function NewID() As Integer
        Dim ID As Integer = 0
        ' The next ID is the highest LightpathID plus one, or 0 when the table is empty and MAX
        ' yields NULL. The value is not reserved.
        cmd.CommandText = "SELECT MAX(LightpathID) AS cnt FROM(Lightpath)"
        Connection.Open()
        Dim DataReader As OleDbDataReader = cmd.ExecuteReader
        DataReader.Read()
        If Not DataReader.IsDBNull(0) Then ID = DataReader.GetInt32(0) + 1
        DataReader.Close()
        Connection.Close()
        Return ID
    End Function
End Class
