Imports DrateVan

' Given the game's exe, prints its SHA-256 and the version that CheckValidExe finds for it.
Module Program
    Sub Main(args As String())
        If args.Length <> 1 Then
            Console.WriteLine("Usage: mono DrateVanExample.exe <path to the game's exe>")
            Environment.Exit(1)
        End If
        Console.WriteLine("SHA-256: " & MiveVel.Sha256Hash(args(0)))
        MiveVel.CheckValidExe(args(0))
        If MiveVel.VersionKnown Then
            Console.WriteLine("Version: " & MiveVel.VersionHashed & If(MiveVel.VersionValid, "", " (not valid)"))
        Else
            Console.WriteLine("Version: unknown")
        End If
    End Sub
End Module
