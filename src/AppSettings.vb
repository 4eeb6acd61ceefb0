' Holds the user's settings as a PropertyGrid shows them through their Category, DisplayName and
' Description attributes, while the target list and window state are hidden from the grid. A
' single instance is read from a JSON file in the roaming application data folder when Current is
' first used. Speichern writes it back and then rebuilds the Send To shortcuts for every target
' flagged SendenAn. IstText checks a file name against the user-editable extension list.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Text.Encodings.Web
Imports System.Text.Json

Public Class AppSettings

    <Category("Übertragung")>
    <DisplayName("Vor dem Überschreiben nachfragen")>
    <Description("Aus = vorhandene Dateien werden ohne Rückfrage überschrieben.")>
    Public Property UeberschreibenFragen As Boolean = True
    <Category("Übertragung")>
    <DisplayName("Parallele Übertragungen je Verbindung")>
    <Description("1 bis 5, jede Übertragung nutzt eine eigene Serververbindung.")>
    Public Property Parallel As Integer = 2
    <Category("Ansicht")>
    <DisplayName("Verbindungen als Tabs statt nebeneinander")>
    Public Property TabAnsicht As Boolean
    <Category("Ansicht")>
    <DisplayName("Textdateien (Endungen)")>
    <Description("Diese Dateien öffnen sich per Doppelklick im Windows-Editor.")>
    <Editor(GetType(MultilineStringEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property TextEndungen As String =
    "txt log ini cfg conf config xml json csv htm html css js ts php md yml yaml sql sh bat cmd ps1 vb cs htaccess env"

    <Browsable(False)>
    Public Property Ziele As New List(Of Target)
    <Browsable(False)>
    Public Property Fenster As Rectangle
    <Browsable(False)>
    Public Property Maximiert As Boolean

    Private Shared ReadOnly Datei As String =
        IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "AlviTra", "settings.json")
    Private Shared ReadOnly Optionen As New JsonSerializerOptions With {.WriteIndented = True, .Encoder = JavaScriptEncoder.UnsafeRelaxedJsonEscaping}

    Public Shared ReadOnly Property Current As AppSettings = Laden()

    Private Shared Function Laden() As AppSettings
        Try
            ' A missing, unreadable or malformed file falls through to fresh defaults, so loading
            ' the settings never throws.
            If IO.File.Exists(Datei) Then Return JsonSerializer.Deserialize(Of AppSettings)(IO.File.ReadAllText(Datei), Optionen)
        Catch
        End Try
        Return New AppSettings()
    End Function

    Public Sub Speichern()
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(Datei))
        IO.File.WriteAllText(Datei, JsonSerializer.Serialize(Me, Optionen))
        SendenAnAktualisieren()
    End Sub

    Public Sub SendenAnAktualisieren()
        Try
            Dim senden = Environment.GetFolderPath(Environment.SpecialFolder.SendTo)
            ' Every shortcut with this prefix is removed first, so renamed or unflagged targets
            ' leave no stale entry; any error in this sub is ignored.
            For Each alt In IO.Directory.GetFiles(senden, "AlviTra - *.lnk")
                IO.File.Delete(alt)
            Next
            For Each ziel In Ziele.Where(Function(z) z.SendenAn)
                ' The shortcut's file name uses a file-name-safe form of the target name, while
                ' the argument keeps the raw name in quotes. Target.Name replaces double quotes,
                ' so the quoting stays intact.
                Native.Verknuepfung(IO.Path.Combine(senden, $"AlviTra - {Hilfe.Dateiname(ziel.Name)}.lnk"),
                                    $"/send ""{ziel.Name}""", $"Zu {ziel.Name} hochladen")
            Next
        Catch
        End Try
    End Sub

    Public Function IstText(name As String) As Boolean
        Dim ext = IO.Path.GetExtension(name).TrimStart("."c).ToLowerInvariant()
        ' Spaces, commas, semicolons and line breaks all separate entries, and case is ignored:
        ' "Readme.MD" gives "md" and matches, while a name without an extension gives "" and never
        ' matches.
        Return ext <> "" AndAlso TextEndungen.ToLowerInvariant().Split(New Char() {" "c, ","c, ";"c, vbCr(0), vbLf(0)}, StringSplitOptions.RemoveEmptyEntries).Contains(ext)
    End Function

End Class
