' Stand-in for the shortcut keys of a control's ContextMenuStrip, which Windows Forms hands on in
' Control.ProcessCmdKey and Mono's Control does not: F5, F7, F2 and Del of the file list's menu.
Partial Public Class ConnectionPanel

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        Dim eintrag = Menue.Items.OfType(Of ToolStripMenuItem)().FirstOrDefault(Function(i) i.ShortcutKeys = keyData)
        If Liste.Focused AndAlso eintrag IsNot Nothing Then
            eintrag.PerformClick()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

End Class
