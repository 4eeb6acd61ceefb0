Imports System.Text

''' <summary>The remote jobs through RemoteClient.Erzeugen and TransferQueue, as the panels use them,
''' against the local servers that tests/servers starts.</summary>
Public Class RemoteTests

    Public Sub New()
        RemoteClient.Vertrauen = Function(t, fp) True
        AppSettings.Current.UeberschreibenFragen = True
        AppSettings.Current.Parallel = 2
    End Sub

    ''' <summary>A fresh folder below the test user's home.</summary>
    Private Shared Async Function Testordner(c As RemoteClient) As Task(Of String)
        ' A GUID in "N" format is 32 hex digits with no hyphens, so each test gets its own folder
        ' below the home directory and tests never share remote files.
        Dim pfad = Hilfe.RJoin(Await c.HomeAsync(), Guid.NewGuid().ToString("N"))
        Await c.OrdnerAsync(pfad)
        Return pfad
    End Function

    ''' <summary>
    ''' Downloads the whole remote file into memory and decodes it as UTF-8, the reverse of
    ''' Hochladen, so a text written by one can be compared after reading with the other.
    ''' </summary>
    Private Shared Async Function Inhalt(c As RemoteClient, pfad As String) As Task(Of String)
        Using m As New MemoryStream
            Await c.DownloadAsync(pfad, m, Threading.CancellationToken.None)
            Return Encoding.UTF8.GetString(m.ToArray())
        End Using
    End Function

    Private Shared Async Function Hochladen(c As RemoteClient, pfad As String, text As String) As Task
        Using m As New MemoryStream(Encoding.UTF8.GetBytes(text))
            Await c.UploadAsync(m, pfad, Threading.CancellationToken.None)
        End Using
    End Function

    ''' <summary>
    ''' SingleOrDefault yields Nothing when no entry has the name, which the copy test relies on,
    ''' and throws if two entries share it.
    ''' </summary>
    Private Shared Async Function Eintrag(c As RemoteClient, ordner As String, name As String) As Task(Of RemoteItem)
        Return (Await c.ListeAsync(ordner)).SingleOrDefault(Function(i) i.Name = name)
    End Function

    ''' <summary>
    ''' Polls every 50 ms until the queue is no longer busy; if that takes more than 60 seconds it
    ''' throws TimeoutException so a stuck transfer fails the test instead of hanging it.
    ''' </summary>
    Private Shared Async Function Abarbeiten(q As TransferQueue) As Task
        Dim ende = Date.Now.AddSeconds(60)
        Do While q.Beschaeftigt
            If Date.Now > ende Then Throw New TimeoutException("Übertragung hängt")
            Await Task.Delay(50)
        Loop
    End Function

    <Theory, InlineData(Protokoll.SFTP), InlineData(Protokoll.FTPS_explizit), InlineData(Protokoll.FTPS_implizit)>
    Public Async Function UnbekannterSchluesselWirdErfragtGespeicherterNichtGeaenderterAbgelehnt(p As Protokoll) As Task
        ' Replaces the accept-all callback from the constructor with one that records each
        ' fingerprint it is shown and refuses it, so the first connection must fail.
        Dim gefragt As New List(Of String)
        RemoteClient.Vertrauen = Function(t, fp)
                                     gefragt.Add(fp)
                                     Return False
                                 End Function
        Dim ziel = Gemeinsam.Ziel(p)
        ' A stored key that matches no server key forces the callback to be asked.
        ziel.HostKey = "ssh-ed25519 SHA256:veraltet"
        Using c = RemoteClient.Erzeugen(ziel)
            Await Assert.ThrowsAnyAsync(Of Exception)(Function() c.HomeAsync())
        End Using
        ' Exactly one question must have been asked. SFTP shows an ed25519 SHA-256 fingerprint as
        ' 43 unpadded base64 characters, while both FTPS modes show the TLS certificate hash as 64
        ' hex digits; both are 32 bytes.
        Assert.Matches(If(p = Protokoll.SFTP, "^ssh-ed25519 SHA256:\S{43}$", "^TLS SHA256:[0-9A-F]{64}$"), Assert.Single(gefragt))

        ' With the offered fingerprint stored, the second connection succeeds, and the count still
        ' being one proves it was accepted without asking again.
        ziel.HostKey = gefragt(0)
        Using c = RemoteClient.Erzeugen(ziel)
            Assert.StartsWith("/", Await c.HomeAsync())
        End Using
        Assert.Single(gefragt)
    End Function

    <Theory, InlineData(Protokoll.SFTP), InlineData(Protokoll.FTP)>
    Public Async Function ListeZeigtGroesseDatumRechteBesitzerUndLinks(p As Protokoll) As Task
        Using c = RemoteClient.Erzeugen(Ziel(p))
            Dim ordner = Await Testordner(c)
            Await Hochladen(c, Hilfe.RJoin(ordner, "a.txt"), "Hallo")
            Await c.OrdnerAsync(Hilfe.RJoin(ordner, "sub"))
            ' The servers run on this machine without a chroot, so the remote path is the local one.
            Process.Start("ln", $"-s sub {ordner}/link").WaitForExit()

            ' Names are sorted before comparing because the server's listing order is not fixed.
            Dim liste = Await c.ListeAsync(ordner)
            Assert.Equal({"a.txt", "link", "sub"}, liste.Select(Function(i) i.Name).OrderBy(Function(n) n).ToArray())
            Dim a = liste.Single(Function(i) i.Name = "a.txt")
            ' Five is the UTF-8 byte count of "Hallo".
            Assert.Equal(5, a.Size)
            Assert.False(a.IsDir)
            Assert.Equal(Hilfe.RJoin(ordner, "a.txt"), a.FullPath)
            ' The one-hour window allows for clock and time-zone differences between how the
            ' server reports the time and local time.
            Assert.InRange(a.Modified, Date.Now.AddHours(-1), Date.Now.AddHours(1))
            ' EndsWith ignores a leading file-type character, so only the nine permission
            ' characters are checked.
            Assert.EndsWith("rw-r--r--", a.Rights)
            Assert.True(liste.Single(Function(i) i.Name = "sub").IsDir)
            Assert.True(liste.Single(Function(i) i.Name = "link").IsLink)
            ' Only digits are accepted, so the owner comes through as a numeric user id rather
            ' than a name.
            Assert.Matches("^\d+$", a.Owner)
        End Using
    End Function

    <Theory, InlineData(Protokoll.SFTP), InlineData(Protokoll.FTPS_explizit)>
    Public Async Function OrdnerHochUndWiederHerunterladen(p As Protokoll) As Task
        Dim lokal = LokalerOrdner(), quelle = Path.Combine(lokal, "quelle")
        Directory.CreateDirectory(Path.Combine(quelle, "sub"))
        File.WriteAllText(Path.Combine(quelle, "a.txt"), "Inhalt A")
        ' A VB array bound is the upper index, so this holds 300001 bytes; seed 1 makes the
        ' content repeatable, and the size is large enough to span more than one buffer.
        Dim gross(300000) As Byte
        Call New Random(1).NextBytes(gross)
        File.WriteAllBytes(Path.Combine(quelle, "sub", "b.bin"), gross)
        Dim ziel = Gemeinsam.Ziel(p)
        Using c = RemoteClient.Erzeugen(ziel)
            Dim ordner = Await Testordner(c)
            ' The same queue serves the upload and then the download. Passing Nothing gives it no
            ' window to ask questions in.
            Dim q As New TransferQueue(ziel, Nothing)
            q.Hinzufuegen(TransferJob.Hoch(quelle, ordner))
            Await Abarbeiten(q)
            Assert.Empty(q.Fehler)
            Assert.True(q.HatteUploads)
            ' Two counts the files a.txt and b.bin; the folder sub is not counted.
            Assert.Equal(2, q.FertigDateien)
            ' SFTP lists a link to a folder as a folder; the download leaves it out instead of
            ' following it without end.
            If p = Protokoll.SFTP Then Process.Start("ln", $"-s .. {ordner}/quelle/hoch").WaitForExit()

            ' The download is placed inside zurueck under the remote folder's own name, which is
            ' why the checks below look in zurueck/quelle.
            q.Hinzufuegen(TransferJob.Runter(Await Eintrag(c, ordner, "quelle"), Path.Combine(lokal, "zurueck")))
            Await Abarbeiten(q)
            Assert.Empty(q.Fehler)
            Assert.Equal("Inhalt A", File.ReadAllText(Path.Combine(lokal, "zurueck", "quelle", "a.txt")))
            Assert.Equal(gross, File.ReadAllBytes(Path.Combine(lokal, "zurueck", "quelle", "sub", "b.bin")))
            Assert.False(Directory.Exists(Path.Combine(lokal, "zurueck", "quelle", "hoch")))
            Dim b = Await Eintrag(c, Hilfe.RJoin(ordner, "quelle/sub"), "b.bin")
            ' The local copy must carry the remote modification time, not the time of the
            ' download.
            Assert.Equal(b.Modified, File.GetLastWriteTime(Path.Combine(lokal, "zurueck", "quelle", "sub", "b.bin")))
        End Using
    End Function

    <Theory, InlineData(Protokoll.SFTP), InlineData(Protokoll.FTPS_explizit)>
    Public Async Function OrdnerAnlegenUmbenennenUndRekursivLoeschen(p As Protokoll) As Task
        Using c = RemoteClient.Erzeugen(Ziel(p))
            Dim ordner = Await Testordner(c)
            Await c.OrdnerAsync(Hilfe.RJoin(ordner, "neu"))
            Await c.OrdnerAsync(Hilfe.RJoin(ordner, "neu/innen"))
            Await Hochladen(c, Hilfe.RJoin(ordner, "neu/innen/f.txt"), "x")
            ' Renames a folder that is not empty, and the nested file must still be readable under
            ' its new path.
            Await c.UmbenennenAsync(Hilfe.RJoin(ordner, "neu"), Hilfe.RJoin(ordner, "alt"))
            Assert.Equal({"alt"}, (Await c.ListeAsync(ordner)).Select(Function(i) i.Name))
            Assert.Equal("x", Await Inhalt(c, Hilfe.RJoin(ordner, "alt/innen/f.txt")))

            ' Deleting the folder entry removes its subfolder and file as well, so the parent is
            ' empty afterwards.
            Await c.LoeschenAsync(Await Eintrag(c, ordner, "alt"))
            Assert.Empty(Await c.ListeAsync(ordner))
        End Using
    End Function

    <Theory, InlineData(Protokoll.SFTP), InlineData(Protokoll.FTPS_explizit)>
    Public Async Function RechteWerdenGesetzt(p As Protokoll) As Task
        Using c = RemoteClient.Erzeugen(Ziel(p))
            Dim ordner = Await Testordner(c)
            Await Hochladen(c, Hilfe.RJoin(ordner, "f.sh"), "x")
            ' The digits of 750 are read as octal permission digits, giving owner rwx, group r-x
            ' and no rights for others.
            Await c.RechteAsync(Hilfe.RJoin(ordner, "f.sh"), 750)
            Assert.EndsWith("rwxr-x---", (Await Eintrag(c, ordner, "f.sh")).Rights)
        End Using
    End Function

    <Theory, InlineData(Protokoll.SFTP), InlineData(Protokoll.FTPS_explizit)>
    Public Async Function OrdnerAufDemServerKopieren(p As Protokoll) As Task
        Using c = RemoteClient.Erzeugen(Ziel(p))
            Dim ordner = Await Testordner(c)
            Await c.OrdnerAsync(Hilfe.RJoin(ordner, "q"))
            Await c.OrdnerAsync(Hilfe.RJoin(ordner, "z"))
            Await Hochladen(c, Hilfe.RJoin(ordner, "q/f.txt"), "kopiert")
            ' A link to the parent folder is left out of the copy instead of being followed without end.
            If p = Protokoll.SFTP Then Process.Start("ln", $"-s .. {ordner}/q/hoch").WaitForExit()
            ' Copies the folder q into z, producing z/q. The source must remain unchanged, which
            ' the last check confirms.
            Await c.KopierenAsync(Await Eintrag(c, ordner, "q"), Hilfe.RJoin(ordner, "z"))
            Assert.Equal("kopiert", Await Inhalt(c, Hilfe.RJoin(ordner, "z/q/f.txt")))
            Assert.Null(Await Eintrag(c, Hilfe.RJoin(ordner, "z/q"), "hoch"))
            Assert.Equal("kopiert", Await Inhalt(c, Hilfe.RJoin(ordner, "q/f.txt")))
        End Using
    End Function

    <Fact>
    Public Async Function FehlgeschlagenerDownloadHinterlaesstKeineDateiUndWirdGesammelt() As Task
        Dim ziel = Gemeinsam.Ziel(Protokoll.SFTP), lokal = LokalerOrdner()
        Using c = RemoteClient.Erzeugen(ziel)
            Dim ordner = Await Testordner(c)
            Dim q As New TransferQueue(ziel, Nothing)
            ' The item is built by hand for a file that was never uploaded, so the download must
            ' fail. The error is collected as the name followed by ": ", and no partial local file
            ' may remain.
            q.Hinzufuegen(TransferJob.Runter(New RemoteItem With {.Name = "fehlt.txt", .FullPath = Hilfe.RJoin(ordner, "fehlt.txt")}, lokal))
            Await Abarbeiten(q)
            Assert.StartsWith("fehlt.txt: ", Assert.Single(q.Fehler))
            Assert.False(File.Exists(Path.Combine(lokal, "fehlt.txt")))
        End Using
    End Function

    <Fact>
    Public Async Function AbgebrochenerSftpDownloadEndetBaldOhneLokaleDatei() As Task
        Dim ziel = Gemeinsam.Ziel(Protokoll.SFTP), lokal = LokalerOrdner()
        Using c = RemoteClient.Erzeugen(ziel)
            Dim ordner = Await Testordner(c)
            ' Because the remote path is also a local path, the file can be created directly.
            ' SetLength makes it 1 GiB (1073741824 bytes) without writing data, which is too large
            ' to finish before the cancel.
            Using s = File.Create(Hilfe.RJoin(ordner, "gross.bin"))
                s.SetLength(1L << 30)
            End Using
            Dim q As New TransferQueue(ziel, Nothing)
            q.Hinzufuegen(TransferJob.Runter(Await Eintrag(c, ordner, "gross.bin"), lokal))
            ' Waits until Erledigt() returns a nonzero value or the queue stops being busy, and
            ' only then cancels.
            Do While q.Erledigt() = 0 AndAlso q.Beschaeftigt
                Await Task.Delay(50)
            Loop
            q.Abbrechen()
            Dim uhr = Stopwatch.StartNew()
            Await Abarbeiten(q)
            ' After cancelling, the queue must finish within five seconds; the cancel must not be
            ' recorded as an error or leave the partly written local file behind.
            Assert.InRange(uhr.Elapsed.TotalSeconds, 0, 5)
            Assert.Empty(q.Fehler)
            Assert.False(File.Exists(Path.Combine(lokal, "gross.bin")))
        End Using
    End Function

    <Fact>
    Public Async Function UeberschreibtOhneFrageWennAbgeschaltet() As Task
        ' The constructor sets this to True for every other test; here it is turned off so the
        ' upload replaces the remote file without asking.
        AppSettings.Current.UeberschreibenFragen = False
        Dim ziel = Gemeinsam.Ziel(Protokoll.SFTP), lokal = LokalerOrdner()
        File.WriteAllText(Path.Combine(lokal, "a.txt"), "neu")
        Using c = RemoteClient.Erzeugen(ziel)
            Dim ordner = Await Testordner(c)
            Await Hochladen(c, Hilfe.RJoin(ordner, "a.txt"), "alt")
            ' Without a window to ask in, a question would fail and land in Fehler.
            Dim q As New TransferQueue(ziel, Nothing)
            q.Hinzufuegen(TransferJob.Hoch(Path.Combine(lokal, "a.txt"), ordner))
            Await Abarbeiten(q)
            Assert.Empty(q.Fehler)
            ' The remote "alt" has been replaced by the local "neu".
            Assert.Equal("neu", Await Inhalt(c, Hilfe.RJoin(ordner, "a.txt")))
        End Using
    End Function

End Class
