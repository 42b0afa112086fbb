Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography

Public Class MiveVel
    Public Shared VersionHashed As String = ""
    Public Shared VersionValid As Boolean = False
    Public Shared VersionKnown As Boolean = False
    Public Shared VersionPirate As Boolean = False
    Friend Shared LastHash As String = ""
    Public Shared SteamAppId As Integer = 0
    Public Shared PofoSlotCount As Integer = 0
    Public Shared PofoStart As Long = 0
    Public Shared PofoSingleLength As Integer = 0
    Public Shared MovesetStart As Long = 0
    Public Shared MovesetSingleLength As Integer = 0
    Public Shared MovesetSpacing As Integer = 0
    Public Shared TeamSlotCount As Integer = 0
    Public Shared TeamInfoStart As Long = 0
    Public Shared TeamInfoSingleLength As Long = 0
    Public Shared CAWInfoStart As Long = 0
    Public Shared CAWInfoCount As Integer = 0
    Public Shared CAWInfoSingleLength As Integer = 0
    Public Shared PacFileMovesetSlotStart As Long = 0
    Public Shared PacFileSlotCount As Integer = 0
    Public Shared GameMenuLoadedPacFilesStart As Long = 0
    Public Shared GameMenuLoadLoadedPacs As Integer = 0
    Public Shared ModStringStart As Long = 0
    Public Shared MatchStart As Long = 0
    Public Shared HPModStart As Long = 0
    Public Shared HPModOffsets() As Integer = New Integer() {}
    Public Shared TitleStart As Long = 0
    Public Shared TitleFileName As String = ""
    Public Shared TitleHistoryPointer() As Long
    Public Shared OpenTitleArray() As Integer
    Public Shared FoldedTitleArray() As Integer
    Public Shared EncryptionKey As String = "<ENCRYPTION_KEY>"
    Public Shared ProcessName As String = ""
    Public Shared PacSlotFileName As String = ""
    Public Shared MenuLoadFileName As String = ""
    Public Shared MaximumStringReference As Integer = 0
    Public Shared StringMemoryArray() As Long = New Long() {}
    Private Shared AlphaCodeInput As String = ""
    Private Shared BetaCodeInput As String = ""
    Private Shared FeaturedModderCodeInput As String = ""
    Private Shared DonateCodeInput As String = ""
    Private Shared ModCodeVerify As String = ""
    Private Shared RefreshCodeCheck As String = ""
    Private Shared ModderCodeCheck As String = ""
    Public Shared DLCPack1Pacs() As Integer
    Public Shared DLCPack2Pacs() As Integer
    Public Shared DLCPack3Pacs() As Integer
    Public Shared DLCPack4Pacs() As Integer
    Public Shared DLCPack1Name As String = ""
    Public Shared DLCPack2Name As String = ""
    Public Shared DLCPack3Name As String = ""
    Public Shared DLCPack4Name As String = ""
    Public Shared MyPlayerPacs() As Integer
    Public Shared StringFilePath As String = ""
    Private Shared DownloadTimes(39) As DateTime
    Private Shared MaxDownloadLimit As Integer
    Private Shared CurrentDownloadLimit As Integer
    Public Shared SuperStringStartingRef As Integer = 0
    Public Shared SuperStringEndingRef As Integer = 0
    Public Shared SuperStringStringLengths As Integer = 0
    Public Shared GameNameShort As String = ""
    Public Enum GameType
        Unknown
        WWE2K15
        WWE2K16
        WWE2K17
        WWE2K18
        WWE2K19
    End Enum
    Public Shared GameNameFull As GameType = GameType.Unknown
    Public Shared DamageStart() As Long
    Public Shared DamageOffset() As Integer
    Public Shared TimerPointer() As Long
    Public Shared BuyLink As String = ""
    ' The NTP servers GetNetworkTime asks, in order.
    Public Shared TimeServers As String() = New String() {"time.windows.com", "time.google.com", "pool.ntp.org"}

    ''' <summary>
    ''' The exe is hashed with SHA-256 and the version is chosen by exact hash. Only VersionValid is
    ''' reset up front. An unmatched hash, or a branch that leaves a field unset, keeps whatever
    ''' value an earlier match stored. An empty path returns False without touching any other field
    ''' or LastHash.
    ''' </summary>
    Public Shared Function CheckValidExe(WWEExePath As String)
        VersionValid = False
        Dim CurrentHash As String = ""
        If WWEExePath <> "" Then
            CurrentHash = Sha256Hash(WWEExePath)
        Else
            Return VersionValid
        End If
        ' Sha256Hash returns lowercase hex, so every hash literal here must be lowercase, 64
        ' characters long.
        If CurrentHash = "bd34e9e969be5155d56713d73690db0d9c1471b42a2e3f9fc7ba3e8e2cdd59a7" Then ' 2K19 Launch
            'Main Info
            VersionHashed = "WWE 2K19 10-4-2018 Launch"
            VersionValid = True
            VersionKnown = True
            VersionPirate = False
            SteamAppId = 817130

            'Pof0 Slots
            PofoSlotCount = 509
            ' These addresses exceed the 32-bit range, for example 5410657952 > 4294967296, which
            ' is why the start fields are Long.
            PofoStart = 5410657952
            PofoSingleLength = 484

            'Moveset Info
            MovesetStart = 5408760088
            MovesetSingleLength = 3464
            ' Here the spacing equals the single length. In the 2K18 branches the spacing is 3656
            ' against a length of 3300, a 356-byte difference, so the two fields are not
            ' interchangeable.
            MovesetSpacing = 3464

            'Team Info
            TeamSlotCount = 100
            TeamInfoStart = 5410904308
            TeamInfoSingleLength = 440

            'Custom Arena Wrestler Info
            CAWInfoStart = 5410992376
            CAWInfoCount = 100
            CAWInfoSingleLength = 5296

            'Moveset Pac File Slots
            PacFileMovesetSlotStart = 5408032816
            PacFileSlotCount = 1024

            'Loaded Menu Pac File Slots
            GameMenuLoadedPacFilesStart = 5408036912
            ' GameMenuLoadedPacFilesStart sits 4096 bytes after PacFileMovesetSlotStart, which is
            ' PacFileSlotCount (1024) × 4. The loaded-pac count equals PofoSlotCount in each
            ' supported version.
            GameMenuLoadLoadedPacs = 509

            'Match Slots
            MatchStart = 5408197512

            'HP Mod
            HPModStart = 5408000160
            HPModOffsets = New Integer() {&H6A8, &H278, -1}

            'Encryption Key
            EncryptionKey = "<ENCRYPTION_KEY>"

            'Process Name
            ProcessName = "WWE2K19_x64"

            'Flat Files
            PacSlotFileName = "2K19 Slot.pac"
            MenuLoadFileName = "2K19 Menu.pac"
            'Strings
            MaximumStringReference = 1000000

            ' This covers &H5001 to &H7000 inclusive, 8192 references of 32 characters each. The
            ' 2K18 range &HCA00 to &HE9FF is also 8192 references.
            SuperStringStartingRef = &H5001
            SuperStringEndingRef = &H7000
            SuperStringStringLengths = 32

            'Codes
            AlphaCodeInput = "<ALPHA_CODE>"
            BetaCodeInput = "<BETA_CODE>"
            FeaturedModderCodeInput = "<FEATURED_MODDER_CODE>"
            DonateCodeInput = "<DONATE_CODE>"
            ModCodeVerify = "<MOD_CODE_MARKER>"
            RefreshCodeCheck = "<REFRESH_CODE_MARKER>"
            ModderCodeCheck = "<MODDER_CODE_MARKER>"

            'Pac Lookup
            DLCPack1Pacs = New Integer() {123, 736}
            DLCPack1Name = "Pre Order Bonus"
            DLCPack2Pacs = New Integer() {159, 388, 315, 416, 210, 197}
            DLCPack2Name = "Woo Edition"
            DLCPack3Pacs = New Integer() {}
            DLCPack3Name = "Rising Stars"
            DLCPack4Pacs = New Integer() {}
            DLCPack4Name = "Titans"
            MyPlayerPacs = New Integer() {}

            'String File
            StringFilePath = "\pac\string\win\string_win.pac"

            'Game Name
            GameNameShort = "2K19"
            GameNameFull = GameType.WWE2K19

            'Offsets
            ProfileInfo.DLCSetOffset = 35
            ' Only this branch sets DLCSetOffset and calls the Adjust methods, so for other
            ' versions those keep their earlier values.
            Call MatchEditInfo.Adjust(GameNameFull)
            Call MidMatchInfo.Adjust(GameNameFull)
        ElseIf CurrentHash = "e508f19bd15371cea7f95b644e4eef6a4847abd94e7bf5c1d3bedafef4c65b01" Then 'Pirate 2K18
            'Main Info
            VersionHashed = "WWE 2K18 Codex Version Day 1"
            ' Pirate branches set only the flags, the name and BuyLink. All addresses and file
            ' settings keep their earlier values.
            VersionValid = False
            VersionKnown = True
            VersionPirate = True
            BuyLink = "https://buy.example/2K18"
        ElseIf CurrentHash = "a20130c1a4994c04c10ddc0ab866fa438fa907e372ac4d4fd9f783019d201500" Then 'Pirate 2K18
            'Main Info
            VersionHashed = "WWE 2K18 Codex 11-7-17 Update"
            VersionValid = False
            VersionKnown = True
            VersionPirate = True
            BuyLink = "https://buy.example/2K18"
        ElseIf CurrentHash = "29055a2e6e3ff4a1a314497b82582c9762c7b001e35917bcf46d98d8ee62978d" Then 'Pirate 2K18
            'Main Info
            VersionHashed = "WWE 2K18 Codex 1.05 Update"
            VersionValid = False
            VersionKnown = True
            VersionPirate = True
            BuyLink = "https://buy.example/2K18"
        ElseIf CurrentHash = "8533ef5c443295b0e0188e8832e474df0b97bfe51bd7874646903184632b4641" Then 'Pirate 2K18
            'Main Info
            VersionHashed = "WWE 2K18 Codex 1.06 Update"
            VersionValid = False
            VersionKnown = True
            VersionPirate = True
            BuyLink = "https://buy.example/2K18"
        ElseIf CurrentHash = "95dc86c3e9acc709da81d22e317270c5d8c9234144b6d4be848997bb778aaf25" Then 'Pirate 2K18
            'Main Info
            VersionHashed = "WWE 2K18 Codex 1.07 Update"
            VersionValid = False
            VersionKnown = True
            VersionPirate = True
            BuyLink = "https://buy.example/2K18"
        ElseIf CurrentHash = "bd6530424c456b13f8bed888fe3d6ed5abb0ccce84207b996b8f939236c16c47" Then 'Legit 1-23-18
            'Main Info
            VersionHashed = "WWE 2K18 1-23-18 Update"
            VersionValid = True
            VersionKnown = True
            VersionPirate = False
            SteamAppId = 664430

            'Pof0 Slots
            PofoSlotCount = 669
            PofoStart = 5413027728
            PofoSingleLength = 492

            'Moveset Info
            MovesetStart = 5410164200
            MovesetSingleLength = 3300
            MovesetSpacing = 3656

            'Team Info
            TeamSlotCount = 200
            TeamInfoStart = 5413356880
            TeamInfoSingleLength = 324

            'Custom Arena Wrestler Info
            CAWInfoStart = 5413421744
            CAWInfoCount = 100
            CAWInfoSingleLength = 5216

            'Moveset Pac File Slots
            PacFileMovesetSlotStart = 5410112304
            PacFileSlotCount = 1024

            'Loaded Menu Pac File Slots
            GameMenuLoadedPacFilesStart = 5410116400
            GameMenuLoadLoadedPacs = 669

            'Match Slots
            MatchStart = 5416861352

            'HP Mod
            HPModStart = 5410037648
            HPModOffsets = New Integer() {&H398, &H8, &H7A0}

            'Title Save
            TitleStart = 5409569296
            TitleFileName = "\pac\root\misc05_save.pac"
            TitleHistoryPointer = New Long() {}
            ' Both title arrays hold 53 entries. Keep them the same length and in the same order
            ' when editing.
            OpenTitleArray = New Integer() {2004, 2009, 2007, 2010, 2002, 2003, 2008, 2006, 2005, 2078, 2050, 2308, 2605, 2934, 2043, 2663, 2608, 2660, 2904, 2680, 2905, 2305, 2001, 2677, 2923, 2924, 2931, 2932, 2933, 2910, 2911, 2912, 2913, 2914, 2915, 2916, 2917, 2918, 2939, 2938, 2512, 2940, 2941, 2944, 2011, 2012, 2013, 2014, 2015, 2016, 2017, 2018, 2019}
            FoldedTitleArray = New Integer() {5004, 5009, 5007, 5010, 5002, 5003, 5008, 5006, 5005, 5030, 5020, 5022, 5023, 5067, 5011, 5031, 5025, 5028, 5037, 5033, 5038, 5021, 5001, 5032, 5056, 5057, 5064, 5065, 5066, 5043, 5044, 5045, 5046, 5047, 5048, 5049, 5050, 5051, 5072, 5071, 5024, 5073, 5074, 5077, 5026, 5027, 5034, 5035, 5029, 5036, 5039, 5040, 5041}


            'Encryption Key
            EncryptionKey = "<ENCRYPTION_KEY>"

            'Process Name
            ProcessName = "WWE2K18_x64"

            'Flat Files
            PacSlotFileName = "2K18 Slot.Pac"
            MenuLoadFileName = "2K18 Menu.pac"
            'Strings
            MaximumStringReference = 1000000

            SuperStringStartingRef = &HCA00
            SuperStringEndingRef = &HE9FF
            SuperStringStringLengths = 32

            StringMemoryArray = New Long() {5409500896, &H388, &H50, 0}

            'Codes
            AlphaCodeInput = "<ALPHA_CODE>"
            BetaCodeInput = "<BETA_CODE>"
            FeaturedModderCodeInput = "<FEATURED_MODDER_CODE>"
            DonateCodeInput = "<DONATE_CODE>"
            ModCodeVerify = "<MOD_CODE_MARKER>"
            RefreshCodeCheck = "<REFRESH_CODE_MARKER>"
            ModderCodeCheck = "<MODDER_CODE_MARKER>"

            'Pac Lookup
            DLCPack1Pacs = New Integer() {105, 376}
            DLCPack1Name = "Pre Order Bonus"
            DLCPack2Pacs = New Integer() {116, 160, 356, 356, 375}
            DLCPack2Name = "Cena Nuff"
            DLCPack3Pacs = New Integer() {278, 608, 714, 715, 716}
            DLCPack3Name = "Future Stars"
            DLCPack4Pacs = New Integer() {112, 113, 224, 407, 408}
            DLCPack4Name = "Enduring Icons"
            MyPlayerPacs = New Integer() {}

            'String File
            StringFilePath = "\pac\string\win\string_win.pac"

            'Game Name
            GameNameShort = "2K18"
            GameNameFull = GameType.WWE2K18

            'Trainer Stuff
            DamageStart = {5410037648, 5410037656, 5410037664, 5410037672, 5410037680, 5410037688, 5410037696, 5410037704}
            DamageOffset = New Integer() {920, &H0, 2352, &H138}
            TimerPointer = New Long() {5409981560, &H980, &H38, &H88, &H240}
        ElseIf CurrentHash = "3fd59f05b831b948e41f5ccb5c1e27019c6c709a272b8d556486c8dd8273b331" Then 'Legit 12-20-17
            'Main Info
            VersionHashed = "WWE 2K18 12-20-17 -not fully supported"
            VersionValid = True
            VersionKnown = True
            VersionPirate = False
            SteamAppId = 664430

            'Pof0 Slots
            PofoSlotCount = 669
            PofoStart = 5413023600
            PofoSingleLength = 492

            'Moveset Info
            MovesetStart = 5410160072
            MovesetSingleLength = 3300
            MovesetSpacing = 3656

            'Team Info
            TeamSlotCount = 200
            TeamInfoStart = 5413352752
            TeamInfoSingleLength = 324

            'Custom Arena Wrestler Info
            CAWInfoStart = 5413417616
            CAWInfoCount = 100
            CAWInfoSingleLength = 5216

            'Moveset Pac File Slots
            PacFileMovesetSlotStart = 5410108176
            PacFileSlotCount = 1024

            'Loaded Menu Pac File Slots
            GameMenuLoadedPacFilesStart = 5410112272
            GameMenuLoadLoadedPacs = 669

            'Match Slots
            MatchStart = 5416857224

            'HP Mod
            HPModStart = 5410033520
            HPModOffsets = New Integer() {&H398, &H8, &H7A0}

            'Title Save
            TitleStart = 5409565184
            TitleFileName = "\pac\root\misc05_save.pac"
            TitleHistoryPointer = New Long() {}
            OpenTitleArray = New Integer() {2004, 2009, 2007, 2010, 2002, 2003, 2008, 2006, 2005, 2078, 2050, 2308, 2605, 2934, 2043, 2663, 2608, 2660, 2904, 2680, 2905, 2305, 2001, 2677, 2923, 2924, 2931, 2932, 2933, 2910, 2911, 2912, 2913, 2914, 2915, 2916, 2917, 2918, 2939, 2938, 2512, 2940, 2941, 2944, 2011, 2012, 2013, 2014, 2015, 2016, 2017, 2018, 2019}
            FoldedTitleArray = New Integer() {5004, 5009, 5007, 5010, 5002, 5003, 5008, 5006, 5005, 5030, 5020, 5022, 5023, 5067, 5011, 5031, 5025, 5028, 5037, 5033, 5038, 5021, 5001, 5032, 5056, 5057, 5064, 5065, 5066, 5043, 5044, 5045, 5046, 5047, 5048, 5049, 5050, 5051, 5072, 5071, 5024, 5073, 5074, 5077, 5026, 5027, 5034, 5035, 5029, 5036, 5039, 5040, 5041}


            'Encryption Key
            EncryptionKey = "<ENCRYPTION_KEY>"

            'Process Name
            ProcessName = "WWE2K18_x64"

            'Flat Files
            PacSlotFileName = "2K18 Slot.Pac"
            MenuLoadFileName = "2K18 Menu.pac"
            'Strings
            MaximumStringReference = 1000000

            StringMemoryArray = New Long() {5409500896, &H388, &H50, 0}

            'Codes
            AlphaCodeInput = "<ALPHA_CODE>"
            BetaCodeInput = "<BETA_CODE>"
            FeaturedModderCodeInput = "<FEATURED_MODDER_CODE>"
            DonateCodeInput = "<DONATE_CODE>"
            ModCodeVerify = "<MOD_CODE_MARKER>"
            RefreshCodeCheck = "<REFRESH_CODE_MARKER>"
            ModderCodeCheck = "<MODDER_CODE_MARKER>"

            'Pac Lookup
            DLCPack1Pacs = New Integer() {105, 376}
            ' This branch does not set the DLC pack names, so they keep their earlier values.
            DLCPack2Pacs = New Integer() {116, 160, 356, 356, 375}
            DLCPack3Pacs = New Integer() {278, 608, 714, 715, 716}
            DLCPack4Pacs = New Integer() {112, 113, 224, 407, 408}
            MyPlayerPacs = New Integer() {}

            'String File
            StringFilePath = "\pac\string\win\string_win.pac"

            'Game Name
            GameNameShort = "2K18"
            GameNameFull = GameType.WWE2K18
        ElseIf CurrentHash = "4ea2cc83af05ae3f6cdf63d055eaea398a85d2ea802c26a6fe68d4ee707dfc05" Then 'Legit 12-12-17
            'Main Info
            VersionHashed = "WWE 2K18 12-12-17 -not fully supported"
            VersionValid = True
            VersionKnown = True
            VersionPirate = False
            SteamAppId = 664430

            'Pof0 Slots
            PofoSlotCount = 669
            PofoStart = 5413006112
            PofoSingleLength = 492

            'Moveset Info
            MovesetStart = 5410142584
            MovesetSingleLength = 3300
            MovesetSpacing = 3656

            'Team Info
            TeamSlotCount = 200
            TeamInfoStart = 5413335264
            TeamInfoSingleLength = 324

            'Custom Arena Wrestler Info
            CAWInfoStart = 5413400128
            CAWInfoCount = 100
            CAWInfoSingleLength = 5216

            'Moveset Pac File Slots
            PacFileMovesetSlotStart = 5410090688
            PacFileSlotCount = 1024

            'Loaded Menu Pac File Slots
            GameMenuLoadedPacFilesStart = 5410094784
            GameMenuLoadLoadedPacs = 669

            'Match Slots
            MatchStart = 5416839736

            'HP Mod
            HPModStart = 5410016048
            HPModOffsets = New Integer() {&H398, &H8, &H7A0}

            'Title Save
            TitleStart = 5409547696
            TitleFileName = "\pac\root\misc05_save.pac"
            TitleHistoryPointer = New Long() {}
            OpenTitleArray = New Integer() {2004, 2009, 2007, 2010, 2002, 2003, 2008, 2006, 2005, 2078, 2050, 2308, 2605, 2934, 2043, 2663, 2608, 2660, 2904, 2680, 2905, 2305, 2001, 2677, 2923, 2924, 2931, 2932, 2933, 2910, 2911, 2912, 2913, 2914, 2915, 2916, 2917, 2918, 2939, 2938, 2512, 2940, 2941, 2944, 2011, 2012, 2013, 2014, 2015, 2016, 2017, 2018, 2019}
            FoldedTitleArray = New Integer() {5004, 5009, 5007, 5010, 5002, 5003, 5008, 5006, 5005, 5030, 5020, 5022, 5023, 5067, 5011, 5031, 5025, 5028, 5037, 5033, 5038, 5021, 5001, 5032, 5056, 5057, 5064, 5065, 5066, 5043, 5044, 5045, 5046, 5047, 5048, 5049, 5050, 5051, 5072, 5071, 5024, 5073, 5074, 5077, 5026, 5027, 5034, 5035, 5029, 5036, 5039, 5040, 5041}


            'Encryption Key
            EncryptionKey = "<ENCRYPTION_KEY>"

            'Process Name
            ProcessName = "WWE2K18_x64"

            'Flat Files
            PacSlotFileName = "2K18 Slot.Pac"
            MenuLoadFileName = "2K18 Menu.pac"
            'Strings
            MaximumStringReference = 1000000

            StringMemoryArray = New Long() {5409500896, &H388, &H50, 0}

            'Codes
            AlphaCodeInput = "<ALPHA_CODE>"
            BetaCodeInput = "<BETA_CODE>"
            FeaturedModderCodeInput = "<FEATURED_MODDER_CODE>"
            DonateCodeInput = "<DONATE_CODE>"
            ModCodeVerify = "<MOD_CODE_MARKER>"
            RefreshCodeCheck = "<REFRESH_CODE_MARKER>"
            ModderCodeCheck = "<MODDER_CODE_MARKER>"

            'Pac Lookup
            DLCPack1Pacs = New Integer() {105, 376}
            DLCPack2Pacs = New Integer() {116, 160, 356, 356, 375}
            DLCPack3Pacs = New Integer() {278, 608, 714, 715, 716}
            DLCPack4Pacs = New Integer() {112, 113, 224, 407, 408}
            MyPlayerPacs = New Integer() {}

            'String File
            StringFilePath = "\pac\string\win\string_win.pac"

            'Game Name
            GameNameShort = "2K18"
            GameNameFull = GameType.WWE2K18

        ElseIf CurrentHash = "66058e814ad6a609dcdb16dc499b98df86de4692c5bac398e6a48251aa20843a" Then 'Legit 11-10-17
            'Main Info
            VersionHashed = "WWE 2K18 11-7-17 -not fully supported"
            VersionValid = True
            VersionKnown = True
            VersionPirate = False
            SteamAppId = 664430

            'Pof0 Slots
            PofoSlotCount = 669
            PofoStart = 5412810880
            PofoSingleLength = 492

            'Moveset Info
            MovesetStart = 5409947352
            MovesetSingleLength = 3300
            MovesetSpacing = 3656

            'Team Info
            TeamSlotCount = 200
            TeamInfoStart = 5413140032
            TeamInfoSingleLength = 324

            'Custom Arena Wrestler Info
            CAWInfoStart = 5413204896
            CAWInfoCount = 100
            CAWInfoSingleLength = 5216

            'Moveset Pac File Slots
            PacFileMovesetSlotStart = 5409895440
            PacFileSlotCount = 1024

            'Loaded Menu Pac File Slots
            GameMenuLoadedPacFilesStart = 5409899536
            GameMenuLoadLoadedPacs = 669

            'Match Slots
            MatchStart = 5416644680

            'HP Mod
            HPModStart = 5409820816
            HPModOffsets = New Integer() {&H398, &H8, &H7A0}

            'Title Save
            TitleStart = 5409352912
            TitleFileName = "\pac\root\misc05_save.pac"
            TitleHistoryPointer = New Long() {}
            OpenTitleArray = New Integer() {2004, 2009, 2007, 2010, 2002, 2003, 2008, 2006, 2005, 2078, 2050, 2308, 2605, 2934, 2043, 2663, 2608, 2660, 2904, 2680, 2905, 2305, 2001, 2677, 2923, 2924, 2931, 2932, 2933, 2910, 2911, 2912, 2913, 2914, 2915, 2916, 2917, 2918, 2939, 2938, 2512, 2940, 2941, 2944, 2011, 2012, 2013, 2014, 2015, 2016, 2017, 2018, 2019}
            FoldedTitleArray = New Integer() {5004, 5009, 5007, 5010, 5002, 5003, 5008, 5006, 5005, 5030, 5020, 5022, 5023, 5067, 5011, 5031, 5025, 5028, 5037, 5033, 5038, 5021, 5001, 5032, 5056, 5057, 5064, 5065, 5066, 5043, 5044, 5045, 5046, 5047, 5048, 5049, 5050, 5051, 5072, 5071, 5024, 5073, 5074, 5077, 5026, 5027, 5034, 5035, 5029, 5036, 5039, 5040, 5041}


            'Encryption Key
            EncryptionKey = "<ENCRYPTION_KEY>"

            'Process Name
            ProcessName = "WWE2K18_x64"

            'Flat Files
            PacSlotFileName = "2K18 Slot.Pac"
            MenuLoadFileName = "2K18 Menu.pac"
            'Strings
            MaximumStringReference = 1000000

            StringMemoryArray = New Long() {5409500896, &H388, &H50, 0}

            'Codes
            AlphaCodeInput = "<ALPHA_CODE>"
            BetaCodeInput = "<BETA_CODE>"
            FeaturedModderCodeInput = "<FEATURED_MODDER_CODE>"
            DonateCodeInput = "<DONATE_CODE>"
            ModCodeVerify = "<MOD_CODE_MARKER>"
            RefreshCodeCheck = "<REFRESH_CODE_MARKER>"
            ModderCodeCheck = "<MODDER_CODE_MARKER>"

            'Pac Lookup
            DLCPack1Pacs = New Integer() {105, 376}
            DLCPack2Pacs = New Integer() {116, 160, 356, 356, 375}
            DLCPack3Pacs = New Integer() {278, 608, 714, 715, 716}
            DLCPack4Pacs = New Integer() {112, 113, 224, 407, 408}
            MyPlayerPacs = New Integer() {}

            'String File
            StringFilePath = "\pac\string\win\string_win.pac"

            'Game Name
            GameNameShort = "2K18"
            GameNameFull = GameType.WWE2K18

        ElseIf CurrentHash = "bcbfe99891b7a017eb09f83539db9d1da182d211c39e75c315000ce809f111e0" Then 'Legit Day One
            'Main Info
            VersionHashed = "WWE 2K18 Day One -not fully supported"
            VersionValid = True
            VersionKnown = True
            VersionPirate = False
            SteamAppId = 664430

            'Pof0 Slots
            PofoSlotCount = 669
            PofoStart = 5412504096
            PofoSingleLength = 492

            'Moveset Info
            MovesetStart = 5409640568
            MovesetSingleLength = 3300
            MovesetSpacing = 3656

            'Team Info
            TeamSlotCount = 200
            TeamInfoStart = 5412833248
            TeamInfoSingleLength = 324

            'Custom Arena Wrestler Info
            CAWInfoStart = 5412898112
            CAWInfoCount = 100
            CAWInfoSingleLength = 5216

            'Moveset Pac File Slots
            PacFileMovesetSlotStart = 5409588688
            PacFileSlotCount = 1024

            'Loaded Menu Pac File Slots
            GameMenuLoadedPacFilesStart = 5409592784
            GameMenuLoadLoadedPacs = 669

            'Match Slots
            MatchStart = 5416337896

            'HP Mod
            HPModStart = 5409514064
            HPModOffsets = New Integer() {&H398, &H8, &H7A0}

            'Title Save
            TitleStart = &H0
            TitleFileName = "\pac\root\misc05_save.pac"
            TitleHistoryPointer = New Long() {}
            OpenTitleArray = New Integer() {2004, 2009, 2007, 2010, 2002, 2003, 2008, 2006, 2005, 2078, 2050, 2308, 2605, 2934, 2043, 2663, 2608, 2660, 2904, 2680, 2905, 2305, 2001, 2677, 2923, 2924, 2931, 2932, 2933, 2910, 2911, 2912, 2913, 2914, 2915, 2916, 2917, 2918, 2939, 2938, 2512, 2940, 2941, 2944, 2011, 2012, 2013, 2014, 2015, 2016, 2017, 2018, 2019}
            FoldedTitleArray = New Integer() {5004, 5009, 5007, 5010, 5002, 5003, 5008, 5006, 5005, 5030, 5020, 5022, 5023, 5067, 5011, 5031, 5025, 5028, 5037, 5033, 5038, 5021, 5001, 5032, 5056, 5057, 5064, 5065, 5066, 5043, 5044, 5045, 5046, 5047, 5048, 5049, 5050, 5051, 5072, 5071, 5024, 5073, 5074, 5077, 5026, 5027, 5034, 5035, 5029, 5036, 5039, 5040, 5041}


            'Encryption Key
            EncryptionKey = "<ENCRYPTION_KEY>"

            'Process Name
            ProcessName = "WWE2K18_x64"

            'Flat Files
            PacSlotFileName = "2K18 Slot.Pac"
            MenuLoadFileName = "2K18 Menu.pac"
            'Strings
            MaximumStringReference = 1000000

            StringMemoryArray = New Long() {5409500896, &H388, &H50, 0}

            'Codes
            AlphaCodeInput = "<ALPHA_CODE>"
            BetaCodeInput = "<BETA_CODE>"
            FeaturedModderCodeInput = "<FEATURED_MODDER_CODE>"
            DonateCodeInput = "<DONATE_CODE>"
            ModCodeVerify = "<MOD_CODE_MARKER>"
            RefreshCodeCheck = "<REFRESH_CODE_MARKER>"
            ModderCodeCheck = "<MODDER_CODE_MARKER>"

            'Pac Lookup
            DLCPack1Pacs = New Integer() {105, 376}
            ' DLCPack3Pacs and DLCPack4Pacs are not set here and keep their earlier values,
            ' possibly Nothing.
            DLCPack2Pacs = New Integer() {116, 160, 356, 356, 375}
            MyPlayerPacs = New Integer() {}

            'String File
            StringFilePath = "\pac\string\win\string_win.pac"

            'Game Name
            GameNameShort = "2K18"
            GameNameFull = GameType.WWE2K18

        ElseIf CurrentHash = "xxxxxxx" Then 'Pirate 2K17
            'Main Info
            VersionHashed = "WWE 2K17 Codex Version xxx"
            VersionValid = False
            VersionPirate = True
            BuyLink = "https://buy.example/2K17"
        ElseIf CurrentHash = "4bc4e39e629d3e21102ed2d607e94c50d45990b1e3a504598e7861173039242e" Then 'Legit 2K17
            'Main Info
            VersionHashed = "WWE 2K17 Final (Unsupported - May Not Work)"
            VersionValid = True
            VersionKnown = True
            VersionPirate = False
            SteamAppId = 510510

            'Pof0 Slots
            PofoSlotCount = 579
            PofoStart = 5415757616
            PofoSingleLength = 416

            'Moveset Info
            MovesetStart = 5413253046
            MovesetSingleLength = 3616
            ' This branch sets no MovesetSpacing, CAW info, HPModOffsets, SuperString range,
            ' StringMemoryArray or MyPlayerPacs, so those keep their earlier values.
            TeamSlotCount = 200
            TeamInfoStart = 5415998480
            TeamInfoSingleLength = 308
            PacFileMovesetSlotStart = 5413195440
            PacFileSlotCount = 1024
            GameMenuLoadedPacFilesStart = 5413199536
            GameMenuLoadLoadedPacs = 579

            'Match Slots
            MatchStart = 5418823840

            'HP Mod
            HPModStart = 5413094832

            'Title Save
            TitleStart = 5412686160
            TitleHistoryPointer = New Long() {5418909864, &H58, &H60, &H478, &H2E0, 0, 0}
            ' Both arrays are 54 entries long, and their -1 entries sit at the same positions.
            OpenTitleArray = New Integer() {2004, 2009, 2007, 2010, 2002, 2003, 2008, 2006, 2005, 2078, 2050, 2308, 2605, 2934, 2043, 2663, 2608, 2660, 2904, 2680, 2905, 2305, 2001, 2677, 2923, 2924, 2931, 2932, 2933, 2910, 2911, 2912, 2913, 2914, 2915, 2916, 2917, 2918, 2939, 2938, 2512, 2940, 2941, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, 2944}
            FoldedTitleArray = New Integer() {5004, 5009, 5007, 5010, 5002, 5003, 5008, 5006, 5005, 5030, 5020, 5022, 5023, 5067, 5011, 5031, 5025, 5028, 5037, 5033, 5038, 5021, 5001, 5032, 5056, 5057, 5064, 5065, 5066, 5043, 5044, 5045, 5046, 5047, 5048, 5049, 5050, 5051, 5072, 5071, 5024, 5073, 5074, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, 5077}

            'Encryption Key
            EncryptionKey = "<ENCRYPTION_KEY>"


            'Process Name
            ProcessName = "WWE2K17_x64"

            'Flat Files
            PacSlotFileName = "2K17 Slot.Pac"
            MenuLoadFileName = "2K17 Menu.pac"

            'Strings
            MaximumStringReference = 100000

            'Codes
            AlphaCodeInput = "<ALPHA_CODE>"
            BetaCodeInput = "<BETA_CODE>"
            FeaturedModderCodeInput = "<FEATURED_MODDER_CODE>"
            DonateCodeInput = "<DONATE_CODE>"
            ModCodeVerify = "<MOD_CODE_MARKER_2K17>"
            RefreshCodeCheck = "<REFRESH_CODE_MARKER>"
            ModderCodeCheck = "<MODDER_CODE_MARKER>"

            'Pac Lookup
            DLCPack1Pacs = New Integer() {625, 629, 630}
            DLCPack2Pacs = New Integer() {118, 225, 233, 237, 241}
            DLCPack3Pacs = New Integer() {214, 617, 619, 627, 628}
            DLCPack4Pacs = New Integer() {244, 316, 364, 448, 663, 664, 665, 666, 667, 668, 669, 670, 671, 673, 674, 675, 676, 683, 684, 677}

            'String File
            StringFilePath = "\pac\string_win.pac"

            'Game Name
            GameNameShort = "2K17"
            GameNameFull = GameType.WWE2K17

        ElseIf CurrentHash = "xxxxxxx" Then 'Pirate 2K16
            'Main Info
            VersionHashed = "WWE 2K16 Codex Version xxx"
            VersionValid = False
            VersionPirate = True
            BuyLink = "https://buy.example/2K16"
        ElseIf CurrentHash = "fad9a61364b8c67a6f5cf777898665d96f9389747c2ca6b64ebafa2739bf5e99" Then 'Legit 2K16
            'Main Info
            VersionHashed = "WWE 2K16 Final (Unsupported - May Not Work)"
            VersionValid = True
            VersionKnown = True
            VersionPirate = False
            ' Only the flags, the Steam app id and the names are set, so every address keeps its
            ' earlier value.
            SteamAppId = 385730

            'Game Name
            GameNameShort = "2K16"
            GameNameFull = GameType.WWE2K16

        ElseIf CurrentHash = "xxxxxxx" Then 'Pirate 2K15
            'Main Info
            VersionHashed = "WWE 2K15 Codex Version xxx"
            VersionValid = True
            VersionPirate = True
            BuyLink = "2K15"
        ElseIf CurrentHash = "34c4c876ac0b5a2d1096d600abc1d4e0984d7fd085d51049595ef95766afcb4c" Then 'Legit 2K15
            VersionHashed = "WWE 2K15 Final (Unsupported - May Not Work)"
            VersionValid = True
            VersionKnown = True
            VersionPirate = False
            SteamAppId = 240460

            'Game Name
            GameNameShort = "2K15"
            GameNameFull = GameType.WWE2K15
        End If
        ' LastHash is stored whether or not the hash matched, but not for an empty path.
        LastHash = CurrentHash
        Return VersionValid
    End Function
    ''' <summary>
    ''' Unlike GetCodeType's exact match, these only require the marker somewhere inside the
    ''' submitted code. SubmittedCode is untyped here, so Contains binds at run time.
    ''' </summary>
    Public Shared Function CheckBeta(SubmittedCode)
        Return SubmittedCode.Contains(BetaCodeInput)
    End Function
    Public Shared Function CheckAlpha(SubmittedCode As String)
        Return SubmittedCode.Contains(AlphaCodeInput)
    End Function
    ''' <summary>
    ''' The checks run in a fixed order. Exact matches come first, then codes containing
    ''' ModCodeVerify, then RefreshCodeCheck, then ModderCodeCheck, so a code that contains several
    ''' markers takes the first branch it matches. When DatabaseReturn is True, no code entry is
    ''' logged. A code that matches nothing returns "".
    ''' </summary>
    Public Shared Function GetCodeType(SubmittedCode As String, HardwareID As String, Optional DatabaseReturn As Boolean = False)
        Dim ReturnCodeType = ""
        If SubmittedCode = AlphaCodeInput Then
            If Not DatabaseReturn Then CustomMysql.EnterCodeMySQL(SubmittedCode, HardwareID)
            Return "Alpha"
        ElseIf SubmittedCode = BetaCodeInput Then
            If Not DatabaseReturn Then CustomMysql.EnterCodeMySQL(SubmittedCode, HardwareID)
            Return "Beta"
        ElseIf SubmittedCode = DonateCodeInput Then
            If Not DatabaseReturn Then CustomMysql.EnterCodeMySQL(SubmittedCode, HardwareID)
            Return "Donate"
        ElseIf SubmittedCode = FeaturedModderCodeInput Then
            If Not DatabaseReturn Then CustomMysql.EnterCodeMySQL(SubmittedCode, HardwareID)
            Return "Modder"
        ElseIf SubmittedCode.Contains(ModCodeVerify) Then
            If Not DatabaseReturn Then CustomMysql.EnterCodeMySQL(SubmittedCode, HardwareID)
            Return "Mod Access"
        Else
            If Not ReturnCodeType = "" Then
                If Not DatabaseReturn Then
                    CustomMysql.EnterCodeMySQL(SubmittedCode, HardwareID)
                Else
                    Return "Expired"
                End If
            End If
            If SubmittedCode.Contains(RefreshCodeCheck) Then
                If Not DatabaseReturn Then
                    CustomMysql.EnterCodeMySQL(SubmittedCode, HardwareID)
                    Return CustomMysql.RefreshCheckMySQL(SubmittedCode)
                Else
                    Return "Refresh"
                End If
            ElseIf SubmittedCode.Contains(ModderCodeCheck) Then
                If Not DatabaseReturn Then
                    CustomMysql.EnterCodeMySQL(SubmittedCode, HardwareID)
                    ' Even when DatabaseReturn is True, the modder branch still queries the
                    ' database.
                    Return CustomMysql.ModUploadCheckMySQL(SubmittedCode, HardwareID, False)
                Else
                    Dim Results As String = CustomMysql.ModUploadCheckMySQL(SubmittedCode, HardwareID, False)
                    ' The database result must be at least 16 characters long, and its last 16
                    ' characters are dropped.
                    Return Results.Substring(0, Results.Length - 16)
                End If
            End If
        End If
        Return ReturnCodeType
    End Function
    Public Shared Function RefreshDownloads(SubmittedCode As String, HardwareID As String)
        ' The limit is reset only when the database answers exactly "Refresh".
        If CustomMysql.RefreshCheckMySQL(SubmittedCode) = "Refresh" Then 'If it is a refresh, reset download limit
            ' The local slots are cleared first, then the refresh code is consumed in the database
            ' and the entry is logged.
            CheckTimerFile(True)
            CustomMysql.RefreshTakeMySQL(SubmittedCode)
            CustomMysql.EnterCodeMySQL(SubmittedCode, HardwareID)
            Return True
        Else
            Return False
        End If
    End Function
    Public Shared Function Md5Hash(FileName As String)
        Return HashGenerator("md5", FileName)
    End Function
    Public Shared Function Sha1Hash(FileName As String)
        Return HashGenerator("sha1", FileName)
    End Function
    Public Shared Function Sha256Hash(FileName As String)
        Return HashGenerator("sha256", FileName)
    End Function
    ''' <summary>
    ''' Hasher is Object, so ComputeHash binds at run time. An unknown type shows a message and
    ''' returns False instead of a string.
    ''' </summary>
    Public Shared Function HashGenerator(HashType As String, FileName As String)
        Dim Hasher As Object
        If HashType.ToLower = "md5" Then
            Hasher = MD5.Create
        ElseIf HashType.ToLower = "sha1" Then
            Hasher = SHA1.Create
        ElseIf HashType.ToLower = "sha256" Then
            Hasher = SHA256.Create
        Else
            MsgBox("Type of hash unknown : " & HashType, MsgBoxStyle.Critical)
            Return False
        End If
        Try
            Dim InputStream As IO.FileStream = IO.File.OpenRead(FileName)
            InputStream.Position = 0
            ' The whole file is read from the start.
            Dim HashCode As Object = PrintByteArray(Hasher.ComputeHash(InputStream))
            InputStream.Close()
            Return HashCode
        Catch
            MessageBox.Show("Error occurred! Try Again.")
        End Try
        ' Reached only after a read error, so callers get Nothing instead of a hash.
        Return Nothing
    End Function
    ''' <summary>
    ''' Each byte becomes two hex digits, lowercased, so {&amp;HAB, &amp;H01} gives "ab01" and a
    ''' SHA-256 hash gives 64 characters.
    ''' </summary>
    Public Shared Function PrintByteArray(Array As Byte())
        Dim HexValue As String = ""

        For i = 0 To Array.Length - 1
            HexValue += Array(i).ToString("X2")
        Next i
        Return HexValue.ToLower
    End Function
    Public Shared Function GetDownloadCount(ModderCode As String, DonateCode As String, CodeEntryID As String)
        ' CheckTimerFile always returns True, so execution continues past this line.
        If Not CheckTimerFile() Then Return "Downloads: " & 0 & "/" & 0
        ' The donate code is checked before the modder code, so a user holding both gets 20. Each
        ' stored code must be CodeEntryID followed directly by the marker, with nothing between
        ' them.
        If DonateCode = CodeEntryID & DonateCodeInput Then
            MaxDownloadLimit = 20
        ElseIf ModderCode = CodeEntryID & ModCodeVerify Then
            MaxDownloadLimit = 10
        Else
            MaxDownloadLimit = 5
        End If
        ' This replaces the whole in-memory slot array with the file's contents, read with the
        ' current version's EncryptionKey.
        DownloadTimes = Serialize.FileDeserialize(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\Velmeren\WrestlePLUS\" & "APGTbWYbZU.bin", EncryptionKey)
        Dim DLTotal As Integer = 0
        Dim InternetTime As Date = GetNetworkTime()
        ' Only the first MaxDownloadLimit of the 40 slots are used. For example, with a limit of 5
        ' and two slots taken in the last 12 hours, this reports "Downloads: 3/5".
        For i = 0 To MaxDownloadLimit - 1
            ' A slot counts as free once its stored release time is at or before the internet
            ' time. If every server failed, the time is DateTime.MinValue, and only slots holding
            ' that exact value count.
            If DownloadTimes(i) <= InternetTime Then
                DLTotal += 1
            End If
        Next
        CurrentDownloadLimit = DLTotal
        Return "Downloads: " & CurrentDownloadLimit & "/" & MaxDownloadLimit
    End Function
    ''' <summary>
    ''' This relies on GetDownloadCount having set MaxDownloadLimit and loaded DownloadTimes. If
    ''' MaxDownloadLimit is still 0, the loop is skipped and slot 0 is overwritten.
    ''' </summary>
    Public Shared Sub TakeDownloadSlot()
        Dim OldestSlot As Integer = 0
        ' The slot with the earliest release time is reused, which is the one that frees up
        ' soonest or is already free.
        For i = 1 To MaxDownloadLimit - 1
            If DownloadTimes(i) < DownloadTimes(OldestSlot) Then
                OldestSlot = i
            End If
        Next
        ' The taken slot becomes free again 12 hours after the current internet time. The array is
        ' then saved at once so the limit persists across restarts.
        DownloadTimes(OldestSlot) = GetNetworkTime().Add(New TimeSpan(0, 12, 0, 0))
        Serialize.FileSerialize(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\Velmeren\WrestlePLUS\" & "APGTbWYbZU.bin", DownloadTimes, True, EncryptionKey)
    End Sub
    ''' <summary>
    ''' When the file exists and no refresh is forced, the file is not read here.
    ''' </summary>
    Public Shared Function CheckTimerFile(Optional ForceRefresh As Boolean = False)
        If Not ForceRefresh AndAlso IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\Velmeren\WrestlePLUS\" & "APGTbWYbZU.bin") Then
            Return True
        Else
            ' A reset stamps every one of the 40 slots with the current time. Because a slot at or
            ' before now counts as free, all slots are available at once.
            Dim InternetTime As Date = GetNetworkTime()
            For i = 0 To DownloadTimes.Length - 1
                DownloadTimes(i) = InternetTime
            Next
            Serialize.FileSerialize(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\Velmeren\WrestlePLUS\" & "APGTbWYbZU.bin", DownloadTimes, True, EncryptionKey)
            Return True
        End If
    End Function
    Public Shared Function GetNetworkTime() As DateTime
        Dim NetworkTime As DateTime = Nothing
        Dim i As Integer = 0
        ' Servers are tried in order until one answers. If none answers, the result stays the
        ' default DateTime, which equals DateTime.MinValue.
        While NetworkTime = Nothing
            If i >= TimeServers.Length Then Exit While
            NetworkTime = GetNetworkTime(TimeServers(i))
            i += 1
        End While
        Return NetworkTime
    End Function
    ''' <summary>
    ''' No return type is declared, so this returns Object. It gives Nothing when the name lookup or
    ''' the socket fails, and the caller turns that into a default DateTime.
    ''' </summary>
    Public Shared Function GetNetworkTime(ntpServer As String)

        ' NTP message size - 48 bytes (RFC 2030)
        Dim ntpData As Byte() = New Byte(47) {}

        ' Setting the Leap Indicator, Version Number and Mode values
        ntpData(0) = &H1B 'LI = 0 (no warning), VN = 3 (IPv4 only), Mode = 3 (Client Mode)

        Dim intPart As ULong, fractPart As ULong
        Try
            ' A failed name lookup returns Nothing too, so the next server can be tried.
            Dim addresses As IPAddress() = Dns.GetHostEntry(ntpServer).AddressList

            ' The UDP port number assigned to NTP is 123
            Dim ipEndPoint As New IPEndPoint(addresses(0), 123)

            ' NTP uses UDP
            Using socket As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)

                ' The socket is IPv4 only, and it uses whichever address the lookup lists first.
                socket.Connect(ipEndPoint)

                ' With a 3000 ms timeout, Receive throws after three seconds of silence. The Catch
                ' then returns Nothing so the next server can be tried.
                socket.ReceiveTimeout = 3000


                ' Stops code hang if NTP is blocked
                socket.Send(ntpData)
                socket.Receive(ntpData)
                socket.Close()
            End Using
        Catch ex As Exception
            Return Nothing
        End Try

        ' Offset to get to the "Transmit Timestamp" field (time at which the reply departed the server for the client, in 64-bit timestamp format."
        intPart = BitConverter.ToUInt32(ntpData, 40)
        ' Bytes 40 to 43 hold the transmit timestamp's seconds and bytes 44 to 47 hold its
        ' fraction, so the reply must be the full 48 bytes.
        fractPart = BitConverter.ToUInt32(ntpData, 44)

        ' Both fields come big-endian
        intPart = SwapEndianness(intPart)

        fractPart = SwapEndianness(fractPart)

        ' intPart is whole seconds since 1900 and fractPart is the fraction in units of 1/2^32 of a
        ' second. For example, 10 seconds with a fraction of &H80000000 gives 10000 + 500 = 10500
        ' ms.
        Dim milliseconds As Decimal = (CType(intPart, Decimal) * 1000) + ((CType(fractPart, Decimal) * 1000) / &H100000000L)
        ' The NTP era starts at midnight UTC on the first day of 1900, so the kind must be Utc for
        ' ToLocalTime to shift it correctly.
        Dim networkDateTime As DateTime = (New DateTime(1900, 1, 1, 0, 0, 0, DateTimeKind.Utc)).AddMilliseconds(Convert.ToInt64(milliseconds))

        ' Callers compare this against stored slot times, so both sides are local time.
        Return networkDateTime.ToLocalTime()
    End Function
    ''' <summary>
    ''' The NTP fields are big-endian, but BitConverter reads them little-endian on x86. This
    ''' reverses the four low bytes back. For example, bytes 12 34 56 78 read as &amp;H78563412 come
    ''' back as &amp;H12345678.
    ''' </summary>
    Private Shared Function SwapEndianness(x As ULong) As UInteger
        Return Convert.ToUInt32(((x And &HFF) << 24) + ((x And &HFF00) << 8) + ((x And &HFF0000) >> 8) + ((x And &HFF000000UL) >> 24))
    End Function
End Class
