Namespace My.Resources

    ''' <summary>
    ''' The program's own resources, read from My Project\Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("LocalDataMigration.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property DordeVex_light() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("DordeVex_light"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property sqlite3() As Byte()
            Get
                Return CType(ResourceManager.GetObject("sqlite3"), Byte())
            End Get
        End Property
    End Module
End Namespace
