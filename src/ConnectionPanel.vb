' Hosts a browser for one remote target: it connects through a RemoteClient, shows the remote
' directories as a tree and as a sortable list, and hands uploads and downloads to a
' TransferQueue. Starten must run first, because it starts Verbinden, and _start holds that task
' so that Senden can wait until the home directory is known. Navigieren is the central refresh. It
' loads a listing into _items and _pfad, refills the list and brings the tree node for that path
' up to date. Server operations such as create, rename, delete, change rights, move and copy run
' through Ausfuehren, which reports any failure and then reloads. Drag and drop uses _gezogen to
' tell a drag started here from files dropped in from outside, and a watched placeholder file
' detects a drag out to the local disk.
Imports System.Threading

Partial Public Class ConnectionPanel
    ''' <summary>
    ''' Raised only by the close button; the panel does no cleanup of its own here.
    ''' </summary>
    Public Event Schliessen()

    Public ReadOnly Ziel As Target
    Public ReadOnly Queue As TransferQueue

    ''' <summary>
    ''' Marks drag data that started in a panel of this kind, so ZiehenPruefen and Ablegen never
    ''' treat such a drag as a local file upload.
    ''' </summary>
    Const EigenesFormat = "AlviTra.Drag"

    Private ReadOnly _client As RemoteClient
    ''' <summary>
    ''' Listing of the shown directory, replaced only by a successful Navigieren; ListeFuellen and
    ''' StatusZeigen read it.
    ''' </summary>
    Private _items As New List(Of RemoteItem)
    ''' <summary>
    ''' Set only after a listing succeeds, so a failed navigation keeps the previous path.
    ''' </summary>
    Private _pfad As String = "/"
    ''' <summary>
    ''' Normalized start directory, which stays Nothing until Verbinden succeeds; Senden uploads
    ''' nothing while it is Nothing.
    ''' </summary>
    Private _home As String
    ''' <summary>
    ''' Starts as a completed task, so Senden does not wait if Starten was never called.
    ''' </summary>
    Private _start As Task = Task.CompletedTask
    ''' <summary>
    ''' Column 0 (or any column not handled in ListeFuellen) sorts by lowercase name.
    ''' </summary>
    Private _sortSpalte As Integer, _sortAbsteigend As Boolean
    ''' <summary>
    ''' Set only while Ziehen runs DoDragDrop; Ablegen sets it to Nothing to signal that the drop
    ''' landed inside this panel.
    ''' </summary>
    Private _gezogen As List(Of RemoteItem)

    Public Sub New(t As Target)
        InitializeComponent()

        Ziel = t
        _client = RemoteClient.Erzeugen(t)
        ' Leerlauf is wired to NachUebertragung, which reloads after uploads and reports collected
        ' transfer errors.
        Queue = New TransferQueue(t, Me) With {
            .Leerlauf = AddressOf NachUebertragung
        }
        Transfer.Queue = Queue

        Me.Dock = DockStyle.Fill
        TitelLabel.Text = t.Name

        AktualisierenKnopf.Font = New Font(Native.SymbolSchrift, 9)
        AktualisierenKnopf.Text = ChrW(Native.SymbolAktualisieren)
        ProtokollText.Text = t.Protokoll.ToString().Replace("_", " ")

        Baum.ImageList = Native.Icons
        Liste.SmallImageList = Native.Icons

        ' Knoten starts every path walk at Nodes(0), so this node with Tag "/" must remain the
        ' first node.
        Baum.Nodes.Add(New TreeNode("/ <root>") With {
            .Tag = "/",
            .ImageKey = Native.IconKey("", True),
            .SelectedImageKey = "<dir>"
        })

        ' Spaltenbreiten skalieren
        For Each c As ColumnHeader In Liste.Columns
            ' Designer widths are logical units; they are converted to the current DPI once at
            ' construction.
            c.Width = LogicalToDeviceUnits(c.Width)
        Next

        Split.SplitterDistance = LogicalToDeviceUnits(Split.SplitterDistance)
    End Sub

    Private Sub SchliessenKnopf_Click() Handles SchliessenKnopf.Click
        RaiseEvent Schliessen()
    End Sub

    Private Sub Adresse_KeyDown(sender As Object, e As KeyEventArgs) Handles Adresse.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            Navigieren(Adresse.Text)
        End If
    End Sub

    Private Sub Liste_KeyDown(sender As Object, e As KeyEventArgs) Handles Liste.KeyDown
        If e.KeyCode = Keys.Enter Then Aktivieren()
        If e.KeyCode = Keys.Back Then Navigieren(Hilfe.Eltern(_pfad))
    End Sub

    Private Sub Liste_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles Liste.ColumnClick
        ' A second click on the same column toggles the direction; another column always starts
        ' ascending. Example: column 1 ascending, click 1 gives descending, click 1 again gives
        ' ascending, click 2 gives ascending.
        _sortAbsteigend = e.Column = _sortSpalte AndAlso Not _sortAbsteigend
        _sortSpalte = e.Column

        ListeFuellen()
    End Sub

    Private Sub Baum_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles Baum.AfterSelect
        ' Unknown means code set the selection, as Navigieren does, so this avoids a second load.
        If e.Action <> TreeViewAction.Unknown Then Navigieren(CStr(e.Node.Tag))
    End Sub

    Private Sub HochItem_Click() Handles HochItem.Click
        Navigieren(Hilfe.Eltern(_pfad))
    End Sub
    Private Sub AktualisierenItem_Click() Handles AktualisierenKnopf.Click, AktualisierenItem.Click
        Navigieren(_pfad)
    End Sub
    Private Sub StartItem_Click() Handles StartItem.Click
        Navigieren(_home)
    End Sub

    Public Sub Starten(Optional pfad As String = Nothing)
        ' The task is kept so Senden can await the connection and the home lookup.
        _start = Verbinden(pfad)
    End Sub

    ''' <summary>
    ''' Walks from the root through each path segment and creates any missing node on the way.
    ''' Example: "/var/log/" splits into "var" and "log", and each child is matched by its Tag built
    ''' with RJoin from the parent's Tag.
    ''' </summary>
    Private Function Knoten(pfad As String) As TreeNode
        Dim node = Baum.Nodes(0)
        For Each n In pfad.Trim("/"c).Split("/"c, StringSplitOptions.RemoveEmptyEntries)
            Dim p = Hilfe.RJoin(CStr(node.Tag), n)
            Dim kind = node.Nodes.Cast(Of TreeNode).FirstOrDefault(Function(x) CStr(x.Tag) = p)
            If kind Is Nothing Then
                kind = NeuerKnoten(n, p)
                node.Nodes.Add(kind)
            End If
            node = kind
        Next
        Return node
    End Function

    Private Shared Function NeuerKnoten(bezeichnung As String, pfad As String) As TreeNode
        Dim node = New TreeNode(bezeichnung) With {
            .Tag = pfad,
            .ImageKey = "<dir>",
            .SelectedImageKey = "<dir>"
        }
        ' The child without a Tag makes the node expandable; KnotenLaden recognises it by its
        ' Nothing Tag and loads the real children.
        node.Nodes.Add(New TreeNode("…"))
        Return node
    End Function

    ''' <summary>
    ''' Only directories count. Nodes whose Tag matches no directory are removed, and this includes
    ''' the placeholder because its Tag is Nothing. Missing directories are inserted at their index
    ''' in the name-sorted list.
    ''' </summary>
    Private Sub KinderSetzen(n As TreeNode, items As List(Of RemoteItem))
        Dim dirs = items.Where(Function(i) i.IsDir).OrderBy(Function(i) i.Name, StringComparer.OrdinalIgnoreCase).ToList()
        Baum.BeginUpdate()
        ' nicht beibehaltene Ordner entfernen
        For Each c As TreeNode In n.Nodes.Cast(Of TreeNode).ToList()
            If Not dirs.Any(Function(o) o.FullPath = CStr(c.Tag)) Then c.Remove()
        Next
        ' neue Ordner aufnehmen
        For i = 0 To dirs.Count - 1
            Dim o = dirs(i)
            If Not n.Nodes.Cast(Of TreeNode).Any(Function(x) CStr(x.Tag) = o.FullPath) Then
                n.Nodes.Insert(i, NeuerKnoten(o.Name, o.FullPath))
            End If
        Next
        Baum.EndUpdate()
    End Sub

    Private Sub ListeFuellen()
        Dim abbild As Func(Of RemoteItem, Object) = Function(i As RemoteItem)
                                                         ' The key is boxed as Object, so ThenBy compares
                                                         ' with the default comparer of the runtime type.
                                                         ' Size and Modified compare as values, not as
                                                         ' display text.
                                                         Select Case _sortSpalte
                                                             Case 1 : Return CObj(i.Size)
                                                             Case 2 : Return CObj(i.Modified)
                                                             Case 3 : Return i.Rights
                                                             Case 4 : Return i.Owner
                                                             Case 5 : Return Native.TypName(i.Name, i.IsDir)
                                                             Case Else : Return i.Name.ToLowerInvariant()
                                                         End Select
                                                     End Function
        ' Directories always come first, whatever the direction, because IsDir is the primary key.
        Dim sortierung = _items.OrderByDescending(Function(i) i.IsDir)
        sortierung = If(_sortAbsteigend, sortierung.ThenByDescending(abbild), sortierung.ThenBy(abbild))
        Liste.BeginUpdate()
        Liste.Items.Clear()
        ' The ".." row has no Tag; Ausgewaehlt skips it, and Aktivieren and ZielOrdner treat a row
        ' without a RemoteItem as the parent directory.
        If _pfad <> "/" Then
            Liste.Items.Add(New ListViewItem("..", Native.IconKey("", True)))
        End If
        For Each i In sortierung
            Dim key = Native.IconKey(i.Name, i.IsDir)
            Liste.Items.Add(New ListViewItem({
                i.Name,
                If(i.IsDir, "", Hilfe.Bytes(i.Size)),
                If(i.Modified = Nothing, "", i.Modified.ToString("dd.MM.yyyy HH:mm:ss")),
                i.Rights,
                i.Owner,
                Native.TypName(i.Name, i.IsDir)
            }, key) With {.Tag = i})
        Next
        Liste.EndUpdate()
    End Sub

    Private Function Ausgewaehlt() As List(Of RemoteItem)
        ' Rows without a RemoteItem Tag, that is "..", are dropped, so the result can be empty
        ' even with a selection.
        Return Liste.SelectedItems.Cast(Of ListViewItem).Select(Function(x) TryCast(x.Tag, RemoteItem)).Where(Function(i) i IsNot Nothing).ToList()
    End Function

    Private Sub StatusZeigen() Handles Liste.SelectedIndexChanged
        Dim auswahl = Ausgewaehlt()
        ' Bytes are summed over files only, while both counts include directories.
        StatusText.Text = $"{Hilfe.Bytes(auswahl.Where(Function(i) Not i.IsDir).Sum(Function(i) i.Size))} von {Hilfe.Bytes(_items.Where(Function(i) Not i.IsDir).Sum(Function(i) i.Size))} in {auswahl.Count} von {_items.Count}"
    End Sub

    ''' <summary>
    ''' Files sent this way always go to the home directory, not to the shown path.
    ''' </summary>
    Public Async Sub Senden(dateien() As String)
        Await _start
        If _home IsNot Nothing Then Hochladen(dateien, _home)
    End Sub

    Private Sub Hochladen(dateien As IEnumerable(Of String), remoteOrdner As String)
        For Each d In dateien
            Queue.Hinzufuegen(TransferJob.Hoch(d, remoteOrdner))
        Next
    End Sub

    Private Sub HerunterladenNach() Handles HerunterladenItem.Click
        Dim objekte = Ausgewaehlt()
        If objekte.Count = 0 Then Return
        Using f As New FolderBrowserDialog() With {.Description = "Zielordner für den Download"}
            If f.ShowDialog(Me) <> DialogResult.OK Then Return
            For Each d In objekte
                Queue.Hinzufuegen(TransferJob.Runter(d, f.SelectedPath))
            Next
        End Using
    End Sub

    Private Sub HochladenDialog() Handles HochladenItem.Click
        Using dlg As New OpenFileDialog() With {.Multiselect = True, .Title = "Dateien hochladen"}
            If dlg.ShowDialog(Me) = DialogResult.OK Then Hochladen(dlg.FileNames, _pfad)
        End Using
    End Sub

    ''' <summary>
    ''' Runs as the queue's Leerlauf callback. It reloads only if uploads happened, then drains
    ''' every queued error message.
    ''' </summary>
    Private Sub NachUebertragung()
        If Queue.HatteUploads Then
            Queue.HatteUploads = False
            Navigieren(_pfad)
        End If

        Dim s As String = Nothing, sammler As New List(Of String)
        While Queue.Fehler.TryDequeue(s) : sammler.Add(s) : End While
        If sammler.Count Then
            ' At most 20 messages are shown. Example: 25 errors show 20 lines plus "… und 5
            ' weitere".
            Dim meldung = String.Join(vbCrLf, sammler.Take(20)) & If(sammler.Count > 20, $"{vbCrLf}… und {sammler.Count - 20} weitere", "")
            MessageBox.Show(Me, meldung, $"{Ziel.Name}: Fehler bei der Übertragung", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub ZiehenPruefen(sender As Object, e As DragEventArgs) Handles Baum.DragEnter, Baum.DragOver, Liste.DragEnter, Liste.DragOver
        ' Own drag: copy or move on the server. External file drop: upload. Drag data from another
        ' panel has EigenesFormat without _gezogen set here, so it gets None.
        If _gezogen IsNot Nothing Then
            ' Bit 8 of KeyState is the Ctrl key; Mono leaves KeyState 0, so ModifierKeys is asked
            ' too. Ctrl copies on the server, and a plain drag moves.
            e.Effect = If((e.KeyState And 8) <> 0 OrElse (ModifierKeys And Keys.Control) <> 0, DragDropEffects.Copy, DragDropEffects.Move)
        ElseIf e.Data.GetDataPresent(DataFormats.FileDrop) AndAlso Not e.Data.GetDataPresent(EigenesFormat) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub Ablegen(sender As Object, e As DragEventArgs) Handles Baum.DragDrop, Liste.DragDrop
        ' The target folder is worked out first, because both branches need it.
        Dim zielPfad = ZielOrdner(DirectCast(sender, Control), New Point(e.X, e.Y))
        If _gezogen IsNot Nothing Then
            ' Clearing _gezogen before the move or copy lets Ziehen see, once DoDragDrop returns,
            ' that the drop was handled here.
            Dim gezogen = _gezogen : _gezogen = Nothing
            InternAblegen(gezogen, zielPfad, e.Effect = DragDropEffects.Copy)
        ElseIf Not e.Data.GetDataPresent(EigenesFormat) Then
            Dim dateien = TryCast(e.Data.GetData(DataFormats.FileDrop), String())
            If dateien IsNot Nothing Then Hochladen(dateien, zielPfad)
        End If
    End Sub

    ''' <summary>
    ''' Tree: the node's path, or the current path if there is no node. List: empty space gives the
    ''' current path, ".." gives the parent, a directory gives its own path and a file gives the
    ''' current path.
    ''' </summary>
    Private Function ZielOrdner(c As Control, bildschirm As Point) As String
        Dim pkt = c.PointToClient(bildschirm)
        If c Is Baum Then
            Return If(CStr(Baum.GetNodeAt(pkt)?.Tag), _pfad)
        Else
            Dim i = Liste.GetItemAt(pkt.X, pkt.Y)
            If i Is Nothing Then Return _pfad
            Dim o = TryCast(i.Tag, RemoteItem)
            If o Is Nothing Then Return Hilfe.Eltern(_pfad)
            Return If(o.IsDir, o.FullPath, _pfad)
        End If
    End Function

    Private Shared Sub OrdnerLoeschen(pfad As String)
        ' Failures are ignored; the deletion is best effort.
        Try : IO.Directory.Delete(pfad, True) : Catch : End Try
    End Sub

    Private Shared Sub DateiLoeschen(pfad As String)
        Try : IO.File.Delete(pfad) : Catch : End Try
    End Sub

    Private Async Function Verbinden(pfad As String) As Task
        StatusText.Text = $"Verbinde mit {Ziel.Host} …"
        Try
            Await _client.VerbindenAsync()
            ' A configured start directory takes priority over the server's home directory.
            Dim home = If(Ziel.Startverzeichnis <> "", Ziel.Startverzeichnis, Await _client.HomeAsync())
            _home = Hilfe.RNorm(home)
        Catch ex As Exception
            StatusText.Text = "Verbindung fehlgeschlagen: " + ex.Message
            ' On failure it returns without navigating, so _home stays Nothing.
            MessageBox.Show(Me, ex.Message, $"{Ziel.Name}: Verbindung fehlgeschlagen", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try
        ' Uses the path passed to Starten if there is one, otherwise home.
        Navigieren(If(pfad, _home))
    End Function

    Private Async Sub Navigieren(pfad As String)
        pfad = Hilfe.RNorm(pfad)
        StatusText.Text = $"Lade {pfad} …"
        Try
            ' The listing is awaited before any state changes; an exception leaves _pfad, the list
            ' and the tree as they were.
            _items = Await _client.ListeAsync(pfad)
            _pfad = pfad
            Adresse.Text = pfad
            ListeFuellen()
            Dim node = Knoten(pfad)
            KinderSetzen(node, _items)
            ' Expand raises BeforeExpand, but KnotenLaden returns early because KinderSetzen has
            ' already removed the placeholder.
            node.Expand()
            Baum.SelectedNode = node
            node.EnsureVisible()
            StatusZeigen()
        Catch ex As Exception
            StatusText.Text = "Fehler: " + ex.Message
        End Try
    End Sub

    Private Async Sub KnotenLaden(sender As Object, e As TreeViewCancelEventArgs) Handles Baum.BeforeExpand
        Dim node = e.Node
        ' Loads only while the placeholder child is still present, so each node is fetched once
        ' unless Navigieren refreshes it.
        If Not node.Nodes.Cast(Of TreeNode).Any(Function(x) x.Tag Is Nothing) Then Return
        Try
            Dim items = Await _client.ListeAsync(CStr(node.Tag))
            KinderSetzen(node, items)
        Catch ex As Exception
            StatusText.Text = "Fehler: " + ex.Message
        End Try
    End Sub

    Private Async Sub Aktivieren() Handles Liste.DoubleClick
        ' Only the first selected row is acted on.
        If Liste.SelectedItems.Count = 0 Then Return
        Dim item = TryCast(Liste.SelectedItems(0).Tag, RemoteItem)
        If item Is Nothing Then Navigieren(Hilfe.Eltern(_pfad)) : Return
        If item.IsDir Then Navigieren(item.FullPath) : Return
        ' Files not recognised as text are ignored.
        If Not AppSettings.Current.IstText(item.Name) Then Return

        Try
            StatusText.Text = $"Lade {item.Name} …"
            ' Eight hex characters of a new GUID give each opened file its own folder, so files
            ' with the same name do not collide.
            Dim verzeichnis = IO.Path.Combine(IO.Path.GetTempPath(), "AlviTra", Guid.NewGuid().ToString("N").Substring(0, 8))
            Dim datei = IO.Path.Combine(verzeichnis, Hilfe.Dateiname(item.Name))
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(datei))
            Using f = IO.File.Create(datei)
                Await _client.DownloadAsync(item.FullPath, f, CancellationToken.None, Nothing)
            End Using
            Process.Start("notepad.exe", $"""{datei}""")
            StatusZeigen()
        Catch ex As Exception
            StatusText.Text = "Fehler: " + ex.Message
        End Try
    End Sub

    Private Async Sub NeuerOrdner() Handles NeuerOrdnerItem.Click
        ' InputBox returns an empty string on cancel, so cancel and a blank name both stop here.
        Dim ordnerName = InputBox("Name des neuen Ordners:", Ziel.Name).Trim()
        If ordnerName = "" Then Return
        Await Ausfuehren(Function() _client.OrdnerAsync(Hilfe.RJoin(_pfad, ordnerName)))
    End Sub

    Private Async Sub Umbenennen() Handles UmbenennenItem.Click
        Dim objekt = Ausgewaehlt().FirstOrDefault()
        If objekt Is Nothing Then Return
        Dim neuerName = InputBox("Neuer Name:", Ziel.Name, objekt.Name).Trim()
        If neuerName = "" OrElse neuerName = objekt.Name Then Return
        ' The new name is joined to _pfad, so the item keeps its current directory.
        Await Ausfuehren(Function() _client.UmbenennenAsync(objekt.FullPath, Hilfe.RJoin(_pfad, neuerName)))
    End Sub

    Private Async Sub Loeschen() Handles LoeschenItem.Click
        Dim objekte = Ausgewaehlt()
        If objekte.Count = 0 Then Return
        ' The prompt lists at most 10 names, but every selected item is deleted.
        Dim warnung = $"{objekte.Count} Objekt(e) endgültig löschen?{vbCrLf}{vbCrLf}{String.Join(vbCrLf, objekte.Take(10).Select(Function(i) i.Name))}"
        If MessageBox.Show(Me, warnung, Ziel.Name, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Return
        ' Deletes run one after another; the first exception stops the rest and reaches
        ' Ausfuehren.
        Await Ausfuehren(Async Function()
                             For Each o In objekte
                                 Await _client.LoeschenAsync(o)
                             Next
                         End Function)
    End Sub

    Private Async Sub RechteAendern() Handles RechteItem.Click
        Dim objekte = Ausgewaehlt()
        If objekte.Count = 0 Then Return
        ' The first item's rights preset the dialog, and the chosen value is applied to all
        ' selected items.
        Dim rechte = RechteForm.Fragen(Me, If(objekte.Count = 1, objekte(0).Name, $"{objekte.Count} Objekte"), objekte(0).Rights)
        If Not rechte.HasValue Then Return
        Await Ausfuehren(Async Function()
                             For Each o In objekte
                                 Await _client.RechteAsync(o.FullPath, rechte.Value)
                             Next
                         End Function)
    End Sub

    ''' <summary>
    ''' Wait cursor and status on entry, a message box on failure, then a reload of _pfad in either
    ''' case.
    ''' </summary>
    Private Async Function Ausfuehren(op As Func(Of Task)) As Task
        Try
            StatusText.Text = "Bitte warten …"
            UseWaitCursor = True
            Await op()
            UseWaitCursor = False
        Catch ex As Exception
            UseWaitCursor = False
            MessageBox.Show(Me, ex.Message, Ziel.Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Navigieren(_pfad)
    End Function

    Private Async Sub InternAblegen(items As List(Of RemoteItem), zielPfad As String, kopieren As Boolean)
        ' Skips items already in the target, items dropped onto themselves and items dropped into
        ' their own subtree. Example: "/a/b" onto "/a/b/c" matches "/a/b/" and is skipped; "/a/x"
        ' onto "/a" has parent "/a" and is skipped.
        Dim quellen = items.Where(Function(i) Hilfe.Eltern(i.FullPath) <> zielPfad AndAlso zielPfad <> i.FullPath AndAlso Not zielPfad.StartsWith(i.FullPath + "/")).ToList()
        If quellen.Count = 0 Then Return
        Await Ausfuehren(Async Function()
                             For Each o In quellen
                                 If kopieren Then
                                     Await _client.KopierenAsync(o, zielPfad)
                                 Else
                                     ' A move is a rename to the same name under the target.
                                     Await _client.UmbenennenAsync(o.FullPath, Hilfe.RJoin(zielPfad, o.Name))
                                 End If
                             Next
                         End Function)
    End Sub

    ''' <summary>
    ''' To drag out to the local disk, an empty hidden placeholder file with the .bodownload
    ''' extension is offered as a FileDrop. Dropping it somewhere creates a file of the same name,
    ''' which a watcher on a local drive reports. Its folder then becomes the download target.
    ''' </summary>
    Private Async Sub Ziehen() Handles Liste.ItemDrag
        Dim items = Ausgewaehlt()
        If items.Count = 0 Then Return
        Dim datei = IO.Path.Combine(IO.Path.GetTempPath(), "AlviTra", Guid.NewGuid().ToString("N").Substring(0, 8), Hilfe.Dateiname(items(0).Name) & ".bodownload")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(datei))
        IO.File.WriteAllBytes(datei, Array.Empty(Of Byte)())
        IO.File.SetAttributes(datei, IO.FileAttributes.Hidden)

        Dim heruntergezogen As String = Nothing
        ' Watcher events arrive on other threads. Any same-named file other than the placeholder
        ' is recorded, and the loop below polls that variable.
        Dim erstellt As IO.FileSystemEventHandler = Sub(s, ev) If Not ev.FullPath.Equals(datei, StringComparison.OrdinalIgnoreCase) Then heruntergezogen = ev.FullPath
        Dim waechter As New List(Of IO.FileSystemWatcher)
        ' Only ready fixed and removable drives are watched.
        For Each lw In IO.DriveInfo.GetDrives().Where(Function(d) d.IsReady AndAlso (d.DriveType = IO.DriveType.Fixed OrElse d.DriveType = IO.DriveType.Removable))
            Try
                Dim h = New IO.FileSystemWatcher(lw.RootDirectory.FullName, IO.Path.GetFileName(datei)) With {.IncludeSubdirectories = True, .NotifyFilter = IO.NotifyFilters.FileName}
                AddHandler h.Created, erstellt
                ' RenamedEventArgs derives from FileSystemEventArgs, so renames reuse the created
                ' handler.
                AddHandler h.Renamed, Sub(s, ev) erstellt.Invoke(s, ev)
                h.EnableRaisingEvents = True
                waechter.Add(h)
            Catch
            End Try
        Next
        Dim di As New DataObject()
        di.SetData(DataFormats.FileDrop, {datei})
        di.SetData(EigenesFormat, True)
        _gezogen = items
        Dim drop = Liste.DoDragDrop(di, DragDropEffects.Move Or DragDropEffects.Copy)
        ' Nothing here means Ablegen consumed the drag inside this panel.
        Dim internAbgelegt = _gezogen Is Nothing
        _gezogen = Nothing

        ' Waits at most 50 × 100 ms = 5 s for the watcher, and stops at once on an internal drop
        ' or a cancelled drag (None).
        For versuch = 1 To 50
            If heruntergezogen IsNot Nothing OrElse internAbgelegt OrElse drop = DragDropEffects.None Then Exit For
            Await Task.Delay(100)
        Next
        waechter.ForEach(Sub(w) w.Dispose())

        OrdnerLoeschen(IO.Path.GetDirectoryName(datei))
        If heruntergezogen IsNot Nothing Then
            ' The dropped placeholder copy is removed before the real files are queued into its
            ' folder.
            DateiLoeschen(heruntergezogen)
            For Each o In items
                Queue.Hinzufuegen(TransferJob.Runter(o, IO.Path.GetDirectoryName(heruntergezogen)))
            Next
        End If
    End Sub
End Class
