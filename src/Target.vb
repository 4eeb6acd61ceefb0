' Describes one server connection as it is edited in a PropertyGrid and stored in
' AppSettings.Ziele. Both passwords appear as plain properties but are kept only in encrypted form
' in PasswortEnc and SchluesselPasswortEnc, which are what gets serialized to JSON. Changing the
' protocol carries the port along unless the user has changed the port.
Imports System.ComponentModel
Imports System.Text.Json.Serialization

Public Class Target

    Private _name As String = "Neues Ziel"
    Private _protokoll As Protokoll = Protokoll.SFTP

    <Category("Allgemein")>
    <DisplayName("Name")>
    Public Property Name As String
        Get
            Return _name
        End Get
        Set(value As String)
            ' Null becomes empty and double quotes turn into single ones, so the name can sit
            ' inside the quoted /send argument of a Send To shortcut.
            _name = If(value, "").Replace("""", "'")
        End Set
    End Property
    <Category("Allgemein")>
    <DisplayName("Schnellverbindungs-Button")>
    <Description("Button unter der Menüleiste; die ersten neun öffnen zusätzlich per Strg+1…9.")>
    Public Property Favorit As Boolean
    <Category("Allgemein")>
    <DisplayName("Im Menü »Senden an«")>
    Public Property SendenAn As Boolean = True
    <Category("Allgemein")>
    <DisplayName("Startverzeichnis")>
    <Description("Leer = Home-Verzeichnis des Benutzers")>
    Public Property Startverzeichnis As String = ""

    <Category("Server")>
    <DisplayName("Protokoll")>
    <Description("Beim Wechsel wird der Standard-Port übernommen, solange der Port nicht geändert wurde.")>
    Public Property Protokoll As Protokoll
        Get
            Return _protokoll
        End Get
        Set(value As Protokoll)
            ' The port follows the protocol only while it still equals the old default: SFTP on 22
            ' switched to implicit FTPS becomes 990, while a custom 2222 stays.
            If Port = StandardPort(_protokoll) Then Port = StandardPort(value)
            _protokoll = value
        End Set
    End Property

    <Category("Server")>
    <DisplayName("Host")>
    Public Property Host As String = ""
    <Category("Server")>
    <DisplayName("Port")>
    Public Property Port As Integer = 22

    <Category("Anmeldung")>
    <DisplayName("Benutzer")>
    Public Property Benutzer As String = ""
    <Category("Anmeldung")>
    <DisplayName("Passwort")>
    <PasswordPropertyText(True)>
    <JsonIgnore>
    Public Property Passwort As String
        Get
            ' Excluded from JSON: each read decrypts PasswortEnc and each write encrypts again, so
            ' an empty value is stored as an empty string.
            Return Entschluesseln(PasswortEnc)
        End Get
        Set(value As String)
            PasswortEnc = Verschluesseln(value)
        End Set
    End Property
    <Category("Anmeldung")>
    <DisplayName("Schlüsseldatei (nur SFTP)")>
    <Description("OpenSSH- oder PuTTY-Schlüssel (.ppk)")>
    <Editor(GetType(System.Windows.Forms.Design.FileNameEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property Schluesseldatei As String = ""
    <Category("Anmeldung")>
    <DisplayName("Schlüssel-Passphrase")>
    <PasswordPropertyText(True)>
    <JsonIgnore>
    Public Property SchluesselPasswort As String
        Get
            Return Entschluesseln(SchluesselPasswortEnc)
        End Get
        Set(value As String)
            ' The key passphrase uses the same scheme through SchluesselPasswortEnc.
            SchluesselPasswortEnc = Verschluesseln(value)
        End Set
    End Property

    <Category("Sicherheit")>
    <DisplayName("Bestätigter Fingerprint")>
    <Description("Leeren, um den Server beim nächsten Verbinden neu zu bestätigen.")>
    Public Property HostKey As String = ""

    <Browsable(False)>
    Public Property PasswortEnc As String = ""
    <Browsable(False)>
    Public Property SchluesselPasswortEnc As String = ""

    Private Shared Function StandardPort(p As Protokoll) As Integer
        Select Case p
            Case Protokoll.FTPS_implizit
                Return 990
            Case Protokoll.SFTP
                Return 22
        End Select
        ' Any other protocol value falls back to 21.
        Return 21
    End Function

    Public Overrides Function ToString() As String
        ' Converting a target to text yields its name, so list controls show targets by name.
        Return Name
    End Function

End Class
