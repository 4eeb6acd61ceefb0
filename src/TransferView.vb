''' <summary>
''' Shows the progress of a TransferQueue at the bottom of its parent by polling the queue every 300
''' ms. On each tick it hides itself while the queue is not busy. Otherwise it fills up to five rows
''' with per-file progress for active non-directory jobs, and a sixth bold row with totals, speed
''' and remaining time. Each bar is a Balken that is given a per-mille value through Setzen.
''' </summary>
Friend Class TransferView : Inherits TableLayoutPanel

    Private Const Zeilen = 5
    Public Queue As TransferQueue
    ''' <summary>
    ''' Both arrays run from 0 to Zeilen, so there are six rows: indexes 0 to 4 are for files and
    ''' index 5 is for the total.
    ''' </summary>
    Private ReadOnly _texte(Zeilen) As Label, _balken(Zeilen) As Balken
    Private WithEvents _timer As New Timer With {.Interval = 300, .Enabled = True}

    Public Sub New()
        Dock = DockStyle.Bottom : AutoSize = True : Visible = False
        ColumnCount = 3 : Padding = New Padding(2)
        ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, LogicalToDeviceUnits(150)))
        ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        For z = 0 To Zeilen
            _texte(z) = New Label With {.AutoSize = True, .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft, .Padding = New Padding(0, 3, 0, 3)}
            _balken(z) = New Balken With {.ForeColor = If(z = Zeilen, Color.FromArgb(0, 103, 192), Color.FromArgb(6, 176, 37))}
            Controls.Add(_texte(z), 0, z) : Controls.Add(_balken(z), 1, z)
        Next
        _texte(Zeilen).Font = New Font(Font, FontStyle.Bold)
        Dim abbrechen As New LinkLabel With {.Text = "Abbrechen", .AutoSize = True, .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft, .Padding = New Padding(0, 3, 0, 3)}
        ' The null-conditional call makes the link do nothing until a queue has been assigned.
        AddHandler abbrechen.LinkClicked, Sub() Queue?.Abbrechen()
        Controls.Add(abbrechen, 2, Zeilen)
    End Sub

    Private Sub Aktualisieren(sender As Object, e As EventArgs) Handles _timer.Tick
        If Queue Is Nothing Then Exit Sub
        ' Copying the queue to a local keeps the whole tick on one instance, even if Queue is
        ' reassigned meanwhile.
        Dim q = Queue : Visible = q.Beschaeftigt
        If Not Visible Then Exit Sub
        Dim jetzt = Date.Now, dateien = q.Aktiv.Keys.Where(Function(j) Not j.IsDir).Take(Zeilen).ToArray()
        For z = 0 To Zeilen - 1
            Dim sichtbar = z < dateien.Length
            _texte(z).Visible = sichtbar : _balken(z).Visible = sichtbar
            If sichtbar Then
                ' Speed is bytes done divided by elapsed seconds, and it is shown as 0 for the
                ' first half second.
                Dim j = dateien(z), sek = (jetzt - j.Start).TotalSeconds
                _texte(z).Text = $"{If(j.Upload, "↑", "↓")} {j.Name}    {Hilfe.Bytes(j.Done)} / {Hilfe.Bytes(j.Size)}    {Hilfe.Bytes(CLng(If(sek > 0.5, j.Done / sek, 0)))}/s"
                _balken(z).Setzen(Hilfe.Promille(j.Done, j.Size))
            End If
        Next
        ' Elapsed time is clamped to at least 0.5 s so the first ticks do not divide by zero, and
        ' GesamtBytes is read atomically as a 64-bit value.
        Dim gesamt = q.Erledigt(), groesse = Threading.Interlocked.Read(q.GesamtBytes), geschwindigkeit = gesamt / Math.Max(0.5, (jetzt - q.StartZeit).TotalSeconds)
        _texte(Zeilen).Text = $"Gesamt: {q.FertigDateien} von {q.GesamtDateien} Dateien    {Hilfe.Bytes(gesamt)} / {Hilfe.Bytes(groesse)}    {Hilfe.Bytes(CLng(geschwindigkeit))}/s    noch {Hilfe.Dauer((groesse - gesamt) / geschwindigkeit)}"
        _balken(Zeilen).Setzen(Hilfe.Promille(gesamt, groesse))
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then _timer.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class

Friend Class Balken : Inherits Control

    Private _wert As Integer

    Public Sub New()
        Dock = DockStyle.Fill : DoubleBuffered = True : BackColor = SystemColors.ControlLight
    End Sub

    Public Sub Setzen(promille As Integer)
        ' The timer calls this on every tick, so the bar repaints only when the per-mille value
        ' changes.
        If promille <> _wert Then _wert = promille : Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        ' The fill width scales with the per-mille value, so a 150-pixel bar at 400 fills 60
        ' pixels.
        Using b As New SolidBrush(ForeColor) : e.Graphics.FillRectangle(b, 0, 0, CInt(Width * _wert / 1000), Height) : End Using
        ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
    End Sub

End Class
