Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The button images in My/Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private ReadOnly ResourceManagerM As New Global.System.Resources.ResourceManager("SSLConfigurationUtility.Resources", GetType(Resources).Assembly)

        Friend ReadOnly Property ButtonSave() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManagerM.GetObject("ButtonSave"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ButtonCancel() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManagerM.GetObject("ButtonCancel"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
