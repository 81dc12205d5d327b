Option Strict On
Option Explicit On

Namespace My.Resources

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("GLPIToolBox_Updater.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property annuler_erreur_32() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("annuler_erreur_32"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MELBEDEX_ZALLAREL_QR() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MELBEDEX_ZALLAREL_QR"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
