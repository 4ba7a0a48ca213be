' Runs a missile-defence game on one XAML page: meteors fall from the top toward a row of cities,
' and each left click launches a missile that destroys meteors within its blast radius. Three
' particle emitters (meteors, missiles, sparks) are advanced by a storyboard game loop, and their
' add, update, reincarnate and died events call back into this class to build controls, set paths
' and test collisions. One state field gates everything: emitters only advance while it is
' enPlaying, and the message box's fade-out event moves the game from a level banner to play, or
' from game over to the high-score table. Level setup, meteor spawning and city hits share the
' score, level and live-city counters, so the city bonus is taken before SetUpCities restores the
' live count.
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Input

Partial Public Class Page
    Inherits UserControl

    Private WithEvents objFadeOutMsg As SilverScreen.FadeMsgBox
    Private WithEvents objNewGameWindow As NewGame
    Private WithEvents objGameLoop As SilverScreen.StoryboardGameLoop


    ''' <summary>
    ''' Drives the whole page: the game loop advances emitters only in enPlaying, P switches only
    ''' between enPlaying and enPaused, and FadeOutComplete acts on enGameOver and enLevelUp.
    ''' </summary>
    Enum enGameState
        enPlaying
        enGameOver
        enLevelUp
        enPaused
    End Enum

    Private WithEvents objMeteorEmitter As SilverScreen.clsParticleEmitter
    Private WithEvents objMissileEmitter As SilverScreen.clsParticleEmitter
    Private WithEvents objSparkEmitter As SilverScreen.clsParticleEmitter
    Private WithEvents objSounds As SilverScreen.clsSounds

    Private WithEvents objHighScores As HighScores
    ''' <summary>
    ''' Holds the City controls in creation order; it stays Nothing until the first level banner
    ''' fades, and later levels reuse the same cities.
    ''' </summary>
    Private colCities As Microsoft.VisualBasic.Collection
    Private objHitCity As City
    ''' <summary>
    ''' Top edge of the city row; meteors are tested for hits once they reach this plus 50, and they
    ''' are aimed at this plus 100.
    ''' </summary>
    Private intCityAltitude As Integer
    Private intTotalCities As Integer
    Private intLiveCities As Integer
    ''' <summary>
    ''' Position of the most recent click, shared between the mouse handler and
    ''' SetMissileParticleProperties, which copies it into each new or reused missile.
    ''' </summary>
    Private ptTargetPoint As Point
    ''' <summary>
    ''' Still zero when the meteor emitter is constructed; SetUpLevel sets the emitter's maximum for
    ''' each level before any meteor moves.
    ''' </summary>
    Private intTotalMeteorParticles As Int16
    Private dblMeteorTimeToLive As Double
    Private dblMissileTimeToLive As Double
    Private ptMissileLauncher As Point
    ''' <summary>
    ''' Compared with the centre-to-centre distance between a missile and a meteor, so it acts as a
    ''' radius: any meteor within 40 is destroyed.
    ''' </summary>
    Private sngExplosionDiameter As Single
    Private intHighScoreDisplayTime As Integer
    Private intSparksPerMeteor As Integer
    Private intScore As Integer
    ''' <summary>
    ''' Points per destroyed meteor; the city value below is paid per surviving city when the next
    ''' level starts.
    ''' </summary>
    Private intMeteorScore As Integer
    Private intCityScore As Integer
    Private intExtraMissilesScore As Int16
    Private intLevel As Integer
    Private intMeteorsThisLevel As Integer
    Private intMeteorsGenerated As Integer
    Private intParticlesPerSecondPerMeteor As Integer
    ''' <summary>
    ''' IDs of live meteors that already received a spark in the current round;
    ''' SetSparkParticleProperties clears it once every live meteor is listed.
    ''' </summary>
    Private lstMeteorSparks As List(Of Integer)
    Private strExplode As String
    Private strMissileLaunch As String

    Private objGameState As enGameState


