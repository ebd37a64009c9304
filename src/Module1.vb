Imports System.Data.SqlClient
Imports System.Net.Sockets
Imports System.Text
Imports System.Security.Cryptography
Imports System.IO
''' <summary>
''' Variables without an As clause are Object. The V_ fields hold encrypted text until ReadData
''' replaces them with decrypted values.
''' </summary>
Module Module1
    Dim cryptKey As String = "CRYPT_KEY_PLACEHOLDER"
    Dim cryptIV As Byte() = { &HF0, &H3, &H2D, &H1D, &H0, &H4C, &HAD, &H3B }
    Public V_IPNo = "pyVrP8PGMrm+kQ0EpmUAXA =="
    Public V_PortNo = "jl6qkrOEKts="
    Public V_UserName = "3Jw+U1FuqvOw13H1hVChyg=="
    Public V_Password = "0Rtx2OwggYxFi5RsPMJO0o=="
    Public V_URL = "d9aQZtfz2ygxNr2g6Eqh8cUCrUtQ04x5bXIQ1cnT/ MnDwCFwQtzm7WLs20LA7Bi5"
    Public Function Decrypt(ByVal myText As String) As String
        'Encryption service provider
        Dim tripleDes As New TripleDESCryptoServiceProvider()
        'Encoding used to convert as bytes
        Dim encode As New UTF8Encoding()
        ' MD5 of the key gives 16 bytes, a two-key TripleDES key. The 8-byte IV matches the 64-bit
        ' block size.
        Dim MD5Hasher As New MD5CryptoServiceProvider()

        ' Null input, bad Base64, a wrong key or bad padding all end in the Catch and return "".
        Try
            'this is only in place to return nothing, if nothing was given as parameter
            If myText.Length = 0 Then
                Return ""
            End If
            Dim oByteData As Byte() = Convert.FromBase64String(myText)
            'the key hold the value that was hashed by our MD5CryptoServiceProvider, which is then used to decrypt the given string (the key used to encrypt this string must be exactly the same as what was used to encrypt it) 
            tripleDes.Key = MD5Hasher.ComputeHash(encode.GetBytes(cryptKey))
            tripleDes.IV = cryptIV
            'Will return the value decrypted

            'Decrypt has two important settings: 
            '1. Which string to be decrypted
            '2. Where to start the decryption. In this case from 0. 

            'encode.GetString(...) converts the bytes decrypted by decryptor.TransformFinalBlock to a string
            Dim decryptor As ICryptoTransform = tripleDes.CreateDecryptor
            Return encode.GetString(decryptor.TransformFinalBlock(oByteData, 0, oByteData.Length))
        Catch ex As System.Exception
            Return ""
        End Try
    End Function
    Public ReadOnly Property ConnectionString As String
        Get
            Try
                ' The path uses the current working directory, which may differ from the program
                ' folder.
                Dim S As StreamReader = New StreamReader(Directory.GetCurrentDirectory() & "\CS.txt")
                ' Only the first line is read and decrypted. On any failure the property returns
                ' Nothing.
                Dim sConn As String = Module1.Decrypt(S.ReadLine())
                S.Close()
                Return sConn
            Catch ex As Exception

            End Try
        End Get
    End Property
    Public ReadOnly Property ConStr As String
        Get
            Return ConnectionString
        End Get
    End Property
    Function TestConnection() As Boolean
        Dim S As New SqlConnection
        ' Only the exact text "Timeout=45" is replaced, so an unreachable database reports failure
        ' sooner.
        Dim sConn As String = Replace(ConnectionString, "Timeout=45", "Timeout=15")
        S.ConnectionString = sConn
        Try
            S.Open()
            Return True
        Catch ex As Exception
            Return False
        Finally
            Try
                S.Close()
            Catch ex As Exception

            End Try
        End Try
    End Function
    Function Info(ByVal Parm As String) As String
        Return Decrypt(Parm)
    End Function
    Function ReadData()
        Dim DefaultIP As String = "pyVrP8PGMrm+kQ0EpmUAXA ==;8Pzp85ul2KI=;02ZLGxOCsFI=;l57skXDp0VPhfBPhiKpuhw==;d9aQZtfz2ygxNr2g6Eqh8ankxi763RW2XDfZfBLHjgc="
        DefaultIP = If(Environment.GetEnvironmentVariable("DOWNLOAD_SERVER"), DefaultIP)
        Dim aData() As String
        Dim client As New TcpClient()
        Try
            ' Fields in order are IP, port, user name, password and URL.
            aData = DefaultIP.Split(";"c)
            ' A port that fails to decrypt yields "", so CInt throws and the server counts as
            ' unreachable.
            client.Connect(Decrypt(aData(0)), CInt(Decrypt(aData(1))))
        Catch
            ' The backup entry differs only in its first field.
            DefaultIP = "aWUxl8SBGWskrCbJWcZc3w ==;8Pzp85ul2KI=;02ZLGxOCsFI=;l57skXDp0VPhfBPhiKpuhw==;d9aQZtfz2ygxNr2g6Eqh8ankxi763RW2XDfZfBLHjgc="
            DefaultIP = If(Environment.GetEnvironmentVariable("DOWNLOAD_BACKUP_SERVER"), DefaultIP)
            aData = DefaultIP.Split(";"c)
            Try
                client.Connect(Decrypt(aData(0)), CInt(Decrypt(aData(1))))
            Catch ex As Exception
                DefaultIP = "" 'No IP
            End Try
        End Try
        ' If neither server connects, the function returns "" and the V_ fields keep their earlier
        ' values.
        If DefaultIP <> "" Then
            aData = DefaultIP.Split(";"c)
            V_IPNo = Decrypt(aData(0))
            V_PortNo = Decrypt(aData(1))
            V_UserName = Decrypt(aData(2))
            V_Password = Decrypt(aData(3))
            V_URL = Decrypt(aData(4))
        End If
        client.Close()
        Return DefaultIP
    End Function
End Module
