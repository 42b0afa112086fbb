''' <summary>
''' Tests AWSFunctions against the moto S3 server and the reset databases, using a fresh instance,
''' and so a fresh temp folder, for each test. Direct calls such as GetFileFromFolder and
''' DownloadFile are checked through their returned strings, the files written and the message box
''' texts. The download, upload and update workers run through Storage.Run, which pumps messages
''' until a completion event sets a local flag. Results are then read back from bucket keys, the
''' Downloads and ServerFiles tables and the download count.
''' </summary>
Public Class StorageTests
    ''' <summary>
    ''' A GUID-named temp directory ending in a slash, so file names are joined by plain
    ''' concatenation; each test gets its own because each test gets its own instance.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString()) & "/"
    ''' <summary>
    ''' 1,200,000 bytes cycling through 0 to 250, since taking the value Mod 251 keeps every byte in
    ''' range for CByte.
    ''' </summary>
    Private ReadOnly Big As Byte() = Enumerable.Range(0, 1200000).Select(Function(i) CByte(i Mod 251)).ToArray()

    ''' <summary>
    ''' Runs before every test, so state left by an earlier test cannot leak into this one.
    ''' </summary>
    Public Sub New()
        Database.Reset()
        Storage.Reset()
        MessageBoxes.Clear()
        MiveVel.TimeServers = {"localhost"}
        MiveVel.CheckTimerFile(True)
        ' Only this folder is created, so the "none/" subfolder used in the download test never
        ' exists and the write there must fail.
        Directory.CreateDirectory(Folder)
    End Sub

    <Fact>
    Public Sub FileIsFetchedFromABucketFolder()
        ' The key is the folder name, a slash, then the file name; GetFileFromFolder returns an
        ' empty string on success and a message otherwise.
        Storage.Put(Storage.ToolBucket, "Strings/string.pac", {1, 2, 3})
        Dim Functions As New AWSFunctions()
        Assert.Equal("", Functions.GetFileFromFolder(Storage.ToolBucket, "Strings", "string.pac", Folder))
        Assert.Equal(New Byte() {1, 2, 3}, File.ReadAllBytes(Folder & "string.pac"))
        ' A missing bucket and a missing key give different messages, and a miss writes nothing to
        ' disk.
        Assert.Equal("Bucket does not exist", Functions.GetFileFromFolder("no-such-bucket", "Strings", "string.pac", Folder))
        Assert.Equal("File not found", Functions.GetFileFromFolder(Storage.ToolBucket, "Strings", "other.pac", Folder))
        Assert.False(File.Exists(Folder & "other.pac"))
    End Sub

    <Fact>
    Public Sub DownloadSavesTheFileOrSaysItIsMissing()
        ' One file sits under a folder prefix and one at the bucket root, so DownloadFile is tried
        ' both with and without its folder argument.
        Storage.Put(Storage.ToolBucket, "Mods/a.pac", {4, 5})
        Storage.Put(Storage.ToolBucket, "b.pac", {6})
        Dim Functions As New AWSFunctions()
        Assert.Equal(Folder & "a", Functions.DownloadFile("a.pac", Folder & "a", "Mods"))
        Assert.Equal(New Byte() {4, 5}, File.ReadAllBytes(Folder & "a"))
        Assert.Equal(Folder & "b", Functions.DownloadFile("b.pac", Folder & "b"))
        Assert.Equal("File not found", Functions.DownloadFile("c.pac", Folder & "c"))
        Assert.False(File.Exists(Folder & "c"))
        ' Each hit shows "<name> Found" and the miss shows "File not found", in call order.
        Assert.Equal({"a.pac Found", "b.pac Found", "File not found"}, MessageBoxes.Texts())

        ' A file that can't be written is a failure, not the save location.
        Assert.NotEqual(Folder & "none/b", Functions.DownloadFile("b.pac", Folder & "none/b"))
    End Sub

    <Fact>
    Public Sub DownloadFindsAFileOnALaterListingPage()
        ' S3 listings return at most 1000 keys per page, and "zz.pac" sorts after every "Page1/"
        ' key, so it appears only on the second page.
        For i = 0 To 999
            Storage.Put(Storage.ToolBucket, "Page1/" & i & ".pac", {1})
        Next
        Storage.Put(Storage.ToolBucket, "zz.pac", {2})
        Assert.Equal(Folder & "zz", New AWSFunctions().DownloadFile("zz.pac", Folder & "zz"))
        Assert.Equal(New Byte() {2}, File.ReadAllBytes(Folder & "zz"))
    End Sub

    <Fact>
    Public Sub DownloadWorkerFetchesLogsAndTakesASlotForABigFile()
        Storage.Put(Storage.ToolBucket, "small.pac", {7})
        Storage.Put(Storage.ToolBucket, "big.pac", Big)
        ' After the reset the count reads 5/5; the worker run below must bring it to 4/5.
        Assert.Equal("Downloads: 5/5", MiveVel.GetDownloadCount("x", "x", "id"))
        Dim Functions As New AWSFunctions()
        ' Stays Nothing until ReportAllDownloadsComplete fires, so Success.HasValue serves as the
        ' Run loop's stop condition.
        Dim Success As Boolean? = Nothing
        Dim Progress As New List(Of String)
        AddHandler Functions.ReportAllDownloadsComplete, Sub(Sucessful) Success = Sucessful
        AddHandler Functions.ReportDownloadProgress, Sub(CurrentFile, FileProgress) Progress.Add(CurrentFile)
        ' The two lists pair by index: server file i is saved to install location i.
        Storage.Run(Functions.DownloadFileWorker, New AWSFunctions.DownloadArgs With {
            ._ServerFileLocation = New List(Of String) From {"small.pac", "big.pac"},
            ._InstallFileLocation = New List(Of String) From {Folder & "small", Folder & "big"},
            ._DownloadID = 12, ._DownloadHash = "user-hash"}, Function() Success.HasValue)

        Assert.True(Success)
        Assert.Equal(Big, File.ReadAllBytes(Folder & "big"))
        Assert.Contains("Downloading: small.pac", Progress)
        Assert.Contains("Downloading: big.pac", Progress)
        ' Two files fetched in one run give exactly one Downloads row, carrying the download ID
        ' and hash.
        Assert.Equal(New Object() {12, "user-hash"}, Database.Rows(Database.UserInformation, "SELECT Fileid, UniqueID FROM Downloads").Single())
        Assert.Equal("Downloads: 4/5", MiveVel.GetDownloadCount("x", "x", "id"))
    End Sub

    <Fact>
    Public Sub DownloadWorkerRefusesMoreThan21Files()
        Storage.Put(Storage.ToolBucket, "small.pac", {7})
        Dim Functions As New AWSFunctions()
        Dim Success As Boolean? = Nothing
        AddHandler Functions.ReportAllDownloadsComplete, Sub(Sucessful) Success = Sucessful
        ' 22 copies of one key, one more than the limit in the test's name, each given its own
        ' install path built from its index.
        Dim Files = Enumerable.Repeat("small.pac", 22).ToList()
        Storage.Run(Functions.DownloadFileWorker, New AWSFunctions.DownloadArgs With {
            ._ServerFileLocation = Files, ._InstallFileLocation = Files.Select(Function(Name, i) Folder & i).ToList(),
            ._DownloadID = 12, ._DownloadHash = "user-hash"}, Function() Success.HasValue)

        Assert.False(Success)
        Assert.Equal({"Too Many Files Requested"}, MessageBoxes.Texts())
        ' The refusal happens before anything is fetched or logged.
        Assert.Empty(Directory.GetFiles(Folder))
        Assert.Empty(Database.Rows(Database.UserInformation, "SELECT * FROM Downloads"))
    End Sub

    ''' <summary>
    ''' Uploads the named files from Folder with a fixed modder and in-ring file name and blank
    ''' other fields, returning the progress file names; Done carries no success flag, so results
    ''' are judged afterwards.
    ''' </summary>
    Private Function Upload(Functions As AWSFunctions, HardwareID As String, ParamArray Files As String()) As List(Of String)
        Dim Done As Boolean = False
        Dim Progress As New List(Of String)
        AddHandler Functions.ReportAllUploadsComplete, Sub() Done = True
        AddHandler Functions.ReportUploadProgress, Sub(CurrentFile, FileProgress) Progress.Add(CurrentFile)
        Storage.Run(Functions.UploadingFileWorker, New AWSFunctions.UploadArgs With {
            ._LocalFileLocation = Files.Select(Function(Name) Folder & Name).ToList(), ._UniqueCodeID = HardwareID,
            ._ModderName = "Modder1", ._InRingFileName = "pac_Rock_Modder1.pac", ._EntranceFileName = "", ._PreviewLink = "",
            ._HashTag1 = "", ._HashTag2 = "", ._HashTag3 = "", ._HashTag4 = "", ._HashTag5 = ""}, Function() Done)
        Return Progress
    End Function

    <Fact>
    Public Sub ModderUploadsFilesOnceAndTheModIsSubmitted()
        ' Ties Modder1 to hardware "hw"; each test matches or mismatches this through the
        ' HardwareID it passes to Upload.
        Database.Execute(Database.UserInformation, "INSERT INTO ModMakerCodes (Code, ModderName, HardwareID) VALUES ('M-1', 'Modder1', 'hw')")
        File.WriteAllBytes(Folder & "pac_Rock_Modder1.pac", {1, 2})
        File.WriteAllBytes(Folder & "entrance.pac", {3})
        Dim Progress = Upload(New AWSFunctions(), "hw", "pac_Rock_Modder1.pac", "entrance.pac")
        ' Objects are stored under their bare file names in the upload bucket only.
        Assert.Equal({"entrance.pac", "pac_Rock_Modder1.pac"}, Storage.Keys(Storage.UploadBucket).OrderBy(Function(Key) Key).ToArray())
        Assert.Empty(Storage.Keys(Storage.ToolBucket))
        Assert.Contains("Uploading: entrance.pac", Progress)
        Assert.Equal(New Object() {True, False}, Database.Rows(Database.FileDatabase, "SELECT Alpha, Public FROM ServerFiles").Single())
        Assert.Contains("Mod Submitted: Thank You!", MessageBoxes.Texts())

        ' Cleared so that only the second upload's messages are checked.
        MessageBoxes.Clear()
        Upload(New AWSFunctions(), "hw", "entrance.pac")
        Assert.Contains("Error Uploading File: " & Folder & "entrance.pac", MessageBoxes.Texts())
        Assert.DoesNotContain("File Does Not Exist", MessageBoxes.Texts())
        ' The repeated upload reports an error and adds no second ServerFiles row.
        Assert.Single(Database.Rows(Database.FileDatabase, "SELECT id FROM ServerFiles"))
    End Sub

    <Fact>
    Public Sub AFailedPutIsAnUploadErrorAndNoModIsSubmitted()
        Database.Execute(Database.UserInformation, "INSERT INTO ModMakerCodes (Code, ModderName, HardwareID) VALUES ('M-1', 'Modder1', 'hw')")
        File.WriteAllBytes(Folder & "entrance.pac", {3})
        ' The bucket goes away after it was listed and before the file is put.
        MessageBoxes.WhenShown = Sub(Text)
                                     ' "File Does Not Exist" is shown just before the put, so
                                     ' deleting the bucket here makes that put fail.
                                     If Text = "File Does Not Exist" Then Storage.Client.DeleteBucket(Storage.UploadBucket)
                                 End Sub
        Upload(New AWSFunctions(), "hw", "entrance.pac")
        Assert.Contains("Error Uploading File: " & Folder & "entrance.pac", MessageBoxes.Texts())
        ' With the put failed, no mod row is written.
        Assert.Empty(Database.Rows(Database.FileDatabase, "SELECT id FROM ServerFiles"))
    End Sub

    <Fact>
    Public Sub ModderOnOtherHardwareUploadsNothing()
        Database.Execute(Database.UserInformation, "INSERT INTO ModMakerCodes (Code, ModderName, HardwareID) VALUES ('M-1', 'Modder1', 'hw')")
        File.WriteAllBytes(Folder & "entrance.pac", {3})
        ' The hardware ID does not match the stored code, so nothing is uploaded or recorded.
        Upload(New AWSFunctions(), "other hw", "entrance.pac")
        Assert.Empty(Storage.Keys(Storage.UploadBucket))
        Assert.Empty(Database.Rows(Database.FileDatabase, "SELECT id FROM ServerFiles"))
    End Sub

    <Fact>
    Public Sub ProgramUpdateIsDownloadedIntoTheApplicationFolder()
        Dim SetupPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "/Velmeren/WrestlePLUS/WrestlePLUS Setup.exe"
        Directory.CreateDirectory(Path.GetDirectoryName(SetupPath))
        ' Deleted first so the byte check below proves this run wrote the file.
        If File.Exists(SetupPath) Then File.Delete(SetupPath)
        ' Only version 2.0 has a setup object, under Application/<version>/.
        Storage.Put(Storage.ToolBucket, "Application/2.0/WrestlePLUS Setup.exe", {9, 9})
        ' A new AWSFunctions per call keeps handlers from piling up, and Success.Value is read
        ' only after Run has waited for it.
        Dim Update = Function(Version As String)
                         Dim Functions As New AWSFunctions()
                         Dim Success As Boolean? = Nothing
                         AddHandler Functions.ReportAllDownloadsComplete, Sub(Sucessful) Success = Sucessful
                         Storage.Run(Functions.ProgramUpdateWorker, New UpdateArgsClass With {._VersionNumber = Version}, Function() Success.HasValue)
                         Return Success.Value
                     End Function
        Assert.True(Update("2.0"))
        Assert.Equal(New Byte() {9, 9}, File.ReadAllBytes(SetupPath))
        ' No object exists for 3.0, so the worker reports failure.
        Assert.False(Update("3.0"))
    End Sub
End Class
