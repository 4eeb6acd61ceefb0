' Stand-in for the TaskDialog types of Windows Forms (.NET 5 and later), which Mono's Windows Forms
' lacks: a plain modal dialog with caption, heading, text, verification check box and one button per
' page button. Only the members that Dialoge.vb uses.

Public Enum TaskDialogStartupLocation
    CenterScreen
    CenterOwner
End Enum

Public Class TaskDialogIcon
    Public Shared ReadOnly Warning As New TaskDialogIcon(SystemIcons.Warning)
    ''' <summary>
    ''' ShieldBlueBar shows the plain information icon in this stub, with no coloured bar, unlike
    ''' Windows Forms, which shows a shield on a blue bar.
    ''' </summary>
    Public Shared ReadOnly ShieldBlueBar As New TaskDialogIcon(SystemIcons.Information)
    Public Shared ReadOnly ShieldWarningYellowBar As New TaskDialogIcon(SystemIcons.Warning)
    Friend ReadOnly Bild As Icon
    Private Sub New(bild As Icon)
        Me.Bild = bild
    End Sub
End Class

Public Class TaskDialogVerificationCheckBox
    Public Property Text As String
    Public Property Checked As Boolean
    Public Sub New(text As String, checked As Boolean)
        Me.Text = text
        Me.Checked = checked
    End Sub
End Class

Public Class TaskDialogButton
    Public Property Text As String
    Public Property Tag As Object
    ''' <summary>
    ''' enabled and allowCloseDialog are ignored in this stub: every button is enabled and closes
    ''' the dialog, unlike Windows Forms, which keeps both settings.
    ''' </summary>
    Public Sub New(text As String, Optional enabled As Boolean = True, Optional allowCloseDialog As Boolean = True)
        Me.Text = text
    End Sub
    ''' <summary>A new button on every call, as in Windows Forms.</summary>
    Public Shared ReadOnly Property Yes As TaskDialogButton
        Get
            ' The text is fixed and German in this stub, while Windows Forms takes a standard
            ' button's text from the system.
            Return New TaskDialogButton("Ja")
        End Get
    End Property
    Public Shared ReadOnly Property No As TaskDialogButton
        Get
            Return New TaskDialogButton("Nein")
        End Get
    End Property
End Class

Public Class TaskDialogButtonCollection
    Inherits ObjectModel.Collection(Of TaskDialogButton)
End Class

Public Class TaskDialogPage
    Public Property Caption As String = ""
    Public Property Heading As String = ""
    Public Property Text As String = ""
    Public Property Icon As TaskDialogIcon
    Public Property Verification As TaskDialogVerificationCheckBox
    Public Property Buttons As New TaskDialogButtonCollection
End Class

Public Class TaskDialog

    ''' <summary>Returns the clicked button; closing the window returns a button outside the page.</summary>
    Public Shared Function ShowDialog(owner As IWin32Window, page As TaskDialogPage, Optional startupLocation As TaskDialogStartupLocation = TaskDialogStartupLocation.CenterOwner) As TaskDialogButton
        Dim ergebnis As New TaskDialogButton("Abbrechen")
        Using f As New Form With {.Text = page.Caption, .FormBorderStyle = FormBorderStyle.FixedDialog, .MaximizeBox = False, .MinimizeBox = False,
                                  .ShowInTaskbar = False, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink,
                                  .StartPosition = If(startupLocation = TaskDialogStartupLocation.CenterOwner, FormStartPosition.CenterParent, FormStartPosition.CenterScreen)}
            Dim raster As New TableLayoutPanel With {.AutoSize = True, .ColumnCount = 2, .Padding = New Padding(12), .Dock = DockStyle.Fill}
            If page.Icon IsNot Nothing Then raster.Controls.Add(New PictureBox With {.Image = page.Icon.Bild.ToBitmap(), .SizeMode = PictureBoxSizeMode.AutoSize}, 0, 0)
            raster.Controls.Add(New Label With {.Text = page.Heading, .AutoSize = True, .MaximumSize = New Size(520, 0), .Font = New Font(f.Font.FontFamily, 11, FontStyle.Bold)}, 1, 0)
            raster.Controls.Add(New Label With {.Text = page.Text, .AutoSize = True, .MaximumSize = New Size(520, 0), .Padding = New Padding(0, 8, 0, 8)}, 1, 1)
            Dim pruefen As CheckBox = Nothing
            If page.Verification IsNot Nothing Then
                pruefen = New CheckBox With {.Text = page.Verification.Text, .Checked = page.Verification.Checked, .AutoSize = True}
                raster.Controls.Add(pruefen, 1, 2)
            End If
            Dim knoepfe As New FlowLayoutPanel With {.AutoSize = True, .Dock = DockStyle.Right}
            For Each b In page.Buttons
                Dim knopf As New Button With {.Text = b.Text, .AutoSize = True}
                AddHandler knopf.Click, Sub()
                                            ergebnis = b
                                            f.DialogResult = DialogResult.OK
                                        End Sub
                knoepfe.Controls.Add(knopf)
            Next
            raster.Controls.Add(knoepfe, 1, 3)
            f.Controls.Add(raster)
            f.ShowDialog(owner)
            If pruefen IsNot Nothing Then page.Verification.Checked = pruefen.Checked
        End Using
        Return ergebnis
    End Function

End Class
