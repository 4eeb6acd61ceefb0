''' <summary>
''' Holds one listed entry's data; string properties start as empty strings instead of Nothing,
''' while the others keep their type defaults, such as zero size and Date.MinValue.
''' </summary>
Public Class RemoteItem
    Public Property Name As String = ""
    Public Property FullPath As String = ""
    Public Property IsDir As Boolean
    Public Property IsLink As Boolean
    Public Property Size As Long
    Public Property Modified As Date
    Public Property Rights As String = ""
    Public Property Owner As String = ""
End Class
