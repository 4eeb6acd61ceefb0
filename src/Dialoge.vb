''' <summary>
''' Shows two modal task dialogs centred on the owner window. One resolves a file-name collision
''' during a transfer, and the other asks whether to trust a server host-key fingerprint. The trust
''' dialog stores an accepted fingerprint on the target and saves the settings at once, so a later
''' call with the same fingerprint returns True without asking.
''' </summary>
Module Dialoge

    ''' <summary>Fragt bei einer Namenskollision. Gibt (Aktion, FürAlle) zurück,
    ''' Aktion ∈ "over" / "skip" / "rename".</summary>
    Public Function Ueberschreiben(owner As IWin32Window, name As String) As (String, Boolean)
        Dim p As New TaskDialogPage With {
            .Caption = "AlviTra",
            .Heading = "Die Datei existiert bereits",
            .Text = name,
            .Icon = TaskDialogIcon.Warning,
            .Verification = New TaskDialogVerificationCheckBox("Für alle weiteren Dateien dieser Übertragung", False),
            .Buttons = New TaskDialogButtonCollection From {
                New TaskDialogButton("Überschreiben", True, True) With {.Tag = "over"},
                New TaskDialogButton("Überspringen", True, True) With {.Tag = "skip"},
                New TaskDialogButton("Umbenennen", True, True) With {.Tag = "rename"}
            }
        }
        Dim r = TaskDialog.ShowDialog(owner, p, TaskDialogStartupLocation.CenterOwner)
        ' Any result whose Tag is not a string falls back to "skip"; the checkbox state is
        ' returned whatever action was chosen.
        Return (If(TryCast(r.Tag, String), "skip"), p.Verification.Checked)
    End Function

    ''' <summary>Abfrage zum Vertrauen eines Host-Key-Fingerprints.
    ''' &lt;fingerprint&gt; ist der aktuelle Fingerprint. Bei Vertrauen wird
    ''' t.HostKey aktualisiert und gespeichert.
    ''' Gibt True zurück, wenn verbunden werden soll, sonst False.</summary>
    Public Function Vertrauen(owner As IWin32Window, t As Target, fingerprint As String) As Boolean

        ' Hostschlüssel gespeichert und unverändert? -> vertrauen
        If t.HostKey = fingerprint Then Return True

        ' A null or empty stored key counts as first contact: blue shield and no old/new
        ' comparison. Otherwise the stored key differs from the current one and both are shown.
        Dim unbekannt = String.IsNullOrEmpty(t.HostKey)
        Dim ja = TaskDialogButton.Yes
        Dim r = TaskDialog.ShowDialog(owner, New TaskDialogPage With {
            .Caption = "AlviTra – " & t.Name,
            .Icon = If(unbekannt, TaskDialogIcon.ShieldBlueBar, TaskDialogIcon.ShieldWarningYellowBar),
            .Heading = If(unbekannt, "Unbekannter Server", "Achtung: Der Server-Schlüssel hat sich geändert!"),
            .Text = $"{t.Host}:{t.Port}{vbCrLf}{vbCrLf}" &
                If(unbekannt, "", $"Bisher:{vbCrLf}{t.HostKey}{vbCrLf}{vbCrLf}Jetzt:{vbCrLf}") &
                $"{fingerprint}{vbCrLf}{vbCrLf}Diesem Server vertrauen und den Fingerprint speichern?",
            .Buttons = New TaskDialogButtonCollection From {
                ja,
                TaskDialogButton.No
            }
        }, TaskDialogStartupLocation.CenterOwner)
        ' The result is compared by reference with the Yes instance that was put in the button
        ' list; any other outcome returns False and saves nothing.
        If Not ReferenceEquals(r, ja) Then Return False

        ' Saving before returning means the next call with this fingerprint takes the early return
        ' above.
        t.HostKey = fingerprint
        AppSettings.Current.Speichern()
        Return True

    End Function

End Module
