''' <summary>
''' Declares the settings form class, which has no members in this block.
''' </summary>
Public Class EinstellungenForm
End Class
