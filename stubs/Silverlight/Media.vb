' Stands in for the Silverlight runtime: the brushes, transforms, geometry, images and storyboards
' that the project calls. Nothing is drawn.
Namespace System.Windows.Media

    Public Structure Color
        Public Property A As Byte
        Public Property R As Byte
        Public Property G As Byte
        Public Property B As Byte

        Public Shared Function FromArgb(ByVal a As Byte, ByVal r As Byte, ByVal g As Byte, ByVal b As Byte) As Color
            Return New Color With {.A = a, .R = r, .G = g, .B = b}
        End Function
    End Structure

    Public Class Brush
        Inherits DependencyObject
    End Class

    Public Class SolidColorBrush
        Inherits Brush

        Public Property Color As Color

        Public Sub New(ByVal color As Color)
            Me.Color = color
        End Sub
    End Class

    Public Class Transform
        Inherits DependencyObject
    End Class

    Public Class ScaleTransform
        Inherits Transform

        Public Property ScaleX As Double = 1
        Public Property ScaleY As Double = 1
    End Class

    Public Class TranslateTransform
        Inherits Transform

        Public Property X As Double
        Public Property Y As Double
    End Class

    Public Class TransformGroup
        Inherits Transform

        Public ReadOnly Property Children As New List(Of Transform)
    End Class

    Public Class Geometry
        Inherits DependencyObject
    End Class

    Public Class RectangleGeometry
        Inherits Geometry

        Public Property Rect As Rect
    End Class

    Public Class ImageSource
        Inherits DependencyObject
    End Class

    Public Enum MediaElementState
        Closed = 0
        Playing = 3
        Stopped = 5
    End Enum

End Namespace

Namespace System.Windows.Media.Imaging
    ''' <summary>
    ''' Keeps the image's bytes; there is no decoding, as nothing is drawn.
    ''' </summary>
    Public Class BitmapImage
        Inherits ImageSource

        Private arrBytes() As Byte

        Public Sub SetSource(ByVal streamSource As IO.Stream)
            Using objCopy As New IO.MemoryStream
                streamSource.CopyTo(objCopy)
                arrBytes = objCopy.ToArray()
            End Using
        End Sub
    End Class
End Namespace

Namespace System.Windows.Media.Animation
    ''' <summary>
    ''' Animates nothing: the host's frame pump raises Completed once Duration has passed since
    ''' Begin. Stop ends it without Completed.
    ''' </summary>
    Public NotInheritable Class Storyboard
        Inherits DependencyObject

        Private Shared ReadOnly lstRunning As New List(Of Storyboard)
        Private dtBegun As DateTime

        Public Property Duration As TimeSpan
        Public Event Completed As EventHandler

        Public Sub Begin()
            dtBegun = DateTime.Now
            If Not lstRunning.Contains(Me) Then lstRunning.Add(Me)
        End Sub

        Public Sub [Stop]()
            lstRunning.Remove(Me)
        End Sub

        ''' <summary>
        ''' One frame: completes each storyboard that is due. One begun again by its own Completed
        ''' handler waits for the next frame.
        ''' </summary>
        Friend Shared Sub CompleteDue()
            For Each objStoryboard As Storyboard In lstRunning.ToArray()
                If lstRunning.Contains(objStoryboard) AndAlso DateTime.Now - objStoryboard.dtBegun >= objStoryboard.Duration Then
                    lstRunning.Remove(objStoryboard)
                    objStoryboard.RaiseCompleted()
                End If
            Next
        End Sub

        Friend Shared Sub StopAll()
            lstRunning.Clear()
        End Sub

        Private Sub RaiseCompleted()
            RaiseEvent Completed(Me, EventArgs.Empty)
        End Sub
    End Class
End Namespace
