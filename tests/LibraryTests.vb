Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports SilverScreen
Imports Xunit

''' <summary>
''' SilverScreen's parts, each in a bare app whose root visual is the part under test.
''' </summary>
Public Class LibraryTests
    Inherits HostTest

    ''' <summary>
    ''' Tests each SilverScreen part alone in a bare Application, making the part the root visual
    ''' with Show so that host input and Find reach it. The emitter and parallax objects are
    ''' WithEvents fields, so the handlers below fill in each added, revived or parallax object when
    ''' the library raises its event, and the counters record how often each event fired. The add
    ''' handler reads dblTimeToLive when it runs, so a test sets the lives of its particles by
    ''' changing that field before they are added. Emitter rates and lifetimes, and character
    ''' frames, follow the wall clock: particles appear with TimeSpan.Zero updates only as real time
    ''' passes, so several tests sleep before updating.
    ''' </summary>
    Private WithEvents objEmitter As clsParticleEmitter
    Private WithEvents objParallax As clsHorizontalParallaxBackground
    Private intAdded As Integer
    Private intDied As Integer
    Private intRevived As Integer
    Private dblTimeToLive As Double = 50

    Public Sub New()
        Host.StartApp(GetType(Application))
    End Sub

    ''' <summary>
    ''' Makes the element the application's root visual and hands it back with its own type, so a
    ''' test can create, show and keep its part in one line.
    ''' </summary>
    Private Shared Function Show(Of T As UIElement)(ByVal objElement As T) As T
        Application.Current.RootVisual = objElement
        Return objElement
    End Function

    ''' <summary>
    ''' Writes an empty file of that name next to the test binaries and returns the name, so code
    ''' that opens an image by file name finds a file with no picture data.
    ''' </summary>
    Private Shared Function Placeholder(ByVal strFile As String) As String
        File.WriteAllBytes(Path.Combine(AppContext.BaseDirectory, strFile), {})
        Return strFile
    End Function

#Region "Messages and game loop"

    <Fact>
    Public Sub FadeMsgBoxShowsTextAndFadesOutOnce()
        Dim objBox As FadeMsgBox = Show(New FadeMsgBox)
        Dim intFaded As Integer = 0
        ' Counts FadeOutComplete raises. Exactly one after 100 frames shows that the fade finishes
        ' once and does not repeat.
        AddHandler objBox.FadeOutComplete, Sub() intFaded += 1
        objBox.ShowMsg("LEVEL 3")
        Assert.Equal("LEVEL 3", CType(Host.Find("txtTextBlock"), TextBlock).Text)
        Host.RunFrames(100)
        Assert.Equal(1, intFaded)
        Assert.Equal(Visibility.Collapsed, objBox.Visibility)
    End Sub

    <Fact>
    Public Sub FadeMsgBoxWithoutFlareStaysUpAndStopsAnEarlierFlare()
        Dim objBox As FadeMsgBox = Show(New FadeMsgBox)
        Dim intFaded As Integer = 0
        AddHandler objBox.FadeOutComplete, Sub() intFaded += 1
        objBox.ShowMsg("LEVEL 3")
        ' The first message would fade within these 100 frames, as the previous test shows. A
        ' second message with False replaces it and stops that fade, so FadeOutComplete never
        ' fires.
        objBox.ShowMsg("PAUSED", False)
        Host.RunFrames(100)
        Assert.Equal(0, intFaded)
        Assert.Equal("PAUSED", CType(Host.Find("txtTextBlock"), TextBlock).Text)
    End Sub

    <Fact>
    Public Sub GameLoopUpdatesWhileStartedAndStopsAfterStop()
        Dim objLoop As New StoryboardGameLoop(Show(New Canvas))
        Dim lstElapsed As New List(Of TimeSpan)
        AddHandler objLoop.Update, Sub(sender As Object, elapsed As TimeSpan) lstElapsed.Add(elapsed)
        Host.RunFrames(50)
        ' A new loop does not raise Update until Start is called.
        Assert.Empty(lstElapsed)
        objLoop.Start()
        Host.RunFrames(100)
        Assert.True(lstElapsed.Count > 2)
        Assert.All(lstElapsed, Sub(t) Assert.True(t < TimeSpan.FromSeconds(1)))
        objLoop.Stop()
        ' The count is taken right after Stop so that any later tick would show up as a
        ' difference.
        Dim intTicks As Integer = lstElapsed.Count
        Host.RunFrames(100)
        Assert.Equal(intTicks, lstElapsed.Count)
    End Sub

    <Fact>
    Public Sub HandleErrorAlertsUnlessSuppressed()
        CommonHelpers.objDebugMode = CommonHelpers.enDebugMode.enSuppressErrorMessages
        CommonHelpers.HandleError("hidden")
        CommonHelpers.objDebugMode = CommonHelpers.enDebugMode.enShowMessageBox
        CommonHelpers.HandleError("shown")
        ' Suppress mode writes nothing, while show-message-box mode writes one ALERT line to the
        ' console that HostTest captures.
        Assert.Equal("ALERT: shown" & Environment.NewLine, objOutput.ToString())
        ' The buffer must be cleared, because HostTest's Dispose fails the test if ALERT is still
        ' in the captured output.
        objOutput.GetStringBuilder().Clear()
    End Sub

#End Region

#Region "High scores and storage"

    <Fact>
    Public Sub HighScoresSaveToSiteStoreAndLoadBack()
        Dim objScores As New clsHighScores
        objScores.AddHighScore(New clsHighScoreItem("Ann", "300"))
        objScores.AddHighScore(New clsHighScoreItem("Bob", "100"))
        clsHighScores.SaveHighScoresToIsolatedStorage(objScores)
        Dim objLoaded As clsHighScores = Nothing
        ' Load fills a ByRef argument, which is why objLoaded starts as Nothing and is set by the
        ' call.
        clsHighScores.LoadHighScoresFromIsolatedStorage(objLoaded)
        ' Bob 100 comes before Ann 300 although Ann was added first, so the list is kept with the
        ' lowest score first.
        Assert.Equal({"Bob 100", "Ann 300"}, objLoaded.HighScoreList.Select(Function(i) i.ToString()))
    End Sub

    <Fact>
    Public Sub MissingOrCorruptHighScoresLoadAsNewEmptyList()
        Dim objLoaded As New clsHighScores
        objLoaded.AddHighScore(New clsHighScoreItem("Ann", "300"))
        ' This test's fresh storage folder has no high-score file, so the load leaves objLoaded
        ' with an empty list and Ann is gone.
        clsHighScores.LoadHighScoresFromIsolatedStorage(objLoaded)
        Assert.Empty(objLoaded.HighScoreList)
        ' A truncated XML file is written under the store's file name, and loading it must also
        ' give an empty list rather than throw.
        Assert.True(LocalStorage.WriteToSiteStorageFile("MissileCommandHighScores.txt", "<clsHighScores", ""))
        objLoaded.AddHighScore(New clsHighScoreItem("Ann", "300"))
        clsHighScores.LoadHighScoresFromIsolatedStorage(objLoaded)
        Assert.Empty(objLoaded.HighScoreList)
    End Sub

    <Fact>
    Public Sub HighScoresKeepTheBestAndCountTies()
        ' With room for two, adding 50, 80 and 60 drops 50 and keeps the two best in ascending
        ' order.
        Dim objScores As New clsHighScores With {.MaxHighScores = 2}
        objScores.AddHighScore(New clsHighScoreItem("A", "50"))
        objScores.AddHighScore(New clsHighScoreItem("B", "80"))
        objScores.AddHighScore(New clsHighScoreItem("C", "60"))
        Assert.Equal({"C 60", "B 80"}, objScores.HighScoreList.Select(Function(i) i.ToString()))
        ' 60 equals the lowest kept score and still counts as a high score, while 59 falls below
        ' it.
        Assert.True(objScores.IsHighScore(60))
        Assert.False(objScores.IsHighScore(59))
        ' Many equal scores sort without an error.
        Dim objTies As New clsHighScores
        For intItem As Integer = 1 To 17
            objTies.AddHighScore(New clsHighScoreItem("T" & intItem, "70"))
        Next
        ' All 17 ties remain, so equal scores are neither merged nor dropped.
        Assert.Equal(17, objTies.HighScoreList.Count)
    End Sub

    <Fact>
    Public Sub RemovedHighScoreIsGoneAndTheRestKeepTheirOrder()
        Dim objScores As New clsHighScores
        Dim objRemoved As New clsHighScoreItem("B", "80")
        objScores.AddHighScore(New clsHighScoreItem("A", "50"))
        objScores.AddHighScore(objRemoved)
        objScores.AddHighScore(New clsHighScoreItem("C", "90"))
        ' The same instance that was added is passed back to remove it.
        objScores.RemoveHighScore(objRemoved)
        Assert.Equal({"A 50", "C 90"}, objScores.HighScoreList.Select(Function(i) i.ToString()))
    End Sub

    <Fact>
    Public Sub StorageFilesWriteReadAndGrowTheQuota()
        Dim strRead As String = ""
        Dim strErrMsg As String = ""
        ' Reading a file that does not exist returns False and names the file in the ByRef error
        ' message.
        Assert.False(LocalStorage.ReadFromSiteStorageFile("notes.txt", strRead, strErrMsg))
        Assert.Contains("notes.txt", strErrMsg)
        Assert.True(LocalStorage.WriteToSiteStorageFile("notes.txt", "level 3", strErrMsg))
        Assert.True(LocalStorage.ReadFromSiteStorageFile("notes.txt", strRead, strErrMsg))
        ' Read text comes back with Environment.NewLine after what was written.
        Assert.Equal("level 3" & Environment.NewLine, strRead)
        ' Site and app storage are separate stores. The app file is missing after the site write,
        ' and each store later returns its own text.
        Assert.False(LocalStorage.ReadFromAppStorageFile("notes.txt", strRead, strErrMsg))
        Assert.True(LocalStorage.WriteToAppStorageFile("notes.txt", "level 4", strErrMsg))
        Assert.True(LocalStorage.ReadFromAppStorageFile("notes.txt", strRead, strErrMsg))
        Assert.Equal("level 4" & Environment.NewLine, strRead)
        Assert.True(LocalStorage.ReadFromSiteStorageFile("notes.txt", strRead, strErrMsg))
        Assert.Equal("level 3" & Environment.NewLine, strRead)
        Assert.True(LocalStorage.IsIsolatedStorageTurnedOn())
        LocalStorage.GetAppSettings()("sound") = False
        ' Settings are separate in the same way: a key set in app settings does not appear in site
        ' settings.
        Assert.False(LocalStorage.GetSiteSettings().ContainsKey("sound"))

        Dim lngFree As Long = LocalStorage.GetAppQuota()
        Assert.InRange(lngFree, 1L, 1024L * 1024 - 1)
        Assert.True(LocalStorage.IncreaseAppQuotaTo(2L * 1024 * 1024))
        ' Growing the quota to 2 MiB adds exactly 1 MiB of free space, so the total started at 1
        ' MiB. A request back down to 1 MiB is refused.
        Assert.Equal(lngFree + 1024 * 1024, LocalStorage.GetAppQuota())
        Assert.False(LocalStorage.IncreaseAppQuotaTo(1024L * 1024))
    End Sub

#End Region

#Region "Particles and sounds"

    ''' <summary>
    ''' Every particle the emitter adds gets a plain control moving right at 100 pixels per second
    ''' from 10,20, living dblTimeToLive milliseconds. The handlers take sender and e ByRef to match
    ''' the library's event signatures.
    ''' </summary>
    Private Sub objEmitter_ParticleAdd(ByRef sender As Object, ByRef e As clsParticleEventArgs) Handles objEmitter.ParticleAdd
        intAdded += 1
        e.ParticleUserControl = New UserControl
        e.MovementType = clsParticleEventArgs.enMovementType.enVelocityDirection
        e.StartingPoint = New Point(10, 20)
        e.Velocity = New Point(100, 0)
        e.TimeToLive = dblTimeToLive
    End Sub

    Private Sub objEmitter_ParticleDied(ByRef sender As Object, ByRef e As clsParticleEventArgs) Handles objEmitter.ParticleDied
        intDied += 1
    End Sub

    ''' <summary>
    ''' A revived particle moves linearly from 0,0 to 100,200 over 1000 ms, so its y is always twice
    ''' its x along the way.
    ''' </summary>
    Private Sub objEmitter_PartilceReincarnate(ByRef sender As Object, ByRef e As clsParticleEventArgs) Handles objEmitter.PartilceReincarnate
        intRevived += 1
        e.MovementType = clsParticleEventArgs.enMovementType.enLinear
        e.StartingPoint = New Point(0, 0)
        e.EndingPoint = New Point(100, 200)
        e.TimeToLive = 1000
    End Sub

    <Fact>
    Public Sub AutoEmitterMakesMovesKillsRevivesAndClearsParticles()
        Dim objCanvas As Canvas = Show(New Canvas)
        objEmitter = New clsParticleEmitter(2, objCanvas, True, 0)
        objEmitter.Update(TimeSpan.FromMilliseconds(10))
        objEmitter.Update(TimeSpan.FromMilliseconds(10))
        objEmitter.Update(TimeSpan.FromMilliseconds(10))
        ' Three updates add only two particles, because the maximum is two.
        Assert.Equal(2, intAdded)
        Assert.Equal(2, objCanvas.Children.Count)
        ' The three 10 ms updates add up to 30 ms, so at 100 pixels per second the first particle
        ' has moved 3 pixels, from 10 to 13, while its top stays at 20.
        Assert.Equal(13.0, Canvas.GetLeft(objCanvas.Children(0)), 6)
        Assert.Equal(20.0, Canvas.GetTop(objCanvas.Children(0)))

        ' Sleeping past the 50 ms life before updating kills both particles, and they wait in
        ' DeadParticles.
        Threading.Thread.Sleep(60)
        objEmitter.Update(TimeSpan.FromMilliseconds(60))
        Assert.Equal(2, intDied)
        Assert.Equal(2, objEmitter.DeadParticles.Count)

        objEmitter.Update(TimeSpan.FromMilliseconds(10))
        Assert.True(intRevived > 0)
        ' Each revived particle leaves DeadParticles, so the dead count falls by the number
        ' revived.
        Assert.Equal(2 - intRevived, objEmitter.DeadParticles.Count)
        Threading.Thread.Sleep(100)
        objEmitter.Update(TimeSpan.FromMilliseconds(100))
        Dim objRevived As clsParticle = objEmitter.Partilces.Cast(Of clsParticle)().OrderBy(Function(p) p.CurrentPosition.Y).Last()

        ' After 100 ms of a 1000 ms path, a tenth of the way is y 20. The range up to 60 allows
        ' for extra clock time, and y stays twice x.
        Assert.InRange(objRevived.CurrentPosition.Y, 20, 60)
        Assert.Equal(objRevived.CurrentPosition.Y, objRevived.CurrentPosition.X * 2, 6)

        ' Clearing removes every particle's control from the canvas and empties the collection.
        objEmitter.ClearAllParticles()
        Assert.Empty(objCanvas.Children)
        Assert.Equal(0, objEmitter.Partilces.Count)

        ' A particle that no handler gave a control clears too.
        Dim objBare As New clsParticleEmitter(1, objCanvas, False, 0)
        objBare.CreateParticle()
        objBare.ClearAllParticles()
        Assert.Equal(0, objBare.Partilces.Count)
    End Sub

    <Fact>
    Public Sub ManualEmitterOnlyMakesOnCallAndReusesDeadParticles()
        Dim objCanvas As Canvas = Show(New Canvas)
        objEmitter = New clsParticleEmitter(5, objCanvas, False, 0)
        objEmitter.Update(TimeSpan.FromMilliseconds(10))
        ' A manual emitter adds nothing on Update.
        Assert.Equal(0, intAdded)
        objEmitter.CreateParticle()
        Threading.Thread.Sleep(60)
        objEmitter.Update(TimeSpan.FromMilliseconds(60))
        Assert.Equal(1, intDied)
        ' With a dead particle available, CreateParticle revives it instead of adding a new one.
        ' The add count stays 1, and the canvas still holds one control.
        objEmitter.CreateParticle()
        Assert.Equal(1, intAdded)
        Assert.Equal(1, intRevived)
        Assert.Single(objCanvas.Children)
        Assert.Empty(objEmitter.DeadParticles)
    End Sub

    <Fact>
    Public Sub AutoEmitterKeepsToItsRateAndMaximumAndRevivesKilledOnesAtThatRate()
        Dim objCanvas As Canvas = Show(New Canvas)
        ' A long life keeps every particle alive through the rate checks.
        dblTimeToLive = 10000
        objEmitter = New clsParticleEmitter(3, objCanvas, True, 20)
        objEmitter.Update(TimeSpan.Zero)
        Assert.Equal(0, intAdded)
        For intStep As Integer = 1 To 4
            Threading.Thread.Sleep(60)
            objEmitter.Update(TimeSpan.Zero)
            objEmitter.Update(TimeSpan.Zero)
            ' The first update added nothing, and each 60 ms sleep then allows exactly one more
            ' particle even with two updates after it, up to the maximum of three.
            Assert.Equal(Math.Min(intStep, 3), intAdded)
        Next

        objEmitter.KillAllParticles()
        objEmitter.Update(TimeSpan.Zero)
        ' After all three are killed, one update revives only one and leaves two dead, so revival
        ' keeps to the same pace as adding.
        Assert.Equal(1, intRevived)
        Assert.Equal(2, objEmitter.Partilces.Cast(Of clsParticle)().Count(Function(p) p.Dead))

        objEmitter.MaximumNumberOfParticles = 1
        ' Lowering the maximum to one trims both the collection and the canvas at once.
        Assert.Equal(1, objEmitter.Partilces.Count)
        Assert.Single(objCanvas.Children)
    End Sub

    <Fact>
    Public Sub UnpauseShiftsLiveParticlesLivesByThePausedSeconds()
        objEmitter = New clsParticleEmitter(1, Show(New Canvas), False, 0)
        ' dblTimeToLive is set after the emitter is built but before CreateParticle, which is when
        ' the add handler reads it.
        dblTimeToLive = 1000
        objEmitter.CreateParticle()
        objEmitter.Pause()
        Threading.Thread.Sleep(1100)
        objEmitter.Unpause()
        objEmitter.Update(TimeSpan.FromMilliseconds(10))
        ' The particle lives 1000 ms, but 1100 ms pass while paused. Unpause moves its life on by
        ' the paused time, so the next update still finds it alive.
        Assert.Equal(0, intDied)
    End Sub

    <Fact>
    Public Sub EventArgsVelocityFollowsSpeedDirectionAndSpread()
        Dim objArgs As New clsParticleEventArgs With {.Speed = 10, .Direction = CSng(Math.PI / 2)}
        ' Speed 10 at direction pi/2 radians gives a velocity of 0,10, so a quarter turn points
        ' down the screen, toward positive y.
        Assert.Equal({0.0, 10}, {Math.Round(objArgs.Velocity.X, 5), Math.Round(objArgs.Velocity.Y, 5)})
        objArgs.Spread = 30
        Dim dblAngle As Double = Math.Atan2(objArgs.Velocity.Y, objArgs.Velocity.X) * 180 / Math.PI
        ' A spread of 30 keeps the angle between 75 and 105 degrees and the length at 10.
        Assert.InRange(dblAngle, 75, 105)
        Assert.Equal(10, Math.Sqrt(objArgs.Velocity.X ^ 2 + objArgs.Velocity.Y ^ 2), 4)
    End Sub

    <Fact>
    Public Sub MathHelpersTurnAnglesIntoScreenVectorsAndMeasure()
        Dim vtRight As Vector = MathHelpers.CreateVectorFromAngle(90, 10)
        Dim vtDown As Vector = MathHelpers.CreateVectorFromAngle(180, 10)
        ' In degrees, 90 points right and 180 points down, so angles turn clockwise on screen.
        Assert.Equal({10.0, 0}, {vtRight.X, Math.Round(vtRight.Y, 9)})
        Assert.Equal({0.0, 10}, {Math.Round(vtDown.X, 9), vtDown.Y})
        ' Lerp is not clamped: from 10 to 20, an amount of 0.25 gives 12.5 and 1.2 gives 22.
        Assert.Equal({12.5, 22}, {MathHelpers.Lerp(10, 20, 0.25), MathHelpers.Lerp(10, 20, 1.2)})
        ' The distance from the origin to 3,4 is 5, returned as a Single.
        Assert.Equal(5.0F, MathHelpers.DistanceBetweenPoints(New Point(0, 0), New Point(3, 4)))
    End Sub

    <Fact>
    Public Sub SoundBankPlaysTheFirstFreeSound()
        Dim objSounds As New clsSounds
        Dim objFirst As New MediaElement
        Dim objSecond As New MediaElement
        ' Bank names match ignoring case and surrounding spaces, so the bank added as "Boom "
        ' takes sounds under boom and BOOM and plays under Boom.
        objSounds.AddSoundBank("Boom ")
        objSounds.AddSoundToBank("boom", "one", objFirst)
        objSounds.AddSoundToBank("BOOM", "two", objSecond)
        ' Each play picks the first sound in the bank that is not playing. The first call takes
        ' one, the second takes two while one plays, and once one is stopped it is picked again.
        objSounds.PlaySound("Boom")
        Assert.Equal({MediaElementState.Playing, MediaElementState.Closed}, {objFirst.CurrentState, objSecond.CurrentState})
        objSounds.PlaySound("boom")
        Assert.Equal(MediaElementState.Playing, objSecond.CurrentState)
        objFirst.Stop()
        objSounds.PlaySound("boom")
        Assert.Equal(MediaElementState.Playing, objFirst.CurrentState)
    End Sub

