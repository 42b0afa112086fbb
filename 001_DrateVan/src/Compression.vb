' Gzip-compresses a byte array and restores it, sizing the output from the original length stored
' in the gzip trailer.
Imports System.IO
Imports System.IO.Compression

Public Class Compression
    Public Shared Function CompressByte(byteSource As Byte()) As Byte()
        Dim msCompress As New MemoryStream
        ' leaveOpen True keeps msCompress readable after gzs.Dispose flushes the trailer.
        Dim gzs As New GZipStream(msCompress, CompressionMode.Compress, True)
        gzs.Write(byteSource, 0, byteSource.Length)
        gzs.Dispose()
        msCompress.Position = 0
        ' The VB upper bound makes this array one byte longer than the stream, adding a trailing
        ' zero.
        Dim byteDestination As Byte() = New Byte(CInt(msCompress.Length)) {}
        msCompress.Read(byteDestination, 0, byteDestination.Length)
        msCompress.Dispose()
        Return byteDestination
    End Function
    Public Shared Function DecompressByte(byteCompressed() As Byte) As Byte()
        Try
            Dim msDecompress As New MemoryStream(byteCompressed)
            Dim gzs As New GZipStream(msDecompress, CompressionMode.Decompress)
            Dim byteLengthTotal(3) As Byte
            ' That extra byte puts the stored length at Length - 5: for 101 bytes, it is in bytes
            ' 96 to 99.
            msDecompress.Position = msDecompress.Length - 5
            msDecompress.Read(byteLengthTotal, 0, 4)
            Dim intLengthTotal As Integer = BitConverter.ToInt32(byteLengthTotal, 0)
            ' Rewind so gzs reads from the gzip header.
            msDecompress.Position = 0
            Dim byteSource(intLengthTotal - 1) As Byte
            ' Read may return fewer bytes than asked, so read until the whole length is in.
            Dim intOffset As Integer = 0, intRead As Integer
            Do
                intRead = gzs.Read(byteSource, intOffset, intLengthTotal - intOffset)
                intOffset += intRead
            Loop While intRead > 0 AndAlso intOffset < intLengthTotal
            gzs.Dispose()
            msDecompress.Dispose()
            Return byteSource
        Catch ex As Exception
            ' Any failure, such as input that is not gzip, yields Nothing.
            Return Nothing
        End Try
    End Function
End Class
