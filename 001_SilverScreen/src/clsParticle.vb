' Represents one particle owned by a clsParticleEmitter. It tracks its age in milliseconds from a
' birth time and moves either by velocity or by interpolating from a start point to an end point
' over its lifetime. Each Update places its UserControl on the Canvas at the new position.
' Assigning True to Dead raises ParticleDied with the particle's ID. ApplyEventArgs resets all
' state and the birth time, so one instance can be reused, and UnPause moves the birth time
' forward so paused time does not count toward age.
Imports System.Windows
Imports System.Windows.Controls

Public Class clsParticle
    ''' <summary>
    ''' Raised from the Dead setter every time True is assigned, even if the particle was already
    ''' dead.
    ''' </summary>
    Public Event ParticleDied(ByRef sender As Object, ByVal ID As Integer)

#Region "Private Members"
    '---ivar
    Private intId As Integer = 0
    Private mtMovementType As clsParticleEventArgs.enMovementType = clsParticleEventArgs.enMovementType.enVelocityDirection
    Private ptStartingPoint As Point
    Private ptEndingPoint As Point
    ''' <summary>
    ''' Age is measured from this moment. ApplyEventArgs resets it and UnPause shifts it later.
    ''' </summary>
    Private dtBorn As Date = Now  ' put the date and time this particle was created here
    Private ptVelocity As Point
    Private ptCurrentPosition As Point
    Private dblMass As Double = 0
    Private objEmitter As clsParticleEmitter
    ''' <summary>
    ''' Compared directly with Age, so it is in milliseconds.
    ''' </summary>
    Private dblTimeToLive As Double = 0
    Private blnDead As Boolean = False

    '---the user control rendered on the screen---
    Private objParticleUserControl As UserControl
#End Region

#Region "Properties"
    '---accessors/mutators
    Public Property ID As Integer
        Get
            Return intId
        End Get
        Set(ByVal value As Integer)
            intId = value
        End Set
    End Property

    Public Property MovementType As clsParticleEventArgs.enMovementType
        Get
            Return mtMovementType
        End Get
        Set(ByVal value As clsParticleEventArgs.enMovementType)
            mtMovementType = value
        End Set
    End Property

    Public Property StartingPoint As Point
        Get
            Return ptStartingPoint
        End Get
        Set(ByVal value As Point)
            ptStartingPoint = value
        End Set
    End Property

    Public Property EndingPoint As Point
        Get
            Return ptEndingPoint
        End Get
        Set(ByVal value As Point)
            ptEndingPoint = value
        End Set
    End Property


    Public ReadOnly Property Age As Double
        Get
            Return (Now - dtBorn).TotalMilliseconds
        End Get
    End Property

    ''' <summary>
    ''' Age 500 with TimeToLive 2000 gives 0.25. The value passes 1 once the particle outlives
    ''' TimeToLive, and with TimeToLive 0 any positive age gives positive infinity.
    ''' </summary>
    Public ReadOnly Property PercentLife As Double
        Get
            If Age > 0 Then
                Return Age / dblTimeToLive
            Else
                Return 0
            End If
        End Get
    End Property

    Public Property Velocity As Point
        Get
            Return ptVelocity
        End Get
        Set(ByVal value As Point)
            ptVelocity = value
        End Set
    End Property

    Public Property CurrentPosition As Point
        Get
            Return ptCurrentPosition
        End Get
        Set(ByVal value As Point)
            ptCurrentPosition = value
        End Set
    End Property

    Public Property Mass As Double
        Get
            Return dblMass
        End Get
        Set(ByVal value As Double)
            dblMass = value
        End Set
    End Property

    Public Property Emitter As clsParticleEmitter
        Get
            Return objEmitter
        End Get
        Set(ByVal value As clsParticleEmitter)
            objEmitter = value
        End Set
    End Property

    Public Property TimeToLive As Double
        Get
            Return dblTimeToLive
        End Get
        Set(ByVal value As Double)
            dblTimeToLive = value
        End Set
    End Property


    Public Property Dead As Boolean
        Get
            Return blnDead
        End Get
        Set(ByVal value As Boolean)
            blnDead = value
            ' Update sets Dead on every call after TimeToLive passes, so further updates raise the
            ' event again.
            If blnDead = True Then
                RaiseEvent ParticleDied(Me, intId)
            End If
        End Set
    End Property


    Public Property ParticleUserControl As UserControl
        Get
            Return objParticleUserControl
        End Get
        Set(ByVal value As UserControl)
            objParticleUserControl = value
        End Set
    End Property
