''' <summary>
''' Bundles a bitmap, a Graphics object and the DataValues collection into one argument object. Only
''' Bitmap has a setter, so Graphics and Items are fixed by the three-argument constructor. The
''' parameterless constructor leaves all three as Nothing.
''' </summary>
Public Class JpgRenderEventArgs

    Private _bmp As System.Drawing.Bitmap
    Private _g As System.Drawing.Graphics
    Private _Items As DataValues

    Public Sub New()
    End Sub

    Public Sub New(ByVal bitmap As Drawing.Bitmap, ByVal graphics As Drawing.Graphics, ByVal items As DataValues)
        _bmp = bitmap
        _g = graphics
        _Items = items
    End Sub

    Public Property Bitmap() As System.Drawing.Bitmap
        Get
            Return Me._bmp
        End Get
        Set(ByVal Value As Drawing.Bitmap)
            Me._bmp = Value
        End Set
    End Property

    Public ReadOnly Property Grahics() As System.Drawing.Graphics
        Get
            Return Me._g
        End Get
    End Property

    Public ReadOnly Property Items() As DataValues
        Get
            Return Me._Items
        End Get
    End Property
End Class
