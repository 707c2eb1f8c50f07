Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  Strongly typed access to the images in My/Resources.resx.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Steuerelement_Wandaufbau_TORVOLIO.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property btn_off_down() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btn_off_down", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btn_off_up() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btn_off_up", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property copy_icon() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("copy_icon", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Folderdocuments() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Folderdocuments", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
