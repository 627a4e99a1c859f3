Namespace My.Resources

    ' The program's resources: the save button images and the English strings that rm.GetString
    ' is given.
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Teldalor.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Button_Save() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Button_Save"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Button_Save_Select() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Button_Save_Select"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Button_Save_Enter() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Button_Save_Enter"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
