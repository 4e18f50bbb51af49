Namespace My.Resources

    ''' <summary>
    ''' The message table ZALVALIX.MAGIC.Common.Resources (My Project\Resources.resx), which the
    ''' other parts also read through their own ResourceManager.
    ''' </summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("ZALVALIX.MAGIC.Common.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property E00000001() As String
            Get
                Return ResourceManager.GetString("E00000001")
            End Get
        End Property

        Friend ReadOnly Property E00000002() As String
            Get
                Return ResourceManager.GetString("E00000002")
            End Get
        End Property

    End Module

End Namespace
