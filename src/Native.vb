' Wraps the Windows shell and COM calls the UI needs: file-type icons and type names, glyph images
' drawn from a symbol font, taskbar progress and .lnk shortcuts. IconKey fills the shared Icons
' list and the Typen cache together, with one entry per lowercase extension plus one for folders,
' and TypName depends on that cache.
Imports System.Drawing.Text
Imports System.Runtime.InteropServices

Friend Module Native

    <DllImport("shell32.dll", CharSet:=CharSet.Unicode)>
    Private Function SHGetFileInfo(pszPath As String, dwFileAttributes As UInt32, ByRef psfi As SHFILEINFO, cbFileInfo As UInt32, uFlags As UInt32) As IntPtr
    End Function

    <DllImport("user32.dll")>
    Private Function DestroyIcon(hIcon As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Images are stored under the keys that IconKey returns, so controls bound to this list can
    ''' refer to them by key.
    ''' </summary>
    Public ReadOnly Icons As New ImageList With {
        .ColorDepth = ColorDepth.Depth32Bit,
        .ImageSize = SystemInformation.SmallIconSize
        }

    Private ReadOnly Typen As New Dictionary(Of String, String)

    Public Function IconKey(name As String, ordner As Boolean) As String
        Dim key = If(ordner, "<dir>", IO.Path.GetExtension(name).ToLowerInvariant())
        If Not Typen.ContainsKey(key) Then
            Dim info As New SHFILEINFO
            ' With SHGFI_USEFILEATTRIBUTES the shell resolves the icon and type from the dummy
            ' name "x" plus the extension and the given attribute, so no real file has to exist.
            SHGetFileInfo("x" & If(ordner, "", key), If(ordner, FILE_ATTRIBUTE_DIRECTORY, FILE_ATTRIBUTE_NORMAL), info,
                          CUInt(Marshal.SizeOf(info)), SHGFI_ICON Or SHGFI_TYPENAME Or SHGFI_USEFILEATTRIBUTES Or SHGFI_SMALLICON)
            Dim bmp = AlsBild(info.hIcon)
            If bmp IsNot Nothing Then Icons.Images.Add(key, bmp)
            ' A type name is cached even when no icon came back, so each key is queried only once;
            ' an empty type name falls back to "Datei".
            Typen(key) = If(String.IsNullOrEmpty(info.szTypeName), "Datei", info.szTypeName)
        End If
        Return key
    End Function

    Public Function TypName(name As String, ordner As Boolean) As String
        ' Going through IconKey first guarantees the key is in Typen before the lookup.
        Return Typen(IconKey(name, ordner))
    End Function

    Friend ReadOnly SymbolSchrift As String =
        If(FontFamily.Families.Any(Function(f) f.Name = "Segoe Fluent Icons"), "Segoe Fluent Icons", "Segoe MDL2 Assets")

    ' Segoe-MDL2-Assets-Codepoints
    Public Const SymbolVerbinden As Integer = &HE703
    Public Const SymbolListe As Integer = &HE8FD
    Public Const SymbolEinstellungen As Integer = &HE713
    ''' <summary>Globus</summary>
    Public Const SymbolGlobus As Integer = &HE774
    Public Const SymbolAktualisieren As Integer = &HE72C

    Private Function AlsBild(hIcon As IntPtr) As Bitmap
        If hIcon = IntPtr.Zero Then Return Nothing
        Using ico = Icon.FromHandle(hIcon)
            Dim bmp = ico.ToBitmap()
            ' The icon handle from SHGetFileInfo belongs to the caller, so it is destroyed once
            ' ToBitmap has produced a separate bitmap.
            DestroyIcon(hIcon)
            Return bmp
        End Using
    End Function

    Public Function Symbol(code As Integer, groesse As Size, farbe As Color) As Image
        Dim bild As New Bitmap(groesse.Width, groesse.Height)
        Using g = Graphics.FromImage(bild),
              font As New Font(SymbolSchrift, groesse.Height * 0.8F, GraphicsUnit.Pixel),
              br As New SolidBrush(farbe),
              sf As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
            g.TextRenderingHint = TextRenderingHint.AntiAliasGridFit
            g.DrawString(ChrW(code), font, br, New RectangleF(0, 0, groesse.Width, groesse.Height), sf)
        End Using
        Return bild
    End Function

    Private _taskbar As ITaskbarList3

    Public Sub TaskleistenFortschritt(f As Form, fertig As Long, gesamt As Long)
        Try
            ' The taskbar object is created once per process, and HrInit is called on it before
            ' any other method.
            If _taskbar Is Nothing Then
                _taskbar = CType(Activator.CreateInstance(Type.GetTypeFromCLSID(
                               New Guid("56FDF344-FD6D-11d0-958A-006097C9A090"))), ITaskbarList3)
                _taskbar.HrInit()
            End If
            ' A total of zero or less clears the indicator; otherwise the done value is clamped to
            ' 0..total. All errors are swallowed, so a failing taskbar call never reaches the
            ' caller.
            If gesamt > 0 Then
                _taskbar.SetProgressState(f.Handle, PN_NORMAL)
                _taskbar.SetProgressValue(f.Handle, CType(Math.Clamp(fertig, 0, gesamt), UInt64), CType(gesamt, UInt64))
            Else
                _taskbar.SetProgressState(f.Handle, PN_NOPROGRESS)
            End If
        Catch
        End Try
    End Sub

    Public Sub Verknuepfung(datei As String, argumente As String, beschreibung As String)
        Dim sl = CType(Activator.CreateInstance(Type.GetTypeFromCLSID(
                       New Guid("00021401-0000-0000-C000-000000000046"))), IShellLinkW)
        ' Each shortcut starts the running executable with the given arguments, uses its folder as
        ' working directory and takes its first icon.
        Dim exe = Application.ExecutablePath
        sl.SetPath(exe)
        sl.SetArguments(argumente)
        sl.SetDescription(beschreibung)
        sl.SetWorkingDirectory(IO.Path.GetDirectoryName(exe))
        sl.SetIconLocation(exe, 0)
        ' The link is written to disk through its IPersistFile interface, and the COM object is
        ' then released explicitly.
        CType(sl, Runtime.InteropServices.ComTypes.IPersistFile).Save(datei, True)
        Marshal.ReleaseComObject(sl)
    End Sub

    Private Const SHGFI_ICON As UInt32 = &H100
    Private Const SHGFI_TYPENAME As UInt32 = &H400
    Private Const SHGFI_USEFILEATTRIBUTES As UInt32 = &H10
    Private Const SHGFI_SMALLICON As UInt32 = &H1
    Private Const FILE_ATTRIBUTE_DIRECTORY As UInt32 = &H10
    Private Const FILE_ATTRIBUTE_NORMAL As UInt32 = &H80

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Private Structure SHFILEINFO
        Public hIcon As IntPtr
        Public iIcon As Int32
        Public dwAttributes As UInt32
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)>
        Public szDisplayName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)>
        Public szTypeName As String
    End Structure

    <ComImport, Guid("ea1afb91-9e28-4b86-90e9-9e9f8a5eefaf"),
     InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Private Interface ITaskbarList3
        Sub HrInit()
        Sub AddTab()
        Sub DeleteTab()
        Sub ActivateTab()
        Sub SetActiveAlt()
        Sub MarkFullscreenWindow()
        Sub SetProgressValue(hwnd As IntPtr, completed As ULong, total As ULong)
        Sub SetProgressState(hwnd As IntPtr, state As Int32)
    End Interface

    Private Const PN_NOPROGRESS As Integer = 0
    Private Const PN_NORMAL As Integer = 2

    <ComImport, Guid("000214F9-0000-0000-C000-000000000046"),
     InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
    Private Interface IShellLinkW
        Sub GetPath()
        Sub GetIDList()
        Sub SetIDList()
        Sub GetDescription()
        Sub SetDescription(<MarshalAs(UnmanagedType.LPWStr)> s As String)
        Sub GetWorkingDirectory()
        Sub SetWorkingDirectory(<MarshalAs(UnmanagedType.LPWStr)> s As String)
        Sub GetArguments()
        Sub SetArguments(<MarshalAs(UnmanagedType.LPWStr)> s As String)
        Sub GetHotkey()
        Sub SetHotkey()
        Sub GetShowCmd()
        Sub SetShowCmd()
        Sub GetIconLocation()
        Sub SetIconLocation(<MarshalAs(UnmanagedType.LPWStr)> s As String, index As Int32)
        Sub SetRelativePath()
        Sub Resolve()
        Sub SetPath(<MarshalAs(UnmanagedType.LPWStr)> s As String)
    End Interface

End Module
