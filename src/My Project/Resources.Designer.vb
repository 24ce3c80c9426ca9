Namespace My.Resources

    '''<summary>
    '''  Classe de recursos fortemente tipada, para as imagens dos botões.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("LeituraDeRetornoRemessa.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property luupa() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("luupa"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Limpar() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Limpar"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Sair__1_() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Sair__1_"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
