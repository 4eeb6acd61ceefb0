Namespace My.Resources

    ''' <summary>
    ''' Typed access to the resources in My Project/Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("AlviTra.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property TalroVo_Logo_Klein() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TalroVo_Logo_Klein"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
