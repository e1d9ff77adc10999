Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("SimulCAT.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property blank() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("blank"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property blue_clock() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("blue_clock"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property green_spoide() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("green_spoide"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property prismf1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("prismf1"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property red_pencil() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("red_pencil"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