#Region "Initialization"

    ''' <summary>
    ''' Sets tuning values only; the emitters, windows and cities are built later on LayoutRoot.
    ''' </summary>
    Public Sub New()

        InitializeComponent()

        intTotalCities = 6
        intCityAltitude = 380
        dblMissileTimeToLive = 1000
        ptMissileLauncher = New Point(320, 470)
        sngExplosionDiameter = 40
        intHighScoreDisplayTime = 30
        intSparksPerMeteor = 10
        intMeteorScore = 100
        intCityScore = 500
        strExplode = "Explode"
        strMissileLaunch = "MissileLaunch"

    End Sub

    ''' <summary>
    ''' Builds the emitters, message box, high-score panel and new-game window, adds them to
    ''' LayoutRoot, and then waits for the new-game window's StartGame event. The loop starts here
    ''' but moves nothing until the state becomes enPlaying.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Try

            txtStatus.Visibility = Visibility.Collapsed

            objGameLoop = New SilverScreen.StoryboardGameLoop(Me)

            ' Starting in enGameOver keeps the key handler, the mouse handler and the loop's
            ' emitter updates inert until a game begins.
            objGameState = enGameState.enGameOver

            lstMeteorSparks = New List(Of Integer)

            objMeteorEmitter = New SilverScreen.clsParticleEmitter(intTotalMeteorParticles, LayoutRoot, True, 0)
            Canvas.SetLeft(objMeteorEmitter.EmitterCanvas, 0)
            Canvas.SetTop(objMeteorEmitter.EmitterCanvas, 0)
            LayoutRoot.Children.Add(objMeteorEmitter.EmitterCanvas)

            ' The missile emitter holds at most five missiles, and its canvas is placed on the
            ' launcher point.
            objMissileEmitter = New SilverScreen.clsParticleEmitter(5, LayoutRoot, False, 0)
            Canvas.SetLeft(objMissileEmitter.EmitterCanvas, ptMissileLauncher.X)
            Canvas.SetTop(objMissileEmitter.EmitterCanvas, ptMissileLauncher.Y)
            LayoutRoot.Children.Add(objMissileEmitter.EmitterCanvas)

            ' Sized here for one meteor's sparks; SetUpLevel resizes it to meteors times sparks
            ' per meteor.
            objSparkEmitter = New SilverScreen.clsParticleEmitter(intSparksPerMeteor, LayoutRoot, True, 20)
            Canvas.SetLeft(objSparkEmitter.EmitterCanvas, 0)
            Canvas.SetTop(objSparkEmitter.EmitterCanvas, 0)
            LayoutRoot.Children.Add(objSparkEmitter.EmitterCanvas)

            objFadeOutMsg = New SilverScreen.FadeMsgBox()
            objFadeOutMsg.Visibility = Visibility.Collapsed
            Canvas.SetTop(objFadeOutMsg, 0)
            Canvas.SetLeft(objFadeOutMsg, 0)
            LayoutRoot.Children.Add(objFadeOutMsg)

            SetUpSounds()

            objGameLoop.Start()

            objHighScores = New HighScores(intHighScoreDisplayTime)
            ' Centres the panel by subtracting half its size from half the root's size, e.g. a
            ' root 640 wide and a panel 300 wide give a left of 170.
            Canvas.SetTop(objHighScores, (LayoutRoot.Height / 2) - (objHighScores.Height / 2))
            Canvas.SetLeft(objHighScores, (LayoutRoot.Width / 2) - (objHighScores.Width / 2))
            objHighScores.Visibility = Visibility.Collapsed
            LayoutRoot.Children.Add(objHighScores)

            objNewGameWindow = New NewGame
            Canvas.SetTop(objNewGameWindow, (LayoutRoot.Height / 2) - (objNewGameWindow.Height / 2))
            Canvas.SetLeft(objNewGameWindow, (LayoutRoot.Width / 2) - (objNewGameWindow.Width / 2))

            objNewGameWindow.Visibility = Windows.Visibility.Visible
            LayoutRoot.Children.Add(objNewGameWindow)

        Catch ex As Exception
            SilverScreen.CommonHelpers.HandleError(ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Registers two named banks, explosions and launches, with four clips each; the rest of this
    ''' class plays sounds by bank name only.
    ''' </summary>
    Private Sub SetUpSounds()

        Try

            objSounds = New SilverScreen.clsSounds

            objSounds.AddSoundBank(strExplode)
            objSounds.AddSoundToBank(strExplode, "Explode1", MissleExplode_wma)
            objSounds.AddSoundToBank(strExplode, "Explode2", MissleExplode_wma1)
            objSounds.AddSoundToBank(strExplode, "Explode3", MissleExplode_wma2)
            objSounds.AddSoundToBank(strExplode, "Explode4", MissleExplode_wma3)

            objSounds.AddSoundBank(strMissileLaunch)
            objSounds.AddSoundToBank(strMissileLaunch, "Launch1", MissleLaunch_wma)
            objSounds.AddSoundToBank(strMissileLaunch, "Launch2", MissleLaunch_wma1)
            objSounds.AddSoundToBank(strMissileLaunch, "Launch3", MissleLaunch_wma2)
            objSounds.AddSoundToBank(strMissileLaunch, "Launch4", MissleLaunch_wma3)

        Catch ex As Exception
            SilverScreen.CommonHelpers.HandleError(ex.ToString())
        End Try


    End Sub

#End Region

#Region "Starting and Setting up New Game"

    Private Sub objNewGameWindow_StartGame() Handles objNewGameWindow.StartGame

        Try

            StartNewGame()

        Catch ex As Exception
            SilverScreen.CommonHelpers.HandleError(ex.ToString())
        End Try

    End Sub


    ''' <summary>
    ''' Resets level and score; SetUpLevel then raises the level to 1 and replaces the state with
    ''' enLevelUp, so play begins only after the LEVEL 1 banner fades.
    ''' </summary>
    Private Sub StartNewGame()

        Try

            objGameState = enGameState.enPlaying

            ' initialize starting levels
            intLevel = 0
            intScore = 0

            ' get first level
            SetUpLevel()

        Catch ex As Exception
            SilverScreen.CommonHelpers.HandleError(ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Advances the level, pays the city bonus for the level just finished, picks that level's
    ''' meteor settings, resizes the meteor and spark emitters and shows the level banner;
    ''' FadeOutComplete completes the switch to play.
    ''' </summary>
    Private Sub SetUpLevel()

        ' set up new level

        objGameState = enGameState.enLevelUp

        intLevel += 1

        ' add points for bonus cities
        If intLevel > 1 Then
            ' Uses intLiveCities before SetUpCities restores it, e.g. four surviving cities at 500
            ' each add 2000 when level 2 starts; level 1 follows no finished level and is skipped.
            intScore += intLiveCities * intCityScore
        End If

        intMeteorsGenerated = 0

        ' Level 3 gives 20 meteors, a life of 15000 and 5 meteors at once; level 7 gives 50
        ' meteors, 10000 - 2 * 200 = 9600 and 7 at once; level 11 and above stay at 100, 5000 and
        ' 10.
        Select Case intLevel
            Case 1, 2, 3, 4, 5
                intMeteorsThisLevel = 20
                dblMeteorTimeToLive = 15000
                intTotalMeteorParticles = intLevel + 2
                intParticlesPerSecondPerMeteor = 20
            Case 6, 7, 8, 9, 10
                intMeteorsThisLevel = 50
                dblMeteorTimeToLive = 10000 - ((intLevel - 5) * 200)
                intTotalMeteorParticles = intLevel
                intParticlesPerSecondPerMeteor = 30
            Case Else
                intMeteorsThisLevel = 100
                dblMeteorTimeToLive = 5000
                intTotalMeteorParticles = 10
                intParticlesPerSecondPerMeteor = 40
        End Select

        objMeteorEmitter.MaximumNumberOfParticles = intTotalMeteorParticles

        ' new wave of sparks for each meteor
        objSparkEmitter.KillAllParticles()
        ' At level 3 this allows 5 * 10 = 50 sparks emitted at 20 * 5 = 100 per second.
        objSparkEmitter.MaximumNumberOfParticles = intTotalMeteorParticles * intSparksPerMeteor
        objSparkEmitter.ParticlesPerSecond = intParticlesPerSecondPerMeteor * intTotalMeteorParticles

        objFadeOutMsg.ShowMsg("LEVEL " & intLevel, True)


    End Sub

    ''' <summary>
    ''' Called each time a level banner fades: the first call creates the six cities and later calls
    ''' revive the existing ones, so every level starts with all cities alive.
    ''' </summary>
    Private Sub SetUpCities()

        Dim intCityCtr As Int16 = 0
        Dim objNewCity As City = Nothing

        Try

            intLiveCities = intTotalCities

            If IsNothing(colCities) Then

                ' add cities
                colCities = New Microsoft.VisualBasic.Collection

                For intCityCtr = 0 To intTotalCities - 1

                    objNewCity = New City
                    objHitCity = objNewCity

                    Canvas.SetTop(objNewCity, intCityAltitude)
                    ' Cities sit 100 apart from x = 20, so the sixth is at 520; the meteor hit
                    ' test reads these left positions back.
                    Canvas.SetLeft(objNewCity, 20 + (intCityCtr * 100))

                    LayoutRoot.Children.Add(objNewCity)
                    colCities.Add(objNewCity)

                Next

            Else

                For Each objNewCity In colCities
                    objNewCity.ResetCity()
                Next

            End If

        Catch ex As Exception
            SilverScreen.CommonHelpers.HandleError(ex.ToString())
        End Try

    End Sub

