'------------------------------------------------------------------------------
' The strongly typed access to My Project/Resources.resx, as the resource designer writes it.
'------------------------------------------------------------------------------
Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("LORVAVEX.MINETRA.xBook.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>The event handler definitions: one row per handler with its licence code.</summary>
        Friend ReadOnly Property eBookEditionEventHandlerDefinition() As String
            Get
                Return ResourceManager.GetString("eBookEditionEventHandlerDefinition")
            End Get
        End Property
    End Module
End Namespace
