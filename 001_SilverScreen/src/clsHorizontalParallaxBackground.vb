' Builds and scrolls a horizontal parallax background out of stacked canvases inside LayoutRoot.
' SetUPBackGround must run first: it creates two side-by-side canvases for each background layer
' from the deepest number down to 2, then one scene canvas as layer 1, raising events so handlers
' can fill each canvas with controls. Each canvas is shrunk by a scale of 1/layer and recorded as
' a clsBackgroundLayer in colBGLayers, with the scene last. MoveLeft and MoveRight shift every
' canvas by a speed that grows as the layer number falls, wrap background pairs so they tile
' without end, and stop at the scene's edges through the ReachedLeft and ReachedRight flags.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Public Class clsHorizontalParallaxBackground
    Private objRnd As Random = Nothing

    ''' <summary>
    ''' A VB Collection, so indexes start at 1; after setup it holds layers intTotalLayers down to
    ''' 2, then the scene at index Count.
    ''' </summary>
    Private colBGLayers As Collection = Nothing
    Private objSceneLayer As Canvas = Nothing
    ''' <summary>
    ''' Set when the scene hits an edge and checked before moving that way; each Move call clears
    ''' the opposite flag, so moving one way re-enables the other.
    ''' </summary>
    Private blnReachedLeft As Boolean = False
    Private blnReachedRight As Boolean = False
    Private intSceneWidth As Integer = 640
    Private intLayerHeight As Integer = 400
    Private intLayerWidth As Integer = 640
    Private intLayerCellSize As Integer = 50
    Private intTotalLayers As Short = 1
    Private LayoutRoot As Canvas = Nothing
    Public Event AddParallexBackgroundLayer(ByRef sender As Object, ByRef e As clsAddParallexBackgroundLayerEventArgs)
    Public Event AddParallexBackgroundObject(ByRef sender As Object, ByRef e As clsAddParallexBackgroundObjectEventArgs)
    Public Property BackgroundLayers() As Collection
        Get
            BackgroundLayers = colBGLayers
        End Get
        Set(ByVal value As Collection)
            colBGLayers = value
        End Set
    End Property

    Public Property SceneLayer() As Canvas
        Get
            SceneLayer = objSceneLayer
        End Get
        Set(ByVal value As Canvas)
            objSceneLayer = value
        End Set
    End Property

    Public Property ReachedLeft() As Boolean
        Get
            ReachedLeft = blnReachedLeft
        End Get
        Set(ByVal value As Boolean)
            blnReachedLeft = value
        End Set
    End Property

    Public Property ReachedRight() As Boolean
        Get
            ReachedRight = blnReachedRight
        End Get
        Set(ByVal value As Boolean)
            blnReachedRight = value
        End Set
    End Property

    ''' <summary>
    ''' colBGLayers stays Nothing until SetUPBackGround runs, so calling MoveLeft or MoveRight
    ''' earlier ends in the error alert.
    ''' </summary>
    Public Sub New(ByVal vintBackgroundLayers As Short, ByVal vintLayerHeight As Short, ByVal vintLayerWidth As Short, _
                   ByVal vintSceneWidth As Short, ByVal vintLayerCellSize As Short, ByRef vLayoutRoot As Canvas)
        objRnd = New Random
        intLayerHeight = vintLayerHeight
        intLayerWidth = vintLayerWidth
        intSceneWidth = vintSceneWidth
        LayoutRoot = vLayoutRoot
        intLayerCellSize = vintLayerCellSize
        intTotalLayers = vintBackgroundLayers
    End Sub

    Public Sub SetUPBackGround()
        Dim intLayer As Integer = 0
        Dim objBGLayer As clsBackgroundLayer = Nothing
        Dim objLeftLayer As Canvas = Nothing
        Dim objRightLayer As Canvas = Nothing
        Try
            colBGLayers = New Collection
            ' With 3 layers this builds layer 3 then 2; with 1 the body never runs. Either way
            ' intLayer is 1 afterwards, the number the scene record gets below.
            For intLayer = intTotalLayers To 2 Step -1
                SetUpBackgroundLayers(objRightLayer, objLeftLayer, intLayer)
                objBGLayer = New clsBackgroundLayer(intLayer, objLeftLayer, objRightLayer)
                colBGLayers.Add(objBGLayer)
            Next

            SetUpSceneLayer(objSceneLayer, 1)
            ' The scene canvas goes in the LeftCanvas slot, which is why the Move methods move
            ' only LeftCanvas for the last item.
            objBGLayer = New clsBackgroundLayer(intLayer, objSceneLayer, Nothing)
            colBGLayers.Add(objBGLayer)
        Catch ex As Exception
            HandleError(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The right canvas is built first at left 0, and the left canvas is placed one intLayerWidth
    ''' further left, so the pair spans two widths side by side.
    ''' </summary>
    Private Sub SetUpBackgroundLayers(ByRef objRightLayer As Canvas, ByRef objLeftLayer As Canvas, ByVal intLayer As Integer)
        Dim clrBGRight As SolidColorBrush = Nothing
        Dim clrBGLeft As SolidColorBrush = Nothing
        clrBGRight = New SolidColorBrush(Color.FromArgb(22, 55, 55, 55))
        clrBGLeft = New SolidColorBrush(Color.FromArgb(22, 55, 55, 55))

        RaiseEvent AddParallexBackgroundLayer(Me, New clsAddParallexBackgroundLayerEventArgs(CShort(intLayer)))
        SetUpBackgroundLayer("R", CShort(intLayer), objRightLayer, clrBGRight)
        RaiseEvent AddParallexBackgroundLayer(Me, New clsAddParallexBackgroundLayerEventArgs(CShort(intLayer)))
        SetUpBackgroundLayer("L", CShort(intLayer), objLeftLayer, clrBGLeft)
        ' A background canvas is intLayerWidth * layer wide but scaled by 1/layer, so it draws
        ' exactly intLayerWidth wide: layer 3 with width 640 is 1920 wide and draws as 640.
        Canvas.SetLeft(objLeftLayer, Canvas.GetLeft(objRightLayer) - intLayerWidth)
    End Sub

    Private Sub SetUpSceneLayer(ByRef objSceneLayer As Canvas, ByVal intLayer As Integer)
        Dim clrBGRight As SolidColorBrush = Nothing
        clrBGRight = New SolidColorBrush(Color.FromArgb(22, 55, 55, 55))

        RaiseEvent AddParallexBackgroundLayer(Me, New clsAddParallexBackgroundLayerEventArgs(CShort(intLayer)))
        SetUpBackgroundLayer("S", CShort(intLayer), objSceneLayer, clrBGRight)
    End Sub

    Private Sub SetUpBackgroundLayer(ByVal strSide As String, ByVal intLayer As Short, ByRef objBackGroundLayer As Canvas, ByVal clrBG As SolidColorBrush)
        Dim sngLocation As Single = 0
        Dim objScale As ScaleTransform = Nothing
        Dim intLeft As Integer = 0
        Dim sngLayerHeight As Single = 0
        Dim sngTop As Single = 0
        Dim intObjects As Short = 0
        Dim objParArgs As clsAddParallexBackgroundObjectEventArgs = Nothing
        Try
            ' Drawn height after scaling, used only to centre the canvas vertically: height 400 on
            ' layer 2 gives 200, and with a LayoutRoot height of 480 the top is 240 - 100 = 140.
            sngLayerHeight = CSng(intLayerHeight * (1 / intLayer))
            objBackGroundLayer = New Canvas
            objBackGroundLayer.Name = "BGLayer" & strSide & intLayer.ToString
            objBackGroundLayer.Background = clrBG
            Canvas.SetLeft(objBackGroundLayer, intLeft)
            sngTop = CSng(LayoutRoot.Height / 2 - sngLayerHeight / 2)
            Canvas.SetTop(objBackGroundLayer, sngTop)
            If intLayer = 1 Then
                objBackGroundLayer.Width = intSceneWidth
            Else
                objBackGroundLayer.Width = intLayerWidth * intLayer
            End If
            objBackGroundLayer.Height = intLayerHeight
            objScale = New ScaleTransform
            objScale.ScaleX = 1 / intLayer
            objScale.ScaleY = 1 / intLayer
            objBackGroundLayer.RenderTransform = objScale
            ' One args object is reused for every object on this canvas, so AddAnotherObject,
            ' SelectRandomCoordinates and Location keep whatever a handler set last.
            objParArgs = New clsAddParallexBackgroundObjectEventArgs(objBackGroundLayer, intLayer)
            Do
                ' Cleared each round so a handler that supplies nothing adds nothing, while the
                ' loop still continues as long as AddAnotherObject is True.
                objParArgs.BackgroundObject = Nothing
                RaiseEvent AddParallexBackgroundObject(Me, objParArgs)
                If Not IsNothing(objParArgs.BackgroundObject) Then
                    intObjects += 1
                    objParArgs.BackgroundObject.Name = "BGObject_" & intObjects.ToString & "_side_" & strSide & "_layer_" & intLayer.ToString
                    If objParArgs.SelectRandomCoordinates Then
                        ' Picks a random multiple of intLayerCellSize within the width: width
                        ' 1280, cell 50 and a random 0.5 give 12.8, which CInt rounds to 13, so
                        ' 650.
                        sngLocation = CInt(objRnd.NextDouble * objBackGroundLayer.Width / intLayerCellSize) * intLayerCellSize
                    Else
                        sngLocation = objParArgs.Location
                    End If
                    ' Pulls an overhanging object back by its own width: location 1250 with an
                    ' object 100 wide on a 1280 canvas becomes 1150.
                    If sngLocation + objParArgs.BackgroundObject.Width > objBackGroundLayer.Width Then
                        sngLocation = CSng(sngLocation - objParArgs.BackgroundObject.Width)
                    End If
                    Canvas.SetLeft(objParArgs.BackgroundObject, sngLocation)
                    Canvas.SetTop(objParArgs.BackgroundObject, objBackGroundLayer.Height - objParArgs.BackgroundObject.Height)
                    objBackGroundLayer.Children.Add(objParArgs.BackgroundObject)
                End If
            Loop Until Not objParArgs.AddAnotherObject
            LayoutRoot.Children.Add(objBackGroundLayer)
        Catch ex As Exception
            HandleError(ex.ToString)
        End Try
    End Sub

    Public Sub MoveLeft(ByVal sngSpeed As Single, ByVal elapsed As TimeSpan)
        Dim sngInc As Single = 0
        Dim intLayer As Short = 0
        Dim objBGLayer As clsBackgroundLayer = Nothing
        Try
            blnReachedRight = False
            If Not blnReachedLeft Then
                For intLayer = 1 To CShort(colBGLayers.Count - 1)
                    objBGLayer = DirectCast(colBGLayers.Item(intLayer), clsBackgroundLayer)
                    ' Speed per second is sngSpeed * (intTotalLayers - layer + 0.5): with 3 layers
                    ' and speed 100 that is 50 for layer 3, 150 for layer 2 and 250 for the scene,
                    ' so nearer layers move faster; multiplying by elapsed seconds ties motion to
                    ' time rather than frame count.
                    sngInc = CSng(sngSpeed * intTotalLayers - sngSpeed * (objBGLayer.Layer - 0.5))
                    MoveLayerLeft(objBGLayer.LeftCanvas, objBGLayer.Layer, CSng(sngInc * elapsed.TotalSeconds))
                    MoveLayerLeft(objBGLayer.RightCanvas, objBGLayer.Layer, CSng(sngInc * elapsed.TotalSeconds))
                Next
                objBGLayer = DirectCast(colBGLayers.Item(colBGLayers.Count), clsBackgroundLayer)
                sngInc = CSng(sngSpeed * intTotalLayers - sngSpeed * (objBGLayer.Layer - 0.5))
                MoveLayerLeft(objBGLayer.LeftCanvas, objBGLayer.Layer, CSng(sngInc * elapsed.TotalSeconds))
            End If
        Catch ex As Exception
            HandleError(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' For the scene the check runs before the move: once its left edge is already past 0 the
    ''' increment is dropped and ReachedLeft is set; otherwise the flag is cleared.
    ''' </summary>
    Private Sub MoveLayerLeft(ByRef objLayer As Canvas, ByVal intLayer As Short, ByVal sngIncr As Single)
        If Not IsNothing(objLayer) Then
            If intLayer = 1 Then
                If Canvas.GetLeft(objLayer) > 0 Then
                    sngIncr = 0
                    blnReachedLeft = True
                Else
                    blnReachedLeft = False
                End If
            End If
            Canvas.SetLeft(objLayer, Canvas.GetLeft(objLayer) + sngIncr)
            ' A background canvas more than one width to the right jumps back two widths, behind
            ' its partner, so the pair keeps tiling: with width 640, left 650 becomes -630.
            If intLayer > 1 And Canvas.GetLeft(objLayer) > intLayerWidth Then
                Canvas.SetLeft(objLayer, Canvas.GetLeft(objLayer) - intLayerWidth * 2)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of MoveLeft with the increments negated, so canvases shift leftward; nothing moves
    ''' while ReachedRight is set.
    ''' </summary>
    Public Sub MoveRight(ByVal sngSpeed As Single, ByVal elapsed As TimeSpan)
        Dim sngInc As Single = 0
        Dim intLayer As Short = 0
        Dim objBGLayer As clsBackgroundLayer = Nothing
        Try
            blnReachedLeft = False
            If Not blnReachedRight Then
                For intLayer = 1 To CShort(colBGLayers.Count - 1)
                    objBGLayer = DirectCast(colBGLayers.Item(intLayer), clsBackgroundLayer)
                    sngInc = CSng(sngSpeed * intTotalLayers - sngSpeed * (objBGLayer.Layer - 0.5))
                    MoveLayerRight(objBGLayer.LeftCanvas, objBGLayer.Layer, CSng(sngInc * -1 * elapsed.TotalSeconds))
                    MoveLayerRight(objBGLayer.RightCanvas, objBGLayer.Layer, CSng(sngInc * -1 * elapsed.TotalSeconds))
                Next
                objBGLayer = DirectCast(colBGLayers.Item(colBGLayers.Count), clsBackgroundLayer)
                sngInc = CSng(sngSpeed * intTotalLayers - sngSpeed * (objBGLayer.Layer - 0.5))
                MoveLayerRight(objBGLayer.LeftCanvas, objBGLayer.Layer, CSng(sngInc * -1 * elapsed.TotalSeconds))
            End If
        Catch ex As Exception
            HandleError(ex.ToString)
        End Try
    End Sub

    Private Sub MoveLayerRight(ByRef objLayer As Canvas, ByVal intLayer As Short, ByVal sngIncr As Single)
        If Not IsNothing(objLayer) Then
            If intLayer = 1 Then
                ' With scene width 1280 and layer width 640 the scene stops once left < -640,
                ' where its right edge reaches intLayerWidth.
                If Canvas.GetLeft(objLayer) < 0 - (intSceneWidth - intLayerWidth) Then
                    sngIncr = 0
                    blnReachedRight = True
                Else
                    blnReachedRight = False
                End If
            End If
            Canvas.SetLeft(objLayer, Canvas.GetLeft(objLayer) + sngIncr)
            ' The mirror wrap: with width 640, left -650 becomes 630, after its partner.
            If intLayer > 1 And Canvas.GetLeft(objLayer) < 0 - intLayerWidth Then
                Canvas.SetLeft(objLayer, Canvas.GetLeft(objLayer) + intLayerWidth * 2)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Calls inside this class resolve here rather than to the module's HandleError, so errors
    ''' always show an alert regardless of objDebugMode.
    ''' </summary>
    Private Sub HandleError(ByVal strErrMsg As String)
        Try
            System.Windows.Browser.HtmlPage.Window.Alert(strErrMsg)
        Catch ex As Exception

        End Try
    End Sub
End Class
