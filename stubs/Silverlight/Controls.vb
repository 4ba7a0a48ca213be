' Stands in for the Silverlight runtime: the controls, panels and shapes that the project calls.
Imports System.Collections.ObjectModel
Imports System.Windows.Media

Namespace System.Windows.Controls

    Public Class Control
        Inherits FrameworkElement
    End Class

    Public Class UserControl
        Inherits Control

        Private objContent As UIElement

        Public Property Content As UIElement
            Get
                Return objContent
            End Get
            Set(ByVal value As UIElement)
                ReleaseChild(objContent)
                objContent = value
                AdoptChild(value)
            End Set
        End Property

        Friend Overrides Function VisualChildren() As IEnumerable(Of UIElement)
            If objContent Is Nothing Then Return MyBase.VisualChildren()
            Return New UIElement() {objContent}
        End Function
    End Class

    ''' <summary>
    ''' Gives each added element its parent, and joins it to the live tree where the parent is live.
    ''' </summary>
    Public Class UIElementCollection
        Inherits Collection(Of UIElement)

        Private ReadOnly objOwner As UIElement

        Friend Sub New(ByVal vobjOwner As UIElement)
            objOwner = vobjOwner
        End Sub

        ''' <summary>
        ''' Moves an element that already has a parent here without a check, unlike Silverlight,
        ''' which throws InvalidOperationException when an element still under another parent is
        ''' added.
        ''' </summary>
        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As UIElement)
            MyBase.InsertItem(index, item)
            objOwner.AdoptChild(item)
        End Sub

        Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As UIElement)
            objOwner.ReleaseChild(Me(index))
            MyBase.SetItem(index, item)
            objOwner.AdoptChild(item)
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            Dim objChild As UIElement = Me(index)
            MyBase.RemoveItem(index)
            objOwner.ReleaseChild(objChild)
        End Sub

        Protected Overrides Sub ClearItems()
            Dim arrChildren() As UIElement = Me.ToArray()
            MyBase.ClearItems()
            For Each objChild As UIElement In arrChildren
                objOwner.ReleaseChild(objChild)
            Next
        End Sub
    End Class

    Public Class Panel
        Inherits FrameworkElement

        Public Property Background As Brush
        Public ReadOnly Property Children As UIElementCollection

        Public Sub New()
            Children = New UIElementCollection(Me)
        End Sub

        Friend Overrides Function VisualChildren() As IEnumerable(Of UIElement)
            Return Children.ToArray()
        End Function
    End Class

    ''' <summary>
    ''' Places its children by the attached Left, Top and ZIndex; unset, each reads 0.
    ''' </summary>
    Public Class Canvas
        Inherits Panel

        Public Shared ReadOnly LeftProperty As New DependencyProperty(0.0)
        Public Shared ReadOnly TopProperty As New DependencyProperty(0.0)
        Public Shared ReadOnly ZIndexProperty As New DependencyProperty(0)

        Public Shared Function GetLeft(ByVal element As UIElement) As Double
            Return CDbl(element.GetValue(LeftProperty))
        End Function

        Public Shared Sub SetLeft(ByVal element As UIElement, ByVal length As Double)
            element.SetValue(LeftProperty, length)
        End Sub

        Public Shared Function GetTop(ByVal element As UIElement) As Double
            Return CDbl(element.GetValue(TopProperty))
        End Function

        Public Shared Sub SetTop(ByVal element As UIElement, ByVal length As Double)
            element.SetValue(TopProperty, length)
        End Sub
    End Class

    Public Class TextBlock
        Inherits FrameworkElement

        Public Property Text As String = String.Empty
    End Class

    Public Class TextBox
        Inherits Control

        Public Property Text As String = String.Empty
    End Class

    Public Class Button
        Inherits Control

        Public Property Content As Object
        ''' <summary>
        ''' Only the host's click command raises Click, through RaiseClick. In Silverlight, pressing
        ''' and releasing the left mouse button over the button also raises it.
        ''' </summary>
        Public Event Click As RoutedEventHandler

        Friend Sub RaiseClick()
            RaiseEvent Click(Me, New RoutedEventArgs)
        End Sub
    End Class

    Public Class Image
        Inherits FrameworkElement

        Public Property Source As ImageSource
    End Class

    ''' <summary>
    ''' Plays nothing aloud; it only keeps the state that Play and Stop give it.
    ''' </summary>
    Public Class MediaElement
        Inherits FrameworkElement

        Private enState As MediaElementState = MediaElementState.Closed

        Public ReadOnly Property CurrentState As MediaElementState
            Get
                Return enState
            End Get
        End Property

        Public Sub Play()
            enState = MediaElementState.Playing
        End Sub

        Public Sub [Stop]()
            enState = MediaElementState.Stopped
        End Sub
    End Class

End Namespace

Namespace System.Windows.Shapes
    Public Class Rectangle
        Inherits FrameworkElement
    End Class

    Public Class Ellipse
        Inherits FrameworkElement
    End Class
End Namespace
