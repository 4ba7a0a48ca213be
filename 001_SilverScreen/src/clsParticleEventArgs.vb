Imports System.Windows
Imports System.Windows.Controls
''' <summary>
''' Carries particle settings between the emitter, its event handlers and the particle. Setting
''' Speed, Direction or Spread recomputes Velocity.
''' </summary>
Public Class clsParticleEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Every instance draws from the library's one shared Random, so instances created within the
    ''' same clock tick still draw different spread offsets.
    ''' </summary>
    Private objRnd As Random = MathHelpers.GetRandomNumber
#Region "Enums"
    Public Enum enMovementType
        enLinear
        enVelocityDirection
    End Enum

#End Region

#Region "Member Variables"
    Private intId As Integer = 0
    Private objParticle As clsParticle
    ''' <summary>
    ''' Defaults to velocity-and-direction movement unless a handler changes it.
    ''' </summary>
    Private mtMovementType As enMovementType = enMovementType.enVelocityDirection
    Private ptVelocity As Point
    Private sngSpeed As Single = 0
    Private ptStartingPoint As Point
    Private ptEndingPoint As Point
    Private dblMass As Double = 0
    Private dblTimeToLive As Double = 0
    Private objParticleUserControl As UserControl
    Private sngDirection As Single = 0
    Private sngSpread As Single = 0
#End Region

#Region "Properties"

    ''' <summary>
    ''' An Id which can be set and will be used to identify the relevant particle later on
    ''' </summary>
    Public Property ID() As Integer
        Get
            Return intId
        End Get
        Set(ByVal value As Integer)
            intId = value
        End Set
    End Property

    ''' <summary>
    ''' Particle handle
    ''' </summary>
    Public Property Particle() As clsParticle
        Get
            Return objParticle
        End Get
        Set(ByVal value As clsParticle)
            objParticle = value
        End Set
    End Property

    ''' <summary>
    ''' What type of movement strategy do you wich?
    ''' </summary>
    Public Property MovementType() As enMovementType
        Get
            Return mtMovementType
        End Get
        Set(ByVal value As enMovementType)
            mtMovementType = value
        End Set
    End Property

    ''' <summary>
    ''' The velocity of the partcle
    ''' </summary>
    Public Property Velocity() As Point
        Get
            Return ptVelocity
        End Get
        Set(ByVal value As Point)
            ptVelocity = value
        End Set
    End Property

    ''' <summary>
    ''' The speed of the particle
    ''' </summary>
    Public Property Speed() As Single
        Get
            Return sngSpeed
        End Get
        Set(ByVal value As Single)
            sngSpeed = value
            ' Each of the three setters recalculates Velocity with a fresh random offset, so the
            ' final velocity reflects only the last of them to be set.
            CalculateVelocity()
        End Set
    End Property

    ''' <summary>
    ''' The exact position in the game world to place the centre of the particle, mainly used for fixed precipitation effects where no acceleration is used.
    ''' </summary>
    Public Property StartingPoint() As Point
        Get
            Return ptStartingPoint
        End Get
        Set(ByVal value As Point)
            ptStartingPoint = value
        End Set
    End Property

    ''' <summary>
    ''' The exact position in the game world to place the centre of the particle, mainly used for fixed precipitation effects where no acceleration is used.
    ''' </summary>
    Public Property EndingPoint() As Point
        Get
            Return ptEndingPoint
        End Get
        Set(ByVal value As Point)
            ptEndingPoint = value
        End Set
    End Property

    ''' <summary>
    ''' The mass of the particles
    ''' </summary>
    Public Property Mass() As Double
        Get
            Return dblMass
        End Get
        Set(ByVal value As Double)
            dblMass = value
        End Set
    End Property

    ''' <summary>
    ''' How long to keep the partley alive prior to its death in the real world time
    ''' </summary>
    Public Property TimeToLive() As Double
        Get
            Return dblTimeToLive
        End Get
        Set(ByVal value As Double)
            dblTimeToLive = value
        End Set
    End Property

    ''' <summary>
    ''' The user control which will contain the particle and allow it to be displayed on the canvas
    ''' </summary>
    ''' <returns>Can be set to the user control which will contain the particle and allow it to be displayed on the canvas</returns>
    Public Property ParticleUserControl() As UserControl
        Get
            Return objParticleUserControl
        End Get
        Set(ByVal value As UserControl)
            objParticleUserControl = value
        End Set
    End Property

    ''' <summary>
    ''' Get or set the direction
    ''' </summary>
    Public Property Direction() As Single
        Get
            Return sngDirection
        End Get
        Set(ByVal value As Single)
            sngDirection = value
            CalculateVelocity()
        End Set
    End Property

    ''' <summary>
    ''' Get or set the diversion
    ''' </summary>
    Public Property Spread() As Single
        Get
            Return sngSpread
        End Get
        Set(ByVal value As Single)
            sngSpread = value
            CalculateVelocity()
        End Set
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByRef vobjParticle As clsParticle)
        MyBase.New()
        ' Copies the particle's current state. Speed, Direction and Spread are zeroed without
        ' recomputing, so Velocity keeps the particle's value until one of them is set. After that
        ' it is rebuilt from these fields, with the unset ones still at zero.
        intId = vobjParticle.ID
        mtMovementType = vobjParticle.MovementType
        ptVelocity = vobjParticle.Velocity
        sngSpeed = 0
        ptStartingPoint = vobjParticle.StartingPoint
        ptEndingPoint = vobjParticle.EndingPoint
        dblMass = vobjParticle.Mass
        dblTimeToLive = vobjParticle.TimeToLive
        objParticleUserControl = vobjParticle.ParticleUserControl

        sngDirection = 0

        sngSpread = 0

        objParticle = vobjParticle
    End Sub
#End Region


#Region "Methods"
    Private Sub CalculateVelocity()
        Dim sngRand As Single = 0
        ' Direction is in radians and Spread in degrees. A spread of 30 gives a random offset
        ' between -15° and +15°, converted to radians before it is added.
        sngRand = ((objRnd.NextDouble * sngSpread) - (sngSpread / 2)) * System.Math.PI / 180
        ' With speed 10 and spread 0, a direction of 0 gives (10, 0) and a direction of π/2 gives
        ' roughly (0, 10).
        ptVelocity.X = sngSpeed * Math.Cos(sngDirection + sngRand)
        ptVelocity.Y = sngSpeed * Math.Sin(sngDirection + sngRand)
    End Sub
#End Region


End Class
