<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class RechteForm
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RechteForm))
        Raster = New TableLayoutPanel()
        LesenLabel = New Label()
        SchreibenLabel = New Label()
        AusfuehrenLabel = New Label()
        BesitzerLabel = New Label()
        GruppeLabel = New Label()
        AndereLabel = New Label()
        BesitzerR = New CheckBox()
        BesitzerW = New CheckBox()
        BesitzerX = New CheckBox()
        GruppeR = New CheckBox()
        GruppeW = New CheckBox()
        GruppeX = New CheckBox()
        AndereR = New CheckBox()
        AndereW = New CheckBox()
        AndereX = New CheckBox()
        Knoepfe = New FlowLayoutPanel()
        AbbrechenKnopf = New Button()
        OkKnopf = New Button()
        Raster.SuspendLayout()
        Knoepfe.SuspendLayout()
        SuspendLayout()
        ' 
        ' Raster
        ' 
        Raster.AutoSize = true
        Raster.BackColor = Color.White
        Raster.ColumnCount = 4
        Raster.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 34F))
        Raster.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 22F))
        Raster.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 22F))
        Raster.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 22F))
        Raster.Controls.Add(LesenLabel, 1, 0)
        Raster.Controls.Add(SchreibenLabel, 2, 0)
        Raster.Controls.Add(AusfuehrenLabel, 3, 0)
        Raster.Controls.Add(BesitzerLabel, 0, 1)
        Raster.Controls.Add(GruppeLabel, 0, 2)
        Raster.Controls.Add(AndereLabel, 0, 3)
        Raster.Controls.Add(BesitzerR, 1, 1)
        Raster.Controls.Add(BesitzerW, 2, 1)
        Raster.Controls.Add(BesitzerX, 3, 1)
        Raster.Controls.Add(GruppeR, 1, 2)
        Raster.Controls.Add(GruppeW, 2, 2)
        Raster.Controls.Add(GruppeX, 3, 2)
        Raster.Controls.Add(AndereR, 1, 3)
        Raster.Controls.Add(AndereW, 2, 3)
        Raster.Controls.Add(AndereX, 3, 3)
        Raster.Dock = DockStyle.Top
        Raster.Location = New Point(0, 0)
        Raster.Name = "Raster"
        Raster.Padding = New Padding(10)
        Raster.RowCount = 4
        Raster.RowStyles.Add(New RowStyle(SizeType.Percent, 34F))
        Raster.RowStyles.Add(New RowStyle(SizeType.Percent, 22F))
        Raster.RowStyles.Add(New RowStyle(SizeType.Percent, 22F))
        Raster.RowStyles.Add(New RowStyle(SizeType.Percent, 22F))
        Raster.Size = New Size(360, 111)
        Raster.TabIndex = 0
        ' 
        ' LesenLabel
        ' 
        LesenLabel.AutoSize = true
        LesenLabel.Location = New Point(128, 10)
        LesenLabel.Name = "LesenLabel"
        LesenLabel.Size = New Size(37, 15)
        LesenLabel.TabIndex = 0
        LesenLabel.Text = "Lesen"
        ' 
        ' SchreibenLabel
        ' 
        SchreibenLabel.AutoSize = true
        SchreibenLabel.Location = New Point(202, 10)
        SchreibenLabel.Name = "SchreibenLabel"
        SchreibenLabel.Size = New Size(59, 15)
        SchreibenLabel.TabIndex = 1
        SchreibenLabel.Text = "Schreiben"
        ' 
        ' AusfuehrenLabel
        ' 
        AusfuehrenLabel.AutoSize = true
        AusfuehrenLabel.Location = New Point(276, 10)
        AusfuehrenLabel.Name = "AusfuehrenLabel"
        AusfuehrenLabel.Size = New Size(62, 15)
        AusfuehrenLabel.TabIndex = 2
        AusfuehrenLabel.Text = "Ausführen"
        ' 
        ' BesitzerLabel
        ' 
        BesitzerLabel.Anchor = AnchorStyles.Left
        BesitzerLabel.AutoSize = true
        BesitzerLabel.Location = New Point(13, 42)
        BesitzerLabel.Name = "BesitzerLabel"
        BesitzerLabel.Size = New Size(47, 15)
        BesitzerLabel.TabIndex = 3
        BesitzerLabel.Text = "Besitzer"
        ' 
        ' GruppeLabel
        ' 
        GruppeLabel.Anchor = AnchorStyles.Left
        GruppeLabel.AutoSize = true
        GruppeLabel.Location = New Point(13, 62)
        GruppeLabel.Name = "GruppeLabel"
        GruppeLabel.Size = New Size(46, 15)
        GruppeLabel.TabIndex = 4
        GruppeLabel.Text = "Gruppe"
        ' 
        ' AndereLabel
        ' 
        AndereLabel.Anchor = AnchorStyles.Left
        AndereLabel.AutoSize = true
        AndereLabel.Location = New Point(13, 83)
        AndereLabel.Name = "AndereLabel"
        AndereLabel.Size = New Size(45, 15)
        AndereLabel.TabIndex = 5
        AndereLabel.Text = "Andere"
        ' 
        ' BesitzerR
        ' 
        BesitzerR.AutoSize = true
        BesitzerR.Location = New Point(128, 43)
        BesitzerR.Name = "BesitzerR"
        BesitzerR.Size = New Size(15, 14)
        BesitzerR.TabIndex = 6
        ' 
        ' BesitzerW
        ' 
        BesitzerW.AutoSize = true
        BesitzerW.Location = New Point(202, 43)
        BesitzerW.Name = "BesitzerW"
        BesitzerW.Size = New Size(15, 14)
        BesitzerW.TabIndex = 7
        ' 
        ' BesitzerX
        ' 
        BesitzerX.AutoSize = true
        BesitzerX.Location = New Point(276, 43)
        BesitzerX.Name = "BesitzerX"
        BesitzerX.Size = New Size(15, 14)
        BesitzerX.TabIndex = 8
        ' 
        ' GruppeR
        ' 
        GruppeR.AutoSize = true
        GruppeR.Location = New Point(128, 63)
        GruppeR.Name = "GruppeR"
        GruppeR.Size = New Size(15, 14)
        GruppeR.TabIndex = 9
        ' 
        ' GruppeW
        ' 
        GruppeW.AutoSize = true
        GruppeW.Location = New Point(202, 63)
        GruppeW.Name = "GruppeW"
        GruppeW.Size = New Size(15, 14)
        GruppeW.TabIndex = 10
        ' 
        ' GruppeX
        ' 
        GruppeX.AutoSize = true
        GruppeX.Location = New Point(276, 63)
        GruppeX.Name = "GruppeX"
        GruppeX.Size = New Size(15, 14)
        GruppeX.TabIndex = 11
        ' 
        ' AndereR
        ' 
        AndereR.AutoSize = true
        AndereR.Location = New Point(128, 83)
        AndereR.Name = "AndereR"
        AndereR.Size = New Size(15, 14)
        AndereR.TabIndex = 12
        ' 
        ' AndereW
        ' 
        AndereW.AutoSize = true
        AndereW.Location = New Point(202, 83)
        AndereW.Name = "AndereW"
        AndereW.Size = New Size(15, 14)
        AndereW.TabIndex = 13
        ' 
        ' AndereX
        ' 
        AndereX.AutoSize = true
        AndereX.Location = New Point(276, 83)
        AndereX.Name = "AndereX"
        AndereX.Size = New Size(15, 14)
        AndereX.TabIndex = 14
        ' 
        ' Knoepfe
        ' 
        Knoepfe.AutoSize = true
        Knoepfe.Controls.Add(AbbrechenKnopf)
        Knoepfe.Controls.Add(OkKnopf)
        Knoepfe.Dock = DockStyle.Bottom
        Knoepfe.FlowDirection = FlowDirection.RightToLeft
        Knoepfe.Location = New Point(0, 111)
        Knoepfe.Name = "Knoepfe"
        Knoepfe.Padding = New Padding(4)
        Knoepfe.Size = New Size(360, 39)
        Knoepfe.TabIndex = 1
        ' 
        ' AbbrechenKnopf
        ' 
        AbbrechenKnopf.AutoSize = true
        AbbrechenKnopf.DialogResult = DialogResult.Cancel
        AbbrechenKnopf.Location = New Point(274, 7)
        AbbrechenKnopf.Name = "AbbrechenKnopf"
        AbbrechenKnopf.Size = New Size(75, 25)
        AbbrechenKnopf.TabIndex = 1
        AbbrechenKnopf.Text = "Abbrechen"
        ' 
        ' OkKnopf
        ' 
        OkKnopf.AutoSize = true
        OkKnopf.DialogResult = DialogResult.OK
        OkKnopf.Location = New Point(193, 7)
        OkKnopf.Name = "OkKnopf"
        OkKnopf.Size = New Size(75, 25)
        OkKnopf.TabIndex = 0
        OkKnopf.Text = "OK"
        ' 
        ' RechteForm
        ' 
        AcceptButton = OkKnopf
        AutoScaleDimensions = New SizeF(96F, 96F)
        AutoScaleMode = AutoScaleMode.Dpi
        CancelButton = AbbrechenKnopf
        ClientSize = New Size(360, 150)
        Controls.Add(Raster)
        Controls.Add(Knoepfe)
        FormBorderStyle = FormBorderStyle.FixedSingle
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        MaximizeBox = False
        MinimizeBox = False
        Name = "RechteForm"
        ShowIcon = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Text = "Rechte"
        Raster.ResumeLayout(false)
        Raster.PerformLayout()
        Knoepfe.ResumeLayout(false)
        Knoepfe.PerformLayout()
        ResumeLayout(false)
        PerformLayout()
    End Sub

    Friend WithEvents Raster As TableLayoutPanel
    Friend WithEvents LesenLabel As Label
    Friend WithEvents SchreibenLabel As Label
    Friend WithEvents AusfuehrenLabel As Label
    Friend WithEvents BesitzerLabel As Label
    Friend WithEvents GruppeLabel As Label
    Friend WithEvents AndereLabel As Label
    Friend WithEvents BesitzerR As CheckBox
    Friend WithEvents BesitzerW As CheckBox
    Friend WithEvents BesitzerX As CheckBox
    Friend WithEvents GruppeR As CheckBox
    Friend WithEvents GruppeW As CheckBox
    Friend WithEvents GruppeX As CheckBox
    Friend WithEvents AndereR As CheckBox
    Friend WithEvents AndereW As CheckBox
    Friend WithEvents AndereX As CheckBox
    Friend WithEvents Knoepfe As FlowLayoutPanel
    Friend WithEvents AbbrechenKnopf As Button
    Friend WithEvents OkKnopf As Button
End Class
