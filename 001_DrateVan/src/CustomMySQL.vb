Imports System.Management
''' <summary>
''' Every member is Shared, and each database method follows one pattern. It builds a connection
''' string from DatabaseServer, opens a new connection inside nested Using blocks, runs a single
''' command and closes the connection in Finally. Errors are shown in a MessageBox instead of being
''' thrown, so callers get an empty, default or partly filled result rather than an exception.
''' </summary>
Public Class CustomMysql
    ' The database server every connection uses.
    Public Shared DatabaseServer As String = "db-host.example"

    ''' <summary>
    ''' Inserts one row into HashTable. Five columns come from SubmittedLog. The hash column comes
    ''' from the shared LastHash instead, so LastHash must already hold the wanted value when this
    ''' is called. The thank-you message appears only after ExecuteNonQuery returns. Any failure,
    ''' including failure to open the connection, shows the exception text instead and inserts
    ''' nothing.
    ''' </summary>
    Public Shared Sub SubmitLogMySQL(SubmittedLog As ErrorLogClass)
        Dim Insertquery As String = "INSERT INTO HashTable (FileName,FileDate,FileVersion,FileDescription,UserDescription,SubmittedHash,UHashID) values (@FName,@FDate,@FVer,@FDesc,@UDesc,@Hash,@UHID)"
        ' This targets the user-information database. The setup, update, file-list, slot and
        ' upload methods use the file database instead.
        Dim ConnectionString As String = "server=" & DatabaseServer & ";uid=appuser;pwd=YOUR_DB_PASSWORD;database=WrestleToolUserInformation;port=3211;"
        Using dbConnection As New MySql.Data.MySqlClient.MySqlConnection(ConnectionString)
            Using SubmitCommand As New MySql.Data.MySqlClient.MySqlCommand
                With SubmitCommand
                    .Connection = dbConnection
                    .CommandText = Insertquery
                    .CommandType = CommandType.Text
                    ' Parameters are matched by name, so the order of these calls does not have to
                    ' follow the column order. AddWithValue infers each SQL type from the .NET
                    ' value it is given.
                    .Parameters.AddWithValue("@FName", SubmittedLog._FileName)
                    .Parameters.AddWithValue("@FDate", SubmittedLog._FileDate)
                    .Parameters.AddWithValue("@FVer", SubmittedLog._FileVersion)
                    .Parameters.AddWithValue("@FDesc", SubmittedLog._FileDesciption)
                    .Parameters.AddWithValue("@UDesc", SubmittedLog._UserDescription)
                    ' @Hash is the only value here that does not come from SubmittedLog.
                    .Parameters.AddWithValue("@Hash", LastHash)
                    .Parameters.AddWithValue("@UHID", SubmittedLog._UserHash)
                    ' Open sits inside the Try, so an unreachable server takes the same MessageBox
                    ' path as a failing insert.
                    Try
                        dbConnection.Open()
                        .ExecuteNonQuery()
                        MessageBox.Show("Information Submitted: Thank You!")
                    Catch ex As Exception
                        MessageBox.Show(ex.Message)
                    Finally
                        ' Finally closes the connection on both the success path and the error
                        ' path, before the enclosing Using disposes it.
                        dbConnection.Close()
                    End Try
                End With
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Records that a code was entered on a machine. With ON DUPLICATE KEY UPDATE, an insert that
    ''' clashes with an existing unique key resets that row's TIMESTAMP to its default instead of
    ''' adding a second row. Re-entering the same code therefore refreshes its time. Which columns
    ''' form the key is set by the table, not here. Nothing is shown on success.
    ''' </summary>
    Public Shared Sub EnterCodeMySQL(EnteredCode As String, HardWareIDNum As String)
        Dim Insertquery As String = "INSERT INTO UserCodes (HardwareID,SubmittedCode) values (@Hard,@Code) ON DUPLICATE KEY UPDATE TIMESTAMP=default;"
        Dim ConnectionString As String = "server=" & DatabaseServer & ";uid=appuser;pwd=YOUR_DB_PASSWORD;database=WrestleToolUserInformation;port=3211;"
        Using dbConnection As New MySql.Data.MySqlClient.MySqlConnection(ConnectionString)
            Using SubmitCommand As New MySql.Data.MySqlClient.MySqlCommand
                With SubmitCommand
                    .Connection = dbConnection
                    .CommandText = Insertquery
                    .CommandType = CommandType.Text
                    ' These are added in the opposite order to their placeholders in the SQL. That
                    ' works because binding is by name.
                    .Parameters.AddWithValue("@Code", EnteredCode)
                    .Parameters.AddWithValue("@Hard", HardWareIDNum)
                    Try
                        dbConnection.Open()
                        .ExecuteNonQuery()
                    Catch ex As Exception
                        MessageBox.Show(ex.Message)
                    Finally
                        dbConnection.Close()
                    End Try
                End With
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Holds one RefreshCodes row as loaded by RefreshCheckMySQL.
    ''' </summary>
    Public Class RefreshClass
        Public CodeString As String
        Public AlreadyUsed As Boolean
    End Class
    ''' <summary>
    ''' Has no As clause, so it returns Object. The value is always one of three strings. All of
    ''' RefreshCodes is loaded first and the code is matched in memory afterwards. "Used Refresh"
    ''' means the code exists and is marked used, and "Refresh" means it exists and is unused. ""
    ''' covers both an unknown code and a failed read, so callers cannot tell those two apart.
    ''' </summary>
    Public Shared Function RefreshCheckMySQL(EnteredCode As String)
        ' Declaring the bound as 1000 gives 1001 slots, numbered 0 to 1000. A 1002nd row throws
        ' inside the Try, the Catch handles it, and the rows already read are kept. Slots past the
        ' last row read stay Nothing.
        Dim RefreshOut(1000) As RefreshClass
        Dim RefQuery As String = "SELECT Code,AlreadyUsed FROM RefreshCodes"
        Dim ConnectionString As String = "server=" & DatabaseServer & ";uid=appuser;pwd=YOUR_DB_PASSWORD;database=WrestleToolUserInformation;port=3211;"
        Using dbConnection As New MySql.Data.MySqlClient.MySqlConnection(ConnectionString)
            Using RefCommand As New MySql.Data.MySqlClient.MySqlCommand
                With RefCommand
                    .Connection = dbConnection
                    .CommandText = RefQuery
                    .CommandType = CommandType.Text
                    Try
                        dbConnection.Open()
                        Dim Dreader As MySql.Data.MySqlClient.MySqlDataReader
                        Dreader = .ExecuteReader()
                        Dim i As Integer = 0
                        While Dreader.Read()
                            RefreshOut(i) = New RefreshClass()
                            ' There is no DBNull check here. A NULL in either column fails the
                            ' implicit conversion, the Catch takes it, and reading stops at that
                            ' row.
                            RefreshOut(i).CodeString = Dreader("Code")
                            RefreshOut(i).AlreadyUsed = Dreader("AlreadyUsed")
                            i += 1
                        End While
                    Catch ex As Exception
                        MessageBox.Show(ex.Message)
                    Finally
                        dbConnection.Close()
                    End Try

                End With
            End Using
        End Using
        ' The scan returns at the first slot whose code matches, so duplicate codes are decided by
        ' the row read first. For example, with rows ("A1", True) then ("A1", False) and
        ' EnteredCode "A1", the result is "Used Refresh".
        For i = 0 To (RefreshOut.Length - 1)
            ' This skips the slots that no row filled.
            If RefreshOut(i) IsNot Nothing Then
                If RefreshOut(i).CodeString = EnteredCode Then
                    If RefreshOut(i).AlreadyUsed = True Then
                        Return "Used Refresh"
                    Else
                        Return "Refresh"
                    End If
                End If
            End If
        Next
        Return ""
    End Function
    ''' <summary>
    ''' Marks a refresh code as used by setting AlreadyUsed=1 and resetting TIMESTAMP on every row
    ''' with that code. It is meant to follow a RefreshCheckMySQL result of "Refresh". An unknown
    ''' code simply changes no rows, and no message appears either way.
    ''' </summary>
    Public Shared Sub RefreshTakeMySQL(EnteredCode As String)
        Dim Insertquery As String = "UPDATE RefreshCodes SET AlreadyUsed=1, TIMESTAMP= DEFAULT  WHERE Code= @Code"
        Dim ConnectionString As String = "server=" & DatabaseServer & ";uid=appuser;pwd=YOUR_DB_PASSWORD;database=WrestleToolUserInformation;port=3211;"
        Using dbConnection As New MySql.Data.MySqlClient.MySqlConnection(ConnectionString)
            Using SubmitCommand As New MySql.Data.MySqlClient.MySqlCommand
                With SubmitCommand
                    .Connection = dbConnection
                    .CommandText = Insertquery
                    .CommandType = CommandType.Text
                    .Parameters.AddWithValue("@Code", EnteredCode)
                    Try
                        dbConnection.Open()
                        .ExecuteNonQuery()
                    Catch ex As Exception
                        MessageBox.Show(ex.Message)
                    Finally
                        dbConnection.Close()
                    End Try

                End With
            End Using
        End Using
    End Sub


    ''' <summary>
    ''' Returns Object: either an array of FileListDataClass or Nothing. The flags choose one
    ''' filter. StringOnly cannot be combined with either other flag, and PacPLusOnly cannot be
    ''' combined with DLCFiles. A rejected combination shows "Error in Setup Request" and returns
    ''' Nothing before any query runs.
    ''' </summary>
    Public Shared Function SetupSQL(Optional StringOnly As Boolean = False,
                                    Optional PacPLusOnly As Boolean = False,
                                    Optional DLCFiles As Boolean = False)
        ' The bound of 20 gives 21 slots. A 22nd matching row throws inside the Try and ends the
        ' read, keeping the first 21.
        Dim PullList(20) As FileListDataClass
        ' Every branch below that does not return reassigns this text, so this starting value is
        ' never the one executed.
        Dim SQLQuery As String = "SELECT id,DownloadPath,InstallPath FROM SetupFiles where DLCFile = 0"
        If StringOnly = True Then
            ' StringOnly takes precedence. Once it is True, any other True flag is an error rather
            ' than being ignored.
            If PacPLusOnly = True Or DLCFiles = True Then
                MessageBox.Show("Error in Setup Request")
                Return Nothing
            End If
            SQLQuery = "SELECT id,DownloadPath,InstallPath FROM SetupFiles where StringFile=1"
        ElseIf PacPLusOnly = True Then
            If DLCFiles = True Then
                MessageBox.Show("Error in Setup Request")
                Return Nothing
            End If
            SQLQuery = "SELECT id,DownloadPath,InstallPath FROM SetupFiles where PacPlusFile=1"
        Else
            ' With no other flag set, DLCFiles alone chooses between DLC and non-DLC rows. For
            ' example, (False, False, True) gives "where DLCFile=1".
            If DLCFiles = True Then
                SQLQuery = "SELECT id,DownloadPath,InstallPath FROM SetupFiles where DLCFile=1"
            Else
                SQLQuery = "SELECT id,DownloadPath,InstallPath FROM SetupFiles where DLCFile=0"
            End If
        End If
        ' The text of GameNameFull is appended as a column name, not bound as a parameter, because
        ' SQL parameters cannot stand in for identifiers. If that text were "G", a StringOnly call
        ' would end in "where StringFile=1 and G = 1".
        SQLQuery = SQLQuery & " and " & GameNameFull.ToString & " = 1"
        Dim ConnectionString As String = "server=" & DatabaseServer & ";uid=appuser;pwd=YOUR_DB_PASSWORD;database=WrestleToolFileDatabase;port=3211;"
        Using dbConnection As New MySql.Data.MySqlClient.MySqlConnection(ConnectionString)
            Using ViewCommand As New MySql.Data.MySqlClient.MySqlCommand
                With ViewCommand
                    .Connection = dbConnection
                    .CommandText = SQLQuery
                    .CommandType = CommandType.Text
                    Try
                        dbConnection.Open()
                        Dim Dreader As MySql.Data.MySqlClient.MySqlDataReader
                        Dreader = .ExecuteReader()
                        Dim i As Integer = 0
                        While Dreader.Read()
                            PullList(i) = New FileListDataClass
                            PullList(i).Id = Dreader("id")
                            PullList(i).DownloadPath = Dreader("DownloadPath")
                            PullList(i).InstallPath = Dreader("InstallPath")
                            i += 1
                        End While
                    Catch ex As Exception
                        MessageBox.Show(ex.Message)
                    Finally
                        dbConnection.Close()
                    End Try

                End With
            End Using
        End Using
        ' This is returned after a failed read too. The caller then gets an array that may be
        ' entirely Nothing, so each slot needs a Nothing check.
        Return PullList
    End Function
    ''' <summary>
    ''' Fetches the newest AppVersion row (highest id) that the caller's channel may see. An alpha
    ''' caller sees every row. A beta caller sees only rows with Alpha = 0. Any other caller sees
    ''' only rows where both Alpha and Beta are 0.
    ''' </summary>
    Public Shared Function UpdateMySQL(SentArguments As UpdateArgsClass) As UpdateArgsClass
        ' The result starts from the caller's argument. Its fields change only if a row is read,
        ' so a failed or empty query hands back the values that were passed in.
        Dim ReturningArguments As UpdateArgsClass = SentArguments
        Dim UpdateQuery As String
        ' The incoming _AlphaValid and _BetaValid flags only choose the channel here. Lines inside
        ' the read loop overwrite them with the found row's own Alpha and Beta flags.
        If ReturningArguments._AlphaValid = True Then
            UpdateQuery = "SELECT VersionNumber,Required,Alpha,Beta,Notes FROM AppVersion ORDER BY id DESC LIMIT 1"
        ElseIf ReturningArguments._BetaValid = True Then
            UpdateQuery = "SELECT VersionNumber,Required,Alpha,Beta,Notes FROM AppVersion where Alpha = 0  ORDER BY id DESC LIMIT 1"
        Else
            UpdateQuery = "SELECT VersionNumber,Required,Alpha,Beta,Notes FROM AppVersion where Alpha = 0 and Beta = 0  ORDER BY id DESC LIMIT 1 "
        End If
        Dim ConnectionString As String = "server=" & DatabaseServer & ";uid=appuser;pwd=YOUR_DB_PASSWORD;database=WrestleToolFileDatabase;port=3211;"
        Using dbConnection As New MySql.Data.MySqlClient.MySqlConnection(ConnectionString)
            Using UpdateCommand As New MySql.Data.MySqlClient.MySqlCommand
                With UpdateCommand
                    .Connection = dbConnection
                    .CommandText = UpdateQuery
                    .CommandType = CommandType.Text
                    Try
                        dbConnection.Open()
                        Dim Dreader As MySql.Data.MySqlClient.MySqlDataReader
                        Dreader = .ExecuteReader()
                        ' With LIMIT 1 this loop body runs at most once.
                        While Dreader.Read()
                            ReturningArguments._VersionNumber = Dreader("VersionNumber")
                            ReturningArguments._UpdateRequired = Dreader("Required")
                            ' After this point _AlphaValid describes the returned version, not the
                            ' caller's channel. A second call that reuses the same object may
                            ' therefore pick a different channel.
                            ReturningArguments._AlphaValid = Dreader("Alpha")
                            ReturningArguments._BetaValid = Dreader("Beta")
                            ReturningArguments._VersionNotes = Dreader("Notes")
                        End While
                    Catch ex As Exception
                        ' Unlike the other methods, this message says what failed before adding
                        ' the exception text.
                        MessageBox.Show("Could not check for updates" & vbNewLine & ex.Message)
                    Finally
                        dbConnection.Close()
                    End Try
                End With
            End Using
        End Using
        Return ReturningArguments
    End Function
    ''' <summary>
    ''' Builds the download listing from ServerFiles. The base filter is public, alpha or beta rows
    ''' that have no passcode, limited to the current game column. Each supplied modder code adds
    ''' the rows that carry that passcode. Every row read is also split into wrestler, source and
    ''' attire parts, parsed from its in-ring file name.
    ''' </summary>
    Public Shared Function DownloadListSQL(AlphaCode As String, BetaCode As String, ModderCodes As List(Of String)) As FileListData()
        ' The bound of 10000 gives 10001 slots, and the query's LIMIT 10000 keeps the row count
        ' within them.
        Dim PullList(10000) As FileListData
        Dim PullQuery = "SELECT id,TIMESTAMP," & vbNewLine &
                        "InRingFileName,EntranceFileName," & vbNewLine &
                        "Alpha,Beta,Public," & vbNewLine &
                        "PreviewImage,PofoMoveset,PofoFileName,MoveFileName," & vbNewLine &
                        "HashTag1,HashTag2,HashTag3,HashTag4,HashTag5 FROM ServerFiles Where Public = 1 and Passcode is null"
        ' CheckAlpha is tried first, so an alpha code wins even when the beta code is also valid.
        ' If neither check passes, the public query above is kept.
        If CheckAlpha(AlphaCode) = True Then
            PullQuery = "SELECT id,TIMESTAMP," & vbNewLine &
                        "InRingFileName,EntranceFileName," & vbNewLine &
                        "Alpha,Beta,Public," & vbNewLine &
                        "PreviewImage,PofoMoveset,PofoFileName,MoveFileName," & vbNewLine &
                        "HashTag1,HashTag2,HashTag3,HashTag4,HashTag5 FROM ServerFiles Where Alpha = 1 and Passcode is null"
        ElseIf CheckBeta(BetaCode) = True Then
            PullQuery = "SELECT id,TIMESTAMP," & vbNewLine &
                       "InRingFileName,EntranceFileName," & vbNewLine &
                       "Alpha,Beta,Public," & vbNewLine &
                       "PreviewImage,PofoMoveset,PofoFileName,MoveFileName," & vbNewLine &
                       "HashTag1,HashTag2,HashTag3,HashTag4,HashTag5 FROM ServerFiles Where Beta = 1 and Passcode is null"
        End If
        ' In SQL, AND binds tighter than OR. The game filter added here therefore applies only to
        ' the base group, and each modder clause below repeats its own game check. With one code
        ' and a game column G, the tail reads "Passcode is null and G = 1 or (Passcode = @Mod0 and
        ' G = 1) LIMIT 10000".
        PullQuery = PullQuery & " and " & GameNameFull.ToString & " = 1"
        Dim ModIndex As Integer = 0
        ' Only the number of codes shapes the SQL text. The values are bound later by index, so
        ' placeholder @ModN always receives ModderCodes(N).
        For Each Mod_Code In ModderCodes
            PullQuery = PullQuery & " or (Passcode = @Mod" & ModIndex & " and " & GameNameFull.ToString & " = 1)"
            ModIndex += 1
        Next
        ' The limit applies to the combined base and modder rows, not to each group.
        PullQuery = PullQuery & " LIMIT 10000"
        Dim ConnectionString As String = "server=" & DatabaseServer & ";uid=appuser;pwd=YOUR_DB_PASSWORD;database=WrestleToolFileDatabase;port=3211;"
        Using dbConnection As New MySql.Data.MySqlClient.MySqlConnection(ConnectionString)
            Using ListCommand As New MySql.Data.MySqlClient.MySqlCommand
                With ListCommand
                    .Connection = dbConnection
                    .CommandText = PullQuery
                    .CommandType = CommandType.Text
                    ' This loop must cover the same 0 to Count-1 range as the text loop above.
                    ' Otherwise a placeholder would have no value, or a value would have no
                    ' placeholder.
                    For ModIndex = 0 To ModderCodes.Count - 1
                        .Parameters.AddWithValue("@Mod" & ModIndex, ModderCodes(ModIndex))
                    Next
                    ' i is declared outside the Try so the Catch can report how many rows were
                    ' read before the failure.
                    Dim i As Integer = 0
                    Try
                        dbConnection.Open()
                        Dim Dreader As MySql.Data.MySqlClient.MySqlDataReader
                        Dreader = .ExecuteReader()
                        While Dreader.Read()
                            PullList(i) = New FileListData()
                            PullList(i).Id = Dreader("id")
                            PullList(i).TIMESTAMP = Dreader("TIMESTAMP")
                            PullList(i).InRingFileName = Dreader("InRingFileName")
                            ' A NULL entrance name becomes Nothing. The id, TIMESTAMP,
                            ' InRingFileName and flag columns are converted with no NULL check.
                            If IsDBNull(Dreader("EntranceFileName")) Then
                                PullList(i).EntranceFileName = Nothing
                            Else
                                PullList(i).EntranceFileName = Dreader("EntranceFileName")
                            End If
                            PullList(i).Alpha = Dreader("Alpha")
                            PullList(i).Beta = Dreader("Beta")
                            PullList(i).PublicRelease = Dreader("Public")
                            If IsDBNull(Dreader("PreviewImage")) Then
                                PullList(i).PreviewImage = Nothing
                            Else
                                PullList(i).PreviewImage = Dreader("PreviewImage")
                            End If
                            ' The two moveset file names are read only when the flag is set.
                            ' Otherwise they are forced to Nothing, whatever the columns hold.
                            If Dreader("PofoMoveset") = True Then
                                PullList(i).PofoMoveset = True
                                PullList(i).PofoFileName = Dreader("PofoFileName")
                                PullList(i).MoveFileName = Dreader("MoveFileName")
                            Else
                                PullList(i).PofoMoveset = False
                                PullList(i).PofoFileName = Nothing
                                PullList(i).MoveFileName = Nothing
                            End If
                            If IsDBNull(Dreader("HashTag1")) Then
                                PullList(i).HashTag1 = Nothing
                            Else
                                PullList(i).HashTag1 = Dreader("HashTag1")
                            End If
                            If IsDBNull(Dreader("HashTag2")) Then
                                PullList(i).HashTag2 = Nothing
                            Else
                                PullList(i).HashTag2 = Dreader("HashTag2")
                            End If
                            If IsDBNull(Dreader("HashTag3")) Then
                                PullList(i).HashTag3 = Nothing
                            Else
                                PullList(i).HashTag3 = Dreader("HashTag3")
                            End If
                            If IsDBNull(Dreader("HashTag4")) Then
                                PullList(i).HashTag4 = Nothing
                            Else
                                PullList(i).HashTag4 = Dreader("HashTag4")
                            End If
                            If IsDBNull(Dreader("HashTag5")) Then
                                PullList(i).HashTag5 = Nothing
                            Else
                                PullList(i).HashTag5 = Dreader("HashTag5")
                            End If
                            ' This parsing expects a name shaped like
                            ' prefix_Wrestler_Source[_Attire].ext. Take "x_John_Modder_Red.bin":
                            ' the underscores are at 1, 6 and 13, and the last dot is at 17. That
                            ' yields WrestlerName = Substring(2, 4) = "John", Source =
                            ' Substring(7, 6) = "Modder" and Attire = Substring(14, 3) = "Red".
                            Dim FirstBreak As Integer = PullList(i).InRingFileName.IndexOf("_")
                            Dim sourceBreak As Integer = PullList(i).InRingFileName.IndexOf("_", FirstBreak + 1)
                            Dim GimmickBreak As Integer = PullList(i).InRingFileName.IndexOf("_", sourceBreak + 1)
                            Dim Filetype As Integer = PullList(i).InRingFileName.LastIndexOf(".")
                            ' A name with fewer than two underscores produces a negative length
                            ' here. Substring then throws, and the Catch ends the whole read at
                            ' this row. For "a_b.ext", sourceBreak is -1, so the length is -1 - 2
                            ' = -3.
                            PullList(i).WrestlerName = PullList(i).InRingFileName.Substring((FirstBreak + 1), sourceBreak - (FirstBreak + 1))
                            ' With no third underscore, the source runs up to the extension and
                            ' attire becomes "Default". For "x_John_Modder.bin", Source =
                            ' Substring(7, 6) = "Modder". With more than three underscores, the
                            ' extra ones stay inside Attire.
                            If GimmickBreak = -1 Then
                                PullList(i).Source = PullList(i).InRingFileName.Substring((sourceBreak + 1), (Filetype - (sourceBreak + 1)))
                                PullList(i).Attire = "Default"
                            Else
                                PullList(i).Source = PullList(i).InRingFileName.Substring((sourceBreak + 1), GimmickBreak - (sourceBreak + 1))
                                PullList(i).Attire = PullList(i).InRingFileName.Substring((GimmickBreak + 1), (Filetype - (GimmickBreak + 1)))
                            End If
                            i += 1
                        End While
                    Catch ex As Exception
                        ' Appending i shows how many rows were parsed before the failing one.
                        MessageBox.Show(ex.Message & vbNewLine & i)
                    Finally
                        dbConnection.Close()
                    End Try

                End With
            End Using
        End Using
        ' Rows read before an error are still returned, followed by Nothing slots.
        Return PullList
    End Function
    ''' <summary>
    ''' Adds one Downloads row for each call, with no duplicate check, so repeated downloads of a
    ''' file by one machine are each counted. ModDownloadStats reads these rows back by UniqueID,
    ''' and GetDownloadData reads them back by file id.
    ''' </summary>
    Friend Shared Sub ReportDownloadSQL(FileID As Integer, UniqueID As String)
        Dim Insertquery As String = "INSERT INTO Downloads (Fileid,UniqueID) values (@File,@Unique)"
        Dim ConnectionString As String = "server=" & DatabaseServer & ";uid=appuser;pwd=YOUR_DB_PASSWORD;database=WrestleToolUserInformation;port=3211;"
        Using dbConnection As New MySql.Data.MySqlClient.MySqlConnection(ConnectionString)
            Using SubmitCommand As New MySql.Data.MySqlClient.MySqlCommand
                With SubmitCommand
                    .Connection = dbConnection
                    .CommandText = Insertquery
                    .CommandType = CommandType.Text
                    .Parameters.AddWithValue("@File", FileID)
                    .Parameters.AddWithValue("@Unique", UniqueID)
                    Try
                        dbConnection.Open()
                        .ExecuteNonQuery()
                    Catch ex As Exception
                        MessageBox.Show(ex.Message)
                    Finally
                        dbConnection.Close()
                    End Try
                End With
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' The three ID functions below hash the same BIOS, board and CPU text, each with a different
    ''' prefix (none here, "HASHID: " and "CODEID: "). All three are stable on one machine but
    ''' differ from one another. Each call repeats every WMI lookup, between 11 and 15 reads, rather
    ''' than caching the result.
    ''' </summary>
    Public Shared Function GetUDownloadID() As String
        Return GetTextHash("BIOS ++ " & BiosID() & vbNewLine _
                           & "MBOARD ++ " & MotherBoardID() & vbNewLine _
                           & "CPU ++ " & CPUID()).ToString
    End Function
    Public Shared Function GetUHashID() As String
        Return GetTextHash("HASHID: BIOS ++ " & BiosID() & vbNewLine _
                           & "MBOARD ++ " & MotherBoardID() & vbNewLine _
                           & "CPU ++ " & CPUID()).ToString
    End Function

    Public Shared Function GetUCodeID() As String
        Return GetTextHash("CODEID: BIOS ++ " & BiosID() & vbNewLine _
                           & "MBOARD ++ " & MotherBoardID() & vbNewLine _
                           & "CPU ++ " & CPUID()).ToString
    End Function
    ''' <summary>
    ''' Returns Object holding 32 lowercase hex digits of the MD5 of the text, or "" if hashing
    ''' throws. ASCII encoding replaces each non-ASCII character with '?', so two inputs that differ
    ''' only in such characters hash the same.
    ''' </summary>
    Private Shared Function GetTextHash(s As String)
        Try
            Return GetHexString(System.Security.Cryptography.MD5.Create().ComputeHash(System.Text.Encoding.ASCII.GetBytes(s)))
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Writes each byte as two lowercase hex digits. The "x2" format pads single digits, so 10
    ''' becomes "0a" and the output is always twice as long as the input.
    ''' </summary>
    Private Shared Function GetHexString(bt As Byte())
        Dim s As System.Text.StringBuilder = New System.Text.StringBuilder()
        For i = 0 To bt.Length - 1
            s.Append(bt(i).ToString("x2"))
        Next
        Return s.ToString()
    End Function
    ''' <summary>
    ''' Walks every WMI instance of the class and keeps the first non-empty value of the property.
    ''' Once PropertyValue is filled, later instances fail the = "" test. When MustBeTrueProperty is
    ''' given, only instances whose flag converts to True are considered. A missing or null property
    ''' throws inside the Try and is ignored, so the next instance is tried, and "" comes back if
    ''' none has a value.
    ''' </summary>
    Private Shared Function HardwareIdentifier(HardwareClass As String, HardwareProperty As String, Optional MustBeTrueProperty As String = "")
        Dim PropertyValue As String = ""
        Using ManageClass As ManagementClass = New ManagementClass(HardwareClass)
            Using ManageCollec As ManagementObjectCollection = ManageClass.GetInstances()
                For Each managementObject As ManagementObject In ManageCollec
                    If (MustBeTrueProperty = "" OrElse CBool(managementObject(MustBeTrueProperty))) AndAlso PropertyValue = "" Then
                        Try
                            PropertyValue = managementObject(HardwareProperty).ToString()
                        Catch ex As Exception
                            'Do nothing
                        End Try
                    End If
                Next
            End Using
        End Using
        Return PropertyValue
    End Function
    ''' <summary>
    ''' Falls back through progressively weaker CPU identifiers. It tries UniqueId, then
    ''' ProcessorId, then Name. If all three are empty, it uses Manufacturer followed by
    ''' MaxClockSpeed. For example, "M" and "3000" give "M3000", and if both are empty the result is
    ''' "".
    ''' </summary>
    Private Shared Function CPUID()
        Dim EasyID As String = HardwareIdentifier("Win32_Processor", "UniqueId")
        If EasyID = "" Then
            EasyID = HardwareIdentifier("Win32_Processor", "ProcessorId")
            If EasyID = "" Then
                EasyID = HardwareIdentifier("Win32_Processor", "Name")
                If EasyID = "" Then
                    EasyID = HardwareIdentifier("Win32_Processor", "Manufacturer")
                    EasyID += HardwareIdentifier("Win32_Processor", "MaxClockSpeed")
                End If
            End If
        End If
        Return EasyID
    End Function
    ''' <summary>
    ''' The six values are joined with no separator. Empty ones simply vanish, and different splits
    ''' can produce the same text: "AB" + "" equals "A" + "B".
    ''' </summary>
    Private Shared Function BiosID()
        Return HardwareIdentifier("Win32_BIOS", "Manufacturer") _
                & HardwareIdentifier("Win32_BIOS", "SMBIOSBIOSVersion") _
                & HardwareIdentifier("Win32_BIOS", "IdentificationCode") _
                & HardwareIdentifier("Win32_BIOS", "SerialNumber") _
                & HardwareIdentifier("Win32_BIOS", "ReleaseDate") _
                & HardwareIdentifier("Win32_BIOS", "Version")
    End Function
    ''' <summary>
    ''' Uses the same separator-free joining as BiosID, here over four baseboard properties.
    ''' </summary>
    Private Shared Function MotherBoardID()
        Return HardwareIdentifier("Win32_BaseBoard", "Model") _
                & HardwareIdentifier("Win32_BaseBoard", "Manufacturer") _
                & HardwareIdentifier("Win32_BaseBoard", "Name") _
                & HardwareIdentifier("Win32_BaseBoard", "SerialNumber")
    End Function

    ''' <summary>
    ''' Holds one ModMakerCodes row. ExistingHardware stays Nothing when the stored hardware ID is
    ''' NULL.
    ''' </summary>
    Public Class ModUploaderClass
        Public CodeString As String
        Public ModderName As String
        Public ExistingHardware As String
    End Class
    ''' <summary>
    ''' Looks up a modder code and returns a pipe-separated string. "Modder|Name|Already Entered"
    ''' means a hardware ID is already stored. "Modder|Name" means the code is valid but not yet
    ''' bound to a machine. "" means the code is unknown or the query failed.
    ''' </summary>
    Public Shared Function ModUploadCheckMySQL(EnteredCode As String, HardwareIDCode As String, Optional OverwriteHardware As Boolean = False)
        Dim ModderOut As ModUploaderClass = Nothing
        Dim ModdingQuery = "SELECT Code,ModderName,HardwareID FROM ModMakerCodes where Code = @Code"
        Dim ConnectionString As String = "server=" & DatabaseServer & ";uid=appuser;pwd=YOUR_DB_PASSWORD;database=WrestleToolUserInformation;port=3211;"
        Using dbConnection As New MySql.Data.MySqlClient.MySqlConnection(ConnectionString)
            Using ModCommand As New MySql.Data.MySqlClient.MySqlCommand
                With ModCommand
                    .Connection = dbConnection
                    .CommandText = ModdingQuery
                    .CommandType = CommandType.Text
                    .Parameters.AddWithValue("@Code", EnteredCode)
                    Try
                        dbConnection.Open()
                        Dim Dreader As MySql.Data.MySqlClient.MySqlDataReader
                        Dreader = .ExecuteReader()
                        ' If several rows share the code, the last one read is kept.
                        While Dreader.Read()
                            ModderOut = New ModUploaderClass
                            ModderOut.CodeString = Dreader("Code")
                            ModderOut.ModderName = Dreader("ModderName")
                            ' A NULL hardware ID leaves ExistingHardware as Nothing. In VB,
                            ' Nothing compares equal to "", so the check below treats it as not
                            ' yet entered.
                            If Not IsDBNull(Dreader("HardwareID")) Then
                                ModderOut.ExistingHardware = Dreader("HardwareID")
                            End If
                        End While
                    Catch ex As Exception
                        MessageBox.Show(ex.Message)
                    Finally
                        dbConnection.Close()
                    End Try
                End With
            End Using
        End Using
        If Not ModderOut Is Nothing Then
            If ModderOut.ExistingHardware <> "" Then
                Return "Modder" & "|" & ModderOut.ModderName & "|Already Entered"
            Else
                Return "Modder" & "|" & ModderOut.ModderName
            End If
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Binds a modder code to a hardware ID, overwriting any stored value, and resets TIMESTAMP.
    ''' CheckModderHardware later finds the modder through this hardware ID, so each machine should
    ''' be bound to a single code for that lookup to be unambiguous.
    ''' </summary>
    Public Shared Sub ModUploadUpdateMySQL(EnteredCode As String, HardwareIDCode As String)
        Dim Insertquery As String = "UPDATE ModMakerCodes SET HardwareID= @Hardware, TIMESTAMP= DEFAULT  WHERE Code= @Code"
        Dim ConnectionString As String = "server=" & DatabaseServer & ";uid=appuser;pwd=YOUR_DB_PASSWORD;database=WrestleToolUserInformation;port=3211;"
        Using dbConnection As New MySql.Data.MySqlClient.MySqlConnection(ConnectionString)
            Using ModCommand As New MySql.Data.MySqlClient.MySqlCommand
                With ModCommand
                    .Connection = dbConnection
                    .CommandText = Insertquery
                    .CommandType = CommandType.Text
                    .Parameters.AddWithValue("@Code", EnteredCode)
                    .Parameters.AddWithValue("@Hardware", HardwareIDCode)
                    Try
                        dbConnection.Open()
                        .ExecuteNonQuery()
                    Catch ex As Exception
                        MessageBox.Show(ex.Message)
                    Finally
                        dbConnection.Close()
                    End Try
                End With
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Holds one Downloads row. Both fields are strings, so the timestamp and file id are converted
    ''' to text when read.
    ''' </summary>
    Public Class ModDownloadsLogs
        Public TimeStamp As String
        Public FileNumber As String
    End Class

    ''' <summary>
    ''' Lists the downloads recorded under one UniqueID, meaning the value ReportDownloadSQL stored.
    ''' Results fill slots from 0 up to at most 1001 rows, and the remaining slots stay Nothing.
    ''' </summary>
    Public Shared Function ModDownloadStats(UniqueID As String) As ModDownloadsLogs()
        Dim DownLogOut(1000) As ModDownloadsLogs
        Dim PullQuery As String = "SELECT TIMESTAMP,Fileid FROM Downloads where UniqueID = @UnID"
        Dim ConnectionString As String = "server=" & DatabaseServer & ";uid=appuser;pwd=YOUR_DB_PASSWORD;database=WrestleToolUserInformation;port=3211;"
        Using dbConnection As New MySql.Data.MySqlClient.MySqlConnection(ConnectionString)
            Using ModCommand As New MySql.Data.MySqlClient.MySqlCommand
                With ModCommand
                    .Connection = dbConnection
                    .CommandText = PullQuery
                    .CommandType = CommandType.Text
                    .Parameters.AddWithValue("@UnID", UniqueID)
                    Try
                        dbConnection.Open()
                        Dim Dreader As MySql.Data.MySqlClient.MySqlDataReader
                        Dreader = .ExecuteReader()
                        Dim i As Integer = 0
                        While Dreader.Read()
                            DownLogOut(i) = New ModDownloadsLogs
                            DownLogOut(i).TimeStamp = Dreader("TIMESTAMP")
                            DownLogOut(i).FileNumber = Dreader("Fileid")
                            i += 1
                        End While
                    Catch ex As Exception
                        MessageBox.Show(ex.Message)
                    Finally
                        dbConnection.Close()
                    End Try
                End With
            End Using
        End Using
        Return DownLogOut
    End Function

    ''' <summary>
    ''' Holds one HashTable row as read by UserErrorLogStats. The three optional text fields stay
    ''' Nothing when the column is NULL.
    ''' </summary>
    Public Class UserErrorLogs
        Public TimeStamp As String
        Public FileName As String
        Public FileDate As String
        Public FileVersion As String
        Public FileDescription As String
        Public UserDescription As String
    End Class

    ''' <summary>
    ''' Lists the error reports filed under one UHashID, the column SubmitLogMySQL fills from the
    ''' log's user hash. TIMESTAMP, FileName and FileDate have no NULL check, so a NULL in any of
    ''' them ends the read at that row.
    ''' </summary>
    Public Shared Function UserErrorLogStats(UniqueID As String) As UserErrorLogs()
        Dim ErrorOut(1000) As UserErrorLogs
        Dim PullQuery As String = "SELECT TIMESTAMP,FileName,FileDate,FileVersion,FileDescription,UserDescription FROM HashTable where UHashID = @UnID"
        Dim ConnectionString As String = "server=" & DatabaseServer & ";uid=appuser;pwd=YOUR_DB_PASSWORD;database=WrestleToolUserInformation;port=3211;"
        Using dbConnection As New MySql.Data.MySqlClient.MySqlConnection(ConnectionString)
            Using ModCommand As New MySql.Data.MySqlClient.MySqlCommand
                With ModCommand
                    .Connection = dbConnection
                    .CommandText = PullQuery
                    .CommandType = CommandType.Text
                    .Parameters.AddWithValue("@UnID", UniqueID)
                    Try
                        dbConnection.Open()
                        Dim Dreader As MySql.Data.MySqlClient.MySqlDataReader
                        Dreader = .ExecuteReader()
                        Dim i As Integer = 0
                        While Dreader.Read()
                            ErrorOut(i) = New UserErrorLogs
                            ErrorOut(i).TimeStamp = Dreader("TIMESTAMP")
                            ErrorOut(i).FileName = Dreader("FileName")
                            ErrorOut(i).FileDate = Dreader("FileDate")
                            If Not IsDBNull(Dreader("FileVersion")) Then
                                ErrorOut(i).FileVersion = Dreader("FileVersion")
                            End If
                            If Not IsDBNull(Dreader("FileDescription")) Then
                                ErrorOut(i).FileDescription = Dreader("FileDescription")
                            End If
                            If Not IsDBNull(Dreader("UserDescription")) Then
                                ErrorOut(i).UserDescription = Dreader("UserDescription")
                            End If
                            i += 1
                        End While
                    Catch ex As Exception
                        MessageBox.Show(ex.Message)
                    Finally
                        dbConnection.Close()
                    End Try
                End With
            End Using
        End Using
        Return ErrorOut
    End Function

    ''' <summary>
    ''' Holds one UserCodes entry. CodeType holds a label derived from the code, not the submitted
    ''' code itself.
    ''' </summary>
    Public Class CodeEntryLogs
        Public TimeStamp As String
        Public CodeType As String
    End Class

    ''' <summary>
    ''' Lists the codes entered under one hardware ID, as stored by EnterCodeMySQL. Each stored code
    ''' is passed through GetCodeType, so the raw codes are not returned.
    ''' </summary>
    Public Shared Function CodeEntryStats(UniqueID As String) As CodeEntryLogs()
        Dim CodeOut(1000) As CodeEntryLogs
        Dim PullQuery As String = "SELECT TIMESTAMP,SubmittedCode FROM UserCodes where HardwareID = @UnID"
        Dim ConnectionString As String = "server=" & DatabaseServer & ";uid=appuser;pwd=YOUR_DB_PASSWORD;database=WrestleToolUserInformation;port=3211;"
        Using dbConnection As New MySql.Data.MySqlClient.MySqlConnection(ConnectionString)
            Using ModCommand As New MySql.Data.MySqlClient.MySqlCommand
                With ModCommand
                    .Connection = dbConnection
                    .CommandText = PullQuery
                    .CommandType = CommandType.Text
                    .Parameters.AddWithValue("@UnID", UniqueID)
                    Try
                        dbConnection.Open()
                        Dim Dreader As MySql.Data.MySqlClient.MySqlDataReader
                        Dreader = .ExecuteReader()
                        Dim i As Integer = 0
                        While Dreader.Read()
                            CodeOut(i) = New CodeEntryLogs
                            CodeOut(i).TimeStamp = Dreader("TIMESTAMP")
                            CodeOut(i).CodeType = GetCodeType(Dreader("SubmittedCode"), UniqueID, True)
                            i += 1
                        End While
                    Catch ex As Exception
                        MessageBox.Show(ex.Message)
                    Finally
                        dbConnection.Close()
                    End Try
                End With
            End Using
        End Using
        Return CodeOut
    End Function

    ''' <summary>
    ''' Returns Nothing unless CheckModderHardware confirms that this hardware ID belongs to
    ''' ModderName. After that check, it lists ServerFiles rows whose Source column equals the
    ''' modder name. Unlike DownloadListSQL, it reads WrestlerName, Source and Attire from stored
    ''' columns instead of parsing file names.
    ''' </summary>
    Public Shared Function UploadedFileLogs(ModderName As String, HardWareID As String) As FileListData()
        If CheckModderHardware(ModderName, HardWareID) = True Then
            ' Gives 10001 slots, matching the query's LIMIT 10000.
            Dim FileOut(10000) As FileListData
            Dim PullQuery As String = "SELECT id,TIMESTAMP," & vbNewLine &
                        "Alpha,Beta,Public,PreviewImage,PofoMoveset,WrestlerName,Source,Attire," & vbNewLine &
                        "HashTag1,HashTag2,HashTag3,HashTag4,HashTag5 FROM ServerFiles Where Source = @Modder  LIMIT 10000"
            Dim ConnectionString As String = "server=" & DatabaseServer & ";uid=appuser;pwd=YOUR_DB_PASSWORD;database=WrestleToolFileDatabase;port=3211;"
            Using dbConnection As New MySql.Data.MySqlClient.MySqlConnection(ConnectionString)
                Using ListCommand As New MySql.Data.MySqlClient.MySqlCommand
                    With ListCommand
                        .Connection = dbConnection
                        .CommandText = PullQuery
                        .CommandType = CommandType.Text
                        .Parameters.AddWithValue("@Modder", ModderName)
                        Dim i As Integer = 0
                        Try
                            dbConnection.Open()
                            Dim Dreader As MySql.Data.MySqlClient.MySqlDataReader
                            Dreader = .ExecuteReader()
                            While Dreader.Read()
                                FileOut(i) = New FileListData()
                                FileOut(i).Id = Dreader("id")
                                FileOut(i).TIMESTAMP = Dreader("TIMESTAMP")
                                FileOut(i).WrestlerName = Dreader("WrestlerName")
                                FileOut(i).Source = Dreader("Source")
                                FileOut(i).Attire = Dreader("Attire")
                                FileOut(i).Alpha = Dreader("Alpha")
                                FileOut(i).Beta = Dreader("Beta")
                                FileOut(i).PublicRelease = Dreader("Public")
                                If IsDBNull(Dreader("PreviewImage")) Then
                                    FileOut(i).PreviewImage = Nothing
                                Else
                                    FileOut(i).PreviewImage = Dreader("PreviewImage")
                                End If
                                ' Only the moveset flag is kept here. The moveset file names are
                                ' not selected by this query.
                                If Dreader("PofoMoveset") = True Then
                                    FileOut(i).PofoMoveset = True
                                Else
                                    FileOut(i).PofoMoveset = False
                                End If
                                If IsDBNull(Dreader("HashTag1")) Then
                                    FileOut(i).HashTag1 = Nothing
                                Else
                                    FileOut(i).HashTag1 = Dreader("HashTag1")
                                End If
                                If IsDBNull(Dreader("HashTag2")) Then
                                    FileOut(i).HashTag2 = Nothing
                                Else
                                    FileOut(i).HashTag2 = Dreader("HashTag2")
                                End If
                                If IsDBNull(Dreader("HashTag3")) Then
                                    FileOut(i).HashTag3 = Nothing
                                Else
                                    FileOut(i).HashTag3 = Dreader("HashTag3")
                                End If
                                If IsDBNull(Dreader("HashTag4")) Then
                                    FileOut(i).HashTag4 = Nothing
                                Else
                                    FileOut(i).HashTag4 = Dreader("HashTag4")
                                End If
                                If IsDBNull(Dreader("HashTag5")) Then
                                    FileOut(i).HashTag5 = Nothing
                                Else
                                    FileOut(i).HashTag5 = Dreader("HashTag5")
                                End If
                                i += 1
                            End While
                        Catch ex As Exception
                            MessageBox.Show(ex.Message)
                        Finally
                            dbConnection.Close()
                        End Try

                    End With
                End Using
            End Using
            ' Callers must tell Nothing (hardware check failed) apart from an array whose slots
            ' are all Nothing (no files or a failed read).
            Return FileOut
        Else
            Return Nothing
        End If
    End Function

    Public Shared Function GetDownloadData(FileIDList As List(Of String)) As ModDownloadsLogs()
        Dim DownLogOut(100000) As ModDownloadsLogs
        ' An empty list returns the all-Nothing array with no query, because "IN ()" is not valid
        ' SQL.
        If FileIDList.Count = 0 Then Return DownLogOut
        Dim PullQuery As String = "SELECT TIMESTAMP,Fileid FROM Downloads where Fileid IN "
        Dim ParamNames As New List(Of String)
        For IDIndex = 0 To FileIDList.Count - 1
            ParamNames.Add("@F" & IDIndex)
        Next
        Dim UploadFileIDs As String = "(" & String.Join(",", ParamNames.ToArray()) & ")"
        PullQuery = PullQuery & UploadFileIDs
        Dim ConnectionString As String = "server=" & DatabaseServer & ";uid=appuser;pwd=YOUR_DB_PASSWORD;database=WrestleToolUserInformation;port=3211;"
        Using dbConnection As New MySql.Data.MySqlClient.MySqlConnection(ConnectionString)
            Using ModCommand As New MySql.Data.MySqlClient.MySqlCommand
                With ModCommand
                    .Connection = dbConnection
                    .CommandText = PullQuery
                    .CommandType = CommandType.Text
                    For IDIndex = 0 To FileIDList.Count - 1
                        .Parameters.AddWithValue("@F" & IDIndex, FileIDList(IDIndex))
                    Next
                    Try
                        dbConnection.Open()
                        Dim Dreader As MySql.Data.MySqlClient.MySqlDataReader
                        Dreader = .ExecuteReader()
                        Dim i As Integer = 0
                        While Dreader.Read()
                            DownLogOut(i) = New ModDownloadsLogs
                            DownLogOut(i).TimeStamp = Dreader("TIMESTAMP")
                            DownLogOut(i).FileNumber = Dreader("Fileid")
                            i += 1
                        End While
                    Catch ex As Exception
                        ' The appended query text shows only placeholders, never the bound ids.
                        MessageBox.Show(ex.Message & vbNewLine & PullQuery)
                    Finally
                        dbConnection.Close()
                    End Try
                End With
            End Using
        End Using
        Return DownLogOut
    End Function
    ''' <summary>
    ''' Returns True when the ModderName stored for this hardware ID equals the given name. If
    ''' several rows match, the last one read decides. With no row, or a failed query,
    ''' ReturnedModder stays "", so the result is True only for an empty or Nothing ModderName,
    ''' because Nothing equals "" in VB.
    ''' </summary>
    Public Shared Function CheckModderHardware(ModderName As String, ModderHardwareID As String) As Boolean
        Dim ReturnedModder As String = ""
        Dim ModdingQuery = "SELECT ModderName FROM ModMakerCodes where HardwareID = @Hardware"
        Dim ConnectionString As String = "server=" & DatabaseServer & ";uid=appuser;pwd=YOUR_DB_PASSWORD;database=WrestleToolUserInformation;port=3211;"
        Using dbConnection As New MySql.Data.MySqlClient.MySqlConnection(ConnectionString)
            Using ModCommand As New MySql.Data.MySqlClient.MySqlCommand
                With ModCommand
                    .Connection = dbConnection
                    .CommandText = ModdingQuery
                    .CommandType = CommandType.Text
                    .Parameters.AddWithValue("@Hardware", ModderHardwareID)
                    Try
                        dbConnection.Open()
                        Dim Dreader As MySql.Data.MySqlClient.MySqlDataReader
                        Dreader = .ExecuteReader()
                        While Dreader.Read()
                            ReturnedModder = Dreader("ModderName")
                        End While
                    Catch ex As Exception
                        MessageBox.Show(ex.Message)
                    Finally
                        dbConnection.Close()
                    End Try
                End With
            End Using
        End Using

        If ReturnedModder = ModderName Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' IDType picks a table: "Download", "Error" or "Code". Every row carrying the ID has that
    ''' column set to 0, so the rows remain but no longer match the ID in the stats methods. Any
    ''' other IDType returns without touching the database.
    ''' </summary>
    Public Shared Sub SumbitRemovalRequest(IDType As String, IDNumber As String)
        Dim UpdateQuery As String = ""
        If IDType = "Download" Then
            UpdateQuery = "UPDATE Downloads SET UniqueID=0 WHERE UniqueID=@Code"
        ElseIf IDType = "Error" Then
            UpdateQuery = "UPDATE HashTable SET UHashID=0 WHERE UHashID=@Code"
        ElseIf IDType = "Code" Then
            UpdateQuery = "UPDATE UserCodes SET HardwareID=0 WHERE HardwareID=@Code"
        Else
            Exit Sub
        End If
        Dim ConnectionString As String = "server=" & DatabaseServer & ";uid=appuser;pwd=YOUR_DB_PASSWORD;database=WrestleToolUserInformation;port=3211;"
        Using dbConnection As New MySql.Data.MySqlClient.MySqlConnection(ConnectionString)
            Using ModCommand As New MySql.Data.MySqlClient.MySqlCommand
                With ModCommand
                    .Connection = dbConnection
                    .CommandText = UpdateQuery
                    .CommandType = CommandType.Text
                    .Parameters.AddWithValue("@Code", IDNumber)
                    Try
                        dbConnection.Open()
                        .ExecuteNonQuery()
                    Catch ex As Exception
                        MessageBox.Show(ex.Message)
                    Finally
                        dbConnection.Close()
                    End Try
                End With
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Holds one slot row as read by GetServerSlotInfo. DefaultWrestler comes from Default2K18,
    ''' ServerHasPofo from ServerPofo, ServerHasMoveset from ServerMoveset, SlotUnassigned from
    ''' Available, SlotUploadable from Uploadable, PofoFileName from PofoFile and MovesetFileName
    ''' from MovesetFile.
    ''' </summary>
    Public Class ServerSlotInformation
        Public WrestlerName As String
        Public DefaultWrestler As Boolean
        Public ServerHasPofo As Boolean
        Public ServerHasMoveset As Boolean
        Public SlotUnassigned As Boolean
        Public SlotUploadable As Boolean
        Public PofoFileName As String
        Public MovesetFileName As String
    End Class

    ''' <summary>
    ''' Returns an array indexed by PacID, with 1024 slots numbered 0 to 1023. Slots that no row
    ''' names stay Nothing. A later row with the same PacID replaces the earlier one. None of the
    ''' columns has a NULL check, so a NULL ends the read at that row.
    ''' </summary>
    Public Shared Function GetServerSlotInfo() As ServerSlotInformation()
        Dim SlotInfoOut(1023) As ServerSlotInformation
        Dim PullQuery As String = "SELECT PacID,WrestlerName,Default2K18,ServerPofo,ServerMoveset,Available,Uploadable,PofoFile,MovesetFile " & vbNewLine &
                                  "FROM WrestlerSlotDataBase"
        Dim ConnectionString As String = "server=" & DatabaseServer & ";uid=appuser;pwd=YOUR_DB_PASSWORD;database=WrestleToolFileDatabase;port=3211;"
        Using dbConnection As New MySql.Data.MySqlClient.MySqlConnection(ConnectionString)
            Using ModCommand As New MySql.Data.MySqlClient.MySqlCommand
                With ModCommand
                    .Connection = dbConnection
                    .CommandText = PullQuery
                    .CommandType = CommandType.Text
                    Try
                        dbConnection.Open()
                        Dim Dreader As MySql.Data.MySqlClient.MySqlDataReader
                        Dreader = .ExecuteReader()
                        While Dreader.Read()
                            Dim NewSlotData As New ServerSlotInformation
                            NewSlotData.WrestlerName = Dreader("WrestlerName")
                            NewSlotData.DefaultWrestler = Dreader("Default2K18")
                            NewSlotData.ServerHasPofo = Dreader("ServerPofo")
                            NewSlotData.ServerHasMoveset = Dreader("ServerMoveset")
                            NewSlotData.SlotUnassigned = Dreader("Available")
                            NewSlotData.SlotUploadable = Dreader("Uploadable")
                            NewSlotData.PofoFileName = Dreader("PofoFile")
                            NewSlotData.MovesetFileName = Dreader("MovesetFile")
                            ' PacID is converted to an index here. A value outside 0 to 1023
                            ' throws, and the Catch ends the read, keeping the slots filled so
                            ' far.
                            SlotInfoOut(Dreader("PacID")) = NewSlotData
                        End While
                    Catch ex As Exception
                        MessageBox.Show(ex.Message)
                    Finally
                        dbConnection.Close()
                    End Try
                End With
            End Using
        End Using
        Return SlotInfoOut
    End Function
    ''' <summary>
    ''' Inserts a new ServerFiles row. Alpha=1, Beta=0 and Public=0 are fixed in the SQL, so of
    ''' DownloadListSQL's base filters only its alpha branch can select the new row. Returns False
    ''' only when opening or executing fails, and a message box appears in both cases.
    ''' </summary>
    Public Shared Function AddModToServer(FullData As AWSFunctions.UploadArgs) As Boolean
        Dim SubmitQuery As String = "INSERT INTO ServerFiles " & vbNewLine &
                                    "        (InRingFileName,EntranceFileName,Alpha,Beta,Public,PreviewImage," & vbNewLine &
                                    "        PofoMoveset,PofoFileName,MoveFileName," & vbNewLine &
                                    "        HashTag1,HashTag2,HashTag3,HashTag4,HashTag5) " & vbNewLine &
                                    "        values (@InRing,@Entrance,1,0,0,@Image," & vbNewLine &
                                    "        @PoMove,@Pofo,@Move," & vbNewLine &
                                    "        @HT1,@HT2,@HT3,@HT4,@HT5)"
        Dim ConnectionString As String = "server=" & DatabaseServer & ";uid=appuser;pwd=YOUR_DB_PASSWORD;database=WrestleToolFileDatabase;port=3211;"
        Using dbConnection As New MySql.Data.MySqlClient.MySqlConnection(ConnectionString)
            Using SubmitCommand As New MySql.Data.MySqlClient.MySqlCommand
                With SubmitCommand
                    .Connection = dbConnection
                    .CommandText = SubmitQuery
                    .CommandType = CommandType.Text
                    .Parameters.AddWithValue("@InRing", FullData._InRingFileName)

                    ' Empty optional fields are stored as SQL NULL, which the readers turn back
                    ' into Nothing. A Nothing field also takes this branch, because Nothing equals
                    ' "" in VB.
                    If FullData._EntranceFileName = "" Then
                        .Parameters.AddWithValue("@Entrance", DBNull.Value)
                    Else : .Parameters.AddWithValue("@Entrance", FullData._EntranceFileName)
                    End If

                    If FullData._PreviewLink = "" Then
                        .Parameters.AddWithValue("@Image", DBNull.Value)
                    Else : .Parameters.AddWithValue("@Image", FullData._PreviewLink)
                    End If

                    ' With the flag off, both file names are stored as NULL even if FullData holds
                    ' values. This matches DownloadListSQL, which ignores them when the flag is
                    ' false.
                    If FullData._PofoMoveset = True Then
                        .Parameters.AddWithValue("@PoMove", 1)
                        .Parameters.AddWithValue("@Pofo", FullData._PofoFileName)
                        .Parameters.AddWithValue("@Move", FullData._MoveFileName)
                    Else
                        .Parameters.AddWithValue("@PoMove", 0)
                        .Parameters.AddWithValue("@Pofo", DBNull.Value)
                        .Parameters.AddWithValue("@Move", DBNull.Value)
                    End If

                    If FullData._HashTag1 = "" Then
                        .Parameters.AddWithValue("@HT1", DBNull.Value)
                    Else : .Parameters.AddWithValue("@HT1", FullData._HashTag1)
                    End If

                    If FullData._HashTag2 = "" Then
                        .Parameters.AddWithValue("@HT2", DBNull.Value)
                    Else : .Parameters.AddWithValue("@HT2", FullData._HashTag2)
                    End If

                    If FullData._HashTag3 = "" Then
                        .Parameters.AddWithValue("@HT3", DBNull.Value)
                    Else
                        .Parameters.AddWithValue("@HT3", FullData._HashTag3)
                    End If

                    If FullData._HashTag4 = "" Then
                        .Parameters.AddWithValue("@HT4", DBNull.Value)
                    Else
                        .Parameters.AddWithValue("@HT4", FullData._HashTag4)
                    End If

                    If FullData._HashTag5 = "" Then
                        .Parameters.AddWithValue("@HT5", DBNull.Value)
                    Else
                        .Parameters.AddWithValue("@HT5", FullData._HashTag5)
                    End If

                    Try
                        dbConnection.Open()
                        .ExecuteNonQuery()
                        MessageBox.Show("Mod Submitted: Thank You!")
                    Catch ex As Exception
                        MessageBox.Show(ex.Message)
                        ' Returning from inside Catch still runs Finally before the method exits.
                        Return False
                    Finally
                        dbConnection.Close()
                    End Try
                End With
            End Using
        End Using
        Return True
    End Function

End Class
