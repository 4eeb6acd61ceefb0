' Stand-in for System.Diagnostics.Process.Start(ProcessStartInfo): Mono 6.8's shell execute gives up
' with "Access denied" when the file is no program, instead of handing it to xdg-open. Here a document
' goes to xdg-open; everything else is System.Diagnostics.Process unchanged.
Friend Class Process
    Inherits Diagnostics.Process

    Public Shared Overloads Function Start(info As ProcessStartInfo) As Diagnostics.Process
        If info.UseShellExecute AndAlso IO.File.Exists(info.FileName) Then Return Start("xdg-open", $"""{info.FileName}""")
        Return Diagnostics.Process.Start(info)
    End Function

End Class
