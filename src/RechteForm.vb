''' <summary>
''' Shows a modal dialog with nine permission check boxes preset from a text, and returns the ticked
''' boxes as a three-digit number.
''' </summary>
Public Class RechteForm

    ''' <summary>Zeigt die Form an und liefert die neuen Rechte als Zahl, oder Nothing bei Abbruch.</summary>
    Public Shared Function Fragen(owner As IWin32Window, titel As String, aktuell As String) As Integer?
        Using f As New RechteForm()
            Dim kaesten = {f.BesitzerR, f.BesitzerW, f.BesitzerX, f.GruppeR, f.GruppeW, f.GruppeX, f.AndereR, f.AndereW, f.AndereX}
            ' Nothing becomes an empty string, so all nine boxes start unticked; short texts are
            ' padded with leading dashes.
            Dim s = (aktuell & "").PadLeft(9, "-"c)
            s = s.Substring(s.Length - 9)
            For i = 0 To 8
                ' Any character other than a dash ticks its box.
                kaesten(i).Checked = s(i) <> "-"c
            Next
            f.Text = $"Rechte – {titel}"
            If f.ShowDialog(owner) <> DialogResult.OK Then
                Return Nothing
            Else
                ' Each group of three boxes adds 4, 2 and 1: rwxr-x--- gives "750", which becomes
                ' 750.
                Return CInt(String.Concat(Enumerable.Range(0, 3).Select(Function(z) (If(kaesten(z * 3).Checked, 4, 0) + If(kaesten(z * 3 + 1).Checked, 2, 0) + If(kaesten(z * 3 + 2).Checked, 1, 0)).ToString())))
            End If
        End Using
    End Function

    Private Sub Raster_Paint(sender As Object, e As PaintEventArgs) Handles Raster.Paint

    End Sub
End Class
