Imports System.IO

Public Class DatabaseTests
    <Fact>
    Public Sub ConnectionStringAndTestConnection()
        Dim home = Directory.GetCurrentDirectory()
        Dim folder = NewFolder()
        Try
            Directory.SetCurrentDirectory(folder)
            Assert.Null(ConnectionString)

            Using database As New TdsStandIn()
                Dim conn = $"Data Source=127.0.0.1,{database.Port};Initial Catalog=POS;User ID=sa;Password=secret;Connect Timeout=45"
                File.WriteAllLines(Path.Combine(folder, "CS.txt"), {Encrypt(conn), "second line"})
                Assert.Equal(conn, ConnectionString)
                Assert.True(TestConnection())
            End Using

            File.WriteAllText(Path.Combine(folder, "CS.txt"), Encrypt($"Data Source=127.0.0.1,{FreePort()};User ID=sa;Password=secret;Connect Timeout=45"))
            Assert.False(TestConnection())
        Finally
            Directory.SetCurrentDirectory(home)
        End Try
    End Sub
End Class
