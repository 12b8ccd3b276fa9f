Imports System.IO
Imports FunzioniComuni
Imports Xunit

Public Class FunzioniComuniTests

    ''' <summary>
    ''' Each call makes a new folder under the system temp path, named "fc_" plus a GUID, so no two
    ''' tests share files; each test deletes its folder recursively in Finally.
    ''' </summary>
    Private Shared Function NewTempDir() As String
        Dim d = Path.Combine(Path.GetTempPath(), "fc_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>
    ''' Creates the parent folders first, so a nested path such as src/2024/sub/c.xml can be written
    ''' in one call.
    ''' </summary>
    Private Shared Sub Touch(p As String, Optional text As String = "x")
        Directory.CreateDirectory(Path.GetDirectoryName(p))
        File.WriteAllText(p, text)
    End Sub

    <Fact>
    Public Sub StringRules()
        Dim fs As New FormattaStringhe
        Assert.Equal(" DESC", fs.Stringa_Destra("Codice DESC", 5))
        Assert.Equal("ab", fs.Stringa_Destra("ab", 5))
        Assert.Equal("07", fs.Stringa_Destra("0" & 7, 2))
        Assert.Equal("12", fs.Stringa_Destra("0" & 12, 2))
        Assert.Equal("000", fs.String_Repeat("0", 3))
        Assert.Equal("", fs.String_Repeat("0", 0))
        Assert.Equal("mario_rossi_example_it", fs.Mail_to_String("Mario.Rossi@example.it"))
    End Sub

    <Fact>
    Public Sub FileRules()
        Dim gf As New GestioneFiles
        ' Only the forbidden characters are dropped and spaces are kept: "1/2023" becomes "12023",
        ' and the trailing "<nuova>?*|"\" leaves only "nuova".
        Assert.Equal("Rossi srl fattura 12023 nuova", gf.File.GetValidName("Rossi srl: fattura 1/2023 <nuova>?*|""\"))
        Dim dir = NewTempDir()
        Try
            Dim f = Path.Combine(dir, "a.xml")
            Assert.False(gf.File.TestaEsistenza(f))
            ' Delete and ChangeFileDates on a file that does not exist must return without
            ' throwing, or the test fails here.
            gf.File.Delete(f)
            gf.File.ChangeFileDates(f)
            Touch(f, "12345")
            Assert.True(gf.File.TestaEsistenza(f))
            Assert.Equal(5L, CLng(gf.File.GetFileSize(f)))
            gf.File.ChangeFileDates(f)
            ' ChangeFileDates gives the file the last-write time of the assembly that defines
            ' GestioneFiles.
            Assert.Equal(File.GetLastWriteTime(GetType(GestioneFiles).Assembly.Location), File.GetLastWriteTime(f))
            gf.File.Delete(f)
            Assert.False(File.Exists(f))
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub DirectoryCopyAndDeleteWholeTree()
        Dim gf As New GestioneFiles
        Dim root = NewTempDir()
        Try
            Dim src = Path.Combine(root, "Dati")
            Touch(Path.Combine(src, "a.xml"), "A")
            Touch(Path.Combine(src, "2024", "b.xml"), "B")
            Touch(Path.Combine(src, "2024", "sub", "c.xml"), "C")
            ' Create on a folder that already holds files must leave them in place, because the
            ' copy below reads them.
            gf.Directory.Create(src)
            Dim dest = Path.Combine(root, "Backup", "Prog")
            ' The destination's parent Backup does not exist yet, and the copy must reach the
            ' nested 2024/sub level.
            gf.Directory.Copy(src, dest)
            Assert.Equal("A", File.ReadAllText(Path.Combine(dest, "a.xml")))
            Assert.Equal("C", File.ReadAllText(Path.Combine(dest, "2024", "sub", "c.xml")))
            ' The source is still there, so Copy does not move the files.
            Assert.True(File.Exists(Path.Combine(src, "2024", "b.xml")))
            gf.Directory.Delete(dest)
            Assert.False(gf.Directory.TestaEsistenza(dest))
            Assert.True(gf.Directory.TestaEsistenza(src))
            ' A second Delete on the folder, which is now gone, must not throw.
            gf.Directory.Delete(dest)
        Finally
            Directory.Delete(root, True)
        End Try
    End Sub

    <Fact>
    Public Sub FtpRoundTripThroughGestioneWeb()
        Dim host = If(Environment.GetEnvironmentVariable("GESTIONALE_FTP_HOST"), "127.0.0.1")
        ' Binding port 0 makes the OS pick a free port; the listener stops at once so the FTP
        ' server can bind that port.
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Dim port = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        Dim root = NewTempDir()
        Dim srvDir = Path.Combine(root, "srv")
        Directory.CreateDirectory(Path.Combine(srvDir, "archivi", "mario"))
        ' Starts pyftpdlib with write access (-w) and srvDir as its root; standard error is
        ' redirected and read asynchronously so a full pipe cannot stall the server.
        Dim srv = Process.Start(New ProcessStartInfo("/usr/bin/python3", $"-m pyftpdlib -i {host} -p {port} -w -d ""{srvDir}"" -u user -P pass") With {.UseShellExecute = False, .RedirectStandardError = True})
        srv.BeginErrorReadLine()
        Try
            ' Tries to connect up to 50 times, 100 ms apart (about 5 seconds), until the server
            ' accepts; if it never does, the loop just ends and the asserts below fail.
            For i = 1 To 50
                Try
                    Using c As New Net.Sockets.TcpClient(host, port)
                    End Using
                    Exit For
                Catch
                    Threading.Thread.Sleep(100)
                End Try
            Next
            Dim local = Path.Combine(root, "Dati")
            Touch(Path.Combine(local, "a.xml"), "A")
            Touch(Path.Combine(local, "Sub", "b.xml"), "B")
            Touch(Path.Combine(local, "Sub", "Deep", "c.xml"), "C")

            Dim web As New GestioneWeb
            Assert.True(web.ApriFtp(host, "user", "pass", port))
            ' "mario" already exists under archivi (created above), so the first free name is
            ' "mario_1".
            Dim folder = web.Directory.FindFreePath("archivi", "mario")
            Assert.Equal("mario_1", folder)
            Assert.True(web.Directory.Upload(local, "archivi/" & folder, "*.*", False))
            ' The file two levels down reaches the server, so Upload walks subfolders.
            Assert.Equal("C", File.ReadAllText(Path.Combine(srvDir, "archivi", "mario_1", "Sub", "Deep", "c.xml")))

            ' Only a.xml is listed: the Sub folder and the files inside it are not returned.
            Assert.Equal({"a.xml"}, web.File.GetListaFiles("/archivi/mario_1").Select(Function(x) x.FileName).ToArray())
            Dim back = Path.Combine(root, "back")
            web.Directory.Download(back, "/archivi/mario_1")
            Assert.Equal("B", File.ReadAllText(Path.Combine(back, "Sub", "b.xml")))
            web.File.Download(Path.Combine(root, "a.txt"), "/archivi/mario_1/a.xml")
            Assert.Equal("A", File.ReadAllText(Path.Combine(root, "a.txt")))

            ' Deletes a folder that is not empty; the check on srvDir shows it is gone from the
            ' server's disk too.
            web.Directory.Delete("/archivi", "mario_1")
            Assert.False(web.Directory.TestaEsistenza("/archivi", "mario_1"))
            Assert.False(Directory.Exists(Path.Combine(srvDir, "archivi", "mario_1")))
            web.Close()
        Finally
            ' The server is killed and waited for even when an assert fails, so it no longer holds
            ' its root folder when that is deleted.
            srv.Kill()
            srv.WaitForExit()
            Directory.Delete(root, True)
        End Try
    End Sub

End Class
