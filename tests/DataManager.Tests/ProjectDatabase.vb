Imports System.IO

Public Module ProjectDatabase
    ''' <summary>Makes an empty project database from the shipped schema in a new temporary folder.</summary>
    Public Function Create() As String
        ' A GUID-named folder per call gives every caller its own database file.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim cs As String = "Data Source=" & Path.Combine(folder, "project.db") & ";Version=3"
        Using cn As New Mono.Data.Sqlite.SqliteConnection(cs)
            cn.Open()
            Using cmd = cn.CreateCommand()
                ' The schema file is expected beside the test assembly.
                cmd.CommandText = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema.sql"))
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' The connection string is returned rather than the path, and SQLite created the file when
        ' the connection opened.
        Return cs
    End Function
End Module
