' Pairs a parallax layer number with the two canvases that tile it horizontally; for the scene
' layer the only canvas sits in LeftCanvas and RightCanvas is Nothing.
Imports System.Windows.Controls
Public Class clsBackgroundLayer
    Private intLayer As Short = 1
    Private objRightCanvas As Canvas
    Private objLeftCanvas As Canvas

    Public Property Layer() As Short
        Get
            Layer = intLayer
        End Get
        Set(ByVal value As Short)
            intLayer = value
        End Set
    End Property

    Public Property RightCanvas() As Canvas
        Get
            RightCanvas = objRightCanvas
        End Get
        Set(ByVal value As Canvas)
            objRightCanvas = value
        End Set
    End Property

    Public Property LeftCanvas() As Canvas
        Get
            LeftCanvas = objLeftCanvas
        End Get
        Set(ByVal value As Canvas)
            objLeftCanvas = value
        End Set
    End Property

    ''' <summary>
    ''' CShort throws an overflow for layer numbers outside the Short range.
    ''' </summary>
    Public Sub New(ByVal vintLayer As Integer, ByRef vobjLeftCanvas As Canvas, ByRef vobjRightCanvas As Canvas)
        intLayer = CShort(vintLayer)
        objLeftCanvas = vobjLeftCanvas
        objRightCanvas = vobjRightCanvas
    End Sub
End Class
