Imports System.Windows.Controls

Imports VB = Microsoft.VisualBasic

''' <summary>
''' Emits particles onto a canvas. Live and dead particles are kept in Collections keyed by the
''' particle ID as a string, and each Update emits, updates or revives them.
''' </summary>
Public Class clsParticleEmitter

#Region "Events"

    ''' <summary>
    ''' Occurs when a particle is added to the effect
    ''' </summary>
    ''' <param name="e">Holds information about the particle</param>
    Public Event ParticleAdd(ByRef sender As Object, ByRef e As clsParticleEventArgs)

    ''' <summary>
    ''' Occurs when a particle has died
    ''' </summary>
    Public Event ParticleDied(ByRef sender As Object, ByRef e As clsParticleEventArgs)

    ''' <summary>
    ''' Occurs when a dead particle is resurrected - when the number of particles goes over the particles per second threashold
    ''' </summary>
    ''' <param name="e">Tells you which particle</param>
    Public Event PartilceReincarnate(ByRef sender As Object, ByRef e As clsParticleEventArgs)

    ''' <summary>
    ''' Occurs when a particle collides with anther particle
    ''' </summary>
    Public Event ParticleCollided(ByRef sender As Object, ByRef e As clsParticleEventArgs)

    ''' <summary>
    ''' Occurs when a particle is updated
    ''' </summary>
    ''' <param name="e">Particle which is update</param>
    Public Event ParticleUpdate(ByRef sender As Object, ByRef e As clsParticleEventArgs)

#End Region


#Region "Member Variables"

    ''' <summary>
    ''' Pause and emission timing read the wall clock through Now, not the elapsed time passed to
    ''' Update.
    ''' </summary>
    Private dtPause As DateTime = Now
    Private dtLastParticleEmitted As DateTime = Now
    Private sngMilPerParticle As Single = 0
    Private colDeadParticles As Collection = Nothing
    Private intParticlesPerSecond As Integer = 0
    Private blnAutoGenerateParticles As Boolean = True
    ''' <summary>
    ''' ParticleDied is handled only from the particle this field refers to at that moment. A
    ''' particle is recorded in DeadParticles only if it dies while it is the current updating
    ''' particle.
    ''' </summary>
    Private WithEvents objCurrentUpdatingParticle As clsParticle = Nothing

#End Region

#Region "Properties"

    ''' <summary>
    ''' A collection of dead particles so we can manage them appropriatly
    ''' </summary>
    Public Property DeadParticles() As Collection
        Get
            Return colDeadParticles
        End Get
        Set(ByVal value As Collection)
            colDeadParticles = value
        End Set
    End Property

    Public Property ParticlesPerSecond() As Integer
        Get
            Return Me.intParticlesPerSecond
        End Get
        Set(ByVal value As Integer)
            intParticlesPerSecond = value
            If intParticlesPerSecond <> 0 Then
                ' For example, 20 per second gives 50 ms between particles. A value of 0 leaves no
                ' gap, so any measurable elapsed time allows an emission.
                sngMilPerParticle = 1000 / intParticlesPerSecond
            Else
                sngMilPerParticle = 0
            End If
        End Set
    End Property

    ''' <summary>
    ''' Set this to true if the particles are to automatically reincarnate themselfs if they die
    ''' </summary>
    Public Property AutoGenerateParticles() As Boolean
        Get
            Return Me.blnAutoGenerateParticles
        End Get
        Set(ByVal value As Boolean)
            Me.blnAutoGenerateParticles = value
        End Set
    End Property

    ''' <summary>
    ''' A refernce to the particle which is currentlly being updated
    ''' </summary>
    Public ReadOnly Property CurrentUpdatingParticle() As clsParticle
        Get
            Return Me.objCurrentUpdatingParticle
        End Get
    End Property

    Public Property ParentCanvas() As Canvas
        Get
            Return objParentCanvas
        End Get
        Set(ByVal value As Canvas)
            objParentCanvas = value
        End Set
    End Property

    ''' <summary>
    ''' The canvas which will hold the emitters content
    ''' </summary>
    Public Property EmitterCanvas() As Canvas
        Get
            Return objEmitterCanvas
        End Get
        Set(ByVal value As Canvas)
            objEmitterCanvas = value
        End Set
    End Property

    ''' <summary>
    ''' Contains every particle which has been 
    ''' </summary>
    Public Property Partilces() As Collection
        Get
            Return colParticles
        End Get
        Set(ByVal value As Collection)
            colParticles = value
        End Set
    End Property

    Public Property MaximumNumberOfParticles() As Integer
        Get
            Return intMaxParticles
        End Get
        Set(ByVal value As Integer)

            intMaxParticles = value

            ' If we are keeping track of the partilces and they already exceed the new maximum number of particles
            If IsNothing(colParticles) = False AndAlso colParticles.Count > intMaxParticles AndAlso colParticles.Count > 0 Then
                Dim intCount As Integer = 0
                Dim objCanvas As Canvas
                Dim objPart As clsParticle = Nothing
                Dim objUC As UserControl = Nothing
                objCanvas = Nothing
                ' The loop bound is fixed on entry: 10 particles with a new maximum of 6 removes
                ' 4.
                For intCount = 1 To colParticles.Count - intMaxParticles
                    objPart = colParticles.Item(1)
                    objUC = objPart.ParticleUserControl
                    If Not IsNothing(objUC) Then
                        objCanvas = objUC.Parent
                        objCanvas.Children.Remove(objUC)
                    End If
                    If colDeadParticles.Contains(objPart.ID.ToString) Then colDeadParticles.Remove(objPart.ID.ToString)
                    colParticles.Remove(1)
                Next

            End If

        End Set
    End Property
