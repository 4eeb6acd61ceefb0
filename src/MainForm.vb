Imports System.IO
Imports System.IO.Pipes
Imports System.Net.Http

Public Class MainForm

    ''' <summary>
    ''' Address that UpdateSuchen downloads from; the response body is written beside the running
    ''' executable under the ".neu" suffix before any version check.
    ''' </summary>
    Private Const UpdateUrl As String = "https://www.muster.example/download/AlviTra.exe"

    ''' <summary>
    ''' Holds the command-line arguments from the constructor until OnShown passes them to Befehle,
    ''' so those commands run only once the window is on screen.
    ''' </summary>
    Private ReadOnly _startArgumente() As String = {}
    ''' <summary>
    ''' Open connection panels in display order; the index here is the tab index in tab view and the
    ''' column order in grid view, and Anordnen rebuilds the whole layout from this list.
    ''' </summary>
    Private ReadOnly _panels As New List(Of ConnectionPanel)
    ''' <summary>
    ''' Window title as set in the designer, kept so FortschrittZeigen can put a percentage in front
    ''' of it and restore it once no transfer is running.
    ''' </summary>
    Private ReadOnly _titel As String

    Public Sub New(args() As String)
        InitializeComponent()
        _titel = Text
        Icon = Icon.ExtractAssociatedIcon(Application.ExecutablePath)

        _startArgumente = args

        Dim farbe = SystemColors.ControlText
        VerbindenMenue.Image = Native.Symbol(Native.SymbolVerbinden, Leiste.ImageScalingSize, farbe)
        ZieleKnopf.Image = Native.Symbol(Native.SymbolListe, Leiste.ImageScalingSize, farbe)
        EinstellungenKnopf.Image = Native.Symbol(Native.SymbolEinstellungen, Leiste.ImageScalingSize, farbe)

        Schnell.ImageScalingSize = LogicalToDeviceUnits(New Size(20, 20))

        Leiste.Renderer = New ToolStripProfessionalRenderer() With {.RoundedEdges = False}
        Schnell.Renderer = New ToolStripProfessionalRenderer() With {.RoundedEdges = False}

        ' Invoke runs the trust dialog on the UI thread and waits for it, so the callback can be
        ' raised from any thread and still return the user's decision as a Boolean.
        RemoteClient.Vertrauen = Function(t, fp) CBool(Invoke(New Func(Of Boolean)(Function() Dialoge.Vertrauen(Me, t, fp))))

        ' Gespeicherte Fensterposition auf den Arbeitsbereich des Bildschirms begrenzen.
        Dim rechteck = AppSettings.Current.Fenster
        If Not rechteck.IsEmpty Then
            Dim bereich = Screen.FromRectangle(rechteck).WorkingArea
            ' Size is limited first so that Right minus Width never falls below Left; otherwise
            ' Math.Clamp would get a minimum above its maximum and throw. Example: working area
            ' 1920×1040 at 0,0 and a saved rectangle at X=1800 with width 800 keeps width 800, and
            ' X is clamped to 1120.
            rechteck.Size = New Size(Math.Min(rechteck.Width, bereich.Width), Math.Min(rechteck.Height, bereich.Height))
            rechteck.Location = New Point(Math.Clamp(rechteck.X, bereich.Left, bereich.Right - rechteck.Width), Math.Clamp(rechteck.Y, bereich.Top, bereich.Bottom - rechteck.Height))
            StartPosition = FormStartPosition.Manual
            Bounds = rechteck
            ' Maximizing after Bounds is set keeps the saved rectangle as the restore size.
            If AppSettings.Current.Maximiert Then WindowState = FormWindowState.Maximized
        End If

        LeisteAufbauen()
        Anordnen()
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        AppSettings.Current.SendenAnAktualisieren()
        ' Beim ersten Start gleich das Verwalten-Fenster anbieten.
        If AppSettings.Current.Ziele.Count = 0 Then ZieleVerwalten()
        Befehle(_startArgumente)
        ' PipeServer is an Async Sub and returns at its first Await, so OnShown does not block;
        ' its continuations resume on the UI thread.
        PipeServer()
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        If _panels.Any(Function(p) p.Queue.Beschaeftigt) Then
            If MessageBox.Show(Me, "Es laufen noch Übertragungen. Trotzdem beenden?", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then
                e.Cancel = True
            End If
        End If
        ' The base call runs before e.Cancel is checked, so other FormClosing handlers can still
        ' cancel, and settings are saved only when the close really goes ahead.
        MyBase.OnFormClosing(e)
        If Not e.Cancel Then
            ' When maximized or minimized, RestoreBounds gives the normal-state rectangle, so the
            ' next start restores that size rather than the full screen.
            AppSettings.Current.Fenster = If(WindowState = FormWindowState.Normal, Bounds, RestoreBounds)
            AppSettings.Current.Maximiert = WindowState = FormWindowState.Maximized
            AppSettings.Current.Speichern()
        End If
    End Sub

    Private Function Favoriten() As List(Of Target)
        Return AppSettings.Current.Ziele.Where(Function(z) z.Favorit).ToList()
    End Function

    ''' <summary>
    ''' Rebuilds the connect menu (all targets), the quick bar (favorites only) and the target list
    ''' from the current settings; it is called again whenever targets or settings may have changed.
    ''' </summary>
    Private Sub LeisteAufbauen()
        VerbindenMenue.DropDownItems.Clear()
        For Each z In AppSettings.Current.Ziele
            VerbindenMenue.DropDownItems.Add(z.Name, Nothing, Sub() Oeffnen(z))
        Next

        Schnell.Items.Clear()
        Dim zeigenBild = Native.Symbol(Native.SymbolGlobus, Schnell.ImageScalingSize, Color.FromArgb(0, 103, 192))
        For Each z In Favoriten()
            Schnell.Items.Add(New ToolStripButton(z.Name, zeigenBild, Sub() Zeigen(z)) With {.Padding = New Padding(8, 4, 8, 4), .Margin = New Padding(0, 2, 6, 2), .BackColor = Color.FromArgb(155, 180, 210)})
        Next
        ' With no favorites the quick bar is hidden rather than left empty.
        Schnell.Visible = Schnell.Items.Count > 0

        ZielListe.Items.Clear()
        ZielListe.Items.AddRange(AppSettings.Current.Ziele.ToArray())
        If ZielListe.Items.Count > 0 Then ZielListe.SelectedIndex = 0
    End Sub

    Private Sub ZielListe_KeyDown(sender As Object, e As KeyEventArgs) Handles ZielListe.KeyDown
        If e.KeyCode = Keys.Enter Then ListeOeffnen()
    End Sub

    Private Sub ListeOeffnen() Handles OeffnenKnopf.Click, ZielListe.DoubleClick
        Dim z = TryCast(ZielListe.SelectedItem, Target)
        If z IsNot Nothing Then Oeffnen(z)
    End Sub

    ' Strg+1…9 schaltet zu (und öffnet bei Bedarf) das n-te Lesezeichen der Schnellleiste.
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' Example: Ctrl+3 gives taste = D3 and platz = 2, the third favorite. Only plain Ctrl
        ' counts, so Ctrl+Shift+3 goes to the base class, and a handled key is consumed even when
        ' that favorite slot is empty.
        Dim taste = (keyData And Not Keys.Modifiers)
        If (keyData And Keys.Modifiers) = Keys.Control AndAlso taste >= Keys.D1 AndAlso taste <= Keys.D9 Then
            Dim zielliste = Favoriten()
            Dim platz = taste - Keys.D1
            If platz < zielliste.Count Then Zeigen(zielliste(platz))
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function


    ''' <summary>
    ''' Always creates a new panel, even when the target is already open; Zeigen is the path that
    ''' reuses one. Anordnen runs before Starten so the panel is already placed in a tab or column,
    ''' and the new tab is last, hence Count - 1.
    ''' </summary>
    Private Function Oeffnen(t As Target, Optional pfad As String = Nothing) As ConnectionPanel
        Dim ansicht As New ConnectionPanel(t)
        AddHandler ansicht.Schliessen, Sub() PanelSchliessen(ansicht)
        _panels.Add(ansicht)
        Anordnen()

        If AppSettings.Current.TabAnsicht Then Tabs.SelectedIndex = _panels.Count - 1
        ansicht.Starten(pfad)
        Return ansicht
    End Function

    Private Sub Zeigen(t As Target)
        ' Matches by object identity, so only a panel built for this very Target instance counts
        ' as already open.
        Dim platz = _panels.FindIndex(Function(p) p.Ziel Is t)
        If platz < 0 Then
            Oeffnen(t, Nothing)
        ElseIf AppSettings.Current.TabAnsicht Then
            Tabs.SelectedIndex = platz
        Else
            _panels(platz).Focus()
        End If
    End Sub

    Private Sub PanelSchliessen(p As ConnectionPanel)
        If Not p.Queue.Beschaeftigt OrElse MessageBox.Show(Me, "Es laufen noch Übertragungen. Trotzdem schließen?", p.Ziel.Name, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
            ' The panel is taken out of the list and the layout before Dispose, so Anordnen never
            ' touches a disposed control.
            _panels.Remove(p)
            Anordnen()
            p.Dispose()
        End If
    End Sub

    Private Sub Anordnen()
        Dim tabAnsicht = AppSettings.Current.TabAnsicht
        SuspendLayout()
        For Each p In _panels
            ' Panels are detached from their current parent first, because disposing a TabPage
            ' disposes its child controls and would otherwise destroy the panels.
            p.Parent?.Controls.Remove(p)
        Next
        For Each eintrag In Tabs.TabPages.Cast(Of TabPage)().ToList()
            eintrag.Dispose()
        Next
        Raster.Controls.Clear()
        Raster.ColumnStyles.Clear()
        ' At least one column even when no panel is open. Each panel gets 100 / Count percent, so
        ' three panels get 33.33 % each.
        Raster.ColumnCount = Math.Max(1, _panels.Count)
        For Each p In _panels
            If tabAnsicht Then
                Dim eintrag As New TabPage(p.Ziel.Name) With {.BackColor = Color.White}
                eintrag.Controls.Add(p)
                Tabs.TabPages.Add(eintrag)
            Else
                Raster.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100 / _panels.Count))
                Raster.Controls.Add(p)
            End If
        Next
        ' Exactly one of start page, tabs or grid is visible for any combination of view mode and
        ' panel count.
        StartPanel.Visible = _panels.Count = 0
        Tabs.Visible = tabAnsicht AndAlso _panels.Count > 0
        Raster.Visible = Not tabAnsicht AndAlso _panels.Count > 0
        ResumeLayout()
    End Sub


    Private Sub ZieleVerwalten() Handles ZieleKnopf.Click, VerwaltenKnopf.Click
        Using fenster As New ZieleForm
            fenster.ShowDialog(Me)
            LeisteAufbauen()
            ' Targets chosen in the dialog are opened only after it has closed and the bars have
            ' been rebuilt.
            fenster.ZuOeffnen.ForEach(Sub(t) Oeffnen(t, Nothing))
        End Using
    End Sub

    Private Sub Einstellungen() Handles EinstellungenKnopf.Click
        Using fenster As New EinstellungenForm
            ' The property grid edits the live settings object directly; the settings are then
            ' saved however the dialog was closed, and the layout is rebuilt because the view mode
            ' may have changed.
            fenster.Grid.SelectedObject = AppSettings.Current
            fenster.ShowDialog(Me)
        End Using
        AppSettings.Current.Speichern()
        LeisteAufbauen()
        Anordnen()
    End Sub

    Private Sub HilfeZeigen() Handles HilfeKnopf.Click
        ' The embedded help page is copied to the temp folder on every call, overwriting any
        ' earlier copy, and opened through the shell's default handler.
        Dim pfad = Path.Combine(Path.GetTempPath(), "AlviTra-Hilfe.html")
        Using quelle = GetType(MainForm).Assembly.GetManifestResourceStream("AlviTra.Hilfe.html"),
              ziel = File.Create(pfad)
            quelle.CopyTo(ziel)
        End Using
        Process.Start(New ProcessStartInfo(pfad) With {.UseShellExecute = True})
    End Sub

    Private Sub UeberZeigen() Handles UeberKnopf.Click
        MessageBox.Show(Me,
            $"AlviTra {Application.ProductVersion.Split("+"c)(0)}" & vbCrLf &
            "SFTP/FTP/FTPS-Client für Windows" & vbCrLf & vbCrLf &
            "© 2026 Muster GmbH, Max Mustermann" & vbCrLf &
            "www.muster.example" & vbCrLf & vbCrLf &
            "Verwendete Komponenten (jeweils MIT-Lizenz):" & vbCrLf &
            "• .NET und Windows Forms – © .NET Foundation and Contributors" & vbCrLf &
            "• SSH.NET – © Renci, Oleg Kapeljushnik, Gert Driesen and Contributors" & vbCrLf &
            "• FluentFTP – © Robin Rodricks and FluentFTP Contributors" & vbCrLf &
            "• BouncyCastle.Cryptography – © The Legion of the Bouncy Castle Inc." & vbCrLf &
            "• Microsoft.Extensions.Logging.Abstractions – © .NET Foundation and Contributors" & vbCrLf & vbCrLf &
            "Die MIT-Lizenz erlaubt Nutzung, Kopie, Änderung und Weitergabe, sofern dieser" & vbCrLf &
            "Hinweis erhalten bleibt. Die Software wird ohne jegliche Gewährleistung bereitgestellt.",
            "Über AlviTra", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub


    Private Sub FortschrittZeigen(sender As Object, e As EventArgs) Handles FortschrittTimer.Tick
        ' Only busy queues are summed, so finished transfers drop out of the total.
        ' Interlocked.Read gives an untorn 64-bit read of a count that may be written on another
        ' thread.
        Dim beschaeftigt = _panels.Where(Function(p) p.Queue.Beschaeftigt).ToList()
        Dim gesamt = beschaeftigt.Sum(Function(p) Threading.Interlocked.Read(p.Queue.GesamtBytes))
        Dim erledigt = beschaeftigt.Sum(Function(p) p.Queue.Erledigt())
        Native.TaskleistenFortschritt(Me, erledigt, gesamt)
        ' Integer division by 10 turns the Promille result into whole percent, e.g. 457 becomes 45
        ' %; with nothing to transfer the plain title is restored.
        Text = If(gesamt > 0, $"{Hilfe.Promille(erledigt, gesamt) \ 10} % – {_titel}", _titel)
    End Sub


    ''' <summary>
    ''' Parses commands left to right. /tabs and /panels switch the view at once, /open queues a
    ''' target, /path sets the start path of the last queued target, and /send sends every remaining
    ''' argument to the named target and ends parsing. Any other argument naming an existing file or
    ''' folder is sent to the last panel opened by /open. Example: "/open A /path /in x.txt" opens A
    ''' at /in and then sends x.txt.
    ''' </summary>
    Public Sub Befehle(args() As String)
        Dim anzeigen As New List(Of (z As Target, pfad As String))
        Dim dateien As New List(Of String)
        Dim letzter As ConnectionPanel = Nothing
        Dim i As Integer
        For i = 0 To args.Length - 1
            ' When an option is the last argument its value is "", so Finden shows its
            ' not-configured warning.
            Dim wert = If(i + 1 < args.Length, args(i + 1), "")
            Select Case args(i).ToLowerInvariant()
                Case "/tabs", "/panels"
                    AppSettings.Current.TabAnsicht = args(i).Equals("/tabs", StringComparison.OrdinalIgnoreCase)
                    LeisteAufbauen()
                    Anordnen()
                Case "/open"
                    ' Advancing the loop counter skips the value argument; Visual Basic allows
                    ' this inside For.
                    i += 1
                    Dim z = Finden(wert)
                    If z IsNot Nothing Then anzeigen.Add((z, Nothing))
                Case "/path"
                    i += 1
                    If anzeigen.Count > 0 Then anzeigen(anzeigen.Count - 1) = (anzeigen.Last().z, wert)
                Case "/send"
                    Dim z = Finden(wert)
                    ' An unknown target also stops parsing of all later arguments, but targets
                    ' queued before it are still opened below.
                    If z Is Nothing Then Exit For
                    Dim ansicht = If(_panels.FirstOrDefault(Function(p) p.Ziel Is z), Oeffnen(z, Nothing))
                    ' Skip(i + 2) drops "/send" and the target name. An already open panel for the
                    ' same Target instance is reused.
                    ansicht.Senden(args.Skip(i + 2).ToArray())
                    Exit For
                Case Else
                    If File.Exists(args(i)) OrElse Directory.Exists(args(i)) Then dateien.Add(args(i))
            End Select
        Next

        For Each eintrag In anzeigen
            letzter = Oeffnen(eintrag.z, eintrag.pfad)
        Next

        ' Without any /open there is no panel, so loose file arguments are ignored.
        If dateien.Count > 0 Then letzter?.Senden(dateien.ToArray())
    End Sub

    Private Function Finden(name As String) As Target
        ' The name is compared case-insensitively and the first match wins; when no target
        ' matches, a warning is shown and Nothing is returned.
        Dim z = AppSettings.Current.Ziele.FirstOrDefault(Function(x) String.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase))
        If z Is Nothing Then MessageBox.Show(Me, $"Das Ziel »{name}« ist nicht konfiguriert.", "AlviTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return z
    End Function

    ' Lädt das Update von der offiziellen Quelle, prüft die Version und ersetzt dann die laufende EXE.
    Private Async Sub UpdateSuchen() Handles UpdateKnopf.Click
        Dim exe = Application.ExecutablePath
        Dim neu = exe & ".neu"
        Try
            UseWaitCursor = True
            Using client As New HttpClient
                Using nachricht = Await client.GetAsync(UpdateUrl, HttpCompletionOption.ResponseHeadersRead)
                    nachricht.EnsureSuccessStatusCode()
                    Using quelle = File.Create(neu)
                        Await nachricht.Content.CopyToAsync(quelle)
                    End Using
                End Using
            End Using
            UseWaitCursor = False

            ' An unreadable or missing FileVersion makes the Version constructor throw, which
            ' leads to the Catch block, and that removes the downloaded file.
            Dim neueVersion As New Version(FileVersionInfo.GetVersionInfo(neu).FileVersion)
            If neueVersion <= New Version(FileVersionInfo.GetVersionInfo(exe).FileVersion) Then
                File.Delete(neu)
                MessageBox.Show(Me, "Sie verwenden bereits die aktuelle Version.", "Update", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ElseIf MessageBox.Show(Me, $"Version {neueVersion} ist verfügbar. Jetzt installieren und neu starten?", "Update", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                File.Delete(neu)
            Else
                ' Any older ".alt" copy is deleted first because File.Move fails when the
                ' destination exists. The running executable can be renamed but not overwritten,
                ' hence two moves.
                File.Delete(exe & ".alt")
                File.Move(exe, exe & ".alt")
                File.Move(neu, exe)
                Program.NeuStarten = True
                Close()
            End If
        Catch ex As Exception
            UseWaitCursor = False
            ' A failure during cleanup is swallowed so the original error message is still shown.
            Try : File.Delete(neu) : Catch : End Try
            MessageBox.Show(Me, "Das Update ist fehlgeschlagen." & vbCrLf & ex.Message, "Update", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Accepts one client at a time and reads until that client closes the pipe. The text is split
    ''' at null characters and empty entries are dropped, giving the same argument list that Befehle
    ''' gets at startup. Because continuations resume on the UI thread, Befehle can work on controls
    ''' directly.
    ''' </summary>
    Private Async Sub PipeServer()
        Dim fehler = 0
        Do While fehler < 10
            Try
                Using pipe As New NamedPipeServerStream(Program.PipeName, PipeDirection.In, 1, PipeTransmissionMode.Byte, PipeOptions.Asynchronous)
                    Await pipe.WaitForConnectionAsync()
                    Using leser As New StreamReader(pipe)
                        Dim args = (Await leser.ReadToEndAsync()).Split(vbNullChar).Where(Function(a) a <> "").ToArray()
                        If WindowState = FormWindowState.Minimized Then WindowState = FormWindowState.Normal
                        Activate()
                        ' A failing command is shown and does not count as a pipe error.
                        Try
                            Befehle(args)
                        Catch ex As Exception
                            MessageBox.Show(Me, ex.Message, "AlviTra", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                    End Using
                End Using
                ' Only ten pipe errors in a row end the server.
                fehler = 0
            Catch
                fehler += 1
            End Try
        Loop
    End Sub

End Class
