Imports System.IO
Imports System.IO.Pipes
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading

Module Program

    <DllImport("user32.dll")>
    Private Function AllowSetForegroundWindow(dwProcessId As Integer) As Boolean
    End Function

    Friend ReadOnly PipeName As String = $"AlviTra_{Environment.UserName}"
    Friend NeuStarten As Boolean

    <STAThread>
    Public Sub Main(args() As String)
        Dim erster As Boolean
        ' Only the process that creates this session-wide mutex runs the UI. The mutex stays held
        ' until Application.Run returns.
        Using New Mutex(True, "Local\AlviTra_SingleInstance", erster)
            If Not erster Then
                ' Startargumente an den schon laufenden Prozess uebergeben
                Try
                    ' With -1, any process, including the running instance, may bring its window
                    ' to the foreground. Without it, Windows can refuse the focus change.
                    AllowSetForegroundWindow(-1)
                    Using pipe As New NamedPipeClientStream(".", PipeName, PipeDirection.Out)
                        ' Waits up to 3 s. Any failure is swallowed, and this process exits either
                        ' way.
                        pipe.Connect(3000)
                        ' NUL cannot occur inside a command-line argument, so the receiver can
                        ' split on it. No arguments send zero bytes.
                        Dim b = Encoding.UTF8.GetBytes(String.Join(vbNullChar, args))
                        pipe.Write(b, 0, b.Length)
                    End Using
                Catch
                End Try
                Return
            End If
            Try
                ' A missing or locked file is ignored.
                File.Delete(Application.ExecutablePath & ".alt")
            Catch
            End Try
            Application.EnableVisualStyles()
            Application.SetCompatibleTextRenderingDefault(False)
            Application.Run(New MainForm(args))
        End Using
        ' Starts only after the mutex is released, so the new process becomes the primary
        ' instance.
        If NeuStarten Then Process.Start(Application.ExecutablePath)
        ' Mono, unlike Windows, waits for every thread once Main returns, also for one left waiting
        ' on the thread pool (a closed FTP connection), which then runs no more work.
        System.Environment.Exit(0)
    End Sub

End Module
