''' <summary>
''' Tests CustomMysql and MiveVel against the MariaDB that Database reaches, seeding rows with
''' Database.Execute and reading them back with Database.Rows. xUnit builds a new instance for each
''' fact, so the constructor gives every fact truncated tables and an empty list of message-box
''' texts. Arrays returned by CustomMysql go through Listed before they are counted or indexed, and
''' MessageBoxes.Texts shows what the user was told.
''' </summary>
Public Class DatabaseTests
    Public Sub New()
        Database.Reset()
        MessageBoxes.Clear()
    End Sub

    ''' <summary>
    ''' Keeps the non-Nothing items in their order, so {a, Nothing, b} gives {a, b} and
    ''' Assert.Single and index checks see only filled entries.
    ''' </summary>
    Private Shared Function Listed(Of T)(Items As T()) As List(Of T)
        Return Items.Where(Function(Item) Item IsNot Nothing).ToList()
    End Function

    <Fact>
    Public Sub EnteredCodeIsLoggedOncePerHardwareUnlessOnlyAsked()
        Dim HardwareID As String = CustomMysql.GetUCodeID()
        ' The same code and hardware id are sent twice, and the second call must not add a row, so
        ' COUNT stays 1, which MySQL returns as a Long.
        Dim CodeType = MiveVel.GetCodeType("SOME-CODE", HardwareID)
        MiveVel.GetCodeType("SOME-CODE", HardwareID)
        Assert.Equal(1L, Database.Rows(Database.UserInformation, "SELECT COUNT(*) FROM UserCodes WHERE HardwareID = @p0 AND SubmittedCode = 'SOME-CODE'", HardwareID)(0)(0))

        ' Passing True only asks for the type: OTHER-CODE gives the same type as SOME-CODE here
        ' and adds no row, so the whole table still holds one.
        Assert.Equal(CodeType, MiveVel.GetCodeType("OTHER-CODE", HardwareID, True))
        Assert.Equal(1L, Database.Rows(Database.UserInformation, "SELECT COUNT(*) FROM UserCodes")(0)(0))
        Assert.Empty(MessageBoxes.Texts())
    End Sub

    <Fact>
    Public Sub RefreshCodeIsFreshThenUsed()
        Database.Execute(Database.UserInformation, "INSERT INTO RefreshCodes (Code) VALUES ('R-1')")
        ' A refresh code reads "Refresh" while unused and "Used Refresh" once RefreshTakeMySQL has
        ' run; a code the table lacks gives an empty string.
        Assert.Equal("Refresh", CustomMysql.RefreshCheckMySQL("R-1"))
        CustomMysql.RefreshTakeMySQL("R-1")
        Assert.Equal("Used Refresh", CustomMysql.RefreshCheckMySQL("R-1"))
        Assert.Equal("", CustomMysql.RefreshCheckMySQL("R-2"))
    End Sub

    <Fact>
    Public Sub ErrorLogKeepsTheLastExeHashAndIsListedForTheUser()
        Dim ExePath As String = Path.GetTempFileName()
        File.WriteAllText(ExePath, "abc")
        ' CheckValidExe must run first, because the submitted log keeps the hash of the last exe
        ' checked: here the SHA-256 of the three bytes "abc", asserted below.
        MiveVel.CheckValidExe(ExePath)
        Dim UserHash As String = CustomMysql.GetUHashID()
        CustomMysql.SubmitLogMySQL(New ErrorLogClass With {._FileName = "game.exe", ._FileDate = "2018-10-04", ._FileVersion = "1.0",
                                   ._FileDesciption = "the game", ._UserDescription = "crashed", ._UserHash = UserHash})
        Assert.Equal({"Information Submitted: Thank You!"}, MessageBoxes.Texts())
        Assert.Equal("ba7816bf8f01cfea414140de5dae2223b00361a396177a9cb410ff61f20015ad",
                     Database.Rows(Database.UserInformation, "SELECT SubmittedHash FROM HashTable")(0)(0))

        Dim Logs = Listed(CustomMysql.UserErrorLogStats(UserHash))
        Assert.Equal({"game.exe", "2018-10-04", "1.0", "the game", "crashed"},
                     {Logs(0).FileName, Logs(0).FileDate, Logs(0).FileVersion, Logs(0).FileDescription, Logs(0).UserDescription})
        Assert.Single(Logs)
        Assert.Empty(Listed(CustomMysql.UserErrorLogStats("someone else")))
    End Sub

    <Fact>
    Public Sub SetupFilesFollowTheGameAndTheFlags()
        Dim Insert = "INSERT INTO SetupFiles (DownloadPath, InstallPath, DLCFile, StringFile, PacPlusFile, WWE2K18, WWE2K19) VALUES (@p0, 'install', @p1, @p2, @p3, @p4, @p5)"
        ' The five numbers are DLCFile, StringFile, PacPlusFile and the two game columns, so
        ' "string" is both a DLC file and a string file, for the first game only.
        Database.Execute(Database.FileDatabase, Insert, "base", 0, 0, 0, 1, 0)
        Database.Execute(Database.FileDatabase, Insert, "dlc", 1, 0, 0, 1, 0)
        Database.Execute(Database.FileDatabase, Insert, "string", 1, 1, 0, 1, 0)
        Database.Execute(Database.FileDatabase, Insert, "pacplus", 0, 0, 1, 1, 0)
        Database.Execute(Database.FileDatabase, Insert, "base 2K19", 0, 0, 0, 0, 1)
        MiveVel.GameNameFull = MiveVel.GameType.WWE2K18
        Try
            Dim Paths = Function(List As FileListDataClass()) Listed(List).Select(Function(Item) Item.DownloadPath).ToArray()
            ' With no flag, the current game's rows with DLCFile 0 come back: "base" and "pacplus"
            ' but not "dlc" or "string", while the game column filters out "base 2K19".
            Assert.Equal({"base", "pacplus"}, Paths(CustomMysql.SetupSQL()))
            Assert.Equal({"string"}, Paths(CustomMysql.SetupSQL(StringOnly:=True)))
            Assert.Equal({"pacplus"}, Paths(CustomMysql.SetupSQL(PacPLusOnly:=True)))
            Assert.Equal({"dlc", "string"}, Paths(CustomMysql.SetupSQL(DLCFiles:=True)))
            Assert.Equal("install", CustomMysql.SetupSQL()(0).InstallPath)
            MiveVel.GameNameFull = MiveVel.GameType.WWE2K19
            Assert.Equal({"base 2K19"}, Paths(CustomMysql.SetupSQL()))
            Assert.Empty(MessageBoxes.Texts())

            ' StringOnly or PacPLusOnly together with DLCFiles is refused: the call gives Nothing
            ' and shows one error box each time.
            Assert.Null(CustomMysql.SetupSQL(StringOnly:=True, DLCFiles:=True))
            Assert.Null(CustomMysql.SetupSQL(PacPLusOnly:=True, DLCFiles:=True))
            Assert.Equal({"Error in Setup Request", "Error in Setup Request"}, MessageBoxes.Texts())
        Finally
            ' GameNameFull is shared static state, so restoring Unknown here, even when an
            ' assertion fails, keeps the game type out of later facts.
            MiveVel.GameNameFull = MiveVel.GameType.Unknown
        End Try
    End Sub

    <Fact>
    Public Sub UpdateCheckGivesTheNewestVersionTheUserMayHave()
        Dim Insert = "INSERT INTO AppVersion (VersionNumber, Required, Alpha, Beta, Notes) VALUES (@p0, @p1, @p2, @p3, @p4)"
        Database.Execute(Database.FileDatabase, Insert, "1.0", 1, 0, 0, "public")
        Database.Execute(Database.FileDatabase, Insert, "1.1", 0, 0, 1, "beta")
        Database.Execute(Database.FileDatabase, Insert, "1.2", 0, 1, 0, "alpha")
        ' Alpha and Beta mark pre-release rows that count only for users with the matching flag: a
        ' plain user gets 1.0, a beta user gets 1.1 because 1.2 is alpha-only, and an alpha user
        ' gets 1.2.
        Dim Check = Function(Alpha As Boolean, Beta As Boolean) CustomMysql.UpdateMySQL(New UpdateArgsClass With {._AlphaValid = Alpha, ._BetaValid = Beta})
        Dim PublicUpdate = Check(False, False)
        Assert.Equal({"1.0", "True", "public"}, {PublicUpdate._VersionNumber, PublicUpdate._UpdateRequired, PublicUpdate._VersionNotes})
        Assert.Equal("1.1", Check(False, True)._VersionNumber)
        Assert.Equal("1.2", Check(True, False)._VersionNumber)
    End Sub

    <Fact>
    Public Sub ModListSplitsFileNamesAndAddsTheModdersPasscodeMods()
        Dim Insert = "INSERT INTO ServerFiles (InRingFileName, Alpha, Public, Passcode, PofoMoveset, PofoFileName, MoveFileName, HashTag1, WWE2K18) VALUES (@p0, @p1, 1, @p2, @p3, @p4, @p5, @p6, 1)"
        ' Rows without a Passcode are listed for everyone; a row with one is listed only when its
        ' code is in the passcode list given to DownloadListSQL.
        Database.Execute(Database.FileDatabase, Insert, "pac_Cena_Modder1.pac", 1, Nothing, 0, Nothing, Nothing, Nothing)
        Database.Execute(Database.FileDatabase, Insert, "pac_Rock_Modder2_Suit.pac", 1, Nothing, 1, "pofo.pac", "move.pac", "#rock")
        Database.Execute(Database.FileDatabase, Insert, "pac_Hidden_Modder3.pac", 1, "SECRET", 0, Nothing, Nothing, Nothing)
        Database.Execute(Database.FileDatabase, Insert, "pac_Other_Modder4.pac", 1, "ELSE", 0, Nothing, Nothing, Nothing)
        MiveVel.GameNameFull = MiveVel.GameType.WWE2K18
        Try
            ' The list holds only SECRET, so Modder4's ELSE row drops out and the other three come
            ' back in insert order.
            Dim Mods = Listed(CustomMysql.DownloadListSQL("", "", New List(Of String) From {"SECRET"}))
            ' InRingFileName splits at underscores into wrestler, source and attire, with Default
            ' when there is no attire part: pac_Cena_Modder1.pac gives Cena, Modder1, Default.
            Assert.Equal({"Cena|Modder1|Default", "Rock|Modder2|Suit", "Hidden|Modder3|Default"},
                         Mods.Select(Function(Item) Item.WrestlerName & "|" & Item.Source & "|" & Item.Attire).ToArray())
            Assert.Equal({False, True, False}, Mods.Select(Function(Item) Item.PofoMoveset).ToArray())
            Assert.Equal({"pofo.pac", "move.pac", "#rock"}, {Mods(1).PofoFileName, Mods(1).MoveFileName, Mods(1).HashTag1})
            Assert.Null(Mods(0).HashTag1)
            Assert.Empty(MessageBoxes.Texts())
        Finally
            MiveVel.GameNameFull = MiveVel.GameType.Unknown
        End Try
    End Sub

    <Fact>
    Public Sub DownloadsAreLoggedAndCounted()
        CustomMysql.ReportDownloadSQL(7, "user-1")
        CustomMysql.ReportDownloadSQL(8, "user-1")
        CustomMysql.ReportDownloadSQL(7, "user-2")
        Assert.Equal({"7", "8"}, Listed(CustomMysql.ModDownloadStats("user-1")).Select(Function(Log) Log.FileNumber).ToArray())
        ' GetDownloadData gives one entry per logged download of the listed files: file 7 was
        ' fetched by two users, so it appears twice, and file 9, never fetched, does not appear at
        ' all.
        Dim Stats = Listed(CustomMysql.GetDownloadData(New List(Of String) From {"7", "9"}))
        Assert.Equal({"7", "7"}, Stats.Select(Function(Log) Log.FileNumber).ToArray())
        Assert.All(Stats, Sub(Log) Assert.False(String.IsNullOrEmpty(Log.TimeStamp)))
    End Sub

    <Fact>
    Public Sub HardwareIdsAreStableAndDistinct()
        Dim Ids = {CustomMysql.GetUDownloadID(), CustomMysql.GetUHashID(), CustomMysql.GetUCodeID()}
        ' Each id is 32 lowercase hex digits; the three kinds differ from one another, yet each
        ' comes back the same when asked again.
        Assert.All(Ids, Sub(Id) Assert.Matches("^[0-9a-f]{32}$", Id))
        Assert.Equal(3, Ids.Distinct().Count())
        Assert.Equal(Ids, {CustomMysql.GetUDownloadID(), CustomMysql.GetUHashID(), CustomMysql.GetUCodeID()})
    End Sub

    <Fact>
    Public Sub ModderCodeTakesTheModdersHardware()
        Database.Execute(Database.UserInformation, "INSERT INTO ModMakerCodes (Code, ModderName) VALUES ('M-1', 'Modder1')")
        Assert.Equal("", CustomMysql.ModUploadCheckMySQL("M-2", "hw"))
        ' Answers are pipe-separated: "Modder" and the modder's name, plus "Already Entered" once
        ' ModUploadUpdateMySQL has run. An unknown code gives an empty string.
        Assert.Equal("Modder|Modder1", CustomMysql.ModUploadCheckMySQL("M-1", "hw"))
        ' Checking a code does not bind the hardware; only ModUploadUpdateMySQL does, and
        ' afterwards the id matches Modder1 and no other name.
        Assert.False(CustomMysql.CheckModderHardware("Modder1", "hw"))
        CustomMysql.ModUploadUpdateMySQL("M-1", "hw")
        Assert.Equal("Modder|Modder1|Already Entered", CustomMysql.ModUploadCheckMySQL("M-1", "hw"))
        Assert.True(CustomMysql.CheckModderHardware("Modder1", "hw"))
        Assert.False(CustomMysql.CheckModderHardware("Modder2", "hw"))
    End Sub

    <Fact>
    Public Sub CodeEntriesAreListedWithTheirType()
        Database.Execute(Database.UserInformation, "INSERT INTO UserCodes (HardwareID, SubmittedCode) VALUES ('hw', 'C-1'), ('other', 'C-2')")
        Dim Entries = Listed(CustomMysql.CodeEntryStats("hw"))
        Assert.Single(Entries)
        Assert.Equal(MiveVel.GetCodeType("C-1", "hw", True), Entries(0).CodeType)
        Assert.False(String.IsNullOrEmpty(Entries(0).TimeStamp))
    End Sub

    <Fact>
    Public Sub ModderSeesOnlyTheirUploadsFromTheirHardware()
        Database.Execute(Database.UserInformation, "INSERT INTO ModMakerCodes (Code, ModderName, HardwareID) VALUES ('M-1', 'Modder1', 'hw')")
        Database.Execute(Database.FileDatabase, "INSERT INTO ServerFiles (InRingFileName, Alpha) VALUES ('pac_Rock_Modder1_Suit.pac', 1), ('pac_Cena_Modder2.pac', 1)")
        ' The seeded rows carry no modder column, so the match rests on the source part of
        ' InRingFileName, and pac_Cena_Modder2.pac is left out.
        Dim Files = Listed(CustomMysql.UploadedFileLogs("Modder1", "hw"))
        Assert.Equal({"Rock|Modder1|Suit"}, Files.Select(Function(Item) Item.WrestlerName & "|" & Item.Source & "|" & Item.Attire).ToArray())
        Assert.True(Files(0).Alpha)
        ' A hardware id other than the one bound to the code gives Nothing rather than an empty
        ' list, and shows no box.
        Assert.Null(CustomMysql.UploadedFileLogs("Modder1", "other hw"))
        Assert.Empty(MessageBoxes.Texts())
    End Sub

    <Fact>
    Public Sub RemovalRequestClearsTheUsersIdOfThatKind()
        Database.Execute(Database.UserInformation, "INSERT INTO Downloads (Fileid, UniqueID) VALUES (1, 'me'), (2, 'you')")
        Database.Execute(Database.UserInformation, "INSERT INTO HashTable (FileName, FileDate, UHashID) VALUES ('a', 'b', 'me')")
        Database.Execute(Database.UserInformation, "INSERT INTO UserCodes (HardwareID, SubmittedCode) VALUES ('me', 'C')")
        ' GROUP_CONCAT ordered by id turns the Downloads ids into one string such as "me,you", so
        ' a change to a single row shows.
        Dim Ids = Function() {Database.Rows(Database.UserInformation, "SELECT GROUP_CONCAT(UniqueID ORDER BY id) FROM Downloads")(0)(0),
                              Database.Rows(Database.UserInformation, "SELECT UHashID FROM HashTable")(0)(0),
                              Database.Rows(Database.UserInformation, "SELECT HardwareID FROM UserCodes")(0)(0)}
        ' "Everything" is asserted to leave all three tables alone. "Download" overwrites only
        ' this user's Downloads id with "0", and "Error" and "Code" then do the same in HashTable
        ' and UserCodes.
        CustomMysql.SumbitRemovalRequest("Everything", "me")
        Assert.Equal({"me,you", "me", "me"}, Ids())
        CustomMysql.SumbitRemovalRequest("Download", "me")
        Assert.Equal({"0,you", "me", "me"}, Ids())
        CustomMysql.SumbitRemovalRequest("Error", "me")
        CustomMysql.SumbitRemovalRequest("Code", "me")
        Assert.Equal({"0,you", "0", "0"}, Ids())
    End Sub

    <Fact>
    Public Sub SlotInfoIsIndexedByPacId()
        Database.Execute(Database.FileDatabase, "INSERT INTO WrestlerSlotDataBase VALUES (5, 'Cena', 1, 1, 0, 0, 1, 'pofo5.pac', 'move5.pac')")
        Dim Slots = CustomMysql.GetServerSlotInfo()
        ' The result is a fixed 1024-entry array indexed by pac id, with Nothing where no row
        ' exists, so row 5 sits at index 5 and index 4 is empty.
        Assert.Equal(1024, Slots.Length)
        Assert.Null(Slots(4))
        Assert.Equal({"Cena", "pofo5.pac", "move5.pac"}, {Slots(5).WrestlerName, Slots(5).PofoFileName, Slots(5).MovesetFileName})
        Assert.Equal({True, True, False, False, True}, {Slots(5).DefaultWrestler, Slots(5).ServerHasPofo, Slots(5).ServerHasMoveset, Slots(5).SlotUnassigned, Slots(5).SlotUploadable})
    End Sub

    <Fact>
    Public Sub SubmittedModIsAnAlphaOnlyRow()
        Dim Submitted = New AWSFunctions.UploadArgs With {._InRingFileName = "pac_Rock_Modder1.pac", ._EntranceFileName = "", ._PreviewLink = "http://img",
            ._PofoMoveset = True, ._PofoFileName = "pofo.pac", ._MoveFileName = "move.pac", ._HashTag1 = "#a", ._HashTag2 = "", ._HashTag3 = "", ._HashTag4 = "", ._HashTag5 = "#e"}
        Assert.True(CustomMysql.AddModToServer(Submitted))
        Assert.Equal({"Mod Submitted: Thank You!"}, MessageBoxes.Texts())
        ' Empty strings such as EntranceFileName and HashTag2 are stored as NULL, and a submitted
        ' mod starts as Alpha only, with Beta and Public off.
        Dim Row = Database.Rows(Database.FileDatabase, "SELECT InRingFileName, EntranceFileName, Alpha, Beta, Public, PreviewImage, PofoFileName, HashTag1, HashTag2, HashTag5 FROM ServerFiles").Single()
        Assert.Equal(New Object() {"pac_Rock_Modder1.pac", DBNull.Value, True, False, False, "http://img", "pofo.pac", "#a", DBNull.Value, "#e"}, Row)
    End Sub

    <Fact>
    Public Sub SubmittingWithoutTheServerTellsTheUserAndFails()
        CustomMysql.DatabaseServer = "127.0.0.2"
        Assert.False(CustomMysql.AddModToServer(New AWSFunctions.UploadArgs With {._InRingFileName = "pac_A_B.pac"}))
        Assert.Single(MessageBoxes.Texts())
        Assert.NotEqual("Mod Submitted: Thank You!", MessageBoxes.Texts()(0))
    End Sub
End Class
