' Reads and writes rows of the Element table over one shared OleDb connection and command,
' building each SQL statement as text from the element's fields. Each call opens the connection
' itself and closes it before returning. Because the fields are Shared, the connection string in
' use is the one given to the latest ElementData constructor. NewID gives one more than the
' highest stored ID, a value that can be put in a new element before Add.
Imports System.Collections

Public Class ElementData
    Private Shared Connection As OleDbConnection
    Private Shared cmd As OleDbCommand

    Public Sub New(ByVal ConnectionString As String)
        Connection = New OleDbConnection(ConnectionString)
        cmd = New OleDbCommand
        cmd.Connection = Connection
        cmd.CommandType = CommandType.Text
    End Sub
    Sub Add(ByVal Element As ELEMENT)
        ' Single quotes in the name are doubled so the name stays one string literal: a name A'B
        ' is sent as 'A''B'.
        cmd.CommandText = "INSERT INTO Element (ID, LocationID, Type, Name) " _
        & " VALUES (" & Element.ID & ", " & Element.LocationID _
        & ", " & Element.Type & ", '" & Replace(Element.Name, "'", "''") & "' )"
        Try
            Connection.Open()
            cmd.ExecuteNonQuery()
        Finally
            Connection.Close()
        End Try
    End Sub

    Sub AddRange(ByRef Collection As ArrayList)
        Try
            ' The connection stays open for the whole list. A failing insert ends the loop and
            ' leaves the rows already inserted in place.
            Connection.Open()
            For Each Element As ELEMENT In Collection
                cmd.CommandText = "INSERT INTO Element (ID, LocationID, Type, Name) " _
                & " VALUES (" & Element.ID & ", " & Element.LocationID _
                & ", " & Element.Type & ", '" & Replace(Element.Name, "'", "''") & "' )"
                cmd.ExecuteNonQuery()
            Next
        Catch
            Throw
        Finally
            Connection.Close()
        End Try
    End Sub

    Sub Delete(ByVal ID As Integer)
        Try
            Connection.Open()
            cmd.CommandText = "DELETE FROM Element " _
            & " WHERE(ID = " & ID & ")"
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw
        Finally
            Connection.Close()
        End Try
    End Sub

    ReadOnly Property Count(ByVal Type As ElementType) As Integer
        Get
            Connection.Open()
            cmd.CommandText = "SELECT COUNT(*) AS cnt FROM(Element) WHERE (Type = " & Type & ")"
            Dim result As Integer = cmd.ExecuteScalar
            Connection.Close()
            Return result
        End Get
    End Property

    Function NewID() As Integer
        Dim ID As Integer = 0
        ' MAX returns NULL on an empty table, which gives 0; with IDs 3 and 7 stored the result is
        ' 8. Nothing reserves the number, so it stays unused only until the next insert.
        cmd.CommandText = "SELECT MAX(ID) AS cnt FROM(Element) "
        Connection.Open()
        Dim DataReader As OleDbDataReader = cmd.ExecuteReader
        DataReader.Read()
        If Not DataReader.IsDBNull(0) Then ID = DataReader.GetInt32(0) + 1
        DataReader.Close()
        Connection.Close()
        Return ID
    End Function
    Function GetElement(ByVal ID As Integer) As ELEMENT
        cmd.CommandText = "SELECT  *  FROM(Element) " _
        & " WHERE(ID = " & ID & ")"
        Dim Element As ELEMENT
        Connection.Open()
        Dim DataReader As OleDbDataReader = cmd.ExecuteReader
        Try
            ' Columns are read by position from SELECT *, so the table's column order must be ID,
            ' Type, Name, LocationID. If no row matches, Read returns False and the first Get call
            ' throws, but the Finally still closes the reader and the connection.
            DataReader.Read()
            Element.ID = DataReader.GetInt32(0)
            Element.Type = DataReader.GetInt32(1)
            Element.Name = DataReader.GetString(2)
            Element.LocationID = DataReader.GetInt32(3)
        Catch ex As Exception
            Throw
        Finally
            DataReader.Close()
            Connection.Close()
        End Try
        Return Element
    End Function

    Sub Update(ByVal Element As ELEMENT)
        ' Every column except ID is overwritten. An ID with no row updates nothing and raises no
        ' error.
        Dim cmdText As String = " UPDATE Element " _
        & " SET   Type = " & Element.Type & ", Name = '" & Replace(Element.Name, "'", "''") _
        & "', LocationID = " & Element.LocationID _
        & " WHERE    (Element.ID = " & Element.ID & ") "
        cmd.CommandText = cmdText
        Try
            Connection.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw
        Finally
            Connection.Close()
        End Try
    End Sub
End Class