#End Region

#Region "Parallax"

    Private Sub objParallax_AddParallexBackgroundObject(ByRef sender As Object, ByRef e As clsAddParallexBackgroundObjectEventArgs) Handles objParallax.AddParallexBackgroundObject
        ' Only layer 1 gets an object, a 100 by 50 control placed at Location 1950 instead of at a
        ' random spot.
        If e.Layer = 1 Then
            e.BackgroundObject = New UserControl With {.Width = 100, .Height = 50}
            e.SelectRandomCoordinates = False
            e.Location = 1950
        End If
    End Sub

    <Fact>
    Public Sub ParallaxBuildsLayersAndScrollsNearerOnesFaster()
        Dim objRoot As Canvas = Show(New Canvas With {.Width = 640, .Height = 480})
        objParallax = New clsHorizontalParallaxBackground(3, 400, 640, 2000, 50, objRoot)
        objParallax.SetUPBackGround()
        Dim arrLayers() As Canvas = objRoot.Children.Cast(Of Canvas)().ToArray()
        Assert.Equal({"BGLayerR3", "BGLayerL3", "BGLayerR2", "BGLayerL2", "BGLayerS1"}, arrLayers.Select(Function(c) c.Name))
        ' Layers 3 and 2 each get two canvases, one at left 0 and one at -640, the width passed to
        ' the constructor, while layer 1 gets a single canvas.
        Assert.Equal({0.0, -640, 0, -640, 0}, arrLayers.Select(Function(c) Canvas.GetLeft(c)))
        ' Layer 2's canvases are 1280 wide, twice that 640.
        Assert.Equal(1280.0, arrLayers(2).Width)
        Dim objObject As UIElement = arrLayers(4).Children.Single()
        ' The object sits at 1850,350, which equals Location 1950 minus its width of 100, and 400
        ' minus its height of 50.
        Assert.Equal({1850.0, 350}, {Canvas.GetLeft(objObject), Canvas.GetTop(objObject)})

        objParallax.MoveLeft(10, TimeSpan.FromSeconds(1))
        ' One move left of 10 over one second shifts layers 3, 2 and 1 by 5, 15 and 25, so layers
        ' with a lower number move faster.
        Assert.Equal({5.0, -635, 15, -625, 25}, arrLayers.Select(Function(c) Canvas.GetLeft(c)))
        objParallax.MoveLeft(10, TimeSpan.FromSeconds(1))
        Assert.True(objParallax.ReachedLeft)
        ' The second move stops S1 at 25, where ReachedLeft turns true, while the other layers
        ' keep going.
        Assert.Equal({10.0, -630, 30, -610, 25}, arrLayers.Select(Function(c) Canvas.GetLeft(c)))
        objParallax.MoveRight(10, TimeSpan.FromSeconds(1))
        Assert.False(objParallax.ReachedLeft)
        ' Moving right clears ReachedLeft and brings S1 back from 25 to 0.
        Assert.Equal(0.0, Canvas.GetLeft(arrLayers(4)))

        objParallax.MoveLeft(10, TimeSpan.FromSeconds(130))
        ' From 5, 130 seconds at 5 per second would reach 655. The canvas reads -625, which is
        ' 1280 less, so the layer wraps instead of leaving the view.
        Assert.Equal(-625.0, Canvas.GetLeft(arrLayers(0)))
        objParallax.MoveRight(10, TimeSpan.FromSeconds(200))
        Dim dblScene As Double = Canvas.GetLeft(arrLayers(4))
        objParallax.MoveRight(10, TimeSpan.FromSeconds(1))
        Assert.True(objParallax.ReachedRight)
        ' The long move right drives S1 to its right limit, so one more move leaves it where it
        ' was and sets ReachedRight.
        Assert.Equal(dblScene, Canvas.GetLeft(arrLayers(4)))
    End Sub

