' Stands in for the Silverlight runtime: the System.Windows core types that the project calls.
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Namespace System.Windows

    Public Structure Point
        Public Property X As Double
        Public Property Y As Double

        Public Sub New(ByVal x As Double, ByVal y As Double)
            Me.X = x
            Me.Y = y
        End Sub
    End Structure

    Public Structure Rect
        Public Property X As Double
        Public Property Y As Double
        Public Property Width As Double
        Public Property Height As Double

        ''' <summary>
        ''' Keeps a negative width or height as given. Silverlight's Rect throws ArgumentException
        ''' for either.
        ''' </summary>
        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal width As Double, ByVal height As Double)
            Me.X = x
            Me.Y = y
            Me.Width = width
            Me.Height = height
        End Sub
    End Structure

    Public Enum Visibility
        Visible = 0
        Collapsed = 1
    End Enum

    Public Class DependencyProperty
        Private ReadOnly objDefaultValue As Object

        Friend Sub New(ByVal vobjDefaultValue As Object)
            objDefaultValue = vobjDefaultValue
        End Sub

        Friend ReadOnly Property DefaultValue As Object
            Get
                Return objDefaultValue
            End Get
        End Property
    End Class

    Public Class DependencyObject
        Private ReadOnly dctValues As New Dictionary(Of DependencyProperty, Object)

        Public Function GetValue(ByVal dp As DependencyProperty) As Object
            Dim objValue As Object = Nothing
            If dctValues.TryGetValue(dp, objValue) Then Return objValue
            Return dp.DefaultValue
        End Function

        Public Sub SetValue(ByVal dp As DependencyProperty, ByVal value As Object)
            dctValues(dp) = value
        End Sub
    End Class

    Public Delegate Sub RoutedEventHandler(ByVal sender As Object, ByVal e As RoutedEventArgs)

    Public Class RoutedEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>
    ''' An element joins the live tree when it becomes the root visual or is added under a live
    ''' element, and Loaded is raised for it then, once.
    ''' </summary>
    Public Class UIElement
        Inherits DependencyObject

        Friend Shared objCapturedElement As UIElement
        Friend objParent As UIElement
        Private blnLive As Boolean

        Public Property Visibility As Visibility
        Public Property RenderTransform As Transform
        Public Property Clip As Geometry

        Public Event MouseLeftButtonDown As MouseButtonEventHandler
        Public Event MouseLeftButtonUp As MouseButtonEventHandler
        Public Event MouseMove As MouseEventHandler
        Public Event KeyDown As KeyEventHandler

        ''' <summary>
        ''' Always takes capture from whichever element held it and returns True. Silverlight grants
        ''' capture only while the left mouse button is down and returns False otherwise.
        ''' </summary>
        Public Function CaptureMouse() As Boolean
            objCapturedElement = Me
            Return True
        End Function

        Public Sub ReleaseMouseCapture()
            If objCapturedElement Is Me Then objCapturedElement = Nothing
        End Sub

        Friend Overridable Function VisualChildren() As IEnumerable(Of UIElement)
            Return New UIElement() {}
        End Function

        Friend Overridable Sub OnLoaded()
        End Sub

        Friend Sub AdoptChild(ByVal objChild As UIElement)
            If objChild Is Nothing Then Return
            objChild.objParent = Me
            If blnLive Then objChild.JoinLiveTree()
        End Sub

        Friend Sub ReleaseChild(ByVal objChild As UIElement)
            If objChild Is Nothing Then Return
            objChild.objParent = Nothing
            objChild.LeaveLiveTree()
        End Sub

        Friend Sub JoinLiveTree()
            Dim lstJoined As New List(Of UIElement)
            CollectJoining(lstJoined)
            For Each objElement As UIElement In lstJoined
                objElement.OnLoaded()
            Next
        End Sub

        Private Sub CollectJoining(ByVal lstJoined As List(Of UIElement))
            If blnLive Then Return
            blnLive = True
            lstJoined.Add(Me)
            For Each objChild As UIElement In VisualChildren()
                objChild.CollectJoining(lstJoined)
            Next
        End Sub

        Private Sub LeaveLiveTree()
            blnLive = False
            For Each objChild As UIElement In VisualChildren()
                objChild.LeaveLiveTree()
            Next
        End Sub

        Friend Sub RaiseMouseLeftButtonDown(ByVal e As MouseButtonEventArgs)
            RaiseEvent MouseLeftButtonDown(Me, e)
        End Sub

        Friend Sub RaiseMouseLeftButtonUp(ByVal e As MouseButtonEventArgs)
            RaiseEvent MouseLeftButtonUp(Me, e)
        End Sub

        Friend Sub RaiseMouseMove(ByVal e As MouseEventArgs)
            RaiseEvent MouseMove(Me, e)
        End Sub

        Friend Sub RaiseKeyDown(ByVal e As KeyEventArgs)
            RaiseEvent KeyDown(Me, e)
        End Sub
    End Class

    Public Class FrameworkElement
        Inherits UIElement

        Public Shared ReadOnly NameProperty As New DependencyProperty(String.Empty)

        ''' <summary>
        ''' The names that LoadComponent gave out in this component's XAML.
        ''' </summary>
        Friend ReadOnly dctNames As New Dictionary(Of String, Object)

        Public Property Width As Double = Double.NaN
        Public Property Height As Double = Double.NaN
        Public Property Cursor As Cursor
        Public ReadOnly Property Resources As New ResourceDictionary

        Public Event Loaded As RoutedEventHandler

        Public Property Name As String
            Get
                Return CStr(GetValue(NameProperty))
            End Get
            Set(ByVal value As String)
                SetValue(NameProperty, value)
            End Set
        End Property

        Public ReadOnly Property Parent As DependencyObject
            Get
                Return objParent
            End Get
        End Property

        Public Function FindName(ByVal name As String) As Object
            Dim objFound As Object = Nothing
            dctNames.TryGetValue(name, objFound)
            Return objFound
        End Function

        Friend Overrides Sub OnLoaded()
            RaiseEvent Loaded(Me, New RoutedEventArgs)
        End Sub
    End Class

    Public Class ResourceDictionary
        Inherits Dictionary(Of Object, Object)
    End Class

    Public Delegate Sub StartupEventHandler(ByVal sender As Object, ByVal e As StartupEventArgs)

    Public Class StartupEventArgs
        Inherits EventArgs
    End Class

    Public Class Application
        Private Shared objCurrent As Application
        Private objRootVisual As UIElement

        Public Event Startup As StartupEventHandler

        Public Sub New()
            objCurrent = Me
        End Sub

        Public Shared ReadOnly Property Current As Application
            Get
                Return objCurrent
            End Get
        End Property

        Public Property RootVisual As UIElement
            Get
                Return objRootVisual
            End Get
            Set(ByVal value As UIElement)
                objRootVisual = value
                value.JoinLiveTree()
            End Set
        End Property

        Friend Sub RaiseStartup()
            RaiseEvent Startup(Me, New StartupEventArgs)
        End Sub

        Public Shared Sub LoadComponent(ByVal component As Object, ByVal resourceLocator As Uri)
            XamlLoader.Load(CType(component, FrameworkElement), resourceLocator)
        End Sub

        ''' <summary>
        ''' Opens the file at the relative path beside the running app's assembly; Nothing where
        ''' there is none.
        ''' </summary>
        Public Shared Function GetResourceStream(ByVal uriResource As Uri) As Resources.StreamResourceInfo
            Dim strFolder As String = AppContext.BaseDirectory
            If objCurrent IsNot Nothing Then strFolder = IO.Path.GetDirectoryName(objCurrent.GetType().Assembly.Location)
            Dim strPath As String = IO.Path.Combine(strFolder, uriResource.OriginalString.TrimStart("/"c))
            If Not IO.File.Exists(strPath) Then Return Nothing
            Return New Resources.StreamResourceInfo(IO.File.OpenRead(strPath))
        End Function
    End Class

End Namespace

Namespace System.Windows.Resources
    Public Class StreamResourceInfo
        Public ReadOnly Property Stream As IO.Stream

        Public Sub New(ByVal stream As IO.Stream)
            Me.Stream = stream
        End Sub
    End Class
End Namespace

Namespace System.Windows.Browser
    Public NotInheritable Class HtmlPage
        Public Shared ReadOnly Property Window As New HtmlWindow
    End Class

    Public Class HtmlWindow
        ''' <summary>
        ''' Writes the text to standard output and returns at once. In Silverlight, the browser
        ''' shows a modal alert box that holds the call until it is closed.
        ''' </summary>
        Public Sub Alert(ByVal alertText As String)
            Console.WriteLine("ALERT: " & alertText)
        End Sub
    End Class
End Namespace
