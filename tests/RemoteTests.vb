Public Class RemoteTests

    Private Shared Function Ziel(p As Protokoll, port As Integer) As Target
        Dim t As New Target With {.Name = p.ToString(), .Protokoll = p, .Host = "127.0.0.1", .Port = port, .Benutzer = "alvitra", .Passwort = "alvitra"}
        Return t
    End Function

    <Fact>
    Public Async Function SftpListe() As Task
        RemoteClient.Vertrauen = Function(t, fp) True
        Using c = RemoteClient.Erzeugen(Ziel(Protokoll.SFTP, 2222))
            Dim home = Await c.HomeAsync()
            Dim liste = Await c.ListeAsync(home)
            Assert.NotNull(liste)
        End Using
    End Function

    <Fact>
    Public Async Function FtpsListe() As Task
        RemoteClient.Vertrauen = Function(t, fp) True
        Using c = RemoteClient.Erzeugen(Ziel(Protokoll.FTPS_implizit, 2990))
            Dim liste = Await c.ListeAsync("/")
            Assert.NotEmpty(liste)
        End Using
    End Function
End Class
