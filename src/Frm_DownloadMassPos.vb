Imports System.ComponentModel
Imports System.Net
Imports System.Net.Sockets
Public Class Frm_DownloadMassPos
    ''' <summary>
    ''' Filled from V_UserName and V_Password each time DownloadUpdateFromServer runs, and used for
    ''' both the FTP listing and each file download.
    ''' </summary>
    Dim SqlFile As String = ""
    Dim PathDownload As String = "D:\MassPosDownload"
    Dim UserName As String
    Dim Password As String
    ''' <summary>
    ''' Shows the progress bar and starts the timer. The download itself is only started later, from
    ''' Timer_Update_Tick.
    ''' </summary>
    Private Sub Frm_DownloadMassPos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Location = New Point(20, 0)
        Prog_Trans.Visible = True
        Timer_Update.Start()
    End Sub
    ''' <summary>
    ''' Runs on the BackgroundWorkDownload thread, called from DoWork. It checks that the server is
    ''' reachable, then for each package lists the FTP folder, downloads the matching files and, for
    ''' most packages, launches them. Every UI change goes through lbl_Update.Invoke because this
    ''' code is not on the UI thread.
    ''' </summary>
    Private Sub DownloadUpdateFromServer()
        ' ReadData runs before the V_ values are read, so the credentials and server settings used
        ' below come from that call.
        ReadData()
        UserName = V_UserName
        Password = V_Password
        Dim sendstatus As String = ""
        ' The trailing backslash lets later lines build file paths by plain concatenation. Because
        ' the folder is relative to the current directory, the location depends on how the program
        ' was started.
        Dim downloadFolder As String = System.IO.Directory.GetCurrentDirectory + "\MassPosDownload\"

        ' The connection only probes whether V_IPNo:V_PortNo accepts connections. It is closed at
        ' once, and any failure ends the whole run before any folder or download work starts.
        Try
            Dim t = New TcpClient()
            t.Connect(V_IPNo, V_PortNo)
            t.Close()
        Catch
            MsgBox("Please tray again later")
            ' The form must be closed through Invoke because this runs on the worker thread. Exit
            ' Sub then returns without an exception, so RunWorkerCompleted sees no error.
            Me.Invoke(Sub() Me.Close())
            Exit Sub
        End Try
        ' Each of these blocks runs on the UI thread and advances Prog_Trans through a fixed range
        ' (1-5, 6-15, 17-30 and so on up to 100). Setting Value above the bar's Maximum throws, so
        ' these ranges rely on a Maximum of at least 100.
        lbl_Update.Invoke(Sub()
                              For i As Integer = 1 To 5 Step 1
                                  Prog_Trans.Value = i
                                  lbl_Update.Visible = True
                                  lbl_Update.ForeColor = Color.Red
                                  lbl_Update.Text = " Downloading MASS POS files ..Please Wait around 15 Minutes... %" & i
                                  lbl_Update.Refresh()
                                  Prog_Trans.Refresh()
                                  Threading.Thread.Sleep(10)
                              Next
                          End Sub)
        If Not My.Computer.FileSystem.DirectoryExists(downloadFolder) Then
            My.Computer.FileSystem.CreateDirectory(downloadFolder)
        End If

        Dim Bits As String
        ' Bits becomes part of both the expected file names and the listing filters. For example,
        ' on a 64-bit system the first installer is looked for as "winrar_64.exe".
        If System.Environment.Is64BitOperatingSystem = False Then
            Bits = "32"
        Else
            Bits = "64"
        End If
        lbl_Update.Invoke(Sub()
                              For i As Integer = 6 To 15 Step 1
                                  Prog_Trans.Value = i
                                  lbl_Update.ForeColor = Color.Red
                                  lbl_Update.Text = " Downloading winrar ... %" & i
                                  lbl_Update.Refresh()
                                  Prog_Trans.Refresh()
                                  Threading.Thread.Sleep(10)
                              Next
                          End Sub)
        ' All listings and downloads use this one remote folder. Each file URL is this value plus
        ' "/" plus a name returned by the listing.
        Dim url As String = V_URL & "MassPosDownload"
        Dim ftpRequest As FtpWebRequest = Nothing
        Dim cred As NetworkCredential = New NetworkCredential(UserName, Password)
        Dim ftpstr As String = ""

        Try
            Try
                ' A file already in downloadFolder is not fetched again, so a second run after a
                ' partial failure downloads only what is missing.
                If Not IO.File.Exists(downloadFolder & "winrar_" & Bits & ".exe") Then
                    ftpRequest = CType(FtpWebRequest.Create(url), FtpWebRequest)
                    With ftpRequest
                        ' NLST returns one file name per line, and the loop below reads those
                        ' names one at a time.
                        .Method = "NLST"
                        .Credentials = cred
                    End With
                    Try
                        Using ftpResponse2 As FtpWebResponse = CType(ftpRequest.GetResponse(), FtpWebResponse), _
                            ftpStream As IO.Stream = ftpResponse2.GetResponseStream(), _
                            reader As IO.StreamReader = New IO.StreamReader(ftpStream)
                            While reader.EndOfStream <> True
                                ' Expect100Continue is a process-wide ServicePointManager setting.
                                ' Setting it here affects every later web request in the process,
                                ' not just these downloads.
                                ServicePointManager.Expect100Continue = False
                                ftpstr = reader.ReadLine()
                                ServicePointManager.Expect100Continue = False
                                ' The match is a substring test. Every listed name containing both
                                ' "64" and "winrar" on a 64-bit system is downloaded, even if the
                                ' name differs from the one checked and launched.
                                If ftpstr.Contains(Bits) And ftpstr.Contains("winrar") Then
                                    ' The file is saved under its listed name, which is what the
                                    ' Exists check and the Process.Start call rely on to find it.
                                    My.Computer.Network.DownloadFile(url & "/" & ftpstr, downloadFolder & ftpstr, UserName, Password)
                                End If
                            End While
                        End Using

                    Catch ex As Exception

                    End Try
                End If
                Try
                    ' Process.Start returns without waiting for the installer, so the next
                    ' downloads run while it is still open. A missing file only ends up in the
                    ' empty Catch.
                    Process.Start(downloadFolder & "winrar_" & Bits & ".exe")
                Catch ex As Exception

                End Try

            Catch ex As Exception

            End Try
            lbl_Update.Invoke(Sub()
                                  For i As Integer = 17 To 30 Step 1
                                      Prog_Trans.Value = i
                                      lbl_Update.ForeColor = Color.Black
                                      lbl_Update.Text = " Thank you for your patience..Please Wait.... %" & i
                                      lbl_Update.Refresh()
                                      Threading.Thread.Sleep(5)
                                  Next
                              End Sub)
            Try

                ' Errors in this package are swallowed at two levels: a failed listing or
                ' download, or a failed launch, lets the run continue to the next package.
                If Not IO.File.Exists(downloadFolder & "CRRuntime_" & Bits & "bit_13_0_15.msi") Then

                    ftpRequest = CType(FtpWebRequest.Create(url), FtpWebRequest)
                    With ftpRequest
                        .Method = "NLST"
                        .Credentials = cred
                    End With
                    Try
                        Using ftpResponse2 As FtpWebResponse = CType(ftpRequest.GetResponse(), FtpWebResponse), _
                            ftpStream As IO.Stream = ftpResponse2.GetResponseStream(), _
                            reader As IO.StreamReader = New IO.StreamReader(ftpStream)
                            While reader.EndOfStream <> True
                                ServicePointManager.Expect100Continue = False
                                ftpstr = reader.ReadLine()
                                ServicePointManager.Expect100Continue = False

                                If ftpstr.Contains(Bits) And ftpstr.Contains("CRRuntime") Then
                                    My.Computer.Network.DownloadFile(url & "/" & ftpstr, downloadFolder & ftpstr, UserName, Password)
                                End If
                            End While
                        End Using

                    Catch ex As Exception

                    End Try
                End If
                ' The .msi is opened through its shell file association rather than run directly.
                Process.Start(downloadFolder & "CRRuntime_" & Bits & "bit_13_0_15.msi")
            Catch ex As Exception

            End Try

            lbl_Update.Invoke(Sub()
                                  For i As Integer = 31 To 50 Step 1
                                      Prog_Trans.Value = i
                                      lbl_Update.Text = "In few Minutes you will Ready to use MASS POS.. easiest POS system ..%" & i
                                      lbl_Update.Refresh()
                                  Next

                              End Sub)
            ' This block differs from the others: a listing or download failure is re-thrown at
            ' the Catch below and reaches the outer handler, which ends the run and reports
            ' failure.
            If Not IO.File.Exists(downloadFolder & "MASS POS Setup.msi") Then
                ftpRequest = CType(FtpWebRequest.Create(url), FtpWebRequest)
                With ftpRequest
                    .Method = "NLST"
                    .Credentials = cred
                End With
                Try
                    Using ftpResponse2 As FtpWebResponse = CType(ftpRequest.GetResponse(), FtpWebResponse), _
                        ftpStream As IO.Stream = ftpResponse2.GetResponseStream(), _
                        reader As IO.StreamReader = New IO.StreamReader(ftpStream)
                        While reader.EndOfStream <> True
                            ServicePointManager.Expect100Continue = False
                            ftpstr = reader.ReadLine()
                            ServicePointManager.Expect100Continue = False
                            If ftpstr.Contains("MASS POS Setup.msi") Then
                                My.Computer.Network.DownloadFile(url & "/" & ftpstr, downloadFolder & ftpstr, UserName, Password)
                            End If
                        End While
                    End Using
                Catch ex As Exception
                    ' The re-throw keeps the original exception and stack trace, so
                    ' RunWorkerCompleted later receives it in e.Error.
                    Throw
                End Try
            End If
            Try
                Process.Start(downloadFolder & "MASS POS Setup.msi")
            Catch ex As Exception

            End Try
            lbl_Update.Invoke(Sub()
                                  For i As Integer = 51 To 59 Step 1
                                      Prog_Trans.Value = i
                                      lbl_Update.ForeColor = Color.Red
                                      lbl_Update.Text = " Thank you for your patience..Please Wait (Sql server setup) .... %" & i
                                      lbl_Update.Refresh()
                                      Threading.Thread.Sleep(5)
                                  Next
                              End Sub)
            Try
                ' The expected name carries no extension, and this package is downloaded but not
                ' started in this method.
                If Not IO.File.Exists(downloadFolder & "SqlServerExpress_" & Bits) Then
                    ftpRequest = CType(FtpWebRequest.Create(url), FtpWebRequest)
                    With ftpRequest
                        .Method = "NLST"
                        .Credentials = cred
                    End With
                    Try
                        Using ftpResponse2 As FtpWebResponse = CType(ftpRequest.GetResponse(), FtpWebResponse), _
                            ftpStream As IO.Stream = ftpResponse2.GetResponseStream(), _
                            reader As IO.StreamReader = New IO.StreamReader(ftpStream)
                            While reader.EndOfStream <> True
                                ServicePointManager.Expect100Continue = False
                                ftpstr = reader.ReadLine()
                                ServicePointManager.Expect100Continue = False

                                ' The first Contains test is already implied by the second, since
                                ' "SqlServerExpress_" & Bits includes Bits.
                                If ftpstr.Contains(Bits) And ftpstr.Contains("SqlServerExpress_" & Bits) Then
                                    My.Computer.Network.DownloadFile(url & "/" & ftpstr, downloadFolder & ftpstr, UserName, Password)
                                End If
                            End While
                        End Using

                    Catch ex As Exception

                    End Try
                End If
            Catch ex As Exception

            End Try
            lbl_Update.Invoke(Sub()
                                  For i As Integer = 60 To 80 Step 1
                                      Prog_Trans.Value = i
                                      lbl_Update.Text = "In few Minutes you will Ready to use MASS POS.. easiest POS system ..%" & i
                                      lbl_Update.Refresh()
                                  Next

                              End Sub)
            lbl_Update.Invoke(Sub()
                                  For i As Integer = 81 To 90 Step 1
                                      Prog_Trans.Value = i
                                      lbl_Update.Text = "In few Minutes you will Ready to use MASS POS.. easiest POS system ..%" & i
                                      lbl_Update.Refresh()
                                  Next

                              End Sub)
            ' A failure here is caught locally, so it does not stop the run from reaching 100
            ' percent.
            If Not IO.File.Exists(downloadFolder & "AnyDesk.exe") Then
                ftpRequest = CType(FtpWebRequest.Create(url), FtpWebRequest)
                With ftpRequest
                    .Method = "NLST"
                    .Credentials = cred
                End With
                Try
                    Using ftpResponse2 As FtpWebResponse = CType(ftpRequest.GetResponse(), FtpWebResponse), _
                        ftpStream As IO.Stream = ftpResponse2.GetResponseStream(), _
                        reader As IO.StreamReader = New IO.StreamReader(ftpStream)
                        While reader.EndOfStream <> True
                            ServicePointManager.Expect100Continue = False
                            ftpstr = reader.ReadLine()
                            ServicePointManager.Expect100Continue = False

                            If ftpstr.Contains("AnyDesk.exe") Then
                                My.Computer.Network.DownloadFile(url & "/" & ftpstr, downloadFolder & ftpstr, UserName, Password)

                            End If
                        End While
                    End Using
                Catch ex As Exception

                End Try
            End If
            lbl_Update.Invoke(Sub()
                                  For i As Integer = 91 To 100 Step 1
                                      Prog_Trans.Value = i
                                      ' These sleeps run inside Invoke, so the UI thread is
                                      ' blocked for about 60 ms on each step.
                                      Threading.Thread.Sleep(50)
                                      lbl_Update.Text = " Thank you for installing MASS POS %" & i
                                      lbl_Update.Refresh()
                                      Threading.Thread.Sleep(10)
                                  Next
                              End Sub)
        Catch ex As Exception
            lbl_Update.Invoke(Sub()
                                  lbl_Update.Text = ""
                                  ' sendstatus is assigned inside the UI-thread lambda and read
                                  ' back within the same lambda.
                                  sendstatus = "Can't install MASS POS on your computer Please send whatsapp Message to 555-010-0142"
                                  lbl_Update.ForeColor = Color.Red
                                  lbl_Update.Visible = True
                                  lbl_Update.Text = sendstatus
                                  lbl_Update.Refresh()
                              End Sub)
            ' This sleep is on the worker thread, so the UI stays responsive while the error text
            ' is displayed.
            Threading.Thread.Sleep(5000)
            ' Re-throwing makes BackgroundWorker pass the exception to RunWorkerCompleted as
            ' e.Error. That handler then skips the success text and closes the form.
            Throw
        End Try
    End Sub
    Private Sub Timer_Update_Tick(sender As Object, e As EventArgs) Handles Timer_Update.Tick

        ' lbl_Time's text serves as the tick counter: Val of the empty text is 0, so the first
        ' tick shows 1.
        lbl_Time.Text = Val(lbl_Time.Text) + 1
        ' The count reaches exactly 10 only once, because it keeps rising after that tick (11, 12,
        ' ...). The worker is therefore started a single time, on the tenth tick.
        If Val(lbl_Time.Text) = 10 Then

            ' IsBusy prevents RunWorkerAsync from being called while a run is still in progress,
            ' which would throw.
            If Not BackgroundWorkDownload.IsBusy Then
                BackgroundWorkDownload.RunWorkerAsync()
            End If

            Exit Sub

        End If
    End Sub

    ''' <summary>
    ''' Deletes depth first: the files in this folder, then each subfolder recursively, then the
    ''' now-empty folder itself. Any error stops work on that level silently, so a partly deleted
    ''' tree can remain.
    ''' </summary>
    Private Sub DeleteDirectory(ByVal path As String)
        If IO.Directory.Exists(path) Then
            Try
                For Each filePath In IO.Directory.GetFiles(path)
                    IO.File.Delete(filePath)
                Next

                For Each directoryPath In IO.Directory.GetDirectories(path)
                    DeleteDirectory(directoryPath)
                Next

                IO.Directory.Delete(path)
            Catch ex As Exception

            End Try

        End If
    End Sub


    Private Sub BackgroundWorkDownload_DoWork(sender As Object, e As ComponentModel.DoWorkEventArgs) Handles BackgroundWorkDownload.DoWork
        DownloadUpdateFromServer()

    End Sub


    ''' <summary>
    ''' Runs on the UI thread after DoWork ends, whether it ended normally or by exception.
    ''' </summary>
    Private Sub BackgroundWorkDownload_RunWorkerCompleted(sender As Object, e As ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorkDownload.RunWorkerCompleted
        ' e.Error is Nothing both after a full run and after the early exit when the server was
        ' unreachable, so both paths show the green text.
        If e.Error Is Nothing Then
            lbl_Update.ForeColor = Color.Green
            lbl_Update.Text = "comleted successfully"
            lbl_Update.Refresh()
            ' The short pause lets the final text be seen briefly before the form closes.
            Threading.Thread.Sleep(100)
        End If

        ' The form closes on success and on failure alike.
        Me.Close()
    End Sub
End Class
