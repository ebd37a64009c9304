Imports System.IO
Imports System.Net.Sockets
Imports System.Windows.Forms

''' <summary>Runs stubs/ftp-server.sh, the FTP stand-in, on a free port serving a fresh folder.</summary>
Public Class FtpStandIn
    Implements IDisposable
    Public ReadOnly Folder As String = NewFolder()
    Public ReadOnly Port As Integer = FreePort()
    Public ReadOnly Log As New Concurrent.ConcurrentQueue(Of String)
    Private ReadOnly server As Process

    Public Sub New()
        Dim script = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ftp-server.sh")
        server = Process.Start(New ProcessStartInfo("bash", $"""{script}"" ""{Folder}"" {Port}") With {.UseShellExecute = False, .RedirectStandardError = True})
        AddHandler server.ErrorDataReceived, Sub(sender, e) Log.Enqueue(e.Data)
        server.BeginErrorReadLine()
        For i = 1 To 100
            Try
                Using New TcpClient("127.0.0.1", Port)
                End Using
                Return
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public ReadOnly Property Entry As String
        Get
            Return EncryptedEntry("127.0.0.1", Port, "user", "password", $"ftp://127.0.0.1:{Port}/")
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Kill()
        server.WaitForExit()
    End Sub
End Class

Public Class DownloadTests
    <Fact>
    Public Sub DownloadJobFetchesThisMachinesMissingPackages()
        Dim bits = If(Environment.Is64BitOperatingSystem, "64", "32")
        Dim home = Directory.GetCurrentDirectory()
        Dim ftp As New FtpStandIn()
        Using ftp
            Dim folder = NewFolder()
            Dim local = Path.Combine(folder, "MassPosDownload")
            Directory.CreateDirectory(local)
            File.WriteAllText(Path.Combine(local, $"winrar_{bits}.exe"), "already here")
            Try
                Directory.SetCurrentDirectory(folder)
                Environment.SetEnvironmentVariable("DOWNLOAD_SERVER", ftp.Entry)
                Environment.SetEnvironmentVariable("DOWNLOAD_BACKUP_SERVER", EncryptedEntry("127.0.0.1", FreePort(), "u", "p", "ftp://127.0.0.1/"))
                Application.Run(New Frm_DownloadMassPos())
            Finally
                Directory.SetCurrentDirectory(home)
                Environment.SetEnvironmentVariable("DOWNLOAD_SERVER", Nothing)
                Environment.SetEnvironmentVariable("DOWNLOAD_BACKUP_SERVER", Nothing)
            End Try
            Dim fetched = {$"CRRuntime_{bits}bit_13_0_15.msi", "MASS POS Setup.msi", $"SqlServerExpress_{bits}", "AnyDesk.exe"}
            Assert.Equal(fetched.Append($"winrar_{bits}.exe").OrderBy(Function(n) n, StringComparer.Ordinal),
                         Directory.GetFiles(local).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n, StringComparer.Ordinal))
            For Each name In fetched
                Assert.Equal(File.ReadAllText(Path.Combine(ftp.Folder, "MassPosDownload", name)), File.ReadAllText(Path.Combine(local, name)))
            Next
            Assert.Equal("already here", File.ReadAllText(Path.Combine(local, $"winrar_{bits}.exe")))
        End Using
        ' One listing and one download for each missing package, none for the one already there.
        Assert.Equal(2 * 4, ftp.Log.Where(Function(line) line IsNot Nothing AndAlso line.Contains("logged in")).Count())

        ' When the main setup can't be fetched, the form closes showing the failure, not success.
        Using failing As New FtpStandIn()
            Dim form As New Frm_DownloadMassPos()
            Dim shown = ""
            AddHandler form.FormClosing, Sub() shown = form.lbl_Update.Text
            Try
                Directory.SetCurrentDirectory(NewFolder())
                Environment.SetEnvironmentVariable("DOWNLOAD_SERVER", EncryptedEntry("127.0.0.1", failing.Port, "user", "password", $"ftp://127.0.0.1:{failing.Port}/missing/"))
                Application.Run(form)
            Finally
                Directory.SetCurrentDirectory(home)
                Environment.SetEnvironmentVariable("DOWNLOAD_SERVER", Nothing)
            End Try
            Assert.StartsWith("Can't install MASS POS", shown)
        End Using
    End Sub

    <Fact>
    Public Sub ReadDataTakesTheBackupOrKeepsTheFields()
        Dim dead = EncryptedEntry("127.0.0.1", FreePort(), "u", "p", "ftp://127.0.0.1/")
        Using ftp As New FtpStandIn()
            Try
                Environment.SetEnvironmentVariable("DOWNLOAD_SERVER", dead)
                Environment.SetEnvironmentVariable("DOWNLOAD_BACKUP_SERVER", ftp.Entry)
                Assert.Equal(ftp.Entry, ReadData())
                Dim backup = New Object() {"127.0.0.1", CStr(ftp.Port), "user", "password", $"ftp://127.0.0.1:{ftp.Port}/"}
                Assert.Equal(backup, {V_IPNo, V_PortNo, V_UserName, V_Password, V_URL})

                Environment.SetEnvironmentVariable("DOWNLOAD_BACKUP_SERVER", dead)
                Assert.Equal("", ReadData())
                Assert.Equal(backup, {V_IPNo, V_PortNo, V_UserName, V_Password, V_URL})
            Finally
                Environment.SetEnvironmentVariable("DOWNLOAD_SERVER", Nothing)
                Environment.SetEnvironmentVariable("DOWNLOAD_BACKUP_SERVER", Nothing)
            End Try
        End Using
    End Sub
End Class
