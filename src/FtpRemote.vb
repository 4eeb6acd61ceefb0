' Implements the remote-client operations over FTP, plain or TLS-encrypted, with one asynchronous
' FluentFTP client held in a field. VerbindenCore must run first, because every other Core method
' calls that client directly. Transfers copy between the server and a caller-supplied stream and
' pass cumulative byte counts to an optional callback. A failed transfer raises an IOException.
Imports System.IO

Imports FluentFTP

Friend Class FtpRemote : Inherits RemoteClient
    Private _c As AsyncFtpClient
    Sub New(t As Target)
        MyBase.New(t)
    End Sub

    Protected Overrides ReadOnly Property Verbunden As Boolean
        Get
            ' False before the first connect, because the field is still Nothing.
            Return _c IsNot Nothing AndAlso _c.IsConnected
        End Get
    End Property
    Protected Overrides Function HomeCore() As Task(Of String)
        Return _c.GetWorkingDirectory
    End Function

    Protected Overrides Function LoeschenCore(item As RemoteItem) As Task
        ' A link is deleted as a file even when it points to a directory, so the target's contents
        ' are left alone.
        If item.IsDir AndAlso Not item.IsLink Then
            Return _c.DeleteDirectory(item.FullPath)
        Else
            Return _c.DeleteFile(item.FullPath)
        End If
    End Function

    Protected Overrides Function UmbenennenCore(von As String, nach As String) As Task
        Return _c.Rename(von, nach)
    End Function

    Protected Overrides Function OrdnerCore(pfad As String) As Task
        ' The True argument also creates any missing parent folders.
        Return _c.CreateDirectory(pfad, True)
    End Function

    Protected Overrides Function RechteCore(pfad As String, modus As Integer) As Task
        Return _c.Chmod(pfad, modus)
    End Function

    Public Overrides Sub Dispose()
        _c?.Dispose()
    End Sub


    Protected Overrides Async Function ExistiertCore(pfad As String) As Task(Of Boolean)
        ' The file check runs first, so a directory path costs two server round trips.
        If Await _c.FileExists(pfad) Then Return True
        Return Await _c.DirectoryExists(pfad)
    End Function
    Protected Overrides Async Function VerbindenCore(ct As Threading.CancellationToken) As Task
        ' A reconnect throws away the previous client before building a new one.
        _c?.Dispose()
        _c = New AsyncFtpClient(Ziel.Host, If(Ziel.Benutzer = "", "anonymous", Ziel.Benutzer),
            Ziel.Passwort, Ziel.Port)
        ' FTP maps to no encryption and FTPS_implizit to implicit TLS. Every other protocol value
        ' gets explicit TLS.
        _c.Config.EncryptionMode = If(Ziel.Protokoll = Protokoll.FTP, FtpEncryptionMode.None,
            If(Ziel.Protokoll = Protokoll.FTPS_implizit, FtpEncryptionMode.Implicit, FtpEncryptionMode.Explicit))
        ' A certificate with no policy errors is accepted at once. Otherwise the SHA-256 of its
        ' raw bytes, as uppercase hex without dashes and prefixed "TLS SHA256:", goes to Pruefen,
        ' whose answer decides.
        AddHandler _c.ValidateCertificate, Sub(s, e) e.Accept = e.PolicyErrors = 0 OrElse
            Pruefen("TLS SHA256:" & BitConverter.ToString(Security.Cryptography.SHA256.Create().ComputeHash(e.Certificate.GetRawCertData())).Replace("-", ""))
        Await _c.Connect(ct)
    End Function
    Protected Overrides Async Function ListeCore(pfad As String) As Task(Of List(Of RemoteItem))
        Dim daten = Await _c.GetListing(pfad, FtpListOption.AllFiles)
        ' Null permissions or owner become empty strings. The full path is joined from the listed
        ' folder and the entry name.
        Return daten.Select(Function(i) New RemoteItem With {.Name = i.Name, .FullPath = Hilfe.RJoin(pfad, i.Name),
            .IsDir = i.Type = FtpObjectType.Directory, .IsLink = i.Type = FtpObjectType.Link, .Size = i.Size,
            .Modified = i.Modified, .Rights = If(i.RawPermissions, ""), .Owner = If(i.RawOwner, "")}).ToList
    End Function

    Protected Overrides Async Function DownloadCore(remote As String, strom As Stream, fortschritt As Action(Of Long),
        ct As Threading.CancellationToken) As Task
        ' Offset 0 reads the remote file from its start. A False result becomes an IOException.
        Dim erfolg = Await _c.DownloadStream(strom, remote, 0, New Prog(Of FtpProgress)(Sub(p) fortschritt?.Invoke(p.TransferredBytes)), ct)
        If Not erfolg Then Throw New IOException("Download fehlgeschlagen")
    End Function

    Protected Overrides Async Function UploadCore(strom As Stream, remote As String, fortschritt As Action(Of Long),
        ct As Threading.CancellationToken) As Task
        ' An existing remote file is overwritten, and True creates missing remote folders. Only
        ' the Failed status throws, so a skipped upload counts as success.
        Dim ok = Await _c.UploadStream(strom, remote, FtpRemoteExists.Overwrite, True,
            New Prog(Of FtpProgress)(Sub(p) fortschritt?.Invoke(p.TransferredBytes)), ct)
        If ok = FtpStatus.Failed Then Throw New IOException("Upload fehlgeschlagen")
    End Function


End Class
