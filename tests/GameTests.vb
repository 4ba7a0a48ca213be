Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports MissleCommand
Imports SilverScreen
Imports Xunit

''' <summary>
''' MissleCommand started from its App as the host starts it, and played through the host's input.
''' </summary>
Public Class GameTests
    Inherits HostTest

    ''' <summary>
    ''' Each test starts MissleCommand afresh through the host, steers it with clicks, keys and
    ''' frame runs, and reads the outcome back from the visual tree by element name. Helpers use
    ''' reflection on the page's non-public members to cap the meteor emitter at one particle, force
    ''' the meteor count or the score, and pin a meteor onto a city. That way a test sees only what
    ''' it caused. The frame counts given to RunFrames decide how much game time passes before each
    ''' check.
    ''' </summary>
    Public Sub New()
        Host.StartApp(GetType(App))
    End Sub

#Region "Helpers"

    Private Shared Function Root() As Canvas
        Return CType(Host.Find("LayoutRoot"), Canvas)
    End Function

    Private Shared Function Text(ByVal strName As String) As String
        Return CType(Host.Find(strName), TextBlock).Text
    End Function

    ''' <summary>
    ''' An ArgumentException from Host.Find is read as the element not being shown, so the check
    ''' returns False instead of failing the test.
    ''' </summary>
    Private Shared Function IsShown(ByVal strName As String) As Boolean
        Try
            Host.Find(strName)
            Return True
        Catch ex As ArgumentException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The fading message's text, shown or faded.
    ''' </summary>
    Private Shared Function Message() As String
        ' Goes through FindName on the box rather than Host.Find, because Host.Find stops finding
        ' txtTextBlock once the message has faded, as the level-one test checks.
        Return CType(Root().Children.OfType(Of FadeMsgBox)().Single().FindName("txtTextBlock"), TextBlock).Text
    End Function

    Private Shared Function Meteors() As List(Of Meteor)
        ' Only visible meteors are counted, so an empty list means no meteor is on screen even if
        ' Meteor controls remain on the root.
        Return Root().Children.OfType(Of Meteor)().Where(Function(m) m.Visibility = Visibility.Visible).ToList()
    End Function

    Private Shared Function Cities() As List(Of City)
        Return Root().Children.OfType(Of City)().ToList()
    End Function

    Private Shared Function Panel() As HighScores
        Return Root().Children.OfType(Of HighScores)().Single()
    End Function

    ''' <summary>
    ''' Looks first for a non-public instance field on Page and falls back to a non-public property,
    ''' reading either from the current root visual. A name that is neither makes GetProperty return
    ''' Nothing, and calling GetValue on it throws.
    ''' </summary>
    Private Shared Function PageMember(ByVal strName As String) As Object
        Dim objPage As Object = Application.Current.RootVisual
        Dim objField As FieldInfo = GetType(Page).GetField(strName, BindingFlags.NonPublic Or BindingFlags.Instance)
        If objField IsNot Nothing Then Return objField.GetValue(objPage)
        Return GetType(Page).GetProperty(strName, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(objPage)
    End Function

    Private Shared Sub SetPageField(ByVal strName As String, ByVal objValue As Object)
        GetType(Page).GetField(strName, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Application.Current.RootVisual, objValue)
    End Sub

    ''' <summary>
    ''' Starts level 1 and leaves one meteor falling, so that what a test does to it is all that
    ''' happens.
    ''' </summary>
    Private Shared Function StartWithOneMeteor() As clsParticle
        Host.Click("cmdStartGame")
        ' 200 frames let the LEVEL 1 message fade and the level begin, as the level-one test
        ' checks, so the emitter already holds meteors.
        Host.RunFrames(200)
        Dim objEmitter As clsParticleEmitter = CType(PageMember("objMeteorEmitter"), clsParticleEmitter)
        ' Lowering the maximum to one trims the emitter's collection and canvas to one particle at
        ' once, as the library tests show, so only one meteor is left.
        objEmitter.MaximumNumberOfParticles = 1
        ' Partilces is indexed from 1 here, and index 1 is the single particle left after the cap.
        Return CType(objEmitter.Partilces(1), clsParticle)
    End Function

    ''' <summary>
    ''' Puts the meteor still on the city row at the centre of the city, where its next frame lands.
    ''' </summary>
    Private Shared Sub DropOn(ByVal objMeteor As clsParticle, ByVal objCity As City)
        ' Setting start and end to the same point holds the meteor still. Its x is the city's left
        ' plus 30, so the city at left 220 is hit at 250,440.
        Dim ptCity As New Point(Canvas.GetLeft(objCity) + 30, 440)
        objMeteor.StartingPoint = ptCity
        objMeteor.EndingPoint = ptCity
        ' These frames give the game time to move the meteor onto the city and apply the hit
        ' before the caller checks.
        Host.RunFrames(60)
    End Sub

