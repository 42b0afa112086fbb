''' <summary>
''' Collects shared offset tables that locate fields within profile, moveset, team, match and
''' created-wrestler records, plus plain field-only classes for update details, error logs and file
''' listings. Every offset is a Public Shared mutable field, so a value changed anywhere is seen by
''' the whole process. MatchEditInfo and MidMatchInfo start with one layout, and their Adjust
''' methods overwrite some offsets only when given the one MiveVel.GameType value they test. Nothing
''' restores the starting values, so Adjust has to run before any read relies on those offsets, and
''' a later call with another game type leaves the changed values in place.
''' </summary>
Public Class ProfileInfo
    Public Shared PacIDOffset As Integer = &H0
    Public Shared LongNameOffset As Integer = &H8
    Public Shared ShortNameOffset As Integer = &HC
    Public Shared NameWYearOffset As Integer = &H10
    Public Shared TwitterOffset As Integer = &H1C
    ''' <summary>
    ''' The unlocked, DLC and gender offsets here equal the ones in CAWDataInfo.
    ''' </summary>
    Public Shared UnlockedOffset As Integer = &H20
    Public Shared DLCByteOffset As Integer = &H21
    Public Shared DLCSetOffset As Integer = &H22
    Public Shared GenderByteOffset As Integer = &H24

End Class
Public Class MovesetInfo
    Public Shared EntranceOffset As Integer = &H40
    Public Shared ChampEnterOffset As Integer = &H44
    Public Shared WinningFaceOffset As Integer = &H310
    Public Shared WinningHeelOffset As Integer = &H314
    Public Shared ChampWinningFace As Integer = &H318
    Public Shared ChampWinningHeel As Integer = &H31C
End Class

