' Describes one sprite strip: its name, source file, strip and frame sizes, frame count, frame
' rate and an optional Image. Every value is stored as given except frame timing: the FrameRate
' setter derives MillisecondsPerFrame, and both constructors send the rate through that setter.
' The shorter constructor also derives FrameCount from the strip and frame widths before
' delegating to the full one.
Imports System.Windows.Controls
Public Class clsStrip

#Region "MemberVariables"
    Private strName As String
    Private strFile As String
    Private intFrameCount As Integer
    Private intStripHeight As Integer
    Private intStripWidth As Integer
    Private intFrameHeight As Integer
    Private intFrameWidth As Integer
    Private objImage As Image = Nothing
    ''' <summary>
    ''' Declared Long despite its prefix; only the FrameRate setter writes it, and it is exposed
    ''' read-only, so it can't drift from the rate.
    ''' </summary>
    Private intMillisecondsPerFrame As Long = 0

#End Region

#Region "Properties"
    Public Property Name() As String
        Get
            Return strName
        End Get
        Set(ByVal value As String)
            strName = value
        End Set
    End Property

    Public Property File() As String
        Get
            Return strFile
        End Get
        Set(ByVal value As String)
            strFile = value
        End Set
    End Property

    Public Property FrameCount() As Integer
        Get
            Return intFrameCount
        End Get
        Set(ByVal value As Integer)
            intFrameCount = value
        End Set
    End Property

    Public Property StripHeight() As Integer
        Get
            Return intStripHeight
        End Get
        Set(ByVal value As Integer)
            intStripHeight = value
        End Set
    End Property

    Public Property StripWidth() As Integer
        Get
            Return intStripWidth
        End Get
        Set(ByVal value As Integer)
            intStripWidth = value
        End Set
    End Property

    Public Property FrameHeight() As Integer
        Get
            Return intFrameHeight
        End Get
        Set(ByVal value As Integer)
            intFrameHeight = value
        End Set
    End Property

    Public Property FrameWidth() As Integer
        Get
            Return intFrameWidth
        End Get
        Set(ByVal value As Integer)
            intFrameWidth = value
        End Set
    End Property

    Public Property Image() As Image
        Get
            Return objImage
        End Get
        Set(ByVal value As Image)
            objImage = value
        End Set
    End Property

    Public ReadOnly Property MillisecondsPerFrame() As Long
        Get
            Return intMillisecondsPerFrame
        End Get
    End Property

    Public Property FrameRate() As Integer
        Set(ByVal value As Integer)
            intFrameRate = value
            ' A zero rate maps to 0 ms; without the check, 1000 / 0 gives floating-point infinity
            ' and CLng would throw. Example: 24 fps gives 41.67, which CLng rounds to 42; 30 fps
            ' gives 33.33, stored as 33.
            If intFrameRate <> 0 Then
                intMillisecondsPerFrame = CLng(1000 / intFrameRate)
            Else
                intMillisecondsPerFrame = 0
            End If
        End Set
        Get
            Return intFrameRate
        End Get
    End Property

    ''' <summary>
    ''' Backing field for FrameRate, declared after the property that uses it.
    ''' </summary>
    Private intFrameRate As Integer
#End Region

    Public Sub New(ByVal vstrName As String, ByVal vintFrameCount As Integer, ByVal vstrFile As String, ByVal vintStripHeight As Integer, ByVal vintStripWidth As Integer, ByVal vintFrameHeight As Integer, ByVal vintFrameWidth As Integer, ByVal vintFrameRate As Integer)
        strName = vstrName
        strFile = vstrFile
        intFrameCount = vintFrameCount
        intStripHeight = vintStripHeight
        intStripWidth = vintStripWidth
        intFrameHeight = vintFrameHeight
        intFrameWidth = vintFrameWidth
        ' Assigned through the property rather than the field so MillisecondsPerFrame is computed;
        ' setting intFrameRate directly would leave it at 0.
        FrameRate = vintFrameRate
    End Sub

    ''' <summary>
    ''' The file argument comes second here but third in the full constructor, and the frame count
    ''' is left out because it is computed.
    ''' </summary>
    Public Sub New(ByVal vstrName As String, ByVal vstrFile As String, ByVal vintStripHeight As Integer, ByVal vintStripWidth As Integer, ByVal vintFrameHeight As Integer, ByVal vintFrameWidth As Integer, ByVal vintFrameRate As Integer)
        ' FrameCount is the number of whole frames across the strip. For example, 256 / 64 gives
        ' 4, and 250 / 64 = 3.9 gives 3. A zero frame width throws a DivideByZeroException.
        Me.New(vstrName, vintStripWidth \ vintFrameWidth, vstrFile, vintStripHeight, vintStripWidth, vintFrameHeight, vintFrameWidth, vintFrameRate)
    End Sub

End Class