#End Region

#Region "Methods"
    Public Sub New(ByRef vEmitter As clsParticleEmitter, ByRef vInitParticle As clsParticleEventArgs)
        objEmitter = vEmitter
        ' Emitter returns the objEmitter just assigned, so that line must come first. The ID is
        ' the emitter's particle count at construction time, so with 3 particles already held the
        ' new one gets ID 3.
        intId = Emitter.Partilces.Count
        objParticleUserControl = vInitParticle.ParticleUserControl
        ApplyEventArgs(vInitParticle)
    End Sub


    ''' <summary>
    ''' Resets every field from the event args, including birth time and position, so a dead
    ''' instance can be reused. blnDead is set directly, which raises no event.
    ''' </summary>
    Public Sub ApplyEventArgs(ByRef vInitParticle As clsParticleEventArgs)
        mtMovementType = vInitParticle.MovementType
        StartingPoint = vInitParticle.StartingPoint
        CurrentPosition = vInitParticle.StartingPoint
        EndingPoint = vInitParticle.EndingPoint
        Velocity = vInitParticle.Velocity
        Mass = vInitParticle.Mass
        blnDead = False
        dblTimeToLive = vInitParticle.TimeToLive
        dtBorn = Now
    End Sub

    Public Sub Update(ByVal ellapsed As TimeSpan)

#Region "Private"
        Dim dblPercentLife As Double = 0
        Dim dblAge As Double = 0
#End Region

        dblAge = Age
        Select Case mtMovementType
            Case clsParticleEventArgs.enMovementType.enVelocityDirection
                ' Velocity is in units per second: velocity (100, -50) over 0.02 seconds moves the
                ' particle by (2, -1).
                ptCurrentPosition.X = ptCurrentPosition.X + (ptVelocity.X * ellapsed.TotalSeconds)
                ptCurrentPosition.Y = ptCurrentPosition.Y + (ptVelocity.Y * ellapsed.TotalSeconds)
                ' Death is checked after the move, so the last step is still applied and drawn.
                If dblAge > dblTimeToLive Then Dead = True

            Case clsParticleEventArgs.enMovementType.enLinear
                ' Position depends only on the fraction of life used, not on elapsed time. From
                ' (0,0) to (100,200), a value of 0.25 gives (25,50); past 1 the particle is placed
                ' beyond the end point on the update that marks it dead.
                dblPercentLife = PercentLife
                ptCurrentPosition.X = MathHelpers.Lerp(ptStartingPoint.X, ptEndingPoint.X, dblPercentLife)
                ptCurrentPosition.Y = MathHelpers.Lerp(ptStartingPoint.Y, ptEndingPoint.Y, dblPercentLife)
                If dblAge > dblTimeToLive Then Dead = True

        End Select

        ' The control is moved on every update, including the one that marks the particle dead.
        Canvas.SetLeft(objParticleUserControl, CurrentPosition.X)
        Canvas.SetTop(objParticleUserControl, CurrentPosition.Y)


    End Sub
    Public Sub UnPause(ByVal intSecondsPaused As Integer)
        ' Pausing for 3 seconds moves the birth time 3 seconds later, which takes 3000 ms off Age.
        ' Only whole seconds are applied.
        dtBorn = DateAdd(DateInterval.Second, intSecondsPaused, dtBorn)
    End Sub

#End Region

End Class
