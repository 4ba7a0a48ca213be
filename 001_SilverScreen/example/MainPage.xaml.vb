Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

''' <summary>
''' Puts the library's controls that MissleCommand does not use to work: Left and Right scroll a
''' parallax background, a character steps through its strip, a VR control shows a grid image one
''' cell at a time, and a box can be dragged about.
''' </summary>
Partial Public Class MainPage
    Inherits UserControl

#Region "Member Variables"
    Private WithEvents objGameLoop As SilverScreen.StoryboardGameLoop
    Private WithEvents objParallax As SilverScreen.clsHorizontalParallaxBackground
    Private objCharacter As SilverScreen.GenericCharacter
    Private objVrControl As SilverScreen.VrCntrl
    Private objDragAndDrop As SilverScreen.clsDragAndDrop
    ''' <summary>
    ''' Set by the Left (-1) and Right (1) keys; the background scrolls that way on each update
    ''' until the scene's edge stops it.
    ''' </summary>
    Private intScrollDirection As Integer = 0
    Private intObjectsOnCanvas As Integer = 0
    Private sngScrollSpeed As Single = 100
#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub MainPage_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim strErrMsg As String = ""

        ' Two background layers and a scene of 2000, drawn behind the controls below.
        objParallax = New SilverScreen.clsHorizontalParallaxBackground(3, 400, 640, 2000, 50, ParallaxRoot)
        objParallax.SetUPBackGround()

        ' A grid of 5 by 3 frames of 80x60; the columns wrap, the rows stop at the edge.
        objVrControl = New SilverScreen.VrCntrl(80, 60, 5, 3, True, False, "Images/Grid.png", 1, False)
        Canvas.SetLeft(objVrControl, 40)
        Canvas.SetTop(objVrControl, 20)
        LayoutRoot.Children.Add(objVrControl)

        objCharacter = New SilverScreen.GenericCharacter
        Canvas.SetLeft(objCharacter, 288)
        Canvas.SetTop(objCharacter, 380)
        LayoutRoot.Children.Add(objCharacter)
        objCharacter.ControlSize = New Rect(0, 0, 64, 64)
        ' Four frames of 64x64 side by side, ten a second.
        If Not objCharacter.AddStrip("Walk", "Images/Walk.png", 4, 64, 256, 64, 64, 10, strErrMsg) Then
            SilverScreen.CommonHelpers.HandleError(strErrMsg)
        End If

        objDragAndDrop = New SilverScreen.clsDragAndDrop(ucDragBox)

        ' A tick every 100 ms, one frame of the character's strip.
        objGameLoop = New SilverScreen.StoryboardGameLoop(Me, 100)
        objGameLoop.Start()
    End Sub

    Private Sub MainPage_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.Key = Key.Left Then intScrollDirection = -1
        If e.Key = Key.Right Then intScrollDirection = 1
    End Sub

    Private Sub objGameLoop_Update(ByVal sender As Object, ByVal elapsed As TimeSpan) Handles objGameLoop.Update
        If intScrollDirection < 0 Then objParallax.MoveLeft(sngScrollSpeed, elapsed)
        If intScrollDirection > 0 Then objParallax.MoveRight(sngScrollSpeed, elapsed)
        objCharacter.Update()
    End Sub

    ''' <summary>
    ''' Three objects on each canvas, at random cells: hills on the background layers, houses on
    ''' the scene.
    ''' </summary>
    Private Sub objParallax_AddParallexBackgroundObject(ByRef sender As Object, ByRef e As SilverScreen.clsAddParallexBackgroundObjectEventArgs) Handles objParallax.AddParallexBackgroundObject
        e.BackgroundObject = New UserControl With {.Width = 100, .Height = 40 * e.Layer}
        intObjectsOnCanvas += 1
        e.AddAnotherObject = intObjectsOnCanvas < 3
        If Not e.AddAnotherObject Then intObjectsOnCanvas = 0
    End Sub

End Class
