<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        Kopf = New Panel()
        Schnell = New ToolStrip()
        Leiste = New ToolStrip()
        VerbindenMenue = New ToolStripDropDownButton()
        ZieleKnopf = New ToolStripButton()
        EinstellungenKnopf = New ToolStripButton()
        HilfeMenue = New ToolStripDropDownButton()
        HilfeKnopf = New ToolStripMenuItem()
        UpdateKnopf = New ToolStripMenuItem()
        UeberKnopf = New ToolStripMenuItem()
        LogoRahmen = New Panel()
        Logo = New PictureBox()
        StartPanel = New TableLayoutPanel()
        StartLabel = New Label()
        ZielListe = New ListBox()
        StartKnoepfe = New FlowLayoutPanel()
        OeffnenKnopf = New Button()
        VerwaltenKnopf = New Button()
        Tabs = New TabControl()
        Raster = New TableLayoutPanel()
        FortschrittTimer = New Timer(components)
        Trennlinie = New Panel()
        Kopf.SuspendLayout()
        Leiste.SuspendLayout()
        LogoRahmen.SuspendLayout()
        CType(Logo, ComponentModel.ISupportInitialize).BeginInit()
        StartPanel.SuspendLayout()
        StartKnoepfe.SuspendLayout()
        SuspendLayout()
        ' 
        ' Kopf
        ' 
        Kopf.BackColor = Color.White
        Kopf.Controls.Add(Schnell)
        Kopf.Controls.Add(Leiste)
        Kopf.Controls.Add(LogoRahmen)
        Kopf.Dock = DockStyle.Top
        Kopf.Location = New Point(0, 0)
        Kopf.Name = "Kopf"
        Kopf.Padding = New Padding(0, 0, 20, 0)
        Kopf.Size = New Size(1008, 80)
        Kopf.TabIndex = 0
        ' 
        ' Schnell
        ' 
        Schnell.BackColor = Color.White
        Schnell.GripStyle = ToolStripGripStyle.Hidden
        Schnell.ImageScalingSize = New Size(20, 20)
        Schnell.Location = New Point(0, 34)
        Schnell.Name = "Schnell"
        Schnell.Padding = New Padding(12, 2, 0, 4)
        Schnell.Size = New Size(770, 25)
        Schnell.TabIndex = 1
        ' 
        ' Leiste
        ' 
        Leiste.BackColor = Color.White
        Leiste.GripStyle = ToolStripGripStyle.Hidden
        Leiste.ImageScalingSize = New Size(20, 20)
        Leiste.Items.AddRange(New ToolStripItem() {VerbindenMenue, ZieleKnopf, EinstellungenKnopf, HilfeMenue})
        Leiste.Location = New Point(0, 0)
        Leiste.Name = "Leiste"
        Leiste.Padding = New Padding(12, 4, 0, 4)
        Leiste.Size = New Size(770, 34)
        Leiste.TabIndex = 0
        ' 
        ' VerbindenMenue
        ' 
        VerbindenMenue.Margin = New Padding(0, 1, 10, 2)
        VerbindenMenue.Name = "VerbindenMenue"
        VerbindenMenue.Padding = New Padding(4, 2, 4, 2)
        VerbindenMenue.Size = New Size(137, 23)
        VerbindenMenue.Text = "Mit Server verbinden"
        ' 
        ' ZieleKnopf
        ' 
        ZieleKnopf.Margin = New Padding(0, 1, 10, 2)
        ZieleKnopf.Name = "ZieleKnopf"
        ZieleKnopf.Padding = New Padding(4, 2, 4, 2)
        ZieleKnopf.Size = New Size(110, 23)
        ZieleKnopf.Text = "Ziele verwalten …"
        ' 
        ' EinstellungenKnopf
        ' 
        EinstellungenKnopf.Margin = New Padding(0, 1, 10, 2)
        EinstellungenKnopf.Name = "EinstellungenKnopf"
        EinstellungenKnopf.Padding = New Padding(4, 2, 4, 2)
        EinstellungenKnopf.Size = New Size(102, 23)
        EinstellungenKnopf.Text = "Einstellungen …"
        ' 
        ' HilfeMenue
        ' 
        HilfeMenue.DropDownItems.AddRange(New ToolStripItem() {HilfeKnopf, UpdateKnopf, UeberKnopf})
        HilfeMenue.Margin = New Padding(0, 1, 10, 2)
        HilfeMenue.Name = "HilfeMenue"
        HilfeMenue.Padding = New Padding(4, 2, 4, 2)
        HilfeMenue.Size = New Size(33, 23)
        HilfeMenue.Text = "?"
        ' 
        ' HilfeKnopf
        ' 
        HilfeKnopf.Name = "HilfeKnopf"
        HilfeKnopf.ShortcutKeys = Keys.F1
        HilfeKnopf.Size = New Size(196, 22)
        HilfeKnopf.Text = "Hilfe"
        ' 
        ' UpdateKnopf
        ' 
        UpdateKnopf.Name = "UpdateKnopf"
        UpdateKnopf.Size = New Size(196, 22)
        UpdateKnopf.Text = "Nach Update suchen …"
        ' 
        ' UeberKnopf
        ' 
        UeberKnopf.Name = "UeberKnopf"
        UeberKnopf.Size = New Size(196, 22)
        UeberKnopf.Text = "Über AlviTra …"
        ' 
        ' LogoRahmen
        ' 
        LogoRahmen.Controls.Add(Logo)
        LogoRahmen.Dock = DockStyle.Right
        LogoRahmen.Location = New Point(770, 0)
        LogoRahmen.Name = "LogoRahmen"
        LogoRahmen.Padding = New Padding(20, 0, 0, 0)
        LogoRahmen.Size = New Size(218, 80)
        LogoRahmen.TabIndex = 3
        ' 
        ' Logo
        ' 
        Logo.BackColor = Color.White
        Logo.Dock = DockStyle.Right
        Logo.Image = My.Resources.Resources.TalroVo_Logo_Klein
        Logo.Location = New Point(20, 0)
        Logo.Name = "Logo"
        Logo.Padding = New Padding(0, 6, 10, 6)
        Logo.Size = New Size(198, 80)
        Logo.SizeMode = PictureBoxSizeMode.Zoom
        Logo.TabIndex = 3
        Logo.TabStop = False
        ' 
        ' StartPanel
        ' 
        StartPanel.ColumnCount = 1
        StartPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        StartPanel.Controls.Add(StartLabel, 0, 0)
        StartPanel.Controls.Add(ZielListe, 0, 1)
        StartPanel.Controls.Add(StartKnoepfe, 0, 2)
        StartPanel.Dock = DockStyle.Fill
        StartPanel.Location = New Point(0, 80)
        StartPanel.Name = "StartPanel"
        StartPanel.Padding = New Padding(20)
        StartPanel.RowCount = 3
        StartPanel.RowStyles.Add(New RowStyle())
        StartPanel.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        StartPanel.RowStyles.Add(New RowStyle())
        StartPanel.Size = New Size(1008, 649)
        StartPanel.TabIndex = 2
        ' 
        ' StartLabel
        ' 
        StartLabel.AutoSize = True
        StartLabel.Location = New Point(23, 20)
        StartLabel.Name = "StartLabel"
        StartLabel.Padding = New Padding(0, 0, 0, 6)
        StartLabel.Size = New Size(261, 21)
        StartLabel.TabIndex = 0
        StartLabel.Text = "Verbindung öffnen (Doppelklick oder »Öffnen«):"
        ' 
        ' ZielListe
        ' 
        ZielListe.Dock = DockStyle.Fill
        ZielListe.IntegralHeight = False
        ZielListe.Location = New Point(23, 44)
        ZielListe.Name = "ZielListe"
        ZielListe.Size = New Size(962, 540)
        ZielListe.TabIndex = 1
        ' 
        ' StartKnoepfe
        ' 
        StartKnoepfe.AutoSize = True
        StartKnoepfe.Controls.Add(OeffnenKnopf)
        StartKnoepfe.Controls.Add(VerwaltenKnopf)
        StartKnoepfe.Dock = DockStyle.Fill
        StartKnoepfe.Location = New Point(23, 590)
        StartKnoepfe.Name = "StartKnoepfe"
        StartKnoepfe.Size = New Size(962, 36)
        StartKnoepfe.TabIndex = 2
        ' 
        ' OeffnenKnopf
        ' 
        OeffnenKnopf.AutoSize = True
        OeffnenKnopf.Location = New Point(3, 3)
        OeffnenKnopf.Name = "OeffnenKnopf"
        OeffnenKnopf.Size = New Size(75, 30)
        OeffnenKnopf.TabIndex = 0
        OeffnenKnopf.Text = "Öffnen"
        ' 
        ' VerwaltenKnopf
        ' 
        VerwaltenKnopf.AutoSize = True
        VerwaltenKnopf.Location = New Point(84, 3)
        VerwaltenKnopf.Name = "VerwaltenKnopf"
        VerwaltenKnopf.Size = New Size(131, 30)
        VerwaltenKnopf.TabIndex = 1
        VerwaltenKnopf.Text = "Ziele verwalten…"
        ' 
        ' Tabs
        ' 
        Tabs.Dock = DockStyle.Fill
        Tabs.Location = New Point(0, 80)
        Tabs.Name = "Tabs"
        Tabs.SelectedIndex = 0
        Tabs.Size = New Size(1008, 649)
        Tabs.TabIndex = 3
        Tabs.Visible = False
        ' 
        ' Raster
        ' 
        Raster.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 1200F))
        Raster.Dock = DockStyle.Fill
        Raster.Location = New Point(0, 80)
        Raster.Name = "Raster"
        Raster.RowCount = 1
        Raster.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        Raster.Size = New Size(1008, 649)
        Raster.TabIndex = 4
        Raster.Visible = False
        ' 
        ' FortschrittTimer
        ' 
        FortschrittTimer.Enabled = True
        FortschrittTimer.Interval = 500
        ' 
        ' Trennlinie
        ' 
        Trennlinie.BackColor = SystemColors.ActiveCaption
        Trennlinie.Dock = DockStyle.Top
        Trennlinie.Location = New Point(0, 80)
        Trennlinie.Name = "Trennlinie"
        Trennlinie.Size = New Size(1008, 1)
        Trennlinie.TabIndex = 5
        ' 
        ' MainForm
        ' 
        AutoScaleDimensions = New SizeF(96F, 96F)
        AutoScaleMode = AutoScaleMode.Dpi
        BackColor = Color.White
        ClientSize = New Size(1008, 729)
        Controls.Add(Trennlinie)
        Controls.Add(Tabs)
        Controls.Add(Raster)
        Controls.Add(StartPanel)
        Controls.Add(Kopf)
        MinimumSize = New Size(800, 600)
        Name = "MainForm"
        StartPosition = FormStartPosition.CenterScreen
        Text = "AlviTra v251126.0 ©2026 Muster GmbH - Max Mustermann"
        Kopf.ResumeLayout(False)
        Kopf.PerformLayout()
        Leiste.ResumeLayout(False)
        Leiste.PerformLayout()
        LogoRahmen.ResumeLayout(False)
        CType(Logo, ComponentModel.ISupportInitialize).EndInit()
        StartPanel.ResumeLayout(False)
        StartPanel.PerformLayout()
        StartKnoepfe.ResumeLayout(False)
        StartKnoepfe.PerformLayout()
        ResumeLayout(False)
    End Sub
    Friend WithEvents Kopf As Panel
    Friend WithEvents Leiste As ToolStrip
    Friend WithEvents VerbindenMenue As ToolStripDropDownButton
    Friend WithEvents ZieleKnopf As ToolStripButton
    Friend WithEvents EinstellungenKnopf As ToolStripButton
    Friend WithEvents HilfeMenue As ToolStripDropDownButton
    Friend WithEvents HilfeKnopf As ToolStripMenuItem
    Friend WithEvents UpdateKnopf As ToolStripMenuItem
    Friend WithEvents UeberKnopf As ToolStripMenuItem
    Friend WithEvents Schnell As ToolStrip
    Friend WithEvents StartPanel As TableLayoutPanel
    Friend WithEvents StartLabel As Label
    Friend WithEvents ZielListe As ListBox
    Friend WithEvents StartKnoepfe As FlowLayoutPanel
    Friend WithEvents OeffnenKnopf As Button
    Friend WithEvents VerwaltenKnopf As Button
    Friend WithEvents Tabs As TabControl
    Friend WithEvents Raster As TableLayoutPanel
    Friend WithEvents FortschrittTimer As Timer
    Friend WithEvents LogoRahmen As Panel
    Friend WithEvents Logo As PictureBox
    Friend WithEvents Trennlinie As Panel

End Class
