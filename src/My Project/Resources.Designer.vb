Namespace My.Resources

    'The program's resources: the window's icon.
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Crysis_Wars_Server_Manager.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Crysis_Wars() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Crysis_Wars"), System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace
