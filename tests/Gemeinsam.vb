Imports System.Runtime.ExceptionServices
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Targets on the local test servers (tests/servers) and the helpers that GUI tests share.</summary>
Friend Module Gemeinsam

    Public Function Ziel(p As Protokoll, Optional name As String = Nothing) As Target
        Dim t As New Target With {.Name = If(name, p.ToString()), .Protokoll = p, .Host = "127.0.0.1", .Benutzer = "alvitra", .Passwort = "alvitra"}
        t.Port = If(p = Protokoll.SFTP, 2222, If(p = Protokoll.FTPS_implizit, 2990, 2121))
        Return t
    End Function

    ''' <summary>Connects once and stores the server's fingerprint, as a confirmed trust prompt does.</summary>
    Public Function Vertraut(t As Target) As Target
        RemoteClient.Vertrauen = Function(z, fp)
                                     t.HostKey = fp
                                     Return True
                                 End Function
        Using c = RemoteClient.Erzeugen(t)
            c.HomeAsync().GetAwaiter().GetResult()
        End Using
        Return t
    End Function

    Public ReadOnly Property Einstellungen As String
        Get
            Return File.ReadAllText(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "AlviTra", "settings.json"))
        End Get
    End Property

    Public Function LokalerOrdner() As String
        Dim pfad = Path.Combine(Path.GetTempPath(), "alvitra-test", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(pfad)
        Return pfad
    End Function

    Private _oberflaeche As Control

    ''' <summary>Runs a GUI test on the one UI thread of the test run, inside its message loop as in the
    ''' program, and rethrows its failure. Open windows are closed afterwards.</summary>
    Public Sub Gui(aktion As Action)
        If _oberflaeche Is Nothing Then
            Dim bereit As New ManualResetEventSlim
            Dim t As New Thread(Sub()
                                    Application.SetUnhandledExceptionMode(UnhandledExceptionMode.ThrowException)
                                    _oberflaeche = New Control()
                                    _oberflaeche.CreateControl()
                                    bereit.Set()
                                    Application.Run()
                                End Sub) With {.IsBackground = True}
            t.SetApartmentState(ApartmentState.STA)
            t.Start()
            bereit.Wait()
        End If
        Dim fertig As New ManualResetEventSlim
        Dim fehler As ExceptionDispatchInfo = Nothing
        _oberflaeche.BeginInvoke(New Action(Sub()
                                                Try
                                                    aktion()
                                                Catch ex As Exception
                                                    fehler = ExceptionDispatchInfo.Capture(ex)
                                                End Try
                                                For Each f In Application.OpenForms.Cast(Of Form).ToList()
                                                    f.Dispose()
                                                Next
                                                fertig.Set()
                                            End Sub))
        If Not fertig.Wait(TimeSpan.FromMinutes(2)) Then Throw New TimeoutException("GUI-Test hängt")
        fehler?.Throw()
    End Sub

    ''' <summary>Hands the next window that opens and fits passt (a modal dialog) to antwort, on the UI thread.</summary>
    Public Sub Antworten(passt As Func(Of Form, Boolean), antwort As Action(Of Form))
        Dim offen = Application.OpenForms.Cast(Of Form).ToList()
        Dim uhr As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler uhr.Tick, Sub()
                                 Dim neu = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso Not offen.Contains(f) AndAlso passt(f))
                                 If neu Is Nothing Then Return
                                 uhr.Dispose()
                                 antwort(neu)
                             End Sub
        uhr.Start()
    End Sub

    Private Function Knopf(f As Form, text As String) As Button
        Return Steuerelemente(f).OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = text)
    End Function

    ''' <summary>Answers the next dialog that has a button of that text with it; hands back the dialog's title and message.</summary>
    Public Function Klicken(text As String) As Func(Of String)
        Dim gesehen As String = Nothing
        Antworten(Function(f) Knopf(f, text) IsNot Nothing,
                  Sub(f)
                      gesehen = f.Text & vbLf & CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(f))
                      Knopf(f, text).PerformClick()
                  End Sub)
        Return Function() gesehen
    End Function

    ''' <summary>Enters a file name in the next file dialog and confirms it.</summary>
    Public Sub DateiWaehlen(pfad As String)
        Dim eingabe = Function(f As Form) Steuerelemente(f).OfType(Of ComboBox)().FirstOrDefault(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown)
        Antworten(Function(f) eingabe(f) IsNot Nothing,
                  Sub(f)
                      eingabe(f).Text = pfad
                      If Knopf(f, "Save") IsNot Nothing Then Knopf(f, "Save").PerformClick() Else Knopf(f, "Open").PerformClick()
                  End Sub)
    End Sub

    ''' <summary>Types text into the next input box and confirms it.</summary>
    Public Sub Eingeben(text As String)
        Antworten(Function(f) Steuerelemente(f).OfType(Of TextBox)().Any() AndAlso Knopf(f, "OK") IsNot Nothing,
                  Sub(f)
                      Steuerelemente(f).OfType(Of TextBox)().First().Text = text
                      Knopf(f, "OK").PerformClick()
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
