<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ConnectionPanel
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                Queue?.Abbrechen()
                _client?.Dispose()
                If components IsNot Nothing Then components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich. Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        Kopf = New ToolStrip()
        TitelLabel = New ToolStripLabel()
        SchliessenKnopf = New ToolStripButton()
        AktualisierenKnopf = New ToolStripButton()
        Adresse = New TextBox()
        Split = New SplitContainer()
        Baum = New TreeView()
        Liste = New ListView()
        SpalteName = New ColumnHeader()
        SpalteGroesse = New ColumnHeader()
        SpalteGeaendert = New ColumnHeader()
        SpalteRechte = New ColumnHeader()
        SpalteBesitzer = New ColumnHeader()
        SpalteTyp = New ColumnHeader()
        Menue = New ContextMenuStrip(components)
        HochItem = New ToolStripMenuItem()
        AktualisierenItem = New ToolStripMenuItem()
        StartItem = New ToolStripMenuItem()
        Trenner1 = New ToolStripSeparator()
        HerunterladenItem = New ToolStripMenuItem()
        HochladenItem = New ToolStripMenuItem()
        Trenner2 = New ToolStripSeparator()
        NeuerOrdnerItem = New ToolStripMenuItem()
        UmbenennenItem = New ToolStripMenuItem()
        LoeschenItem = New ToolStripMenuItem()
        RechteItem = New ToolStripMenuItem()
        Transfer = New TransferView()
        Statusleiste = New StatusStrip()
        StatusText = New ToolStripStatusLabel()
        ProtokollText = New ToolStripStatusLabel()
        Kopf.SuspendLayout()
        CType(Split, ComponentModel.ISupportInitialize).BeginInit()
        Split.Panel1.SuspendLayout()
        Split.Panel2.SuspendLayout()
        Split.SuspendLayout()
        Menue.SuspendLayout()
        Statusleiste.SuspendLayout()
        SuspendLayout()
        ' 
        ' Kopf
        ' 
        Kopf.GripStyle = ToolStripGripStyle.Hidden
        Kopf.Items.AddRange(New ToolStripItem() {TitelLabel, SchliessenKnopf, AktualisierenKnopf})
        Kopf.Location = New Point(0, 0)
        Kopf.Name = "Kopf"
        Kopf.Size = New Size(800, 25)
        Kopf.TabIndex = 0
        ' 
        ' TitelLabel
        ' 
        TitelLabel.Font = New Font("Segoe UI", 9F, FontStyle.Bold)
        TitelLabel.Name = "TitelLabel"
        TitelLabel.Size = New Size(40, 22)
        TitelLabel.Text = "Ziel"
        ' 
        ' SchliessenKnopf
        ' 
        SchliessenKnopf.Alignment = ToolStripItemAlignment.Right
        SchliessenKnopf.DisplayStyle = ToolStripItemDisplayStyle.Text
        SchliessenKnopf.Name = "SchliessenKnopf"
        SchliessenKnopf.Size = New Size(23, 22)
        SchliessenKnopf.Text = "✕"
        SchliessenKnopf.ToolTipText = "Verbindung schließen"
        ' 
        ' AktualisierenKnopf
        ' 
        AktualisierenKnopf.Alignment = ToolStripItemAlignment.Right
        AktualisierenKnopf.DisplayStyle = ToolStripItemDisplayStyle.Text
        AktualisierenKnopf.Name = "AktualisierenKnopf"
        AktualisierenKnopf.Size = New Size(23, 22)
        AktualisierenKnopf.ToolTipText = "Aktualisieren (F5)"
        ' 
        ' Adresse
        ' 
        Adresse.Dock = DockStyle.Top
        Adresse.Location = New Point(0, 25)
        Adresse.Name = "Adresse"
        Adresse.Size = New Size(800, 23)
        Adresse.TabIndex = 1
        ' 
        ' Split
        ' 
        Split.Dock = DockStyle.Fill
        Split.FixedPanel = FixedPanel.Panel1
        Split.Location = New Point(0, 48)
        Split.Name = "Split"
        ' 
        ' Split.Panel1
        ' 
        Split.Panel1.Controls.Add(Baum)
        ' 
        ' Split.Panel2
        ' 
        Split.Panel2.Controls.Add(Liste)
        Split.Size = New Size(800, 430)
        Split.SplitterDistance = 200
        Split.TabIndex = 2
        ' 
        ' Baum
        ' 
        Baum.AllowDrop = True
        Baum.BorderStyle = BorderStyle.None
        Baum.Dock = DockStyle.Fill
        Baum.HideSelection = False
        Baum.Location = New Point(0, 0)
        Baum.Name = "Baum"
        Baum.Size = New Size(200, 430)
        Baum.TabIndex = 0
        ' 
        ' Liste
        ' 
        Liste.AllowDrop = True
        Liste.BorderStyle = BorderStyle.None
        Liste.Columns.AddRange(New ColumnHeader() {SpalteName, SpalteGroesse, SpalteGeaendert, SpalteRechte, SpalteBesitzer, SpalteTyp})
        Liste.ContextMenuStrip = Menue
        Liste.Dock = DockStyle.Fill
        Liste.FullRowSelect = True
        Liste.HideSelection = False
        Liste.Location = New Point(0, 0)
        Liste.Name = "Liste"
        Liste.Size = New Size(596, 430)
        Liste.TabIndex = 0
        Liste.UseCompatibleStateImageBehavior = False
        Liste.View = View.Details
        ' 
        ' SpalteName
        ' 
        SpalteName.Text = "Name"
        SpalteName.Width = 220
        ' 
        ' SpalteGroesse
        ' 
        SpalteGroesse.Text = "Größe"
        SpalteGroesse.TextAlign = HorizontalAlignment.Right
        SpalteGroesse.Width = 80
        ' 
        ' SpalteGeaendert
        ' 
        SpalteGeaendert.Text = "Geändert"
        SpalteGeaendert.Width = 130
        ' 
        ' SpalteRechte
        ' 
        SpalteRechte.Text = "Rechte"
        SpalteRechte.Width = 80
        ' 
        ' SpalteBesitzer
        ' 
        SpalteBesitzer.Text = "Besitzer"
        SpalteBesitzer.Width = 80
        ' 
        ' SpalteTyp
        ' 
        SpalteTyp.Text = "Typ"
        SpalteTyp.Width = 150
        ' 
        ' Menue
        ' 
        Menue.Items.AddRange(New ToolStripItem() {HochItem, AktualisierenItem, StartItem, Trenner1, HerunterladenItem, HochladenItem, Trenner2, NeuerOrdnerItem, UmbenennenItem, LoeschenItem, RechteItem})
        Menue.Name = "Menue"
        Menue.Size = New Size(200, 214)
        ' 
        ' HochItem
        ' 
        HochItem.Name = "HochItem"
        HochItem.Text = "Hoch"
        ' 
        ' AktualisierenItem
        ' 
        AktualisierenItem.Name = "AktualisierenItem"
        AktualisierenItem.ShortcutKeys = Keys.F5
        AktualisierenItem.Text = "Aktualisieren"
        ' 
        ' StartItem
        ' 
        StartItem.Name = "StartItem"
        StartItem.Text = "Start"
        ' 
        ' Trenner1
        ' 
        Trenner1.Name = "Trenner1"
        ' 
        ' HerunterladenItem
        ' 
        HerunterladenItem.Name = "HerunterladenItem"
        HerunterladenItem.Text = "Herunterladen…"
        ' 
        ' HochladenItem
        ' 
        HochladenItem.Name = "HochladenItem"
        HochladenItem.Text = "Hochladen…"
        ' 
        ' Trenner2
        ' 
        Trenner2.Name = "Trenner2"
        ' 
        ' NeuerOrdnerItem
        ' 
        NeuerOrdnerItem.Name = "NeuerOrdnerItem"
        NeuerOrdnerItem.ShortcutKeys = Keys.F7
        NeuerOrdnerItem.Text = "Neuer Ordner"
        ' 
        ' UmbenennenItem
        ' 
        UmbenennenItem.Name = "UmbenennenItem"
        UmbenennenItem.ShortcutKeys = Keys.F2
        UmbenennenItem.Text = "Umbenennen"
        ' 
        ' LoeschenItem
        ' 
        LoeschenItem.Name = "LoeschenItem"
        LoeschenItem.ShortcutKeys = Keys.Delete
        LoeschenItem.Text = "Löschen"
        ' 
        ' RechteItem
        ' 
        RechteItem.Name = "RechteItem"
        RechteItem.Text = "Rechte ändern…"
        ' 
        ' Transfer
        ' 
        Transfer.Dock = DockStyle.Bottom
        Transfer.Name = "Transfer"
        ' 
        ' Statusleiste
        ' 
        Statusleiste.Items.AddRange(New ToolStripItem() {StatusText, ProtokollText})
        Statusleiste.Location = New Point(0, 478)
        Statusleiste.Name = "Statusleiste"
        Statusleiste.Size = New Size(800, 22)
        Statusleiste.SizingGrip = False
        Statusleiste.TabIndex = 4
        ' 
        ' StatusText
        ' 
        StatusText.Name = "StatusText"
        StatusText.Spring = True
        StatusText.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' ProtokollText
        ' 
        ProtokollText.Name = "ProtokollText"
        ProtokollText.Text = "SFTP"
        ' 
        ' ConnectionPanel
        ' 
        AutoScaleMode = AutoScaleMode.None
        BorderStyle = BorderStyle.FixedSingle
        Controls.Add(Split)
        Controls.Add(Adresse)
        Controls.Add(Kopf)
        Controls.Add(Transfer)
        Controls.Add(Statusleiste)
        Name = "ConnectionPanel"
        Size = New Size(800, 500)
        Kopf.ResumeLayout(False)
        Kopf.PerformLayout()
        Split.Panel1.ResumeLayout(False)
        Split.Panel2.ResumeLayout(False)
        CType(Split, ComponentModel.ISupportInitialize).EndInit()
        Split.ResumeLayout(False)
        Menue.ResumeLayout(False)
        Statusleiste.ResumeLayout(False)
        Statusleiste.PerformLayout()
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents Kopf As ToolStrip
    Friend WithEvents TitelLabel As ToolStripLabel
    Friend WithEvents SchliessenKnopf As ToolStripButton
    Friend WithEvents AktualisierenKnopf As ToolStripButton
    Friend WithEvents Adresse As TextBox
    Friend WithEvents Split As SplitContainer
    Friend WithEvents Baum As TreeView
    Friend WithEvents Liste As ListView
    Friend WithEvents SpalteName As ColumnHeader
    Friend WithEvents SpalteGroesse As ColumnHeader
    Friend WithEvents SpalteGeaendert As ColumnHeader
    Friend WithEvents SpalteRechte As ColumnHeader
    Friend WithEvents SpalteBesitzer As ColumnHeader
    Friend WithEvents SpalteTyp As ColumnHeader
    Friend WithEvents Menue As ContextMenuStrip
    Friend WithEvents HochItem As ToolStripMenuItem
    Friend WithEvents AktualisierenItem As ToolStripMenuItem
    Friend WithEvents StartItem As ToolStripMenuItem
    Friend WithEvents Trenner1 As ToolStripSeparator
    Friend WithEvents HerunterladenItem As ToolStripMenuItem
    Friend WithEvents HochladenItem As ToolStripMenuItem
    Friend WithEvents Trenner2 As ToolStripSeparator
    Friend WithEvents NeuerOrdnerItem As ToolStripMenuItem
    Friend WithEvents UmbenennenItem As ToolStripMenuItem
    Friend WithEvents LoeschenItem As ToolStripMenuItem
    Friend WithEvents RechteItem As ToolStripMenuItem
    Friend WithEvents Transfer As TransferView
    Friend WithEvents Statusleiste As StatusStrip
    Friend WithEvents StatusText As ToolStripStatusLabel
    Friend WithEvents ProtokollText As ToolStripStatusLabel
End Class
