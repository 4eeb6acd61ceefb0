<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EinstellungenForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EinstellungenForm))
        Grid = New PropertyGrid()
        SuspendLayout()
        ' 
        ' Grid
        ' 
        Grid.BackColor = SystemColors.Control
        Grid.Dock = DockStyle.Fill
        Grid.Location = New Point(0, 0)
        Grid.Name = "Grid"
        Grid.PropertySort = PropertySort.Categorized
        Grid.Size = New Size(784, 261)
        Grid.TabIndex = 0
        Grid.ToolbarVisible = False
        ' 
        ' EinstellungenForm
        ' 
        AutoScaleDimensions = New SizeF(96F, 96F)
        AutoScaleMode = AutoScaleMode.Dpi
        ClientSize = New Size(784, 261)
        Controls.Add(Grid)
        FormBorderStyle = FormBorderStyle.FixedSingle
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        MaximizeBox = False
        MinimizeBox = False
        MinimumSize = New Size(800, 300)
        Name = "EinstellungenForm"
        ShowIcon = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Text = "Einstellungen"
        ResumeLayout(False)
    End Sub

    Friend WithEvents Grid As PropertyGrid
End Class
