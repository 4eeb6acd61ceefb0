''' <summary>
''' Wraps an SSH.NET SftpClient so the RemoteClient base can list, transfer, delete, rename, create
''' and change permissions on remote files. VerbindenCore must run first: it creates the client that
''' every other Core method uses through the shared _c field, and calling it again replaces any
''' earlier client. Blocking SSH.NET calls are moved onto the thread pool with Task.Run, while the
''' library's own async methods are returned directly. Transfers report progress as byte counts
''' through the supplied callback and stop when the token is cancelled.
''' </summary>
Friend Class SftpRemote : Inherits RemoteClient
    Private _c As Renci.SshNet.SftpClient
    Public Sub New(t As Target)
        MyBase.New(t)
    End Sub

    Protected Overrides ReadOnly Property Verbunden As Boolean
        Get
            ' False both before the first connect and after the session drops.
            Return _c IsNot Nothing AndAlso _c.IsConnected
        End Get
    End Property
    Protected Overrides Function HomeCore() As Task(Of String)
        ' Requires a connected client, since _c is only set in VerbindenCore.
        Return Task.FromResult(_c.WorkingDirectory)
    End Function
    Protected Overrides Function ListeCore(pfad As String) As Task(Of List(Of RemoteItem))
        Return Task.Run(Function()
                            ' The server's "." and ".." entries are dropped so only real children
                            ' are returned.
                            Return _c.ListDirectory(pfad).
                                Where(Function(f) f.Name <> "." AndAlso f.Name <> "..").
                                Select(Function(f)
                                           Dim x = New RemoteItem With {
                                               .Name = f.Name,
                                               .FullPath = Hilfe.RJoin(pfad, f.Name),
                                               .IsLink = f.IsSymbolicLink,
                                               .IsDir = f.IsDirectory OrElse (f.IsSymbolicLink AndAlso IstOrdner(f.FullName)),
                                               .Size = f.Length,
                                               .Modified = f.LastWriteTime,
                                               .Owner = f.UserId.ToString()
                                           }
                                           ' The nine flags run owner, group, others; i Mod 3
                                           ' picks r, w or x, so owner read and write plus group
                                           ' read gives "rw-r-----".
                                           x.Rights = String.Concat({f.OwnerCanRead, f.OwnerCanWrite, f.OwnerCanExecute, f.GroupCanRead, f.GroupCanWrite, f.GroupCanExecute, f.OthersCanRead, f.OthersCanWrite, f.OthersCanExecute}.Select(Function(b, i) If(b, "rwx"(i Mod 3), "-"c)))
                                           Return x
                                       End Function).ToList()
                        End Function)
    End Function
    Private Function IstOrdner(pfad As String) As Boolean
        Try
            ' Any failure, such as a link whose target is gone, is treated as not a directory.
            Return _c.GetAttributes(pfad).IsDirectory
        Catch
            Return False
        End Try
    End Function
    Protected Overrides Function DownloadCore(remote As String, strom As IO.Stream, fortschritt As Action(Of Long), ct As Threading.CancellationToken) As Task
        ' Cancelling sets IsDownloadCanceled, which ends SSH.NET's transfer loop; the token then
        ' throws so that the caller sees a cancelled transfer, not a finished one.
        Return Task.Run(Sub()
                            Dim ar = DirectCast(_c.BeginDownloadFile(remote, strom, Nothing, Nothing, Sub(n) fortschritt?.Invoke(CLng(n))), Renci.SshNet.Sftp.SftpDownloadAsyncResult)
                            Using ct.Register(Sub() ar.IsDownloadCanceled = True)
                                _c.EndDownloadFile(ar)
                            End Using
                            ct.ThrowIfCancellationRequested()
                        End Sub, ct)
    End Function
    Protected Overrides Function UploadCore(strom As IO.Stream, remote As String, fortschritt As Action(Of Long), ct As Threading.CancellationToken) As Task
        Return Task.Run(Sub()
                            ' The True argument lets the upload overwrite an existing remote file;
                            ' cancellation works as in DownloadCore.
                            Dim ar = DirectCast(_c.BeginUploadFile(strom, remote, True, Nothing, Nothing, Sub(n) fortschritt?.Invoke(CLng(n))), Renci.SshNet.Sftp.SftpUploadAsyncResult)
                            Using ct.Register(Sub() ar.IsUploadCanceled = True)
                                _c.EndUploadFile(ar)
                            End Using
                            ct.ThrowIfCancellationRequested()
                        End Sub, ct)
    End Function
    Protected Overrides Function LoeschenCore(item As RemoteItem) As Task
        ' Links are removed as files even when they point at a directory, so the link goes and its
        ' target stays.
        If item.IsDir AndAlso Not item.IsLink Then
            Return Task.Run(Sub() _c.DeleteDirectory(item.FullPath))
        Else
            Return _c.DeleteFileAsync(item.FullPath, Threading.CancellationToken.None)
        End If
    End Function
    Protected Overrides Function UmbenennenCore(von As String, nach As String) As Task
        Return _c.RenameFileAsync(von, nach, Threading.CancellationToken.None)
    End Function
    Protected Overrides Function OrdnerCore(pfad As String) As Task
        Return Task.Run(Sub() _c.CreateDirectory(pfad))
    End Function
    Protected Overrides Function ExistiertCore(pfad As String) As Task(Of Boolean)
        Return Task.Run(Function() _c.Exists(pfad))
    End Function
    Protected Overrides Function RechteCore(pfad As String, modus As Integer) As Task
        ' CShort throws an OverflowException for modes outside the Short range.
        Return Task.Run(Sub() _c.ChangePermissions(pfad, CShort(modus)))
    End Function
    Public Overrides Sub Dispose()
        _c?.Dispose()
    End Sub

    Protected Overrides Async Function VerbindenCore(ct As Threading.CancellationToken) As Task

        ' Any earlier client is disposed before a new one replaces it.
        _c?.Dispose()
        Dim passwort = Ziel.Passwort
        Dim ki As New Renci.SshNet.KeyboardInteractiveAuthenticationMethod(Ziel.Benutzer)
        ' Every keyboard-interactive prompt is answered with the stored password.
        AddHandler ki.AuthenticationPrompt, Sub(s, e)
                                                For Each p In e.Prompts
                                                    p.Response = passwort
                                                Next
                                            End Sub

        Dim methoden As New List(Of Renci.SshNet.AuthenticationMethod) From {
            New Renci.SshNet.PasswordAuthenticationMethod(Ziel.Benutzer, passwort),
            ki
        }
        If Ziel.Schluesseldatei <> "" Then
            Dim key = If(Ziel.SchluesselPasswort = "",
                         New Renci.SshNet.PrivateKeyFile(Ziel.Schluesseldatei),
                         New Renci.SshNet.PrivateKeyFile(Ziel.Schluesseldatei, Ziel.SchluesselPasswort))
            ' Index 0 puts the key method ahead of both password methods in the list given to
            ' ConnectionInfo.
            methoden.Insert(0, New Renci.SshNet.PrivateKeyAuthenticationMethod(Ziel.Benutzer, key))
        End If

        _c = New Renci.SshNet.SftpClient(New Renci.SshNet.ConnectionInfo(Ziel.Host, Ziel.Port, Ziel.Benutzer, methoden.ToArray())) With {.KeepAliveInterval = TimeSpan.FromSeconds(30)}
        AddHandler _c.HostKeyReceived, Sub(s, e)
                                           ' The key type and SHA-256 fingerprint are joined into
                                           ' one string, and the result of Pruefen decides whether
                                           ' the connection goes on.
                                           e.CanTrust = Pruefen(String.Format("{0} SHA256:{1}", e.HostKeyName, e.FingerPrintSHA256))
                                       End Sub
        ' The token only stops the task from starting; Connect itself is not given the token and
        ' is not interrupted once it runs.
        Await Task.Run(Sub() _c.Connect(), ct)
    End Function

End Class