#End Region

#Region "Start"

    <Fact>
    Public Sub StartShowsNewGamePanel()
        Dim objStart As Button = CType(Host.Find("cmdStartGame"), Button)
        Dim objInstructions As Button = CType(Host.Find("cmdInstructions"), Button)
        Assert.Equal("Start Game", CStr(objStart.Content))
        Assert.Equal("Instructions", CStr(objInstructions.Content))
        ' Start Game above Instructions, apart, and both inside the 240x120 panel.
        Assert.True(Canvas.GetTop(objStart) + objStart.Height <= Canvas.GetTop(objInstructions))
        Assert.All({objStart, objInstructions}, Sub(b) Assert.True(Canvas.GetLeft(b) + b.Width <= 240 AndAlso Canvas.GetTop(b) + b.Height <= 120))

        Assert.False(IsShown("txtUserPrompt"))
        Assert.Empty(Cities())
        ' Missiles' canvas on the launcher, meteors' at the top left.
        Dim objMissiles As Canvas = CType(PageMember("objMissileEmitter"), clsParticleEmitter).EmitterCanvas
        Dim objMeteors As Canvas = CType(PageMember("objMeteorEmitter"), clsParticleEmitter).EmitterCanvas
        Assert.Equal({320.0, 470, 0, 0}, {Canvas.GetLeft(objMissiles), Canvas.GetTop(objMissiles), Canvas.GetLeft(objMeteors), Canvas.GetTop(objMeteors)})
    End Sub

    <Fact>
    Public Sub InstructionsShowAndOkHidesThem()
        Host.Click("cmdInstructions")
        Assert.Equal("INSTRUCTIONS", Text("Heading"))
        Assert.Contains("meteor", Text("txtUserPrompt"))
        Host.Click("cmdOK")
        Assert.False(IsShown("txtUserPrompt"))
        Assert.True(IsShown("cmdStartGame"))
    End Sub

    <Fact>
    Public Sub StartGameShowsLevelOneThenCitiesAndFallingMeteors()
        Host.Click("cmdStartGame")
        Assert.False(IsShown("cmdStartGame"))
        Assert.Equal("LEVEL 1", Text("txtTextBlock"))
        Host.RunFrames(200)
        Assert.False(IsShown("txtTextBlock"))
        Assert.Equal({20.0, 120, 220, 320, 420, 520}, Cities().Select(Function(c) Canvas.GetLeft(c)))
        Assert.All(Cities(), Sub(c) Assert.Equal(380.0, Canvas.GetTop(c)))
        Assert.Equal("SCORE 0", Text("txtScore"))
        Dim objMeteor As Meteor = Meteors().First()
        Dim dblTop As Double = Canvas.GetTop(objMeteor)
        Host.RunFrames(200)
        Assert.True(Canvas.GetTop(objMeteor) > dblTop)
    End Sub

#End Region

