Namespace My.Resources
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Liveupdate.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property globe() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("globe"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property LOGO_transparent() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LOGO_transparent"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