#End Region

#Region "Constructors"
    Public Sub New(ByVal vintMaxNumParticles As Integer, ByRef vobjParentCanvas As Canvas, Optional ByVal vblnAutoGenerateParticles As Boolean = True, Optional ByVal vintParticlesPerSecond As Integer = 0)
        MyBase.New()
        intMaxParticles = vintMaxNumParticles
        objEmitterCanvas = New Canvas
        objParentCanvas = vobjParentCanvas
        colParticles = New Collection
        colDeadParticles = New Collection
        blnAutoGenerateParticles = vblnAutoGenerateParticles
        ParticlesPerSecond = vintParticlesPerSecond
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Call this to update all the particles in the effect
    ''' </summary>
    Public Sub Update(ByVal ellapsed As System.TimeSpan)
        Dim intCount As Integer = 0
        Dim objEventArgs As clsParticleEventArgs = Nothing

        ' If the number of particles currently in the collection is less than the maximum allowed umber of particles
        If colParticles.Count < intMaxParticles Then

            ' If we are to generate particles automatically
            If blnAutoGenerateParticles = True Then

                ' Get the time which has elapsed since the last particle was created
                Dim objElapsedTime As TimeSpan = Now.Subtract(dtLastParticleEmitted)

                ' If the time taken is enought to create a new particle then 
                If objElapsedTime.TotalMilliseconds > sngMilPerParticle Then
                    CreateParticle()

                    ' Record the time of the last created particle
                    dtLastParticleEmitted = Now
                End If

            End If
        End If

        ' Loop through every particle
        For intCount = colParticles.Count To 1 Step -1

            ' Record the current particle which is about to be updated
            objCurrentUpdatingParticle = colParticles.Item(intCount)

            objEventArgs = New clsParticleEventArgs
            objEventArgs.Particle = objCurrentUpdatingParticle

            ' If the particle is not dead, then update it
            If objCurrentUpdatingParticle.Dead = False Then

                ' Call the particles update function
                objCurrentUpdatingParticle.Update(ellapsed)

                ' Raise the partices update event
                RaiseEvent ParticleUpdate(Me, objEventArgs)
            Else

                ' If the particle is dead and we are to be atomatically resurecting them
                If blnAutoGenerateParticles = True Then
                    ' If enough time has passed to bring the particle back
                    Dim objElapsedTime As TimeSpan = Now.Subtract(dtLastParticleEmitted)
                    ' Revivals share the emission timestamp with new particles, and it is reset
                    ' after each revival. Together they therefore keep to the ParticlesPerSecond
                    ' rate, and usually only one dead particle returns per Update.
                    If objElapsedTime.TotalMilliseconds > sngMilPerParticle Then

                        ' Refire the particle
                        objCurrentUpdatingParticle.Dead = False
                        ' The arguments are built after Dead is cleared. PartilceReincarnate
                        ' handlers may change them, and ApplyEventArgs then writes those changes
                        ' back to the particle.
                        objEventArgs = New clsParticleEventArgs(objCurrentUpdatingParticle)

                        ' Inform anyone taking an interest that a particle is being resurected
                        RaiseEvent PartilceReincarnate(Me, objEventArgs)

                        ' Get the newly refired particle to use the arguments
                        objCurrentUpdatingParticle.ApplyEventArgs(objEventArgs)

                        ' If it is alreayd in the dead particles collection remove it
                        If colDeadParticles.Contains(objCurrentUpdatingParticle.ID.ToString) Then
                            colDeadParticles.Remove(objCurrentUpdatingParticle.ID.ToString)
                        End If


                        ' Mark the time at which this all happened as the time at which a partilce was last emitted
                        dtLastParticleEmitted = Now
                    End If
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Call this to create a new particle
    ''' </summary>
    Public Sub CreateParticle()
        Dim objParticle As clsParticle
        Dim objEventArgs As clsParticleEventArgs = Nothing
        objParticle = Nothing


        objEventArgs = New clsParticleEventArgs

        ' If we are to resurrect particles instead of making new ones
        If blnAutoGenerateParticles = False And colDeadParticles.Count > 0 Then
            objParticle = colDeadParticles.Item(1)
            objParticle.Dead = False
            ' This path does not touch dtLastParticleEmitted, so calling it directly is not rate
            ' limited.
            objEventArgs = New clsParticleEventArgs(objParticle)

            ' Inform anyone taking an interest that a particle is being resurected
            RaiseEvent PartilceReincarnate(Me, objEventArgs)

            ' Get the newly refired particle to use the arguments
            objParticle.ApplyEventArgs(objEventArgs)

            ' Remove the particle from the dead partilces list
            If colDeadParticles.Contains(objParticle.ID.ToString) Then
                colDeadParticles.Remove(objParticle.ID.ToString)
            End If

        Else

            ' On a particle add, allow any recivers to adjust the properties of the particle, like texture etc
            RaiseEvent ParticleAdd(Me, objEventArgs)

            ' Create a new partilce to represent the physical attributes at hand
            objParticle = New clsParticle(Me, objEventArgs)

            objParticle.ParticleUserControl = objEventArgs.ParticleUserControl

            ' If this particle does not already exist
            If colParticles.Contains(objParticle.ID.ToString) = False Then

                ' Add this newly created particle to the collection
                colParticles.Add(objParticle, objParticle.ID.ToString)
            End If

            ' As long as we now have an initialised user control, add it to the canvas in the parent
            If IsNothing(objEventArgs.ParticleUserControl) = False Then
                ' With no parent canvas set, controls go onto the emitter's own canvas.
                If IsNothing(objParentCanvas) Then
                    Me.objEmitterCanvas.Children.Add(objEventArgs.ParticleUserControl)
                Else
                    objParentCanvas.Children.Add(objEventArgs.ParticleUserControl)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A dead particle stays in Partilces and is also keyed into DeadParticles once. ParticleDied
    ''' is raised even if it was already recorded.
    ''' </summary>
    Private Sub objCurrentUpdatingParticle_ParticleDied(ByRef sender As Object, ByVal ID As Integer) Handles objCurrentUpdatingParticle.ParticleDied
        Dim objParticle As clsParticle
        Dim objArgs As clsParticleEventArgs = Nothing
        objParticle = sender
        objArgs = New clsParticleEventArgs(objParticle)
        If Me.colDeadParticles.Contains(objParticle.ID.ToString) = False Then
            colDeadParticles.Add(objParticle, objParticle.ID.ToString)

        End If
        RaiseEvent ParticleDied(Me, objArgs)

    End Sub

    ''' <summary>
    ''' Call this to kill all of the particles in the effect
    ''' </summary>
    Public Sub KillAllParticles()
        ' This only sets the Dead flag. The particles stay in Partilces, and in auto mode Update
        ' will revive them at the emission rate.
        Dim objPart As clsParticle = Nothing
        For Each objPart In colParticles
            If objPart.Dead = False Then
                objPart.Dead = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Call this to remove all particles form the effect
    ''' </summary>
    Public Sub ClearAllParticles()

        ' Loop through every particle
        Dim intCount As Integer = 0
        Dim objCanvas As Canvas
        Dim objPart As clsParticle = Nothing
        Dim objUC As UserControl = Nothing
        objCanvas = Nothing
        ' Always removes item 1 as many times as there were particles at the start, so the
        ' collection ends empty. Every control must sit on a Canvas; a particle without one has
        ' nothing to take off.
        For intCount = 1 To colParticles.Count
            objPart = colParticles.Item(1)
            objUC = objPart.ParticleUserControl
            If Not IsNothing(objUC) Then
                objCanvas = objUC.Parent
                objCanvas.Children.Remove(objUC)
            End If
            colParticles.Remove(1)
        Next
        ' The dead list is cleared too, so no removed particle can be revived.
        colDeadParticles.Clear()

    End Sub

    ''' <summary>
    ''' If we are using a game loop to update the particle emitter, then if the game loop is paused, do the same for the emitter by calling the pause method.
    ''' </summary>
    Public Sub Pause()
        ' Only records the time; Update keeps running if it is still called.
        dtPause = Now
    End Sub

    Public Sub Unpause()
        Dim intTimeDelta As Integer = 0
        Dim objPart As clsParticle = Nothing
        ' DateDiff counts second boundaries crossed, not whole seconds elapsed. Pausing at x.9 s
        ' and resuming at (x+1).1 s gives 1. Dead particles are not shifted.
        intTimeDelta = CInt(DateDiff(DateInterval.Second, dtPause, Now))
        For Each objPart In colParticles
            If objPart.Dead = False Then
                objPart.UnPause(intTimeDelta)
            End If
        Next
    End Sub

#End Region


    Private objParentCanvas As Canvas

    Private objEmitterCanvas As Canvas

    Private colParticles As Collection

    Private intMaxParticles As Integer = 0

End Class