#Region "Play"

    <Fact>
    Public Sub ClickFiresMissileThatDestroysMeteorInRange()
        Dim objParticle As clsParticle = StartWithOneMeteor()
        Dim objMeteor As Meteor = CType(objParticle.ParticleUserControl, Meteor)
        ' The meteor held still at 100,200; a second missile on the same path finds it already
        ' dead and scores nothing.
        objParticle.StartingPoint = New Point(100, 200)
        objParticle.EndingPoint = objParticle.StartingPoint
        Host.MouseDown("-", 100, 200)
        Host.MouseDown("-", 100, 200)
        Host.RunFrames(30)
        Dim arrMissiles() As Missle = Root().Children.OfType(Of Missle)().ToArray()
        Assert.Equal(2, arrMissiles.Length)
        ' Thirty frames in, the first missile is still below 350, near the launcher whose canvas
        ' sits at top 470, so missiles start there and not at the click.
        Assert.True(Canvas.GetTop(arrMissiles(0)) > 350)
        ' 1100 more frames let both missiles reach 100,200 and end. A single kill shows as SCORE
        ' 100.
        Host.RunFrames(1100)
        Assert.Equal("SCORE 100", Text("txtScore"))
        Assert.All(arrMissiles, Sub(m) Assert.Equal(Visibility.Collapsed, m.Visibility))
        ' Shot down, it falls again from the top.
        Assert.True(Canvas.GetTop(objMeteor) < 100)

    End Sub

    <Fact>
    Public Sub MeteorOnCityRowNukesThatCityAndTheLastEndsTheGame()
        Dim objMeteor As clsParticle = StartWithOneMeteor()
        DropOn(objMeteor, Cities()(2))
        ' Only index 2, the city at left 220, is dead after the first drop.
        Assert.Equal({False, False, True, False, False, False}, Cities().Select(Function(c) c.Dead))
        Assert.Equal(Visibility.Visible, CType(Cities()(2).FindName("rectRubble"), UIElement).Visibility)
        Assert.Equal(Visibility.Collapsed, CType(Cities()(2).FindName("rectCity"), UIElement).Visibility)
        ' Take(4) nukes four of the five cities still alive, leaving exactly one, which the Single
        ' call below relies on.
        For Each objCity As City In Cities().Where(Function(c) Not c.Dead).Take(4)
            DropOn(objMeteor, objCity)
        Next
        ' The last city falls while another meteor comes back as the level's last: the game still ends.
        Dim objEmitter As clsParticleEmitter = CType(PageMember("objMeteorEmitter"), clsParticleEmitter)
        ' A second particle is allowed and given 60 frames to appear, so there is a meteor besides
        ' the one pinned on cities.
        objEmitter.MaximumNumberOfParticles = 2
        Host.RunFrames(60)
        ' As in the level-up test, 19 makes the returning meteor the level's last, so the last
        ' city falls at the same moment the level runs out.
        SetPageField("intMeteorsGenerated", 19)
        DropOn(CType(objEmitter.Partilces(2), clsParticle), Cities().Single(Function(c) Not c.Dead))
        Assert.Equal("GAME OVER", Message())

        ' After game over, no meteor is visible and the heading reads HIGH SCORES with no name
        ' box.
        Assert.Empty(Meteors())
        Assert.True(IsShown("Heading"))
        Assert.Equal("HIGH SCORES", Text("Heading"))
        Assert.False(IsShown("txtPlayerName"))
    End Sub

    <Fact>
    Public Sub PauseFreezesTheGameAndResumes()
        Host.Click("cmdStartGame")
        Host.RunFrames(200)
        ' P toggles pause. The first press shows PAUSED and freezes every meteor for 300 frames,
        ' and the second press hides the message and lets the meteors move again.
        Host.KeyDown("-", "P")
        Assert.Equal("PAUSED", Text("txtTextBlock"))
        Dim arrTops() As Double = Meteors().Select(Function(m) Canvas.GetTop(m)).ToArray()
        Host.RunFrames(300)
        Assert.Equal("PAUSED", Text("txtTextBlock"))
        Assert.Equal(arrTops, Meteors().Select(Function(m) Canvas.GetTop(m)))
        Host.KeyDown("-", "P")
        Assert.False(IsShown("txtTextBlock"))
        Host.RunFrames(100)
        Assert.NotEqual(arrTops, Meteors().Select(Function(m) Canvas.GetTop(m)))
    End Sub

    <Fact>
    Public Sub LevelGoesUpAfterItsMeteorsWithBonusForLiveCities()
        Dim objMeteor As clsParticle = StartWithOneMeteor()
        ' SetPageField makes the pinned meteor the level's last once it comes back after nuking
        ' city 0.
        SetPageField("intMeteorsGenerated", 19)
        ' The meteor that nukes a city comes back as the level's last.
        DropOn(objMeteor, Cities()(0))
        Assert.Equal("LEVEL 2", Message())
        ' 100 frames let the level change finish before the score is read.
        Host.RunFrames(100)
        Assert.Equal("SCORE 2500", Text("txtScore"))
        ' Level 2 restores the city nuked in level 1.
        Assert.All(Cities(), Sub(c) Assert.False(c.Dead))
    End Sub

