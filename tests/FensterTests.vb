''' <summary>The windows of the program, driven as a person would through their controls.</summary>
<Collection("Fenster")>
Public Class FensterTests

    ''' <summary>
    ''' Returns the names in the list's display order; every item must be a Target, or Cast throws.
    ''' </summary>
    Private Shared Function Namen(f As ZieleForm) As String()
        Return f.Liste.Items.Cast(Of Target)().Select(Function(t) t.Name).ToArray()
    End Function

    ''' <summary>
    ''' AppSettings.Current is shared by all tests, so each test first replaces its targets; called
    ''' with no arguments, it leaves the list empty.
    ''' </summary>
    Private Shared Sub ZieleSetzen(ParamArray ziele() As Target)
        AppSettings.Current.Ziele.Clear()
        AppSettings.Current.Ziele.AddRange(ziele)
    End Sub

    ''' <summary>
    ''' Expects a start without targets to open the target manager and to size the main window from
    ''' the stored rectangle, then to store the new size of 1000 × 700 on closing.
    ''' </summary>
    <Fact>
    Public Sub StartOhneZieleOeffnetZielverwaltungUndMerktSichDasFenster()
        ZieleSetzen()
        AppSettings.Current.Fenster = New Rectangle(40, 30, 900, 650)
        Gui(Sub()
                Dim verwaltung As Form = Nothing
                ' Registered before the main window opens, because Antworten only answers windows
                ' that were not yet open when it was called.
                Antworten(Function(f) TypeOf f Is ZieleForm, Sub(f)
                                                                 verwaltung = f
                                                                 f.Close()
                                                             End Sub)
                Using m As New MainForm({})
                    m.Show()
                    ' Warten runs the message loop, so the answer timer can fire and close the
                    ' target manager.
                    Warten(Function() verwaltung IsNot Nothing)
                    Assert.Equal(New Size(900, 650), m.Size)
                    Assert.True(m.StartPanel.Visible)
                    m.Size = New Size(1000, 700)
                    m.Close()
                End Using
            End Sub)
        Assert.Contains("""Width"": 1000", Einstellungen)
    End Sub

    <Fact>
    Public Sub ZieleAnlegenKopierenVerschiebenLoeschenUndVerbinden()
        ZieleSetzen(New Target With {.Name = "A"})
        Gui(Sub()
                Using f As New ZieleForm
                    f.Show()
                    ' Trace with one target A: New gives [A, Neues Ziel], Kopieren appends the
                    ' copy, and Hoch moves the copy up one place; after A is selected, Runter
                    ' swaps A with the copy.
                    f.NeuKnopf.PerformClick()
                    f.KopierenKnopf.PerformClick()
                    f.HochKnopf.PerformClick()
                    Assert.Equal({"A", "Neues Ziel (Kopie)", "Neues Ziel"}, Namen(f))
                    f.Liste.ClearSelected()
                    f.Liste.SetSelected(0, True)
                    f.RunterKnopf.PerformClick()
                    Assert.Equal({"Neues Ziel (Kopie)", "A", "Neues Ziel"}, Namen(f))
                    f.Liste.ClearSelected()
                    f.Liste.SetSelected(2, True)
                    ' Set up before the click; the assertion right after the click needs the
                    ' question to be shown and answered before PerformClick returns.
                    Dim frage = Klicken("Yes")
                    f.LoeschenKnopf.PerformClick()
                    Assert.Contains("1 Ziel(e) löschen?", frage())
                    f.Liste.SetSelected(1, True)
                    f.VerbindenKnopf.PerformClick()
                    Assert.Equal({"A"}, f.ZuOeffnen.Select(Function(t) t.Name))
                End Using
            End Sub)
        ' The deletion and the new order are expected in the saved settings too, with the copy
        ' written before A.
        Assert.Equal({"Neues Ziel (Kopie)", "A"}, AppSettings.Current.Ziele.Select(Function(t) t.Name))
        Assert.True(Einstellungen.IndexOf("Neues Ziel (Kopie)") < Einstellungen.IndexOf("""A"""))
    End Sub

    <Fact>
    Public Sub ProtokollwechselVerschiebtStandardportUndPasswortBleibtVerschluesselt()
        ' Switching to implicit FTPS is expected to set its default port, 990, while a port set by
        ' hand (2222) survives the switch back to FTP; the password reads back but must not appear
        ' in plain text in the JSON.
        Dim t As New Target With {.Passwort = "geheim"}
        t.Protokoll = Protokoll.FTPS_implizit
        Assert.Equal(990, t.Port)
        t.Port = 2222
        t.Protokoll = Protokoll.FTP
        Assert.Equal(2222, t.Port)
        Assert.Equal("geheim", t.Passwort)
        Assert.DoesNotContain("geheim", Text.Json.JsonSerializer.Serialize(t))
    End Sub

    <Fact>
    Public Sub ExportOhnePasswoerterImportMitNamenskonfliktUndKaputteDatei()
        ZieleSetzen(New Target With {.Name = "A", .Passwort = "geheim"}, New Target With {.Name = "B"})
        Dim ordner = LokalerOrdner(), datei = Path.Combine(ordner, "ziele.json"), kaputt = Path.Combine(ordner, "kaputt.json")
        File.WriteAllText(kaputt, "{kein JSON")
        Gui(Sub()
                Using f As New ZieleForm
                    f.Show()
                    ' Registered before the click, as with Klicken, because the file dialog opens
                    ' while the button's click runs.
                    DateiWaehlen(datei)
                    f.ExportKnopf.PerformClick()
                    Dim json = File.ReadAllText(datei)
                    ' The expected export has an empty PasswortEnc and no target B, while the
                    ' password kept in the settings stays untouched.
                    Assert.Contains("""PasswortEnc"": """"", json)
                    Assert.DoesNotContain("""B""", json)
                    Assert.Equal("geheim", AppSettings.Current.Ziele(0).Passwort)

                    DateiWaehlen(datei)
                    f.ImportKnopf.PerformClick()
                    ' Importing the same file again must not replace A: the imported copy is
                    ' expected at the end as "A (Import)".
                    Assert.Equal({"A", "B", "A (Import)"}, Namen(f))

                    Dim meldung = Klicken("OK")
                    DateiWaehlen(kaputt)
                    f.ImportKnopf.PerformClick()
                    ' A file that is not JSON gives a message and leaves the three targets
                    ' unchanged.
                    Assert.Contains("keine gültigen Ziele", meldung())
                    Assert.Equal(3, f.Liste.Items.Count)
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub DesktopVerknuepfungOeffnetDieGewaehltenZiele()
        ZieleSetzen(New Target With {.Name = "A"}, New Target With {.Name = "B"})
        Dim desktop = System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory)
        Gui(Sub()
                Using f As New ZieleForm
                    f.Show()
                    f.Liste.SetSelected(1, True)
                    Dim meldung = Klicken("OK")
                    f.VerknuepfungKnopf.PerformClick()
                    Assert.Contains("Verknüpfung erstellt", meldung())
                End Using
            End Sub)
        ' The shortcut is read as text; its file name, arguments and description are expected to
        ' name A and B in list order, joined with " + ".
        Dim verknuepfung = File.ReadAllText(Path.Combine(desktop, "AlviTra - A + B.lnk"))
        Assert.Contains("Arguments=/open ""A"" /open ""B""", verknuepfung)
        Assert.Contains("Description=AlviTra: A + B", verknuepfung)
    End Sub

    <Fact>
    Public Sub SendenAnVerknuepfungenFolgenDenZielen()
        Dim a As New Target With {.Name = "A"}, b As New Target With {.Name = "B"}
        ' C opts out of SendTo, so saving is expected to create links for A and B only.
        ZieleSetzen(a, b, New Target With {.Name = "C", .SendenAn = False})
        AppSettings.Current.Speichern()
        Dim ordner = Environment.GetFolderPath(Environment.SpecialFolder.SendTo)
        Dim namen = Function() Directory.GetFiles(ordner).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n).ToArray()
        Assert.Equal({"AlviTra - A.lnk", "AlviTra - B.lnk"}, namen())
        Assert.Contains("Arguments=/send ""A""", File.ReadAllText(Path.Combine(ordner, "AlviTra - A.lnk")))
        ' Renaming A and switching B off must, at the next save, remove the old links as well as
        ' add the new one.
        a.Name = "D"
        b.SendenAn = False
        AppSettings.Current.Speichern()
        Assert.Equal({"AlviTra - D.lnk"}, namen())
    End Sub

    <Fact>
    Public Sub RechteDialogZeigtUndLiefertOktalwert()
        Gui(Sub()
                Antworten(Function(f) TypeOf f Is RechteForm,
                          Sub(f)
                              Dim r = DirectCast(f, RechteForm)
                              Assert.True(r.BesitzerX.Checked AndAlso r.GruppeR.Checked AndAlso Not r.GruppeW.Checked AndAlso Not r.AndereR.Checked)
                              r.AndereR.Checked = True
                              r.OkKnopf.PerformClick()
                          End Sub)
                ' Worked example: drwxr-x--- is owner rwx, group r-x, others none; checking read
                ' for others gives rwx r-x r--, that is 7, 5, 4, which comes back as the number
                ' 754. The leading d adds nothing to the value.
                Assert.Equal(754, RechteForm.Fragen(Nothing, "x", "drwxr-x---"))
                Antworten(Function(f) TypeOf f Is RechteForm, Sub(f) DirectCast(f, RechteForm).AbbrechenKnopf.PerformClick())
                ' Cancelling the dialog is expected to give Nothing instead of a value.
                Assert.Null(RechteForm.Fragen(Nothing, "x", "rw-"))
            End Sub)
    End Sub

    <Fact>
    Public Sub UeberfensterUndHilfeseite()
        ZieleSetzen(New Target With {.Name = "A"})
        Dim hilfe = Path.Combine(Path.GetTempPath(), "AlviTra-Hilfe.html")
        ' Deleted first, so the final check proves that the help click wrote the page anew.
        File.Delete(hilfe)
        Gui(Sub()
                Using m As New MainForm({})
                    m.Show()
                    Dim ueber = Klicken("OK")
                    m.UeberKnopf.PerformClick()
                    ' Klicken joins the dialog's title and message with a line feed, which is why
                    ' one follows the title.
                    Assert.StartsWith("Über AlviTra" & vbLf & "AlviTra ", ueber())
                    m.HilfeKnopf.PerformClick()
                End Using
            End Sub)
        Assert.Contains("/send NAME DATEIEN", File.ReadAllText(hilfe))
    End Sub

End Class
