''' <summary>
''' Describes one queued file or folder transfer in either direction. Hoch builds upload jobs from
''' the local disk, and Runter builds download jobs from a listed remote entry. Both leave Done and
''' Start at their defaults. A download's local path is checked so it cannot land outside the chosen
''' folder.
''' </summary>
Public Class TransferJob
    Public Upload As Boolean
    Public IsDir As Boolean
    Public Lokal As String = ""
    Public Remote As String = ""
    Public Size As Long
    Public Modified As Date
    Public Done As Long
    Public Start As Date
    Public ReadOnly Property Name As String
        Get
            ' Takes the name from the source side: the local path for uploads, the remote path for
            ' downloads.
            Return IO.Path.GetFileName(If(Upload, Lokal, Remote))
        End Get
    End Property
    Public Shared Function Hoch(lokal As String, remoteOrdner As String) As TransferJob
        Dim d = IO.Directory.Exists(lokal)
        ' Trimming a trailing backslash lets "C:\data\" still yield the folder name "data".
        ' Folders get size 0.
        Return New TransferJob With {.Upload = True, .IsDir = d, .Lokal = lokal,
            .Remote = Hilfe.RJoin(remoteOrdner, IO.Path.GetFileName(lokal.TrimEnd("\"c))),
            .Size = If(d, 0, New IO.FileInfo(lokal).Length)}
    End Function
    Public Shared Function Runter(i As RemoteItem, lokalerOrdner As String) As TransferJob
        ' A negative remote size such as -1 is clamped to 0.
        Return New TransferJob With {.IsDir = i.IsDir, .Remote = i.FullPath,
            .Lokal = LokalerPfad(lokalerOrdner, i.Name), .Size = Math.Max(0, i.Size), .Modified = i.Modified}
    End Function
    Private Shared Function LokalerPfad(ordner As String, name As String) As String
        Dim pfad = IO.Path.Combine(ordner, name)
        Dim basis = IO.Path.GetFullPath(If(String.IsNullOrEmpty(ordner), ".", ordner))
        ' The trailing separator stops "C:\dl" from matching a sibling like "C:\dl2".
        If Not basis.EndsWith(IO.Path.DirectorySeparatorChar) Then basis &= IO.Path.DirectorySeparatorChar
        Dim voll = IO.Path.GetFullPath(If(String.IsNullOrEmpty(pfad), ".", pfad))
        ' A name like "..\x" or a rooted path resolves outside the base and is rejected, compared
        ' case-insensitively. An empty folder means the current directory.
        If Not voll.StartsWith(basis, StringComparison.OrdinalIgnoreCase) Then
            Throw New IO.IOException("Ungültiger Dateiname: " & name)
        End If
        Return pfad
    End Function
End Class