#End Region

#Region "Keyboard Handling"

    ''' <summary>
    ''' P only pauses or resumes; during level banners and game over it is ignored. Pausing both
    ''' changes the state, which stops the loop updating emitters, and calls each emitter's Pause.
    ''' </summary>
    Private Sub Page_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)

        Try

            If e.Key = Key.P Then
                ' toggle pause state

                If objGameState = enGameState.enPlaying Then
                    ' pause game
                    objGameState = enGameState.enPaused
                    objFadeOutMsg.ShowMsg("PAUSED", False)
                    objMeteorEmitter.Pause()
                    objMissileEmitter.Pause()
                    objSparkEmitter.Pause()
                ElseIf objGameState = enGameState.enPaused Then
                    ' unpause game
                    objGameState = enGameState.enPlaying
                    ' Resuming hides the PAUSED text directly.
                    objFadeOutMsg.Visibility = Visibility.Collapsed
                    objMeteorEmitter.Unpause()
                    objMissileEmitter.Unpause()
                    objSparkEmitter.Unpause()
                End If

            End If

        Catch ex As Exception
            SilverScreen.CommonHelpers.HandleError(ex.ToString())
        End Try

    End Sub

#End Region

#Region "Mouse Handling"

    ''' <summary>
    ''' A left click while playing fires a missile from the launcher at the clicked point.
    ''' </summary>
    Private Sub Page_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        Try

            If objGameState = enGameState.enPlaying Then
                ' The target is stored before CreateParticle because the missile's add or
                ' reincarnate handler reads ptTargetPoint through SetMissileParticleProperties.
                ptTargetPoint = e.GetPosition(LayoutRoot)
                objMissileEmitter.CreateParticle()
                objSounds.PlaySound(strMissileLaunch)
            End If

        Catch ex As Exception
            SilverScreen.CommonHelpers.HandleError(ex.ToString())
        End Try

    End Sub

#End Region

#Region "Game Loop"

    ''' <summary>
    ''' Runs each tick: refreshes the score and the hidden count of tracked meteor IDs, then
    ''' advances emitters only while enPlaying, which freezes play during pauses, level banners and
    ''' game over.
    ''' </summary>
    Private Sub objGameLoop_Update(ByVal sender As Object, ByVal elapsed As System.TimeSpan) Handles objGameLoop.Update

        Try

            txtStatus.Text = "Sparks : " & lstMeteorSparks.Count
            txtScore.Text = "SCORE " & intScore

            If objGameState = enGameState.enPlaying Then
                ' let meteors fall
                objMeteorEmitter.Update(elapsed)

                ' let missile     
                objMissileEmitter.Update(elapsed)

                ' let sparks update
                objSparkEmitter.Update(elapsed)
            End If

        Catch ex As Exception
            SilverScreen.CommonHelpers.HandleError(ex.ToString())
        End Try

    End Sub


