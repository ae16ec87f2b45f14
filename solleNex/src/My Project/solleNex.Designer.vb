Namespace My.Resources
    ''' <summary>
    ''' Strongly typed access to solleNex.resx, which holds the title icon that showTitleIcon sets.
    ''' </summary>
    Friend Module solleNex
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("solleNex.solleNex", GetType(solleNex).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property GJ() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("GJ"), Global.System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace
