' Stand-in for a named System.Threading.Mutex, which Mono shares only inside one process: the name
' becomes a lock file in the temp folder, held with flock until Dispose or the end of the process.
Imports System.Runtime.InteropServices

Friend NotInheritable Class Mutex
    Implements IDisposable

    <DllImport("libc", SetLastError:=True)>
    Private Shared Function open(pfad As String, flags As Integer, modus As Integer) As Integer
    End Function
    <DllImport("libc")>
    Private Shared Function flock(fd As Integer, operation As Integer) As Integer
    End Function
    <DllImport("libc")>
    Private Shared Function close(fd As Integer) As Integer
    End Function

    Private Const O_RDWR As Integer = 2, O_CREAT As Integer = &H40, LOCK_EX As Integer = 2, LOCK_NB As Integer = 4
    Private ReadOnly _fd As Integer

    ''' <summary>createdNew is True when this process holds the lock.</summary>
    Public Sub New(initiallyOwned As Boolean, name As String, ByRef createdNew As Boolean)
        _fd = open(IO.Path.Combine(IO.Path.GetTempPath(), Hilfe.Dateiname($"{name}_{Environment.UserName}.lock")), O_RDWR Or O_CREAT, &O600)
        createdNew = _fd >= 0 AndAlso flock(_fd, LOCK_EX Or LOCK_NB) = 0
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _fd >= 0 Then close(_fd)
    End Sub

End Class