#End Region

#Region "Particle Event Handlers"

#Region "Metor Events"

    ''' <summary>
    ''' Each new meteor particle gets its own Meteor control; reused particles keep theirs and only
    ''' get a new path.
    ''' </summary>
    Private Sub objMeteorEmitter_ParticleAdd(ByRef sender As Object, ByRef e As SilverScreen.clsParticleEventArgs) Handles objMeteorEmitter.ParticleAdd

        Dim objMeteor As Meteor = Nothing

        Try

            objMeteor = New Meteor

            ' add composite control to particle
            e.ParticleUserControl = objMeteor

            ' set up falling meteor properties
            SetMeteorParticleProperties(e)

        Catch ex As Exception
            SilverScreen.CommonHelpers.HandleError(ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Hides a finished meteor; SetMeteorParticleProperties shows the control again when the
    ''' particle is reused.
    ''' </summary>
    Private Sub objMeteorEmitter_ParticleDied(ByRef sender As Object, ByRef e As SilverScreen.clsParticleEventArgs) Handles objMeteorEmitter.ParticleDied

        e.Particle.ParticleUserControl.Visibility = Visibility.Collapsed

    End Sub


    Private Sub objMeteorEmitter_ParticleUpdate(ByRef sender As Object, ByRef e As SilverScreen.clsParticleEventArgs) Handles objMeteorEmitter.ParticleUpdate

        Dim objCurCity As City = Nothing
        Dim objCurParticle As SilverScreen.clsParticle = Nothing

        Try

            objCurParticle = e.Particle

            ' Only meteors at or below y = 430 (380 + 50) are tested; their paths end at 480, so
            ' each has a band of 50 in which to strike.
            If objCurParticle.CurrentPosition.Y >= intCityAltitude + 50 Then

                ' Checks live cities in order and stops at the first whose span strictly contains
                ' the meteor's x, so one meteor destroys at most one city; a meteor over a gap or
                ' a dead city triggers nothing.
                For Each objCurCity In colCities
                    If Not (objCurCity.Dead) Then
                        ' particles last "falling" position is the same as city so lets see if it is within the city width
                        If objCurParticle.CurrentPosition.X > Canvas.GetLeft(objCurCity) And objCurParticle.CurrentPosition.X < Canvas.GetLeft(objCurCity) + objCurCity.Width Then
                            ' city is hit so swap it with damaged (dead) version
                            objCurCity.NukeCity()
                            objSounds.PlaySound(strExplode)
                            objCurParticle.Dead = True
                            ' Each hit removes one city; when the last goes, all meteors are
                            ' killed and the game-over banner starts, whose FadeOutComplete shows
                            ' the high scores.
                            intLiveCities -= 1
                            If intLiveCities < 1 Then
                                objMeteorEmitter.KillAllParticles()
                                objFadeOutMsg.ShowMsg("GAME OVER", True)
                                objGameState = enGameState.enGameOver
                            End If
                            Exit For
                        End If
                    End If
                Next

            End If

        Catch ex As Exception
            SilverScreen.CommonHelpers.HandleError(ex.ToString())
        End Try

    End Sub

    Private Sub objMeteorEmitter_PartilceReincarnate(ByRef sender As Object, ByRef e As SilverScreen.clsParticleEventArgs) Handles objMeteorEmitter.PartilceReincarnate

        ' set up falling meteor properties
        Try
            SetMeteorParticleProperties(e)
        Catch ex As Exception
            SilverScreen.CommonHelpers.HandleError(ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Gives a meteor a new straight path from a random x on the top edge to a random x at y = 480
    ''' (altitude + 100), and counts it toward the level quota.
    ''' </summary>
    Private Sub SetMeteorParticleProperties(ByRef e As SilverScreen.clsParticleEventArgs)

        Dim dblStartX As Double = 0
        Dim dblStartY As Double = 0

        Try

            ' pick a random first x point
            dblStartX = SilverScreen.MathHelpers.GetRandomNumber.NextDouble * LayoutRoot.Width
            dblStartY = 0

            ' basic point to point line
            e.MovementType = SilverScreen.clsParticleEventArgs.enMovementType.enLinear
            e.TimeToLive = dblMeteorTimeToLive
            e.StartingPoint = New Point(dblStartX, dblStartY)
            ' end point is a random point near the bottom
            e.EndingPoint = New System.Windows.Point(SilverScreen.MathHelpers.GetRandomNumber.NextDouble * LayoutRoot.Width, intCityAltitude + 100)

            ' The check lets this run before a particle or control is attached; for a reused
            ' particle it undoes the collapse done in objMeteorEmitter_ParticleDied.
            If Not IsNothing(e.Particle) AndAlso Not IsNothing(e.Particle.ParticleUserControl) Then
                e.Particle.ParticleUserControl.Visibility = Visibility.Visible
            End If

            intMeteorsGenerated += 1

            ' This counts every meteor spawned, including reincarnations, so the level ends once
            ' the quota has been launched, not once it has been destroyed. SetUpLevel resets the
            ' counter to 0 and switches to enLevelUp, which freezes all emitters until the level
            ' message finishes. Meteors that the game over kills come back within the same update,
            ' and their count must not start a new level.
            If intMeteorsGenerated >= intMeteorsThisLevel AndAlso objGameState = enGameState.enPlaying Then
                ' For example, at level 1 the 20th spawn starts level 2 and pays the city bonus.
                SetUpLevel()
            End If

        Catch ex As Exception
            SilverScreen.CommonHelpers.HandleError(ex.ToString())
        End Try

    End Sub

#End Region

#Region "Missile Events"


    Private Sub objMissileEmitter_ParticleAdd(ByRef sender As Object, ByRef e As SilverScreen.clsParticleEventArgs) Handles objMissileEmitter.ParticleAdd

        Dim objMissile As Missle = Nothing

        Try

            ' create new missile and add to particle
            objMissile = New Missle
            ' start flashing cursor
            objMissile.animPulse.Begin()

            ' add composite control to particle
            e.ParticleUserControl = objMissile

            ' set up missile properties
            SetMissileParticleProperties(e)

        Catch ex As Exception
            SilverScreen.CommonHelpers.HandleError(ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' A reused missile control goes from the exploded look back to the pulsing cursor before it
    ''' gets its new path.
    ''' </summary>
    Private Sub objMissileEmitter_PartilceReincarnate(ByRef sender As Object, ByRef e As SilverScreen.clsParticleEventArgs) Handles objMissileEmitter.PartilceReincarnate

        Dim objMissile As Missle = Nothing

        Try

            ' get missile from particle
            objMissile = e.Particle.ParticleUserControl

            ' stop any explosion
            objMissile.animExplode.Stop()

            ' start flashing cursor
            objMissile.animPulse.Begin()

            ' return properties
            SetMissileParticleProperties(e)

        Catch ex As Exception
            SilverScreen.CommonHelpers.HandleError(ex.ToString())
        End Try

    End Sub


    ''' <summary>
    ''' Runs on each update of a missile in flight, so a meteor is destroyed whenever it comes
    ''' within 40 of the missile along its path, not only at the click point. A missile at (300,200)
    ''' destroys a meteor at (320,220), about 28.3 away, but not one at (330,230), about 42.4 away.
    ''' </summary>
    Private Sub objMissileEmitter_ParticleUpdate(ByRef sender As Object, ByRef e As SilverScreen.clsParticleEventArgs) Handles objMissileEmitter.ParticleUpdate

        Dim objCurMeteor As SilverScreen.clsParticle = Nothing
        Dim objCurParticle As SilverScreen.clsParticle = Nothing
        Dim sngDiameterToPoint As Single = 0

        Try

            objCurParticle = e.Particle

            ' check to see if missile is within range of explosion of any particle
            For Each objCurMeteor In objMeteorEmitter.Partilces

                sngDiameterToPoint = SilverScreen.MathHelpers.DistanceBetweenPoints(objCurMeteor.CurrentPosition, objCurParticle.CurrentPosition)

                ' Every live meteor within range is destroyed and scored in the same pass, so one
                ' missile can score several meteors, and none twice.
                If sngDiameterToPoint <= sngExplosionDiameter AndAlso Not objCurMeteor.Dead Then

                    ' close enough so destroy meteor
                    objCurMeteor.Dead = True
                    objCurParticle.Dead = True

                    ' make some noise
                    objSounds.PlaySound(strExplode)

                    ' add score
                    intScore += intMeteorScore

                End If

            Next

        Catch ex As Exception
            SilverScreen.CommonHelpers.HandleError(ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Every missile starts at the launcher (320, 470), ends at the latest click and has a life of
    ''' 1000.
    ''' </summary>
    Private Sub SetMissileParticleProperties(ByRef e As SilverScreen.clsParticleEventArgs)

        Try

            e.MovementType = SilverScreen.clsParticleEventArgs.enMovementType.enLinear
            e.TimeToLive = dblMissileTimeToLive
            e.StartingPoint = ptMissileLauncher
            e.EndingPoint = ptTargetPoint
            ' make sure it is visible
            e.ParticleUserControl.Visibility = Visibility.Visible


        Catch ex As Exception
            SilverScreen.CommonHelpers.HandleError(ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Swaps the pulse for the explosion animation and plays the explosion bank each time a missile
    ''' dies, so a missile that hits meteors is heard here as well as once per meteor in the update
    ''' handler.
    ''' </summary>
    Private Sub objMissileEmitter_ParticleDied(ByRef sender As Object, ByRef e As SilverScreen.clsParticleEventArgs) Handles objMissileEmitter.ParticleDied

        Dim objMissile As Missle = Nothing

        Try

            objMissile = e.Particle.ParticleUserControl

            If Not IsNothing(objMissile) Then
                objMissile.animPulse.Stop()
                objMissile.animExplode.Begin()
            End If

            ' make some noise
            objSounds.PlaySound(strExplode)

        Catch ex As Exception
            SilverScreen.CommonHelpers.HandleError(ex.ToString())
        End Try

    End Sub


#End Region

#Region "Spark Events"

    Private Sub objSparkEmitter_ParticleAdd(ByRef sender As Object, ByRef e As SilverScreen.clsParticleEventArgs) Handles objSparkEmitter.ParticleAdd

        Dim objSpark As Spark = Nothing


        Try

            ' create new Spark and add to particle
            objSpark = New Spark

            ' add composite control to particle
            e.ParticleUserControl = objSpark

            ' setup sparks
            SetSparkParticleProperties(e)

        Catch ex As Exception
            SilverScreen.CommonHelpers.HandleError(ex.ToString())
        End Try

    End Sub


    ''' <summary>
    ''' SetSparkParticleProperties makes a hidden spark visible again when it is reused.
    ''' </summary>
    Private Sub objSparkEmitter_ParticleDied(ByRef sender As Object, ByRef e As SilverScreen.clsParticleEventArgs) Handles objSparkEmitter.ParticleDied

        Try
            ' hide particle on death
            e.Particle.ParticleUserControl.Visibility = Visibility.Collapsed
        Catch ex As Exception
            SilverScreen.CommonHelpers.HandleError(ex.ToString())
        End Try

    End Sub

    Private Sub objSparkEmitter_PartilceReincarnate(ByRef sender As Object, ByRef e As SilverScreen.clsParticleEventArgs) Handles objSparkEmitter.PartilceReincarnate

        SetSparkParticleProperties(e)

    End Sub

    ''' <summary>
    ''' Pins a spark near a live meteor: start and end are the same point, so the spark stays where
    ''' it was placed, and the moving meteor leaves a trail of them. The jitter NextDouble * 5 - 5
    ''' lies between -5 and 0, e.g. 0.4 gives -3, so a meteor at (200,100) yields x = 197.
    ''' </summary>
    Private Sub SetSparkParticleProperties(ByRef e As SilverScreen.clsParticleEventArgs)

        Dim dblStartX As Double = 0
        Dim dblStartY As Double = 0
        Dim objCurMeteor As SilverScreen.clsParticle = Nothing
        Dim intNumberOfMeteors As Integer = 0
        Dim blnNewListEntry As Boolean = False

        Try

            ' We now have an issue with managing a lot of particles
            ' so for our game lets just have sparks randomly change from
            ' meteor to meteor     

            ' we intentionally offset all the particles from each other for each
            ' update so they don't all start together going in the same direction

            intNumberOfMeteors = objMeteorEmitter.Partilces.Count - objMeteorEmitter.DeadParticles.Count

            ' With no meteor the spark is parked off screen at (-10, -100) and given a life of 1.
            If intNumberOfMeteors = 0 Then
                ' no meteor so move off screen
                dblStartX = -10
                dblStartY = -100
                blnNewListEntry = False
            ElseIf intNumberOfMeteors = 1 Then

                ' only one meteor    
                For Each objCurMeteor In objMeteorEmitter.Partilces
                    If Not (objCurMeteor.Dead) Then Exit For
                Next

                dblStartX = objCurMeteor.CurrentPosition.X + ((SilverScreen.MathHelpers.GetRandomNumber.NextDouble * 5) - 5)
                dblStartY = objCurMeteor.CurrentPosition.Y + ((SilverScreen.MathHelpers.GetRandomNumber.NextDouble * 5) - 5)

                blnNewListEntry = True

            ElseIf intNumberOfMeteors > 1 Then

                ' Here we are being devious
                ' we now are going to iterate through all the meteors until
                ' we find the last meteor id that we started a particle trail
                ' off of if the list was cleared by another incarnated spark
                ' then we grab the first id value and start all over again
                ' if we get a new spark path with a unique id we dump it in the 
                ' list so we don't get the same meteor again                            

                blnNewListEntry = False

                ' Round-robin example: with live IDs 4, 7 and 9, successive sparks go to 4, 7 and
                ' 9; the next finds all three listed, clears the list and is parked at (0,0) with
                ' life 1; the one after starts again at 4. IDs of meteors that died stay listed
                ' until that clear.
                For Each objCurMeteor In objMeteorEmitter.Partilces
                    If Not (objCurMeteor.Dead) Then
                        If Not lstMeteorSparks.Contains(objCurMeteor.ID) Then
                            lstMeteorSparks.Add(objCurMeteor.ID)
                            blnNewListEntry = True
                            Exit For
                        End If
                    End If
                Next

                If blnNewListEntry Then
                    ' we found a new id to track so get some new spark starting points
                    dblStartX = objCurMeteor.CurrentPosition.X + ((SilverScreen.MathHelpers.GetRandomNumber.NextDouble * 5) - 5)
                    dblStartY = objCurMeteor.CurrentPosition.Y + ((SilverScreen.MathHelpers.GetRandomNumber.NextDouble * 5) - 5)
                Else

                    ' didn't find a new id so clear the list and start again
                    lstMeteorSparks.Clear()
                    dblStartX = 0
                    dblStartY = 0
                End If

            End If

            e.MovementType = SilverScreen.clsParticleEventArgs.enMovementType.enLinear

            If blnNewListEntry Then
                ' Tracked sparks live a fifth of the meteor life, e.g. 3000 at levels 1 to 5.
                e.TimeToLive = dblMeteorTimeToLive / 5
            Else
                ' not on meteor path so kill spark immediately
                e.TimeToLive = 1
            End If

            e.StartingPoint = New System.Windows.Point(dblStartX, dblStartY)
            e.EndingPoint = New System.Windows.Point(dblStartX, dblStartY)

            If Not IsNothing(e.Particle) AndAlso Not IsNothing(e.Particle.ParticleUserControl) Then
                e.Particle.ParticleUserControl.Visibility = Visibility.Visible
            End If

        Catch ex As Exception
            SilverScreen.CommonHelpers.HandleError(ex.ToString())
        End Try

    End Sub

#End Region

#End Region

#Region "Message and High Score handling"

    ''' <summary>
    ''' Runs when a banner finishes fading. After game over it clears meteors and sparks, puts the
    ''' high scores above the other children and passes the final score. After a level banner it
    ''' clears the previous level's leftovers, switches to enPlaying and revives the cities, so the
    ''' new meteors only start moving now. enPaused is not listed and does nothing.
    ''' </summary>
    Private Sub objFadeOutMsg_FadeOutComplete(ByRef sender As Object, ByVal e As System.EventArgs) Handles objFadeOutMsg.FadeOutComplete

        Try

            Select Case objGameState
                Case enGameState.enGameOver
                    objHighScores.SetValue(Canvas.ZIndexProperty, 998)
                    objHighScores.Visibility = Windows.Visibility.Visible
                    objMeteorEmitter.ClearAllParticles()
                    objSparkEmitter.ClearAllParticles()
                    objHighScores.ShowHighScores(intScore)
                Case enGameState.enLevelUp
                    objMeteorEmitter.ClearAllParticles()
                    objSparkEmitter.ClearAllParticles()
                    objGameState = enGameState.enPlaying
                    SetUpCities()
                Case enGameState.enPlaying
                    ' don't do anything
            End Select

        Catch ex As Exception
            SilverScreen.CommonHelpers.HandleError(ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' After the scores have shown for their time, the new-game window is raised to 999, above the
    ''' score panel's 998, and its StartGame event begins the next game.
    ''' </summary>
    Private Sub objHighScores_DisplayTimeEnded() Handles objHighScores.DisplayTimeEnded
        objNewGameWindow.SetValue(Canvas.ZIndexProperty, 999)
        objNewGameWindow.Visibility = Windows.Visibility.Visible
    End Sub

    ''' <summary>
    ''' Starts the next game at once, without going through the new-game window.
    ''' </summary>
    Private Sub objHighScores_PlayAgain() Handles objHighScores.PlayAgain

        StartNewGame()

    End Sub

#End Region

End Class
