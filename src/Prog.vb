''' <summary>
''' Passes each reported value straight to the delegate given at construction, synchronously on the
''' reporting thread, with no synchronization context captured.
''' </summary>
Friend Class Prog(Of T)
    Implements IProgress(Of T)

    Private ReadOnly _aktion As Action(Of T)

    Public Sub New(aktion As Action(Of T))
        _aktion = aktion
    End Sub

    Public Sub Report(value As T) Implements IProgress(Of T).Report
        _aktion(value)
    End Sub
End Class
