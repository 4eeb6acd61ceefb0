''' <summary>
''' Abstrakte Basis für die Protokoll-Clients. Das
''' <see cref="ConnectionPanel"/> arbeitet ausschließlich gegen diese gemeinsame
''' Schnittstelle und dispatcht genau ein Mal auf das konkrete Protokoll
''' (<see cref="Erzeugen"/>) — SFTP wie FTP/FTPS bleiben damit austauschbar
''' und der UI-Code frei von Protokoll-Fallunterscheidungen. Alle
''' Operationen sind asynchron und nicht blockierend.
''' </summary>
Public MustInherit Class RemoteClient
    Implements IDisposable

    Protected ReadOnly Ziel As Target

    ''' <summary>Rückruf zur interaktiven TOFU-Bestätigung: Ziel + Fingerabdruck -> akzeptieren.</summary>
    Public Shared Vertrauen As Func(Of Target, String, Boolean)

    ''' <summary>
    ''' One slot, maximum one: only a single operation runs on the connection at a time, and no
    ''' *Core member may call back into a public *Async member.
    ''' </summary>
    Private ReadOnly _sperre As New Threading.SemaphoreSlim(1, 1)

    Protected Sub New(t As Target)
        Me.Ziel = t
    End Sub

    ''' <summary>Erzeugt den passenden Client je Protokoll.</summary>
    Public Shared Function Erzeugen(t As Target) As RemoteClient
        ' Every protocol other than Sftp gets the FTP client.
        If t.Protokoll = Protokoll.SFTP Then Return New SftpRemote(t) Else Return New FtpRemote(t)
    End Function

    ''' <summary>Prüft einen Server-Fingerabdruck gegen das gepinnte Ziel bzw. den
    ''' TOFU-Rückruf (SSH/FTPS teilen sich diese Vertrauenslogik).</summary>
    Protected Function Pruefen(fingerprint As String) As Boolean
        ' A match with the stored key is accepted without asking; with no callback set, any other
        ' fingerprint is rejected.
        If fingerprint = Me.Ziel.HostKey Then Return True
        Return Vertrauen IsNot Nothing AndAlso Vertrauen(Me.Ziel, fingerprint)
    End Function

    ''' <summary>Alle Operationen sind asynchron und laufen exklusiv über die
    ''' *Core-Member der konkreten Implementierungen.</summary>
    Public Function VerbindenAsync() As Task
        Return ExklusivOhne(Function() Task.CompletedTask)
    End Function

    Public Function HomeAsync() As Task(Of String)
        Return Exklusiv(Of String)(Function() HomeCore())
    End Function

    Public Function ListeAsync(pfad As String) As Task(Of List(Of RemoteItem))
        Return Exklusiv(Of List(Of RemoteItem))(Function() ListeCore(pfad))
    End Function

    Public Function DownloadAsync(remote As String, strom As IO.Stream, ct As Threading.CancellationToken, Optional fortschritt As Action(Of Long) = Nothing) As Task
        Return ExklusivOhne(Function() DownloadCore(remote, strom, fortschritt, ct), ct)
    End Function

    Public Function UploadAsync(strom As IO.Stream, remote As String, ct As Threading.CancellationToken, Optional fortschritt As Action(Of Long) = Nothing) As Task
        Return ExklusivOhne(Function() UploadCore(strom, remote, fortschritt, ct), ct)
    End Function

    Public Function UmbenennenAsync(von As String, nach As String) As Task
        Return ExklusivOhne(Function() UmbenennenCore(von, nach))
    End Function

    Public Function ExistiertAsync(pfad As String) As Task(Of Boolean)
        Return Exklusiv(Of Boolean)(Function() ExistiertCore(pfad))
    End Function

    Public Function OrdnerAsync(pfad As String) As Task
        Return ExklusivOhne(
            Async Function()
                ' Calls ExistiertCore directly because ExistiertAsync would wait on the same
                ' non-reentrant lock this operation already holds and never return.
                If Not Await ExistiertCore(pfad) Then Await OrdnerCore(pfad)
            End Function)
    End Function

    Public Function RechteAsync(pfad As String, modus As Integer) As Task
        Return ExklusivOhne(Function() RechteCore(pfad, modus))
    End Function

    ''' <summary>Serialisiert eine Operation gegen die protokollgebundene Verbindung
    ''' und stellt sicher, dass die Verbindung aufgebaut ist.</summary>
    Private Async Function Exklusiv(Of T)(op As Func(Of Task(Of T)), Optional ct As Threading.CancellationToken = Nothing) As Task(Of T)
        ' WaitAsync sits outside the Try, so a cancellation while waiting throws without calling
        ' Release on a slot it never took.
        Await _sperre.WaitAsync(ct)
        Try
            ' Connects lazily on first use; if VerbindenCore throws, the lock is still released
            ' and the next operation tries again.
            If Not Verbunden Then Await VerbindenCore(ct)
            Return Await op()
        Finally
            _sperre.Release()
        End Try
    End Function

    ''' <summary>Exklusive Operation ohne Ergebnis.</summary>
    Private Function ExklusivOhne(op As Func(Of Task), Optional ct As Threading.CancellationToken = Nothing) As Task
        Return Exklusiv(Of Boolean)(
            Async Function()
                Await op()
                Return True
            End Function, ct)
    End Function

    ''' <summary>Gibt an, ob die Verbindung bereits besteht.</summary>
    Protected MustOverride ReadOnly Property Verbunden As Boolean

    ''' <summary>Stellt die Verbindung tatsächlich her; wird nur aus
    ''' <see cref="Exklusiv"/> mit Sperre gerufen (daher ohne innere Sperrung).</summary>
    Protected MustOverride Function VerbindenCore(ct As Threading.CancellationToken) As Task

    ''' <summary>Protokoll-Kernimplementierungen gegen bereits hergestellte Verbindung.</summary>
    Protected MustOverride Function HomeCore() As Task(Of String)

    Protected MustOverride Function ListeCore(pfad As String) As Task(Of List(Of RemoteItem))

    Protected MustOverride Function DownloadCore(remote As String, strom As IO.Stream, fortschritt As Action(Of Long), ct As Threading.CancellationToken) As Task

    Protected MustOverride Function UploadCore(strom As IO.Stream, remote As String, fortschritt As Action(Of Long), ct As Threading.CancellationToken) As Task

    Protected MustOverride Function LoeschenCore(item As RemoteItem) As Task

    Public Async Function KopierenAsync(item As RemoteItem, zielOrdner As String) As Task
        Dim ziel = Hilfe.RJoin(zielOrdner, item.Name)
        ' A link to a folder is left out and never descended into, as in LoeschenAsync, so a link
        ' to an ancestor can't copy the folder into itself without end.
        If item.IsDir AndAlso item.IsLink Then Return
        If item.IsDir Then
            Await OrdnerAsync(ziel)
            ' Each listing and child copy takes the lock separately, so other operations can
            ' interleave and the copy is not atomic.
            For Each kind In Await ListeAsync(item.FullPath)
                Await KopierenAsync(kind, ziel)
            Next
        Else
            ' The whole file is buffered in a temp file because download and upload each hold the
            ' lock until done, so one cannot feed the other directly. DeleteOnClose removes the
            ' file when the Using ends.
            Using tmp As New IO.FileStream(IO.Path.GetTempFileName(), IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None, 81920, IO.FileOptions.DeleteOnClose)
                Await DownloadAsync(item.FullPath, tmp, Threading.CancellationToken.None)
                ' Rewinds so the upload starts at the first downloaded byte instead of the end.
                tmp.Position = 0
                Await UploadAsync(tmp, ziel, Threading.CancellationToken.None)
            End Using
        End If
    End Function

    Public Async Function LoeschenAsync(item As RemoteItem) As Task
        ' Links are deleted as entries only, never descended into.
        If item.IsDir AndAlso Not item.IsLink Then
            For Each kind In Await ListeAsync(item.FullPath)
                Await LoeschenAsync(kind)
            Next
        End If
        ' Children are removed first so the folder is empty when it is deleted itself.
        Await ExklusivOhne(Function() LoeschenCore(item))
    End Function

    Protected MustOverride Function UmbenennenCore(von As String, nach As String) As Task

    Protected MustOverride Function OrdnerCore(pfad As String) As Task

    Protected MustOverride Function ExistiertCore(pfad As String) As Task(Of Boolean)

    Protected MustOverride Function RechteCore(pfad As String, modus As Integer) As Task

    Public MustOverride Sub Dispose() Implements IDisposable.Dispose
End Class
