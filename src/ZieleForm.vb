' Edits the target list taken from AppSettings.Current in a list box beside a property grid. Every
' action changes _ziele first and then calls NeuLaden, which rebuilds the list box in list order
' and reselects the given targets. The current selection feeds the grid and the move, copy,
' delete, shortcut, export and connect actions. Settings are saved when the form closes, and the
' connect button fills ZuOeffnen just before closing, so the caller reads it once the form is
' gone.
Imports System.IO
Imports System.Text.Json

Public Class ZieleForm

    Private ReadOnly _ziele As List(Of Target) = AppSettings.Current.Ziele
    Public ReadOnly Property ZuOeffnen As New List(Of Target)

    Private Function Auswahl() As List(Of Target)
        Return Liste.SelectedItems.Cast(Of Target)().ToList()
    End Function

    ''' <summary>
    ''' Each target in markieren must be in _ziele, because its position is looked up among the new
    ''' items in order to select it.
    ''' </summary>
    Private Sub NeuLaden(markieren As IEnumerable(Of Target))
        Liste.Items.Clear()
        Liste.Items.AddRange(_ziele.ToArray())
        For Each t In markieren
            Liste.SetSelected(Liste.Items.IndexOf(t), True)
        Next
    End Sub

    ''' <summary>
    ''' Only the first selected target moves. With three targets, index 0 and richtung -1 gives -1,
    ''' and index 2 and richtung 1 gives 3 (equal to Count), so both are ignored.
    ''' </summary>
    Private Sub Verschieben(richtung As Integer)
        Dim t = Auswahl().FirstOrDefault()
        If t IsNot Nothing Then
            Dim index = _ziele.IndexOf(t)
            If index + richtung >= 0 AndAlso index + richtung < _ziele.Count Then
                _ziele.RemoveAt(index)
                _ziele.Insert(index + richtung, t)
                NeuLaden({t})
            End If
        End If
    End Sub

    Private Sub Hinzufuegen(t As Target)
        _ziele.Add(t)
        NeuLaden({t})
    End Sub

    Private Sub ZieleForm_Load() Handles MyBase.Load
        ' Take(1) selects the first target, or nothing if the list is empty.
        NeuLaden(_ziele.Take(1))
    End Sub

    Private Sub ZieleForm_FormClosed() Handles Me.FormClosed
        AppSettings.Current.Speichern()
    End Sub

    Private Sub Liste_SelectedIndexChanged() Handles Liste.SelectedIndexChanged
        ' With several targets selected, the grid edits all of them at once.
        Grid.SelectedObjects = Auswahl().ToArray()
    End Sub

    Private Sub Grid_PropertyValueChanged(s As Object, e As PropertyValueChangedEventArgs) Handles Grid.PropertyValueChanged
        ' Only a rename rebuilds the list so the entries are redrawn, keeping the same targets
        ' selected.
        If e.ChangedItem?.PropertyDescriptor?.Name = "Name" Then
            NeuLaden(Auswahl())
        End If
    End Sub

    Private Sub NeuKnopf_Click() Handles NeuKnopf.Click
        Hinzufuegen(New Target())
    End Sub

    Private Sub KopierenKnopf_Click() Handles KopierenKnopf.Click
        Dim t = Auswahl().FirstOrDefault()
        If t IsNot Nothing Then
            ' The JSON round trip gives a separate object, so editing the copy leaves the original
            ' unchanged.
            Dim kopie = JsonSerializer.Deserialize(Of Target)(JsonSerializer.Serialize(t))
            kopie.Name &= " (Kopie)"
            Hinzufuegen(kopie)
        End If
    End Sub

    Private Sub LoeschenKnopf_Click() Handles LoeschenKnopf.Click
        Dim gewaehlt = Auswahl()
        If gewaehlt.Count <> 0 AndAlso
           MessageBox.Show(Me, $"{gewaehlt.Count} Ziel(e) löschen?", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            gewaehlt.ForEach(Sub(t) _ziele.Remove(t))
            ' After deletion nothing is selected.
            NeuLaden({})
        End If
    End Sub

    Private Sub HochKnopf_Click() Handles HochKnopf.Click
        Verschieben(-1)
    End Sub

    Private Sub RunterKnopf_Click() Handles RunterKnopf.Click
        Verschieben(1)
    End Sub

    Private Sub VerknuepfungKnopf_Click() Handles VerknuepfungKnopf.Click
        Dim gewaehlt = Auswahl()
        If gewaehlt.Count <> 0 Then
            ' For targets A and B this gives /open "A" /open "B" and the title "A + B".
            Dim parameter = String.Join(" ", gewaehlt.Select(Function(t) $"/open ""{t.Name}"""))
            Dim titel = String.Join(" + ", gewaehlt.Select(Function(t) t.Name))
            Dim pfad = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), $"{Hilfe.Dateiname("AlviTra - " & titel)}.lnk")
            Try
                Native.Verknuepfung(
                    pfad,
                    parameter,
                    "AlviTra: " & titel)

                MessageBox.Show(Me, $"Verknüpfung erstellt:{vbCrLf}{pfad}{vbCrLf}{vbCrLf}Parameter: {parameter}", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                ' Any failure while creating the shortcut is reported here instead of escaping the
                ' handler.
                MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub ExportKnopf_Click() Handles ExportKnopf.Click
        Dim gewaehlt = Auswahl()
        If gewaehlt.Count <> 0 Then
            Using dlg As New SaveFileDialog With {
                .Filter = "AlviTra-Ziele (*.json)|*.json",
                .FileName = $"{Hilfe.Dateiname(If(gewaehlt.Count = 1, gewaehlt(0).Name, "Ziele"))}.json"
                }
                If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
                ' The export works on serialized copies, so blanking the encrypted password fields
                ' leaves the live targets intact.
                Dim kopien = JsonSerializer.Deserialize(Of List(Of Target))(JsonSerializer.Serialize(gewaehlt))
                For Each t In kopien
                    t.PasswortEnc = ""
                    t.SchluesselPasswortEnc = ""
                Next
                File.WriteAllText(dlg.FileName, JsonSerializer.Serialize(kopien, New JsonSerializerOptions With {
                    .WriteIndented = True
                    }))
            End Using
        End If
    End Sub

    Private Sub ImportKnopf_Click() Handles ImportKnopf.Click
        Using dlg As New OpenFileDialog With {
                .Filter = "AlviTra-Ziele (*.json)|*.json"
                }
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
            Try
                Dim geladen = JsonSerializer.Deserialize(Of List(Of Target))(File.ReadAllText(dlg.FileName))
                For Each t In geladen
                    ' Names are compared case-insensitively, and only with targets already in the
                    ' list: "server" next to an existing "Server" becomes "server (Import)".
                    If _ziele.Any(Function(z) z.Name.Equals(t.Name, StringComparison.OrdinalIgnoreCase)) Then
                        t.Name &= " (Import)"
                    End If
                Next
                _ziele.AddRange(geladen)
                NeuLaden(geladen)
            Catch ex As Exception
                ' Read errors and invalid JSON both end up here, and _ziele is left unchanged.
                MessageBox.Show(Me, "Die Datei enthält keine gültigen Ziele." & vbCrLf & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub

    Private Sub VerbindenKnopf_Click() Handles VerbindenKnopf.Click
        ' ZuOeffnen is filled before Close, which raises FormClosed and saves the settings.
        ZuOeffnen.AddRange(Auswahl())
        Close()
    End Sub

    Private Sub SchliessenKnopf_Click() Handles SchliessenKnopf.Click
        Close()
    End Sub

End Class
