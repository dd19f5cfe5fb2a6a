Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' Typed access to the images, icons and key in My Project/Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("FendeLin.Grid.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property combo() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("combo", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property vistaCombo() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("vistaCombo", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Checked() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Checked", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property vistaChecked() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("vistaChecked", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Unchecked() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Unchecked", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property vistaUnchecked() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("vistaUnchecked", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Indeterminate() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Indeterminate", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property vistaIndeterminate() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("vistaIndeterminate", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property AutoAdjust() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("AutoAdjust", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Cut() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Cut", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Copy() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Copy", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Paste() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Paste", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property AddRow() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("AddRow", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property AddCol() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("AddCol", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DelRow() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DelRow", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DelCol() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DelCol", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Comment() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Comment", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DelComment() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DelComment", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ARWUP() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("ARWUP", Culture), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property ARWDN() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("ARWDN", Culture), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property ARWL() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("ARWL", Culture), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property ARWR() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("ARWR", Culture), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property key() As Byte()
            Get
                Return CType(ResourceManager.GetObject("key", Culture), Byte())
            End Get
        End Property

    End Module
End Namespace
