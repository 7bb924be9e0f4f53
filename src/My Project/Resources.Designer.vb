Namespace My.Resources

    ''' <summary>
    ''' The images of Resources.resx (blank placeholders: the art is not part of the tool).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("TransferTool.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property collapsearrow() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("collapsearrow"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property expandarrow() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("expandarrow"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