Public Class TeamMenuInfo
    ''' <summary>
    ''' The five member slots sit 2 apart, running from &amp;H0 to &amp;H8.
    ''' </summary>
    Public Shared MemberOffset1 As Short = &H0
    Public Shared MemberOffset2 As Short = &H2
    Public Shared MemberOffset3 As Short = &H4
    Public Shared MemberOffset4 As Short = &H6
    Public Shared MemberOffset5 As Short = &H8
    Public Shared EnterOptionOffset As Short = &H13
    Public Shared TagAnimOffset As Short = &H18
    Public Shared TrioAnimOffset As Short = &H3C
    Public Shared TagWinFaceOffset As Short = &H8C
    Public Shared TagWinHeelOffset As Short = &H90
    Public Shared TagChampWinFaceOffset As Short = &H94
    Public Shared TagChampWinHeelOffset As Short = &H98
    Public Shared TrioWinFaceOffset As Short = &HC4
    Public Shared TrioWinHeelOffset As Short = &HC8
    Public Shared TrioChampWinFaceOffset As Short = &HCC
    Public Shared TrioChampWinHeelOffset As Short = &HD0
    Public Shared FaceHeelOffset As Short = &HFC
    Public Shared TeamNameOffset As Short = &H100
End Class
Public Class MatchEditInfo
    ''' <summary>
    ''' These are Short and mutable; Adjust raises them, for example Player1Start from &amp;H750 to
    ''' &amp;HE40 and PlayerSpacing from &amp;HB4 to &amp;HF4, both well inside the Short range.
    ''' </summary>
    Public Shared Player1Start As Short = &H750
    Public Shared PlayerSpacing As Short = &HB4
    Public Shared ArenaOffset As Short = &H710
    ''' <summary>
    ''' Only the tested game type changes anything; any other value leaves all three offsets as they
    ''' are, including values set by an earlier call.
    ''' </summary>
    Public Shared Sub Adjust(GameYear As MiveVel.GameType)
        If GameYear = MiveVel.GameType.WWE2K19 Then
            Player1Start = &HE40
            PlayerSpacing = &HF4
            ArenaOffset = &HE00

        End If

    End Sub
End Class
Public Class MidMatchInfo
    Public Shared HeadOffset As Short = &H1D0
    Public Shared ChestOffset As Short = &H1D4
    Public Shared ArmOffset As Short = &H1D8
    Public Shared LegOffset As Short = &H1DC
    Public Shared HPOffset As Short = &H1E0
    Public Shared HeadMaxOffset As Short = &H1E4
    Public Shared ChestMaxOffset As Short = &H1E8
    Public Shared ArmMaxOffset As Short = &H1EC
    Public Shared LegMaxOffset As Short = &H1F0
    Public Shared HPMaxOffset As Short = &H1F4
    Public Shared Stamina1Offset As Short = &H2B0
    ''' <summary>
    ''' Stamina2Offset and FinisherMaxOffset share the value &amp;H20, and Adjust never touches
    ''' MomentumOffset, Finisher2Offset, FinisherMaxOffset or ReveraseMaxOffset.
    ''' </summary>
    Public Shared Stamina2Offset As Short = &H20
    Public Shared Finisher1Offset As Short = &H2A8
    Public Shared MomentumOffset As Short = &H14
    Public Shared Finisher2Offset As Short = &H1C
    Public Shared FinisherMaxOffset As Short = &H20
    Public Shared ReverseOffset1 As Short = &HC8
    Public Shared ReverseOffset2 As Short = &H300
    Public Shared ReverseOffset3 As Short = &HB0
    Public Shared ReveraseMaxOffset As Short = &H1D0

    Public Shared Sub Adjust(GameYear As MiveVel.GameType)
        If GameYear = MiveVel.GameType.WWE2K19 Then
            ' ReverseOffset2 becomes -1 here, unlike every other value in this table, which stays
            ' nonnegative.
            ReverseOffset1 = &H2A0
            ReverseOffset2 = -1

            ReverseOffset3 = &HA8

            ' The head-to-HP block and its maxima all shift down by &H10, for example &H1D0 to
            ' &H1C0 and &H1F4 to &H1E4; Stamina1Offset and Finisher1Offset below drop by &H10 as
            ' well.
            HeadOffset = &H1C0
            ChestOffset = &H1C4
            ArmOffset = &H1C8
            LegOffset = &H1CC
            HPOffset = &H1D0
            HeadMaxOffset = &H1D4
            ChestMaxOffset = &H1D8
            ArmMaxOffset = &H1DC
            LegMaxOffset = &H1E0
            HPMaxOffset = &H1E4
            Stamina1Offset = &H2A0
            ' Stamina2Offset is reassigned &H20, the same value it starts with.
            Stamina2Offset = &H20
            Finisher1Offset = &H298

        End If

    End Sub


End Class
Public Class CAWDataInfo
    Public Shared CAWIDOffset As Integer = &H0
    Public Shared UnlockedOffset As Integer = &H20
    Public Shared DLCByteOffset As Integer = &H21
    Public Shared GenderByteOffset As Integer = &H24
    Public Shared NameOffset As Short = &H1EC
    ''' <summary>
    ''' Each entrance and winning offset in this class equals MovesetInfo's offset plus
    ''' MovesetOffset, for example &amp;H40 + &amp;H368 = &amp;H3A8 and &amp;H31C + &amp;H368 =
    ''' &amp;H684.
    ''' </summary>
    Public Shared MovesetOffset As Short = &H368
    Public Shared EntranceOffset As Integer = &H3A8
    Public Shared ChampEnterOffset As Integer = &H3AC
    Public Shared WinningFaceOffset As Integer = &H678
    Public Shared WinningHeelOffset As Integer = &H67C
    Public Shared ChampWinningFace As Integer = &H680
    Public Shared ChampWinningHeel As Integer = &H684
End Class
''' <summary>
''' Each field is a String, even the ones whose names suggest numbers or yes/no flags.
''' </summary>
Public Class UpdateArgsClass
    Public _VersionNumber As String
    Public _AlphaValid As String
    Public _BetaValid As String
    Public _SkipUpdateNumber As String
    Public _UpdateRequired As String
    Public _VersionNotes As String
End Class
Public Class ErrorLogClass
    Public _FileName As String
    Public _FileDate As String
    Public _FileVersion As String
    Public _FileDesciption As String
    Public _UserDescription As String
    Public _UserHash As String
End Class
Public Class FileListDataClass
    Public Id As Integer
    Public DownloadPath As String
    Public InstallPath As String
End Class
''' <summary>
''' Unlike FileListDataClass, this listing record carries Boolean release-stage flags alongside
''' string file names and five separate hashtag fields.
''' </summary>
Public Class FileListData
    Public Id As Integer
    Public TIMESTAMP As String
    Public InRingFileName As String
    Public EntranceFileName As String
    Public Alpha As Boolean
    Public Beta As Boolean
    Public PublicRelease As Boolean
    Public PreviewImage As String
    Public PofoMoveset As Boolean
    Public PofoFileName As String
    Public MoveFileName As String
    Public HashTag1 As String
    Public HashTag2 As String
    Public HashTag3 As String
    Public HashTag4 As String
    Public HashTag5 As String
    Public WrestlerName As String
    Public Source As String
    Public Attire As String
End Class
