''' <summary>
''' Tests the five-download limit that MiveVel tracks in TimerFile and the network time it reads
''' from MiveVel.TimeServers. Before each fact the constructor clears the database and message
''' boxes, points TimeServers at localhost, where NtpServer answers on port 123, and deletes the
''' timer file.
''' </summary>
Public Class DownloadLimitTests
    Private ReadOnly TimerFile As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "/Velmeren/WrestlePLUS/APGTbWYbZU.bin"

    Public Sub New()
        Database.Reset()
        MessageBoxes.Clear()
        MiveVel.TimeServers = {"localhost"}
        If File.Exists(TimerFile) Then File.Delete(TimerFile)
    End Sub

    <Fact>
    Public Sub ADownloadTakesOneOfFiveSlotsAndTheFileKeepsIt()
        ' With no file, CheckTimerFile creates one and gives True; the count starts at 5/5,
        ' TakeDownloadSlot removes one, and a later check keeps 4/5.
        Assert.Equal(True, MiveVel.CheckTimerFile())
        Assert.True(File.Exists(TimerFile))
        Assert.Equal("Downloads: 5/5", MiveVel.GetDownloadCount("not a modder", "not a donor", "id"))
        MiveVel.TakeDownloadSlot()
        Assert.Equal("Downloads: 4/5", MiveVel.GetDownloadCount("not a modder", "not a donor", "id"))
        Assert.Equal(True, MiveVel.CheckTimerFile())
        Assert.Equal("Downloads: 4/5", MiveVel.GetDownloadCount("not a modder", "not a donor", "id"))
        ' The DateTime type name must not appear in plain bytes, as it would in a bare
        ' BinaryFormatter stream.
        Assert.DoesNotContain("System.DateTime", Text.Encoding.ASCII.GetString(File.ReadAllBytes(TimerFile)))
    End Sub

    <Fact>
    Public Sub NetworkTimeComesFromTheFirstServerThatAnswers()
        MiveVel.TimeServers = {"no-such-host.invalid", "127.0.0.2", "localhost"}
        ' An unresolvable host and an address where nothing answers both give Nothing. With no
        ' argument, the servers are tried in order until one answers, and if none does the result
        ' is Date.MinValue.
        Assert.Null(MiveVel.GetNetworkTime("no-such-host.invalid"))
        Assert.Null(MiveVel.GetNetworkTime("127.0.0.2"))
        Dim Answer As Date = MiveVel.GetNetworkTime()
        Assert.InRange(Answer, Date.Now.AddMinutes(-1), Date.Now.AddMinutes(1))

        MiveVel.TimeServers = {"127.0.0.2"}
        Assert.Equal(Date.MinValue, MiveVel.GetNetworkTime())
    End Sub

    <Fact>
    Public Sub AnUnusedRefreshCodeFreesEverySlotOnce()
        Database.Execute(Database.UserInformation, "INSERT INTO RefreshCodes (Code) VALUES ('R-1')")
        MiveVel.GetDownloadCount("", "x", "id")
        MiveVel.TakeDownloadSlot()
        MiveVel.TakeDownloadSlot()
        Assert.Equal("Downloads: 3/5", MiveVel.GetDownloadCount("x", "x", "id"))

        ' An unused code restores 5/5, marks itself used and logs one UserCodes row; reusing it
        ' gives False and changes neither the count nor the table.
        Assert.Equal(True, MiveVel.RefreshDownloads("R-1", "hw"))
        Assert.Equal("Downloads: 5/5", MiveVel.GetDownloadCount("x", "x", "id"))
        Assert.Equal("Used Refresh", CustomMysql.RefreshCheckMySQL("R-1"))
        Assert.Equal(1L, Database.Rows(Database.UserInformation, "SELECT COUNT(*) FROM UserCodes WHERE HardwareID = 'hw' AND SubmittedCode = 'R-1'")(0)(0))

        MiveVel.TakeDownloadSlot()
        Assert.Equal(False, MiveVel.RefreshDownloads("R-1", "hw"))
        Assert.Equal("Downloads: 4/5", MiveVel.GetDownloadCount("x", "x", "id"))
        Assert.Equal(1L, Database.Rows(Database.UserInformation, "SELECT COUNT(*) FROM UserCodes")(0)(0))
    End Sub
End Class
