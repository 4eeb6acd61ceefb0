Imports System.Text

''' <summary>Connection panels in the main window, against the local servers.</summary>
<Collection("Fenster")>
Public Class PanelTests

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test connects here once to store the
    ''' server's fingerprint and then gets its own remote folder from the constructor.
    ''' </summary>
    Private ReadOnly _ziel As Target = Vertraut(Ziel(Protokoll.SFTP, "sftp"))
    Private ReadOnly _home, _ordner As String

    ''' <summary>A fresh remote folder with the subfolder z, a.txt (5 bytes) and b.txt (1000 bytes).</summary>
    Public Sub New()
        ' The settings are shared by all tests. Each test starts with only this target, panels in
        ' the grid rather than tabs, and overwrite questions turned on, which the overwrite test
        ' depends on.
        AppSettings.Current.Ziele.Clear()
        AppSettings.Current.Ziele.Add(_ziel)
        AppSettings.Current.TabAnsicht = False
        AppSettings.Current.UeberschreibenFragen = True
        Using c = RemoteClient.Erzeugen(_ziel)
            _home = c.HomeAsync().Result
            ' A GUID-named folder keeps each test's listings free of files from other tests.
            _ordner = Hilfe.RJoin(_home, Guid.NewGuid().ToString("N"))
            c.OrdnerAsync(_ordner).Wait()
            c.OrdnerAsync(Hilfe.RJoin(_ordner, "z")).Wait()
            For Each d In {("a.txt", 5), ("b.txt", 1000)}
                ' New Byte(n - 1) {} is an array of n zero bytes, so the uploads are 5 and 1000
                ' bytes long.
                Using m As New MemoryStream(New Byte(d.Item2 - 1) {})
                    c.UploadAsync(m, Hilfe.RJoin(_ordner, d.Item1), Threading.CancellationToken.None).Wait()
                End Using
            Next
        End Using
    End Sub

    Private Shared Function Panel(m As MainForm) As ConnectionPanel
        Warten(Function() Steuerelemente(m).OfType(Of ConnectionPanel)().Any())
        ' Steuerelemente walks the controls depth first, so this returns the last panel in that
        ' order; Warten covers the time until a panel has been added.
        Return Steuerelemente(m).OfType(Of ConnectionPanel)().Last()
    End Function

    Private Shared Function Namen(p As ConnectionPanel) As String()
        Return p.Liste.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray()
    End Function

    ''' <summary>
    ''' Sets the selection to exactly these names; any item not named is deselected.
    ''' </summary>
    Private Shared Sub Waehlen(p As ConnectionPanel, ParamArray namen() As String)
        For Each i As ListViewItem In p.Liste.Items
            i.Selected = namen.Contains(i.Text)
        Next
    End Sub

    <Fact>
    Public Sub DurchsuchenMitListeBaumSortierungUndStatus()
        Gui(Sub()
                ' The same arguments as on a command line: open the target named sftp at the
                ' subfolder z.
                Using m As New MainForm({"/open", "sftp", "/path", _ordner & "/z"})
                    m.Show()
                    Dim p = Panel(m)
                    Warten(Function() p.Adresse.Text = _ordner & "/z")
                    ' z is empty, so only the entry for the parent folder is listed.
                    Assert.Equal({".."}, Namen(p))
                    p.HochItem.PerformClick()
                    Warten(Function() p.Adresse.Text = _ordner)
                    Assert.Equal({"..", "z", "a.txt", "b.txt"}, Namen(p))
                    Assert.Equal({"a.txt", "5 B"}, p.Liste.Items(2).SubItems.Cast(Of ListViewItem.ListViewSubItem)().Take(2).Select(Function(s) s.Text))
                    ' The columns checked are 0 (name), 1 (size), 3 (rights) and 5 (type).
                    Assert.Equal("rw-r--r--", p.Liste.Items(2).SubItems(3).Text)
                    Assert.Equal("TXT-Datei", p.Liste.Items(2).SubItems(5).Text)
                    Assert.Equal("Dateiordner", p.Liste.Items(1).SubItems(5).Text)

                    ' The folder's node is selected and lists z; its parent was loaded when it opened.
                    Assert.Equal(_ordner, CStr(p.Baum.SelectedNode.Tag))
                    Assert.Equal({"z"}, p.Baum.SelectedNode.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
                    Assert.DoesNotContain(p.Baum.SelectedNode.Parent.Nodes.Cast(Of TreeNode)(), Function(n) n.Tag Is Nothing)

                    ' A click on the size column sorts ascending, a second one descending; folders stay first.
                    Dim spalteKlicken = Sub() GetType(ListView).GetMethod("OnColumnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(p.Liste, {New ColumnClickEventArgs(1)})
                    spalteKlicken()
                    spalteKlicken()
                    ' Descending by size puts b.txt (1000 B) before a.txt (5 B), while ".." and z
                    ' stay on top.
                    Assert.Equal({"..", "z", "b.txt", "a.txt"}, Namen(p))

                    Waehlen(p, "a.txt")
                    ' Worked example: a.txt holds 5 B of the folder's 1005 B, and 1 of 3 entries
                    ' is selected; ".." is not counted.
                    Warten(Function() p.StatusText.Text = "5 B von 1005 B in 1 von 3")
                    p.StartItem.PerformClick()
                    Warten(Function() p.Adresse.Text = _home)
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub NeuerOrdnerUmbenennenRechteUndLoeschenMitRueckfrage()
        Gui(Sub()
                Using m As New MainForm({"/open", "sftp", "/path", _ordner})
                    m.Show()
                    Dim p = Panel(m)
                    Warten(Function() Namen(p).Contains("a.txt"))
                    ' Queued before the click that opens the input box; each Antworten call
                    ' answers one window only.
                    Eingeben("neu")
                    p.NeuerOrdnerItem.PerformClick()
                    Warten(Function() Namen(p).Contains("neu"))

                    Waehlen(p, "a.txt")
                    Eingeben("c.txt")
                    p.UmbenennenItem.PerformClick()
                    Warten(Function() Namen(p).Contains("c.txt") AndAlso Not Namen(p).Contains("a.txt"))

                    Waehlen(p, "b.txt")
                    ' b.txt starts as rw-r--r--; clearing read for others should give rw-r-----.
                    Antworten(Function(f) TypeOf f Is RechteForm, Sub(f)
                                                                      DirectCast(f, RechteForm).AndereR.Checked = False
                                                                      DirectCast(f, RechteForm).OkKnopf.PerformClick()
                                                                  End Sub)
                    p.RechteItem.PerformClick()
                    Warten(Function() p.Liste.Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = "b.txt").SubItems(3).Text = "rw-r-----")

                    Waehlen(p, "neu", "z")
                    Dim frage = Klicken("Yes")
                    p.LoeschenItem.PerformClick()
                    ' Klicken returns the title, a line feed and then the message, so index 1 is
                    ' the message.
                    Assert.StartsWith("2 Objekt(e) endgültig löschen?", frage().Split(ChrW(10))(1))
                    Warten(Function() Namen(p).SequenceEqual({"..", "b.txt", "c.txt"}))
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub UeberschreibenFragtEinmalFuerAlleUndBenenntUm()
        Dim lokal = LokalerOrdner()
        File.WriteAllText(Path.Combine(lokal, "a.txt"), "neu")
        File.WriteAllText(Path.Combine(lokal, "b.txt"), "neu")
        Gui(Sub()
                Using m As New MainForm({"/open", "sftp", "/path", _ordner})
                    m.Show()
                    Dim p = Panel(m)
                    Warten(Function() Namen(p).Contains("a.txt"))
                    Dim gefragt = 0
                    ' The overwrite question is recognised by its title and its check box; ticking
                    ' the box before choosing Umbenennen should apply the choice to the second
                    ' conflict too.
                    Antworten(Function(f) f.Text = "AlviTra" AndAlso Steuerelemente(f).OfType(Of CheckBox)().Any(),
                              Sub(f)
                                  gefragt += 1
                                  Steuerelemente(f).OfType(Of CheckBox)().Single().Checked = True
                                  Steuerelemente(f).OfType(Of Button)().Single(Function(b) b.Text = "Umbenennen").PerformClick()
                              End Sub)
                    ' Both local files have names that already exist in the remote folder.
                    p.Queue.Hinzufuegen(TransferJob.Hoch(Path.Combine(lokal, "a.txt"), _ordner))
                    p.Queue.Hinzufuegen(TransferJob.Hoch(Path.Combine(lokal, "b.txt"), _ordner))
                    ' The folder is listed anew once the uploads are done.
                    Warten(Function() Namen(p).Contains("a (1).txt") AndAlso Namen(p).Contains("b (1).txt"))
                    ' Antworten handles one window and then disposes its timer, so a second
                    ' question would be left unanswered.
                    Assert.Equal(1, gefragt)
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub FehlerWerdenNachDerUebertragungGezeigt()
        Dim lokal = LokalerOrdner()
        File.WriteAllText(Path.Combine(lokal, "x.txt"), "x")
        Gui(Sub()
                Using m As New MainForm({"/open", "sftp", "/path", _ordner})
                    m.Show()
                    Dim p = Panel(m)
                    Warten(Function() Namen(p).Contains("a.txt"))
                    Dim meldung = Klicken("OK")
                    ' An upload into a folder that does not exist must fail; the message is
                    ' expected after the transfer, titled with the target's name.
                    p.Queue.Hinzufuegen(TransferJob.Hoch(Path.Combine(lokal, "x.txt"), _ordner & "/fehlt"))
                    Warten(Function() meldung() IsNot Nothing)
                    Assert.StartsWith("sftp: Fehler bei der Übertragung" & vbLf & "x.txt: ", meldung())
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub VerbindungsfehlerWirdGemeldet()
        Dim zu = Ziel(Protokoll.FTP, "zu")
        ' Port 1 on the local host, where none of the test servers listens, so that connecting
        ' fails.
        zu.Port = 1
        AppSettings.Current.Ziele.Add(zu)
        Gui(Sub()
                Using m As New MainForm({})
                    m.Show()
                    Dim meldung = Klicken("OK")
                    m.Befehle({"/open", "zu"})
                    Dim p = Panel(m)
                    Warten(Function() meldung() IsNot Nothing)
                    Assert.StartsWith("zu: Verbindung fehlgeschlagen", meldung())
                    ' The failure is expected both as a message and in the panel's status line.
                    Assert.StartsWith("Verbindung fehlgeschlagen: ", p.StatusText.Text)
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub BefehlszeileUndEinstellungenWirkenSofort()
        Dim datei = Path.Combine(LokalerOrdner(), Guid.NewGuid().ToString("N") & ".txt")
        File.WriteAllText(datei, "gesendet")
        Gui(Sub()
                Using m As New MainForm({})
                    m.Show()
                    Dim meldung = Klicken("OK")
                    m.Befehle({"/open", "gibtsnicht"})
                    ' Checked right after the call, so the message must be shown and answered
                    ' before Befehle returns.
                    Assert.Contains("»gibtsnicht« ist nicht konfiguriert", meldung())

                    ' Without /path the file goes to the home folder, where the panel is then
                    ' expected to show it.
                    m.Befehle({"/send", "sftp", datei})
                    Dim p = Panel(m)
                    Warten(Function() p.Adresse.Text = _home AndAlso Namen(p).Contains(Path.GetFileName(datei)))

                    m.Befehle({"/tabs"})
                    Assert.True(m.Tabs.Visible)
                    Assert.Equal(1, m.Tabs.TabPages.Count)

                    Antworten(Function(f) TypeOf f Is EinstellungenForm,
                              Sub(f)
                                  ' The settings grid edits AppSettings.Current itself, so setting
                                  ' the property here acts as an edit made in the dialog.
                                  Assert.Same(AppSettings.Current, DirectCast(f, EinstellungenForm).Grid.SelectedObject)
                                  AppSettings.Current.TabAnsicht = False
                                  f.Close()
                              End Sub)
                    m.EinstellungenKnopf.PerformClick()
                    ' Closing the settings dialog is expected to switch back to the grid and to
                    ' save at once.
                    Assert.True(m.Raster.Visible)
                    Assert.Contains("""TabAnsicht"": false", Einstellungen)
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub LaufendeUebertragungZeigtFortschrittFragtVorDemSchliessenUndBrichtAb()
        AppSettings.Current.Ziele.Add(Ziel(Protokoll.FTP, "ftp"))
        Dim gross = Path.Combine(LokalerOrdner(), Guid.NewGuid().ToString("N") & ".bin")
        Using s = File.Create(gross)
            ' 1L << 30 gives a file of 1 GiB (1,073,741,824 bytes), set by its length alone. That
            ' is large enough for the upload to still be running while the test clicks.
            s.SetLength(1L << 30)
        End Using
        Gui(Sub()
                Using m As New MainForm({"/open", "ftp", "/path", _ordner})
                    m.Show()
                    Dim p = Panel(m)
                    Warten(Function() Namen(p).Contains("a.txt"))
                    p.Queue.Hinzufuegen(TransferJob.Hoch(gross, _ordner))
                    Warten(Function() m.Text.Contains(" % – ") AndAlso p.Transfer.Visible)
                    Dim frage = Klicken("No")
                    p.SchliessenKnopf.PerformClick()
                    Assert.EndsWith("Trotzdem schließen?", frage())
                    ' Answering No must keep the same panel open.
                    Assert.Same(p, Panel(m))
                    frage = Klicken("No")
                    m.Close()
                    Assert.EndsWith("Trotzdem beenden?", frage())
                    Assert.True(m.Visible)

                    Dim abbrechen = Steuerelemente(p.Transfer).OfType(Of LinkLabel)().Single()
                    ' OnLinkClicked is protected, so the click on the cancel link is raised by
                    ' reflection.
                    GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(abbrechen, {New LinkLabelLinkClickedEventArgs(abbrechen.Links(0))})
                    Warten(Function() Not p.Queue.Beschaeftigt AndAlso Not m.Text.Contains("%"))
                    ' A cancelled transfer is expected not to count as an error.
                    Assert.Empty(p.Queue.Fehler)
                    ' The folder is listed anew after the batch.
                    Warten(Function() Namen(p).Contains(Path.GetFileName(gross)))
                End Using
            End Sub)
        ' The cancelled upload leaves a file behind. It is removed after Gui with a client of its
        ' own.
        Using c = RemoteClient.Erzeugen(Ziel(Protokoll.FTP))
            c.LoeschenAsync(New RemoteItem With {.FullPath = Hilfe.RJoin(_ordner, Path.GetFileName(gross))}).Wait()
        End Using
    End Sub

    <Fact>
    Public Sub ZweiterStartUebergibtSeineArgumenteDemLaufendenProgramm()
        ' Saved first, because the started program reads its settings from disk and needs the sftp
        ' target.
        AppSettings.Current.Speichern()
        Dim datei = Path.Combine(LokalerOrdner(), Guid.NewGuid().ToString("N") & ".txt")
        File.WriteAllText(datei, "über die Pipe")
        ' The program as built, with its configuration, not the test run's shadow copy.
        Dim programm = $"""{New Uri(GetType(MainForm).Assembly.CodeBase).LocalPath}"""
        Using erster = Diagnostics.Process.Start(New ProcessStartInfo("mono", programm) With {.UseShellExecute = False})
            Try
                ' The running program's pipe server binds its socket anew.
                Dim socket = Path.Combine(Path.GetTempPath(), "CoreFxPipe_" & Program.PipeName)
                ' The socket file must be no older than one second before the first process
                ' started, so a file left over from an earlier run does not count.
                Warten(Function() File.Exists(socket) AndAlso File.GetLastWriteTimeUtc(socket) >= erster.StartTime.ToUniversalTime().AddSeconds(-1))
                Using zweiter = Diagnostics.Process.Start(New ProcessStartInfo("mono", $"{programm} /send sftp ""{datei}""") With {.UseShellExecute = False})
                    ' The second start must hand over its arguments and exit within 30 s.
                    Assert.True(zweiter.WaitForExit(30000))
                End Using
                Using c = RemoteClient.Erzeugen(_ziel)
                    ' Polls the remote home folder until the file sent by way of the first
                    ' instance appears.
                    Warten(Function() c.ExistiertAsync(Hilfe.RJoin(_home, Path.GetFileName(datei))).Result)
                End Using
            Finally
                ' Killed in any case, so the first instance never outlives the test.
                erster.Kill()
            End Try
        End Using
    End Sub

End Class