#End Region

#Region "High scores"

    <Fact>
    Public Sub HighScoreNameGoesIntoListAndStore()
        ' The score is passed as text. 50000 qualifies, so the name prompt and box appear.
        Panel().ShowHighScores("50000")
        Assert.Equal("New high score! Enter your name:", Text("txtUserPrompt"))
        Host.SetText("txtPlayerName", "Ace")
        ' Enter in the name box submits the name here, and the OK button does the same for the
        ' second entry below.
        Host.KeyDown("txtPlayerName", "Enter")
        Assert.Equal({"Ace", "50000"}, {Text("Name1"), Text("Score1")})
        Assert.False(IsShown("txtPlayerName"))

        Panel().ShowHighScores("9000")
        Host.SetText("txtPlayerName", "Bee")
        Host.Click("cmdOK")
        ' 9000 lands fourth, below three higher scores already in the list.
        Assert.Equal({"Bee", "9000"}, {Text("Name4"), Text("Score4")})

        ' HostTest's storage folder lasts for the whole test, so a second StartApp reads back what
        ' the first run saved. Ace and Bee keep their ranks among the other names.
        Host.StartApp(GetType(App))
        Panel().ShowHighScores("0")
        Assert.Equal({"Ace", "Neo", "Morpheus", "Bee", "Trinity"}, {Text("Name1"), Text("Name2"), Text("Name3"), Text("Name4"), Text("Name5")})
    End Sub

    <Fact>
    Public Sub PlayStartsNewGame()
        Host.Click("cmdStartGame")
        Host.RunFrames(200)
        ' The score is forced to 700 so that a later SCORE 0 shows Play started a new game rather
        ' than keeping the old score.
        SetPageField("intScore", 700)
        Panel().ShowHighScores("700")
        Host.Click("cmdPlay")
        Assert.False(IsShown("cmdPlay"))
        Assert.Equal("LEVEL 1", Text("txtTextBlock"))
        Host.RunFrames(50)
        Assert.Equal("SCORE 0", Text("txtScore"))
    End Sub

    <Fact>
    Public Sub NewGamePanelReturnsAfterDisplayTime()
        Host.Click("cmdStartGame")
        ' With a display time of 1, the panel with Play is still up after 900 frames and gives way
        ' to the start panel by 2100 frames in all.
        Panel().HighScoreDisplayTime = 1
        Panel().ShowHighScores("0")
        Host.RunFrames(900)
        Assert.True(IsShown("cmdPlay"))
        Host.RunFrames(1200)
        Assert.False(IsShown("cmdPlay"))
        Assert.True(IsShown("cmdStartGame"))
    End Sub

#End Region

End Class