#End Region

#Region "Controls"

    <Fact>
    Public Sub DragMovesControlWithThePointerUntilRelease()
        Dim objRoot As Canvas = Show(New Canvas)
        Dim objItem As New UserControl With {.Name = "item"}
        Canvas.SetLeft(objItem, 20)
        Canvas.SetTop(objItem, 30)
        objRoot.Children.Add(objItem)
        Dim objDrag As New clsDragAndDrop(objItem)
        Host.MouseDown("item", 100, 50)
        Host.MouseMove("item", 110, 45)
        Host.MouseUp("item", 110, 45)
        Host.MouseMove("item", 200, 200)
        ' The item moves by the pointer's change, 10 right and 5 up, from 20,30 to 30,25. The move
        ' after release is ignored.
        Assert.Equal({30.0, 25}, {Canvas.GetLeft(objItem), Canvas.GetTop(objItem)})
    End Sub

    <Fact>
    Public Sub CharacterStripsAdvanceWholeFramesByTime()
        Dim objCharacter As GenericCharacter = Show(New GenericCharacter)
        Dim strErrMsg As String = ""
        Assert.True(objCharacter.AddStrip("Walk", Placeholder("walk.png"), 4, 64, 256, 64, 64, 10, strErrMsg))
        ' Strip names are compared ignoring case and surrounding spaces, so " walk" clashes with
        ' Walk, and the message echoes the name as given.
        Assert.False(objCharacter.AddStrip(" walk", "walk.png", 4, 64, 256, 64, 64, 10, strErrMsg))
        Assert.Equal(" walk has already been added", strErrMsg)
        Assert.False(objCharacter.SetActiveStrip("run", strErrMsg))
        Assert.Equal("Strip name not found", strErrMsg)

        Dim objImage As UIElement = CType(objCharacter.FindName("ActiveImage"), UIElement)
        Threading.Thread.Sleep(220)
        objCharacter.Update()
        Dim dblLeft As Double = Canvas.GetLeft(objImage)
        ' After 220 ms, the image has stepped back two or three frames, always by a whole multiple
        ' of 64.
        Assert.InRange(dblLeft, -192, -128)
        Assert.Equal(0.0, dblLeft Mod 64)
        Threading.Thread.Sleep(200)
        objCharacter.Update()
        ' Another 200 ms brings the frame index round to the first frame again, at left 0.
        Assert.Equal(0.0, Canvas.GetLeft(objImage))
        ' Calls a fifth of a frame apart add up to whole frames.
        Dim lstLefts As New List(Of Double)
        For intCall As Integer = 1 To 15
            Threading.Thread.Sleep(20)
            objCharacter.Update()
            lstLefts.Add(Canvas.GetLeft(objImage))
        Next
        ' At least one of these short calls moves the image off frame 0, so time left over from
        ' each call is carried into the next.
        Assert.Contains(lstLefts, Function(dblFrameLeft) dblFrameLeft < 0)
    End Sub

    <Fact>
    Public Sub StripCountsItsFramesAndTimesThemByTheRate()
        Dim objStrip As New clsStrip("Walk", "walk.png", 64, 250, 64, 64, 24)
        ' A width of 250 holds 3 whole frames of 64. A rate of 24 gives 1000 / 24, about 41.7 ms,
        ' rounded to 42.
        Assert.Equal({3L, 42}, {CLng(objStrip.FrameCount), objStrip.MillisecondsPerFrame})
        objStrip.FrameRate = 0
        ' A rate of 0 gives 0 ms per frame instead of a division error.
        Assert.Equal(0L, objStrip.MillisecondsPerFrame)
    End Sub

    <Fact>
    Public Sub VrControlStepsAFramePerMoveWrapsColumnsAndHoldsRows()
        Dim objVr As VrCntrl = Show(New VrCntrl(100, 80, 3, 2, True, False, Placeholder("grid.png"), 1, False))
        Dim objTranslate As TranslateTransform = CType(objVr.FindName("TranslateImage"), TranslateTransform)
        ' The view starts at -100,-80, one frame width and one frame height in.
        Assert.Equal({-100.0, -80}, {objTranslate.X, objTranslate.Y})
        Host.MouseDown("MouseControl", 50, 40)
        Host.MouseMove("MouseControl", 50, 40)
        ' A press and a move with no change put the view at 0,0.
        Assert.Equal({0.0, 0}, {objTranslate.X, objTranslate.Y})
        For intX As Integer = 40 To 20 Step -10
            Host.MouseMove("MouseControl", intX, 40)
        Next
        ' Each 10-pixel move left steps one column, and three steps over the three columns wrap
        ' back to 0.
        Assert.Equal(0.0, objTranslate.X)
        Host.MouseMove("MouseControl", 20, 30)
        Host.MouseMove("MouseControl", 20, 20)
        ' Two 10-pixel moves up step the rows. From row 0, the first reaches -80 and the second is
        ' held there, since rows do not wrap.
        Assert.Equal(-80.0, objTranslate.Y)
        Host.MouseUp("MouseControl", 20, 20)
        Host.MouseMove("MouseControl", 90, 90)
        ' After release, pointer moves no longer change the view.
        Assert.Equal({0.0, -80}, {objTranslate.X, objTranslate.Y})
    End Sub

#End Region

End Class
