Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Cryptography

''' <summary>
''' Keeps an object in a file, encrypted with a key: the file holds a random salt, a random IV and
''' the object's binary serialization under AES, with the AES key derived from the key and salt.
''' </summary>
Public Class Serialize
    Private Const SaltLength As Integer = 16

    ''' <summary>
    ''' Writes Data to FilePath, creating its folder when missing. An existing file is replaced only
    ''' when Overwrite is True.
    ''' </summary>
    Public Shared Sub FileSerialize(FilePath As String, Data As Object, Overwrite As Boolean, Key As String)
        If Not Overwrite AndAlso File.Exists(FilePath) Then Exit Sub
        Directory.CreateDirectory(Path.GetDirectoryName(FilePath))
        Dim Salt(SaltLength - 1) As Byte
        Using Random As New RNGCryptoServiceProvider()
            Random.GetBytes(Salt)
        End Using
        Using Cipher As Aes = CreateCipher(Key, Salt), Output As FileStream = File.Create(FilePath)
            Cipher.GenerateIV()
            Output.Write(Salt, 0, Salt.Length)
            Output.Write(Cipher.IV, 0, Cipher.IV.Length)
            Using Encrypting As New CryptoStream(Output, Cipher.CreateEncryptor(), CryptoStreamMode.Write)
                Dim Formatter As New BinaryFormatter()
                Formatter.Serialize(Encrypting, Data)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Reads back an object written by FileSerialize with the same key.
    ''' </summary>
    Public Shared Function FileDeserialize(FilePath As String, Key As String) As Object
        Using Input As FileStream = File.OpenRead(FilePath)
            Dim Salt(SaltLength - 1) As Byte
            Input.Read(Salt, 0, Salt.Length)
            Using Cipher As Aes = CreateCipher(Key, Salt)
                Dim IV(Cipher.BlockSize \ 8 - 1) As Byte
                Input.Read(IV, 0, IV.Length)
                Cipher.IV = IV
                Using Decrypting As New CryptoStream(Input, Cipher.CreateDecryptor(), CryptoStreamMode.Read)
                    Dim Formatter As New BinaryFormatter()
                    Return Formatter.Deserialize(Decrypting)
                End Using
            End Using
        End Using
    End Function

    Private Shared Function CreateCipher(Key As String, Salt As Byte()) As Aes
        Dim Cipher As Aes = Aes.Create()
        Using Derived As New Rfc2898DeriveBytes(Key, Salt, 10000)
            Cipher.Key = Derived.GetBytes(32)
        End Using
        Return Cipher
    End Function
End Class
