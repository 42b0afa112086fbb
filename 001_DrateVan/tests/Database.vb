Imports MySql.Data.MySqlClient

''' <summary>
''' Points CustomMysql at the MariaDB that test.sh starts, and lets a test seed and read tables.
''' </summary>
Public Class Database
    Public Const UserInformation As String = "WrestleToolUserInformation"
    Public Const FileDatabase As String = "WrestleToolFileDatabase"

    ''' <summary>Points the code at this machine and empties every table.</summary>
    Public Shared Sub Reset()
        CustomMysql.DatabaseServer = "127.0.0.1"
        For Each Table In {"HashTable", "UserCodes", "RefreshCodes", "ModMakerCodes", "Downloads"}
            Execute(UserInformation, "TRUNCATE TABLE " & Table)
        Next
        For Each Table In {"SetupFiles", "AppVersion", "ServerFiles", "WrestlerSlotDataBase"}
            Execute(FileDatabase, "TRUNCATE TABLE " & Table)
        Next
    End Sub

    ''' <summary>Runs SQL whose values are given as @p0, @p1, ...</summary>
    Public Shared Sub Execute(DatabaseName As String, Sql As String, ParamArray Values As Object())
        Using Command = Prepare(DatabaseName, Sql, Values)
            Command.ExecuteNonQuery()
            Command.Connection.Close()
        End Using
    End Sub

    ''' <summary>The rows of a query, each as an array of its values.</summary>
    Public Shared Function Rows(DatabaseName As String, Sql As String, ParamArray Values As Object()) As List(Of Object())
        Dim Result As New List(Of Object())
        Using Command = Prepare(DatabaseName, Sql, Values)
            Using Reader = Command.ExecuteReader()
                While Reader.Read()
                    Dim Row(Reader.FieldCount - 1) As Object
                    Reader.GetValues(Row)
                    Result.Add(Row)
                End While
            End Using
            Command.Connection.Close()
        End Using
        Return Result
    End Function

    Private Shared Function Prepare(DatabaseName As String, Sql As String, Values As Object()) As MySqlCommand
        Dim Connection As New MySqlConnection("server=127.0.0.1;uid=appuser;pwd=YOUR_DB_PASSWORD;port=3211;database=" & DatabaseName)
        Connection.Open()
        Dim Command As New MySqlCommand(Sql, Connection)
        For i = 0 To Values.Length - 1
            Command.Parameters.AddWithValue("@p" & i, Values(i))
        Next
        Return Command
    End Function
End Class
