<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ZieleForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ZieleForm))
        Split = New SplitContainer()
        Liste = New ListBox()
        Grid = New PropertyGrid()
        Knoepfe = New FlowLayoutPanel()
        NeuKnopf = New Button()
        KopierenKnopf = New Button()
        LoeschenKnopf = New Button()
        HochKnopf = New Button()
        RunterKnopf = New Button()
        VerknuepfungKnopf = New Button()
        ExportKnopf = New Button()
        ImportKnopf = New Button()
        VerbindenKnopf = New Button()
        SchliessenKnopf = New Button()
        CType(Split, ComponentModel.ISupportInitialize).BeginInit()
        Split.Panel1.SuspendLayout()
        Split.Panel2.SuspendLayout()
        Split.SuspendLayout()
        Knoepfe.SuspendLayout()
        SuspendLayout()
        ' 
        ' Split
        ' 
        Split.Dock = DockStyle.Fill
        Split.FixedPanel = FixedPanel.Panel1
        Split.Location = New Point(0, 0)
        Split.Name = "Split"
        ' 
        ' Split.Panel1
        ' 
        Split.Panel1.Controls.Add(Liste)
        ' 
        ' Split.Panel2
        ' 
        Split.Panel2.Controls.Add(Grid)
        Split.Size = New Size(1008, 521)
        Split.SplitterDistance = 240
        Split.TabIndex = 0
        ' 
        ' Liste
        ' 
        Liste.Dock = DockStyle.Fill
        Liste.IntegralHeight = False
        Liste.Location = New Point(0, 0)
        Liste.Name = "Liste"
        Liste.SelectionMode = SelectionMode.MultiExtended
        Liste.Size = New Size(240, 521)
        Liste.TabIndex = 0
        ' 
        ' Grid
        ' 
        Grid.BackColor = SystemColors.Control
        Grid.Dock = DockStyle.Fill
        Grid.Location = New Point(0, 0)
        Grid.Name = "Grid"
        Grid.PropertySort = PropertySort.Categorized
        Grid.Size = New Size(764, 521)
        Grid.TabIndex = 0
        Grid.ToolbarVisible = False
        ' 
        ' Knoepfe
        ' 
        Knoepfe.AutoSize = True
        Knoepfe.Controls.Add(NeuKnopf)
        Knoepfe.Controls.Add(KopierenKnopf)
        Knoepfe.Controls.Add(LoeschenKnopf)
        Knoepfe.Controls.Add(HochKnopf)
        Knoepfe.Controls.Add(RunterKnopf)
        Knoepfe.Controls.Add(VerknuepfungKnopf)
        Knoepfe.Controls.Add(ExportKnopf)
        Knoepfe.Controls.Add(ImportKnopf)
        Knoepfe.Controls.Add(VerbindenKnopf)
        Knoepfe.Controls.Add(SchliessenKnopf)
        Knoepfe.Dock = DockStyle.Bottom
        Knoepfe.Location = New Point(0, 521)
        Knoepfe.Name = "Knoepfe"
        Knoepfe.Padding = New Padding(4)
        Knoepfe.Size = New Size(1008, 39)
        Knoepfe.TabIndex = 1
        ' 
        ' NeuKnopf
        ' 
        NeuKnopf.AutoSize = True
        NeuKnopf.Location = New Point(7, 7)
        NeuKnopf.Name = "NeuKnopf"
        NeuKnopf.Size = New Size(75, 25)
        NeuKnopf.TabIndex = 0
        NeuKnopf.Text = "Neu"
        ' 
        ' KopierenKnopf
        ' 
        KopierenKnopf.AutoSize = True
        KopierenKnopf.Location = New Point(88, 7)
        KopierenKnopf.Name = "KopierenKnopf"
        KopierenKnopf.Size = New Size(75, 25)
        KopierenKnopf.TabIndex = 1
        KopierenKnopf.Text = "Kopieren"
        ' 
        ' LoeschenKnopf
        ' 
        LoeschenKnopf.AutoSize = True
        LoeschenKnopf.Location = New Point(169, 7)
        LoeschenKnopf.Name = "LoeschenKnopf"
        LoeschenKnopf.Size = New Size(75, 25)
        LoeschenKnopf.TabIndex = 2
        LoeschenKnopf.Text = "Löschen"
        ' 
        ' HochKnopf
        ' 
        HochKnopf.AutoSize = True
        HochKnopf.Location = New Point(250, 7)
        HochKnopf.Name = "HochKnopf"
        HochKnopf.Size = New Size(75, 25)
        HochKnopf.TabIndex = 3
        HochKnopf.Text = "▲"
        ' 
        ' RunterKnopf
        ' 
        RunterKnopf.AutoSize = True
        RunterKnopf.Location = New Point(331, 7)
        RunterKnopf.Name = "RunterKnopf"
        RunterKnopf.Size = New Size(75, 25)
        RunterKnopf.TabIndex = 4
        RunterKnopf.Text = "▼"
        ' 
        ' VerknuepfungKnopf
        ' 
        VerknuepfungKnopf.AutoSize = True
        VerknuepfungKnopf.Location = New Point(412, 7)
        VerknuepfungKnopf.Name = "VerknuepfungKnopf"
        VerknuepfungKnopf.Size = New Size(133, 25)
        VerknuepfungKnopf.TabIndex = 5
        VerknuepfungKnopf.Text = "Desktop-Verknüpfung"
        ' 
        ' ExportKnopf
        ' 
        ExportKnopf.AutoSize = True
        ExportKnopf.Location = New Point(551, 7)
        ExportKnopf.Name = "ExportKnopf"
        ExportKnopf.Size = New Size(88, 25)
        ExportKnopf.TabIndex = 8
        ExportKnopf.Text = "Exportieren …"
        ' 
        ' ImportKnopf
        ' 
        ImportKnopf.AutoSize = True
        ImportKnopf.Location = New Point(645, 7)
        ImportKnopf.Name = "ImportKnopf"
        ImportKnopf.Size = New Size(91, 25)
        ImportKnopf.TabIndex = 9
        ImportKnopf.Text = "Importieren …"
        ' 
        ' VerbindenKnopf
        ' 
        VerbindenKnopf.AutoSize = True
        VerbindenKnopf.Location = New Point(742, 7)
        VerbindenKnopf.Name = "VerbindenKnopf"
        VerbindenKnopf.Size = New Size(75, 25)
        VerbindenKnopf.TabIndex = 6
        VerbindenKnopf.Text = "Verbinden"
        ' 
        ' SchliessenKnopf
        ' 
        SchliessenKnopf.AutoSize = True
        SchliessenKnopf.Location = New Point(823, 7)
        SchliessenKnopf.Name = "SchliessenKnopf"
        SchliessenKnopf.Size = New Size(75, 25)
        SchliessenKnopf.TabIndex = 7
        SchliessenKnopf.Text = "Schließen"
        ' 
        ' ZieleForm
        ' 
        AutoScaleDimensions = New SizeF(96F, 96F)
        AutoScaleMode = AutoScaleMode.Dpi
        ClientSize = New Size(1008, 560)
        Controls.Add(Split)
        Controls.Add(Knoepfe)
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        MinimizeBox = False
        MinimumSize = New Size(800, 400)
        Name = "ZieleForm"
        ShowIcon = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Text = "Ziele verwalten (Änderungen werden automatisch gespeichert)"
        Split.Panel1.ResumeLayout(False)
        Split.Panel2.ResumeLayout(False)
        CType(Split, ComponentModel.ISupportInitialize).EndInit()
        Split.ResumeLayout(False)
        Knoepfe.ResumeLayout(False)
        Knoepfe.PerformLayout()
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents Split As SplitContainer
    Friend WithEvents Liste As ListBox
    Friend WithEvents Grid As PropertyGrid
    Friend WithEvents Knoepfe As FlowLayoutPanel
    Friend WithEvents NeuKnopf As Button
    Friend WithEvents KopierenKnopf As Button
    Friend WithEvents LoeschenKnopf As Button
    Friend WithEvents HochKnopf As Button
    Friend WithEvents RunterKnopf As Button
    Friend WithEvents VerknuepfungKnopf As Button
    Friend WithEvents ExportKnopf As Button
    Friend WithEvents ImportKnopf As Button
    Friend WithEvents VerbindenKnopf As Button
    Friend WithEvents SchliessenKnopf As Button
End Class
