Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' Strongly typed access to My\Resources.resx: the images of the buttons and dialogs.
    ''' </summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("EvroVik.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property unlock64() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("unlock64", Culture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property call3() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("call3", Culture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property earth2() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("earth2", Culture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property history() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("history", Culture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property nastr_fin() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("nastr_fin", Culture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Hungdown_fin() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Hungdown_fin", Culture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Hungup_fin() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Hungup_fin", Culture), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
