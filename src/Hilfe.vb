' Shared helpers format sizes, durations and progress, handle POSIX remote paths, make names
' file-name-safe and protect passwords per Windows user with DPAPI.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Friend Module Hilfe

    Public Function Bytes(b As Long) As String
        If b < 1 << 10 Then Return $"{b} B"
        ' Aufrundend
        If b < 1 << 20 Then Return $"{(b + (1 << 10) - 1) \ (1 << 10):N0} KB"
        If b < 1 << 30 Then Return $"{b / (1 << 20):N1} MB"
        Return $"{b / (1 << 30):N2} GB"
    End Function

    Public Function Dauer(sekunden As Double) As String
        ' NaN, negative values or more than 100 hours yield a dash. Hours do not wrap at 24, so
        ' 90061 s gives 25:01:01.
        If Double.IsNaN(sekunden) OrElse sekunden < 0 OrElse sekunden > 100 * 60 * 60 Then Return "–"
        Dim z = TimeSpan.FromSeconds(Math.Round(sekunden))
        Return $"{CInt(Math.Floor(z.TotalHours)):00}:{z.Minutes:00}:{z.Seconds:00}"
    End Function

    Public Function Promille(fertig As Long, gesamt As Long) As Integer
        ' The result is clamped to 0..1000 and a total of zero or less gives 0; for example, 1 of
        ' 3 gives 1000 \ 3 = 333.
        Return If(gesamt > 0,
            CInt(Math.Clamp(fertig * 1000L \ gesamt, 0L, 1000L)),
            0)
    End Function

    Public Function Dateiname(s As String) As String
        Dim inv = IO.Path.GetInvalidFileNameChars()
        Return New String(s.Select(Function(c) If(inv.Contains(c), "_"c, c)).ToArray())
    End Function

    ' FTP/SFTP-Pfade sind immer posix: forward slash, absolut, ohne Trailing-Slash (außer root)
    Public Function RNorm(p As String) As String
        ' Null gives "/", and "dir\sub/" gives "/dir/sub".
        Return "/" & If(p, "").Replace("\"c, "/"c).Trim("/"c)
    End Function

    Public Function RJoin(ordner As String, name As String) As String
        Return ordner.TrimEnd("/"c) & "/" & name
    End Function

    Public Function Eltern(p As String) As String
        Dim pos = p.TrimEnd("/"c).LastIndexOf("/"c)
        ' Position 0 means the only slash is the leading one, so "/a" and "/" both get "/" as
        ' parent, while "/a/b/" gives "/a".
        Return If(pos > 0, p.Substring(0, pos), "/")
    End Function

    Public Function Verschluesseln(s As String) As String
        If String.IsNullOrEmpty(s) Then Return ""
        Return Convert.ToBase64String(ProtectedData.Protect(Encoding.UTF8.GetBytes(s), Nothing, DataProtectionScope.CurrentUser))
    End Function

    Public Function Entschluesseln(s As String) As String
        If String.IsNullOrEmpty(s) Then Return ""
        Try
            Return Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(s), Nothing, DataProtectionScope.CurrentUser))
        Catch
            ' Unprotect succeeds only for the same Windows user; any failure, such as bad Base64
            ' or data from another account, returns an empty string.
            Return ""
        End Try
    End Function

End Module
