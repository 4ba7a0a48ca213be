Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports SilverScreen
Imports Xunit

''' <summary>
''' The library's example app, started from its App as the host starts it.
''' </summary>
Public Class ExampleTests
    Inherits HostTest

    ''' <summary>
    ''' Boots the example app through the host before each test. The single test then drives the app
    ''' with key and mouse input and checks where the background, the character's frame strip and
    ''' the two draggable controls end up.
    ''' </summary>
    Public Sub New()
        Host.StartApp(GetType(SilverScreenExample.App))
    End Sub

    <Fact>
    Public Sub KeysScrollTheBackgroundTheCharacterWalksAndDragsMoveTheControls()
        Dim objRoot As Canvas = CType(Host.Find("LayoutRoot"), Canvas)
        Dim objImage As UIElement = CType(objRoot.Children.OfType(Of GenericCharacter)().Single().FindName("ActiveImage"), UIElement)
        Dim lstFrames As New HashSet(Of Double)
        Host.KeyDown("-", "Right")
        For intTick As Integer = 1 To 6
            Host.RunFrames(110)
            lstFrames.Add(Canvas.GetLeft(objImage))
        Next
        Assert.InRange(Canvas.GetLeft(Host.Find("BGLayerS1")), -400, -100)
        Assert.True(lstFrames.Count > 1)
        ' The strip's image steps only by whole 64-pixel frames, so every sampled left must be one
        ' of the four frame offsets.
        Assert.All(lstFrames, Sub(dblLeft) Assert.Contains(dblLeft, {0.0, -64, -128, -192}))

        Dim objVr As VrCntrl = objRoot.Children.OfType(Of VrCntrl)().Single()
        Host.MouseDown("MouseControl", 60, 40)
        Host.MouseMove("MouseControl", 70, 40)
        Host.MouseUp("MouseControl", 70, 40)
        Assert.Equal(-80.0, CType(objVr.FindName("TranslateImage"), TranslateTransform).X)
        Dim objBox As UIElement = Host.Find("ucDragBox")
        Host.MouseDown("ucDragBox", 530, 30)
        Host.MouseMove("ucDragBox", 500, 100)
        ' Pressing at 530,30 and moving to 500,100 shifts the box by -30 and +70. Ending at 490,90
        ' therefore means it started at 520,20.
        Assert.Equal({490.0, 90}, {Canvas.GetLeft(objBox), Canvas.GetTop(objBox)})
    End Sub

End Class
