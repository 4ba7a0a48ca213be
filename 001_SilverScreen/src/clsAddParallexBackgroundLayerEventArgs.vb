''' <summary>
''' Carries the number of the layer whose canvas is about to be built, for handlers of
''' AddParallexBackgroundLayer.
''' </summary>
Public Class clsAddParallexBackgroundLayerEventArgs
    Inherits System.EventArgs
    Private intLayer As Short

    Public Property Layer() As Short
        Get
            Layer = intLayer
        End Get
        Set(ByVal value As Short)
            intLayer = value
        End Set
    End Property

    Public Sub New(ByVal vintLayer As Short)
        intLayer = vintLayer
    End Sub
End Class
