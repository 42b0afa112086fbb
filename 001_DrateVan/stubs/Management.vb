' Stand-in for System.Management (WMI), which Windows alone provides: Mono's own throws
' NotImplementedException. It holds only what CustomMysql.HardwareIdentifier calls and reads this
' machine's data: Win32_Processor from /proc/cpuinfo, Win32_BIOS and Win32_BaseBoard from
' /sys/class/dmi/id. A property it can't find gives Nothing. DrateVan.vbproj takes it off Windows.
Imports System.IO

Namespace Global.System.Management
    Public Class ManagementClass
        Implements IDisposable
        Private ReadOnly ClassPath As String

        Public Sub New(path As String)
            ClassPath = path
        End Sub

        Public Function GetInstances() As ManagementObjectCollection
            Dim Instances As New ManagementObjectCollection()
            If ClassPath = "Win32_Processor" Then
                ' /proc/cpuinfo has one block of "key : value" lines per logical processor.
                Dim Current As ManagementObject = Nothing
                For Each Line In ReadLines("/proc/cpuinfo")
                    Dim Colon As Integer = Line.IndexOf(":"c)
                    If Colon < 0 Then Continue For
                    Dim Key As String = Line.Substring(0, Colon).Trim()
                    Dim Value As String = Line.Substring(Colon + 1).Trim()
                    If Key = "processor" Then
                        Current = New ManagementObject()
                        Instances.Add(Current)
                    ElseIf Current IsNot Nothing Then
                        If Key = "model name" Then Current.Properties("Name") = Value
                        If Key = "vendor_id" Then Current.Properties("Manufacturer") = Value
                        If Key = "cpu MHz" Then Current.Properties("MaxClockSpeed") = CInt(Val(Value))
                    End If
                Next
            ElseIf ClassPath = "Win32_BIOS" Then
                Instances.Add(ReadDmi("Manufacturer", "bios_vendor", "SMBIOSBIOSVersion", "bios_version",
                                      "Version", "bios_version", "ReleaseDate", "bios_date",
                                      "SerialNumber", "product_serial"))
            ElseIf ClassPath = "Win32_BaseBoard" Then
                Instances.Add(ReadDmi("Manufacturer", "board_vendor", "Model", "board_name",
                                      "SerialNumber", "board_serial"))
            End If
            Return Instances
        End Function

        ' Pairs of a property name and the file under /sys/class/dmi/id that holds it.
        Private Shared Function ReadDmi(ParamArray PropertyFiles As String()) As ManagementObject
            Dim Instance As New ManagementObject()
            For i = 0 To PropertyFiles.Length - 1 Step 2
                Dim Lines As String() = ReadLines("/sys/class/dmi/id/" & PropertyFiles(i + 1))
                If Lines.Length > 0 Then Instance.Properties(PropertyFiles(i)) = Lines(0).Trim()
            Next
            Return Instance
        End Function

        ' A file that is missing or unreadable gives no lines.
        Private Shared Function ReadLines(FilePath As String) As String()
            Try
                Return File.ReadAllLines(FilePath)
            Catch ex As Exception
                Return New String() {}
            End Try
        End Function

        ' Files read here are closed at once, so there is nothing left to release.
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObjectCollection
        Inherits List(Of ManagementObject)
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObject
        Friend ReadOnly Properties As New Dictionary(Of String, Object)

        Default Public ReadOnly Property Item(propertyName As String) As Object
            Get
                Dim Value As Object = Nothing
                Properties.TryGetValue(propertyName, Value)
                Return Value
            End Get
        End Property
    End Class
End Namespace
