Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text

' Tests change the current folder and environment variables: they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module TestInput
    ''' <summary>Encrypts test input the way Module1.Decrypt expects it, with Module1's own key and IV.</summary>
    Public Function Encrypt(text As String) As String
        Dim field = Function(name As String) GetType(Module1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Using des As New TripleDESCryptoServiceProvider(), md5 As New MD5CryptoServiceProvider()
            des.Key = md5.ComputeHash(Encoding.UTF8.GetBytes(CStr(field("cryptKey"))))
            des.IV = CType(field("cryptIV"), Byte())
            Dim data = Encoding.UTF8.GetBytes(text)
            Return Convert.ToBase64String(des.CreateEncryptor().TransformFinalBlock(data, 0, data.Length))
        End Using
    End Function

    ''' <summary>A server entry as ReadData reads it: each field encrypted, joined by ";".</summary>
    Public Function EncryptedEntry(ParamArray fields As Object()) As String
        Return String.Join(";", fields.Select(Function(f) Encrypt(CStr(f))))
    End Function

    ''' <summary>A port of 127.0.0.1 where nothing listens, until somebody takes it.</summary>
    Public Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    Public Function NewFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    End Function
End Module

Public Class DecryptTests
    <Fact>
    Public Sub DecryptReturnsTheTextOrEmpty()
        Assert.Equal("ftp://127.0.0.1/", Decrypt(Encrypt("ftp://127.0.0.1/")))
        Assert.Equal("", Decrypt(""))
        Assert.Equal("", Decrypt("not base64!"))
        Assert.Equal("", Decrypt(Convert.ToBase64String(Encoding.UTF8.GetBytes("plain text, not encrypted"))))
    End Sub
End Class
