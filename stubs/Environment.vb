' Stand-in for System.Environment's special folders as Windows gives them: Mono answers "" for SendTo
' and names the Desktop folder whether it exists or not. Here SendTo lies where Windows keeps it,
' below the application data folder, and every folder returned exists. Everything else is
' System.Environment unchanged.
Friend NotInheritable Class Environment

    Public Enum SpecialFolder
        ApplicationData = System.Environment.SpecialFolder.ApplicationData
        DesktopDirectory = System.Environment.SpecialFolder.DesktopDirectory
        SendTo = System.Environment.SpecialFolder.SendTo
    End Enum

    Public Shared Function GetFolderPath(ordner As SpecialFolder) As String
        Dim pfad = If(ordner = SpecialFolder.SendTo,
                      IO.Path.Combine(GetFolderPath(SpecialFolder.ApplicationData), "Microsoft", "Windows", "SendTo"),
                      System.Environment.GetFolderPath(CType(ordner, System.Environment.SpecialFolder)))
        Return IO.Directory.CreateDirectory(pfad).FullName
    End Function

    Public Shared ReadOnly Property UserName As String
        Get
            Return System.Environment.UserName
        End Get
    End Property

End Class
