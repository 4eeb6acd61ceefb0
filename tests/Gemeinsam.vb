Imports System.Runtime.ExceptionServices
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Targets on the local test servers (tests/servers) and the helpers that GUI tests share.</summary>
Friend Module Gemeinsam

    Public Const Benutzer As String = "alvitra"

    Public Function Ziel(p As Protokoll, Optional name As String = Nothing) As Target
        Dim t As New Target With {.Name = If(name, p.ToString()), .Protokoll = p, .Host = "127.0.0.1", .Benutzer = Benutzer, .Passwort = Benutzer}
        t.Port = If(p = Protokoll.SFTP, 2222, If(p = Protokoll.FTPS_implizit, 2990, 2121))
        Return t
    End Function

    ''' <summary>A fresh local folder and a fresh folder below the test user's home on the servers.</summary>
    Public Function LokalerOrdner() As String
        Dim pfad = Path.Combine(Path.GetTempPath(), "alvitra-test", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(pfad)
        Return pfad
    End Function

    ''' <summary>Runs a GUI test on its own STA thread, as the program's UI thread, and rethrows its failure.</summary>
    Public Sub Gui(aktion As Action)
        Dim fehler As ExceptionDispatchInfo = Nothing
        Dim t As New Thread(Sub()
                                Try
                                    aktion()
                                Catch ex As Exception
                                    fehler = ExceptionDispatchInfo.Capture(ex)
                                End Try
                                For Each f In Application.OpenForms.Cast(Of Form).ToList()
                                    f.Dispose()
                                Next
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        If Not t.Join(TimeSpan.FromMinutes(2)) Then Throw New TimeoutException("GUI-Test hängt")
        fehler?.Throw()
    End Sub

    ''' <summary>Hands the next window that opens (a modal dialog) to antwort, on the UI thread.</summary>
    Public Sub Antworten(antwort As Action(Of Form))
        Dim offen = Application.OpenForms.Cast(Of Form).ToList()
        Dim uhr As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler uhr.Tick, Sub()
                                 Dim neu = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso Not offen.Contains(f))
                                 If neu Is Nothing Then Return
                                 uhr.Dispose()
                                 antwort(neu)
                             End Sub
        uhr.Start()
    End Sub

    ''' <summary>Answers the next dialog with the button of that text and hands back the dialog's title and text.</summary>
    Public Function Klicken(knopf As String) As Func(Of String)
        Dim gesehen = ""
        Antworten(Sub(f)
                      gesehen = f.Text & vbLf & CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(f))
                      Steuerelemente(f).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = knopf).PerformClick()
                  End Sub)
        Return Function() gesehen
    End Function

    ''' <summary>Enters a file name in the next file dialog and confirms it.</summary>
    Public Sub DateiWaehlen(pfad As String)
        Antworten(Sub(f)
                      Steuerelemente(f).OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = pfad
                      Steuerelemente(f).OfType(Of Button)().First(Function(b) {"Open", "Save"}.Contains(b.Text.Replace("&", ""))).PerformClick()
                  End Sub)
    End Sub

    Public Function Steuerelemente(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(k) {k}.Concat(Steuerelemente(k)))
    End Function

    ''' <summary>Runs the message loop until bedingung holds.</summary>
    Public Sub Warten(bedingung As Func(Of Boolean), Optional sekunden As Integer = 30)
        Dim ende = Date.Now.AddSeconds(sekunden)
        Do Until bedingung()
            If Date.Now > ende Then Throw New TimeoutException("Bedingung nicht erreicht")
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

End Module
