''' <summary>
''' Checks MiveVel's hashing, Compression and the per-game offset tables on small fixed inputs. The
''' hash facts write "abc" to a temp file, whose MD5, SHA-1 and SHA-256 digests are well-known test
''' values, each printed as lowercase hex. The version facts preset MiveVel's shared version fields,
''' so a failed CheckValidExe shows which of them it changes.
''' </summary>
Public Class HashingTests
    <Fact>
    Public Sub HashesAFileAsLowercaseHex()
        Dim FilePath As String = Path.GetTempFileName()
        File.WriteAllText(FilePath, "abc")
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", MiveVel.Md5Hash(FilePath))
        Assert.Equal("a9993e364706816aba3e25717850c26c9cd0d89d", MiveVel.Sha1Hash(FilePath))
        Assert.Equal("ba7816bf8f01cfea414140de5dae2223b00361a396177a9cb410ff61f20015ad", MiveVel.Sha256Hash(FilePath))
        ' Each byte becomes two lowercase hex digits with a leading zero, so 0x01 gives "01".
        Assert.Equal("ab01", MiveVel.PrintByteArray(New Byte() {&HAB, &H1}))
    End Sub

    <Fact>
    Public Sub UnknownHashTypeTellsTheUserAndGivesFalse()
        MessageBoxes.Clear()
        Assert.Equal(False, MiveVel.HashGenerator("crc32", "nofile"))
        Assert.Equal({"Type of hash unknown : crc32"}, MessageBoxes.Texts())
    End Sub

    <Fact>
    Public Sub UnreadableFileTellsTheUserAndGivesNothing()
        MessageBoxes.Clear()
        ' A missing file gives Nothing, not False as an unknown type does, along with a generic
        ' retry box.
        Assert.Null(MiveVel.HashGenerator("MD5", Path.Combine(Path.GetTempPath(), "no such file.exe")))
        Assert.Equal({"Error occurred! Try Again."}, MessageBoxes.Texts())
    End Sub
End Class

Public Class CompressionTests
    <Fact>
    Public Sub CompressedBytesComeBackWhole()
        Dim Original As Byte() = Text.Encoding.ASCII.GetBytes(New String("x"c, 5000) & "end")
        Dim Packed As Byte() = Compression.CompressByte(Original)
        ' 5000 repeated characters must pack smaller, and the round trip must give back every
        ' byte.
        Assert.True(Packed.Length < Original.Length)
        Assert.Equal(Original, Compression.DecompressByte(Packed))
    End Sub

    <Fact>
    Public Sub CorruptInputGivesNothing()
        ' Bytes that are not compressed data give Nothing rather than an exception.
        Assert.Null(Compression.DecompressByte(New Byte() {1, 2, 3, 4, 5, 6, 7, 8, 9, 10}))
    End Sub
End Class

Public Class VersionTests
    <Fact>
    Public Sub UnknownExeIsNotValidAndLeavesTheVersionAlone()
        Dim FilePath As String = Path.GetTempFileName()
        File.WriteAllText(FilePath, "not a game")
        MiveVel.VersionHashed = "earlier"
        MiveVel.VersionKnown = True
        MiveVel.VersionValid = True
        ' Contents that are not a recognized exe give False and clear VersionValid, but
        ' VersionHashed and VersionKnown keep their earlier values.
        Assert.Equal(False, MiveVel.CheckValidExe(FilePath))
        Assert.False(MiveVel.VersionValid)
        Assert.Equal("earlier", MiveVel.VersionHashed)
        Assert.True(MiveVel.VersionKnown)
    End Sub

    <Fact>
    Public Sub EmptyPathIsNotValid()
        MiveVel.VersionValid = True
        Assert.Equal(False, MiveVel.CheckValidExe(""))
        Assert.False(MiveVel.VersionValid)
    End Sub

    <Fact>
    Public Sub AdjustMovesTheOffsetsFor2K19Only()
        ' The starting offsets are checked before any move, because once the other game type has
        ' moved them, no Adjust call restores them.
        MatchEditInfo.Adjust(MiveVel.GameType.WWE2K18)
        MidMatchInfo.Adjust(MiveVel.GameType.WWE2K18)
        Assert.Equal(&H750S, MatchEditInfo.Player1Start)
        Assert.Equal(&H1D0S, MidMatchInfo.HeadOffset)
        Assert.Equal(&H300S, MidMatchInfo.ReverseOffset2)

        MatchEditInfo.Adjust(MiveVel.GameType.WWE2K19)
        MidMatchInfo.Adjust(MiveVel.GameType.WWE2K19)
        Assert.Equal({&HE40S, &HF4S, &HE00S}, {MatchEditInfo.Player1Start, MatchEditInfo.PlayerSpacing, MatchEditInfo.ArenaOffset})
        Assert.Equal({&H1C0S, &H1D0S, &H1E4S, &H2A0S, &H298S}, {MidMatchInfo.HeadOffset, MidMatchInfo.HPOffset, MidMatchInfo.HPMaxOffset, MidMatchInfo.Stamina1Offset, MidMatchInfo.Finisher1Offset})
        Assert.Equal({&H2A0S, -1S, &HA8S}, {MidMatchInfo.ReverseOffset1, MidMatchInfo.ReverseOffset2, MidMatchInfo.ReverseOffset3})

        ' Another year keeps the 2K19 values.
        MatchEditInfo.Adjust(MiveVel.GameType.WWE2K18)
        MidMatchInfo.Adjust(MiveVel.GameType.WWE2K18)
        Assert.Equal(&HE40S, MatchEditInfo.Player1Start)
        Assert.Equal(&H1C0S, MidMatchInfo.HeadOffset)
    End Sub
End Class
