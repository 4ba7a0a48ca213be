' Carries one request for a background object between the parallax background and its handlers.
' The sender fills in the target canvas and layer number; the handler returns the control to
' place, says whether to place it at a random or a given position, and whether it wants to be
' asked again.
Imports System.Windows.Controls
Public Class clsAddParallexBackgroundObjectEventArgs
    Inherits System.EventArgs
    Private objBackgroundObject As UserControl = Nothing
    Private objBackgroundLayer As Canvas = Nothing
    Private blnAddAnotherObject As Boolean = False
    ''' <summary>
    ''' Defaults to True, so objects are placed at random unless a handler switches this off.
    ''' </summary>
    Private blnSelectRandomCoordinates As Boolean = True
    Private intLayer As Short = 0
    ''' <summary>
    ''' Read only when SelectRandomCoordinates is False; a horizontal position in the canvas's
    ''' unscaled coordinates.
    ''' </summary>
    Private sngLocation As Single = 0

    Public Property BackgroundObject() As UserControl
        Get
            BackgroundObject = objBackgroundObject
        End Get
        Set(ByVal value As UserControl)
            objBackgroundObject = value
        End Set
    End Property

    Public Property BackgroundLayer() As Canvas
        Get
            BackgroundLayer = objBackgroundLayer
        End Get
        Set(ByVal value As Canvas)
            objBackgroundLayer = value
        End Set
    End Property

    ''' <summary>
    ''' Asking again is opt-in: the filling loop keeps raising the event only while a handler leaves
    ''' this True.
    ''' </summary>
    Public Property AddAnotherObject() As Boolean
        Get
            AddAnotherObject = blnAddAnotherObject
        End Get
        Set(ByVal value As Boolean)
            blnAddAnotherObject = value
        End Set
    End Property

    Public Property SelectRandomCoordinates() As Boolean
        Get
            SelectRandomCoordinates = blnSelectRandomCoordinates
        End Get
        Set(ByVal value As Boolean)
            blnSelectRandomCoordinates = value
        End Set
    End Property

    Public Property Layer() As Short
        Get
            Layer = intLayer
        End Get
        Set(ByVal value As Short)
            intLayer = value
        End Set
    End Property

    Public Property Location() As Single
        Get
            Location = sngLocation
        End Get
        Set(ByVal value As Single)
            sngLocation = value
        End Set
    End Property

    Public Sub New(ByRef vobjBackgroundLayer As Canvas, ByVal vintLayer As Short)
        objBackgroundLayer = vobjBackgroundLayer
        intLayer = vintLayer
    End Sub
End Class
