' Runs file uploads and downloads through one shared queue that up to five worker tasks drain in
' parallel, each worker with its own remote client. Hinzufuegen enqueues a job and starts workers.
' A folder job, once executed, enqueues one job per entry, so whole trees flow through the same
' queue. Totals are updated with Interlocked calls and reset when a job arrives while nothing is
' queued or running. When the last worker stops with an empty queue, Leerlauf is posted to the UI
' thread.
Imports System.Collections.Concurrent
Imports System.IO
Imports System.Threading

Public Class TransferQueue
    Private ReadOnly _ziel As Target
    Private ReadOnly _ui As Control
    Private ReadOnly _warteschlange As New ConcurrentQueue(Of TransferJob)
    ''' <summary>
    ''' Only one worker at a time may ask the overwrite question, so dialogs don't stack and an
    ''' answer meant for all files reaches the next waiting worker.
    ''' </summary>
    Private ReadOnly _frage As New SemaphoreSlim(1, 1)

    Private _arbeiter As Integer
    Private _cts As New CancellationTokenSource
    ''' <summary>
    ''' Holds the overwrite answer once the user applies it to all files; Nothing means ask again.
    ''' </summary>
    Private _fuerAlle As String

    Public ReadOnly Aktiv As New ConcurrentDictionary(Of TransferJob, Boolean)
    Public ReadOnly Fehler As New ConcurrentQueue(Of String)
    Public GesamtBytes, FertigBytes, GesamtDateien, FertigDateien As Long
    Public StartZeit As Date
    Public HatteUploads As Boolean
    Public Leerlauf As Action

    Public Sub New(ziel As Target, ui As Control)
        _ziel = ziel
        _ui = ui
    End Sub

    Public ReadOnly Property Beschaeftigt As Boolean
        Get
            Return Volatile.Read(_arbeiter) > 0 OrElse Not _warteschlange.IsEmpty
        End Get
    End Property

    Public Function Erledigt() As Long
        ' Adds the partial progress of running jobs to finished bytes, e.g. 1000 finished plus
        ' active jobs at 200 and 300 gives 1500.
        Return Interlocked.Read(FertigBytes) + Aktiv.Keys.Sum(Function(j) j.Done)
    End Function

    Public Sub Hinzufuegen(j As TransferJob)
        ' Entries added by a folder job arrive while a worker is still counted, so they extend the
        ' current batch instead of resetting it.
        If Not Beschaeftigt Then
            GesamtBytes = 0
            FertigBytes = 0
            GesamtDateien = 0
            FertigDateien = 0
            _fuerAlle = Nothing
            StartZeit = Date.Now
        End If
        If Not j.IsDir Then
            Interlocked.Add(GesamtBytes, j.Size)
            Interlocked.Increment(GesamtDateien)
        End If
        _warteschlange.Enqueue(j)
        ArbeiterStarten()
    End Sub

    Public Sub Abbrechen()
        _warteschlange.Clear()
        _cts.Cancel()
        ' Jobs dequeued after this take the fresh token, while jobs already running keep the
        ' cancelled one.
        _cts = New CancellationTokenSource
    End Sub

    Private Sub ArbeiterStarten()
        ' Each slot is claimed by compare-and-swap, so concurrent callers can't start more than n
        ' workers; a lost swap just rereads the count.
        Dim n = Math.Clamp(AppSettings.Current.Parallel, 1, 5)
        Do
            Dim a = Volatile.Read(_arbeiter)
            If a >= n OrElse _warteschlange.IsEmpty Then Exit Do
            If Interlocked.CompareExchange(_arbeiter, a + 1, a) = a Then Task.Run(AddressOf Arbeiten)
        Loop
    End Sub

    Private Async Function Arbeiten() As Task
        Dim c = RemoteClient.Erzeugen(_ziel)
        Try
            Dim j As TransferJob = Nothing
            Do While _warteschlange.TryDequeue(j)
                Dim ct = _cts.Token
                Aktiv(j) = True
                Try
                    Await Ausfuehren(c, j, ct)
                Catch ex As Exception When Not ct.IsCancellationRequested
                    Fehler.Enqueue($"{j.Name}: {ex.Message}")
                Catch
                End Try
                ' A file counts as handled whether it succeeded, failed or was skipped.
                If Not j.IsDir Then
                    Interlocked.Add(FertigBytes, j.Size)
                    Interlocked.Increment(FertigDateien)
                End If
                Aktiv.TryRemove(j, Nothing)
            Loop
        Finally
            c.Dispose()
            ' A job can be enqueued after this worker's loop ends but before the decrement, so the
            ' last worker rechecks the queue before reporting idle; errors from BeginInvoke are
            ' ignored.
            If Interlocked.Decrement(_arbeiter) = 0 Then
                If Not _warteschlange.IsEmpty Then
                    ArbeiterStarten()
                ElseIf Leerlauf IsNot Nothing Then
                    Try : _ui.BeginInvoke(Leerlauf) : Catch : End Try
                End If
            End If
        End Try
    End Function

    Private Async Function Ausfuehren(c As RemoteClient, j As TransferJob, ct As CancellationToken) As Task
        If j.Upload Then HatteUploads = True
        If j.IsDir Then
            If j.Upload Then
                Await c.OrdnerAsync(j.Remote)
                For Each x In Directory.EnumerateFileSystemEntries(j.Lokal)
                    Hinzufuegen(TransferJob.Hoch(x, j.Remote))
                Next
            Else
                Directory.CreateDirectory(j.Lokal)
                For Each f In Await c.ListeAsync(j.Remote)
                    ' Links to folders are not descended into, so one to an ancestor can't
                    ' download the folder into itself without end.
                    If f.IsDir AndAlso f.IsLink Then Continue For
                    Hinzufuegen(TransferJob.Runter(f, j.Lokal))
                Next
            End If
        Else
            ' Existence is checked at the destination: remotely for uploads, on disk for
            ' downloads.
            If AppSettings.Current.UeberschreibenFragen AndAlso
               Await Existiert(c, j, If(j.Upload, j.Remote, j.Lokal)) Then
                Select Case Await Fragen(j)
                    Case "skip" : Exit Function
                    Case "rename" : Await FreierName(c, j)
                End Select
            End If
            j.Start = Date.Now
            If j.Upload Then
                Using s = File.OpenRead(j.Lokal)
                    Await c.UploadAsync(s, j.Remote, ct, Sub(n) j.Done = n)
                End Using
            Else
                ' A failed or cancelled download deletes the partial file before rethrowing.
                Try
                    Using s = File.Create(j.Lokal)
                        Await c.DownloadAsync(j.Remote, s, ct, Sub(n) j.Done = n)
                    End Using
                    ' A Modified of Nothing (Date.MinValue) means no time is known, and the file
                    ' keeps its write time.
                    If j.Modified > Nothing Then File.SetLastWriteTime(j.Lokal, j.Modified)
                Catch
                    File.Delete(j.Lokal)
                    Throw
                End Try
            End If
        End If
    End Function

    Private Shared Async Function Existiert(c As RemoteClient, j As TransferJob, pfad As String) As Task(Of Boolean)
        Return If(j.Upload, Await c.ExistiertAsync(pfad), File.Exists(pfad))
    End Function

    Private Shared Async Function FreierName(c As RemoteClient, j As TransferJob) As Task
        Dim pfad = If(j.Upload, j.Remote, j.Lokal)
        Dim endung = Path.GetExtension(pfad)
        ' For "report.pdf" this tries "report (1).pdf", then "report (2).pdf", until one is free;
        ' with no extension the suffix goes at the end.
        Dim stamm = pfad.Substring(0, pfad.Length - endung.Length)
        Dim n = 1
        Do While Await Existiert(c, j, $"{stamm} ({n}){endung}")
            n += 1
        Loop
        If j.Upload Then
            j.Remote = $"{stamm} ({n}){endung}"
        Else
            j.Lokal = $"{stamm} ({n}){endung}"
        End If
    End Function

    Private Async Function Fragen(j As TransferJob) As Task(Of String)
        Await _frage.WaitAsync
        Try
            If _fuerAlle Is Nothing Then
                ' Invoke blocks this worker until the dialog on the UI thread returns the choice
                ' and whether it applies to all files.
                Dim a = _ui.Invoke(Function() As (String, Boolean)
                                       Return Dialoge.Ueberschreiben(_ui, j.Name)
                                   End Function)
                If a.Item2 Then _fuerAlle = a.Item1
                Return a.Item1
            Else
                Return _fuerAlle
            End If
        Finally
            _frage.Release()
        End Try
    End Function
End Class
