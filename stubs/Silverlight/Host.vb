' Stands in for the browser plug-in's part of the Silverlight runtime: it starts an app, runs its
' frames, delivers input to it and prints its live tree. stubs/Host and the tests both use it.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation

Public Module Host

    Private Const FrameMilliseconds As Integer = 15

    ''' <summary>
    ''' Loads the app's assembly, as the manifest gives it, and starts its entry type. The app's
    ''' own references are found beside it.
    ''' </summary>
    Public Function StartApp(ByVal strAssemblyPath As String, ByVal strEntryType As String) As Application
        Dim strFolder As String = Path.GetDirectoryName(Path.GetFullPath(strAssemblyPath))
        AddHandler AppDomain.CurrentDomain.AssemblyResolve,
            Function(objSender As Object, e As ResolveEventArgs)
                Dim strBeside As String = Path.Combine(strFolder, New AssemblyName(e.Name).Name & ".dll")
                If File.Exists(strBeside) Then Return Assembly.LoadFrom(strBeside)
                Return Nothing
            End Function
        Return StartApp(Assembly.LoadFrom(Path.GetFullPath(strAssemblyPath)).GetType(strEntryType, True))
    End Function

    ''' <summary>
    ''' Makes the app's Application and raises Startup; the app's RootVisual makes the tree live.
    ''' Whatever ran before is stopped: there is one app a process.
    ''' </summary>
    Public Function StartApp(ByVal objAppType As Type) As Application
        Storyboard.StopAll()
        UIElement.objCapturedElement = Nothing
        Dim objApp As Application = CType(Activator.CreateInstance(objAppType), Application)
        objApp.RaiseStartup()
        Return objApp
    End Function

    ''' <summary>
    ''' Runs frames for the given milliseconds of real time, one about every 15 ms.
    ''' </summary>
    Public Sub RunFrames(ByVal intMilliseconds As Integer)
        Dim objClock As Stopwatch = Stopwatch.StartNew()
        Do
            Threading.Thread.Sleep(FrameMilliseconds)
            Storyboard.CompleteDue()
        Loop While objClock.ElapsedMilliseconds < intMilliseconds
    End Sub

    ''' <summary>
    ''' "-" is the root visual; any other name is the first element of that name that is visible
    ''' with all its parents.
    ''' </summary>
    Public Function Find(ByVal strName As String) As UIElement
        Dim objRoot As UIElement = Application.Current.RootVisual
        If strName = "-" Then Return objRoot
        Dim objFound As UIElement = FindVisible(objRoot, strName)
        If objFound Is Nothing Then Throw New ArgumentException("no visible element named " & strName)
        Return objFound
    End Function

    Private Function FindVisible(ByVal objElement As UIElement, ByVal strName As String) As UIElement
        If objElement.Visibility = Visibility.Collapsed Then Return Nothing
        If TypeOf objElement Is FrameworkElement AndAlso CType(objElement, FrameworkElement).Name = strName Then Return objElement
        For Each objChild As UIElement In objElement.VisualChildren()
            Dim objFound As UIElement = FindVisible(objChild, strName)
            If objFound IsNot Nothing Then Return objFound
        Next
        Return Nothing
    End Function

    Public Sub Click(ByVal strName As String)
        Dim objButton As Button = TryCast(Find(strName), Button)
        If objButton Is Nothing Then Throw New ArgumentException(strName & " is not a button")
        objButton.RaiseClick()
    End Sub

    ''' <summary>
    ''' The mouse events are raised on the element, or on the one that captured the mouse, and then
    ''' on each parent, as Silverlight's routed events bubble. X and Y are in the root's coordinates.
    ''' </summary>
    Public Sub MouseDown(ByVal strName As String, ByVal dblX As Double, ByVal dblY As Double)
        Dim e As New MouseButtonEventArgs(New Point(dblX, dblY))
        Bubble(Target(strName), Sub(objElement) objElement.RaiseMouseLeftButtonDown(e))
    End Sub

    Public Sub MouseMove(ByVal strName As String, ByVal dblX As Double, ByVal dblY As Double)
        Dim e As New MouseEventArgs(New Point(dblX, dblY))
        Bubble(Target(strName), Sub(objElement) objElement.RaiseMouseMove(e))
    End Sub

    Public Sub MouseUp(ByVal strName As String, ByVal dblX As Double, ByVal dblY As Double)
        Dim e As New MouseButtonEventArgs(New Point(dblX, dblY))
        Bubble(Target(strName), Sub(objElement) objElement.RaiseMouseLeftButtonUp(e))
    End Sub

    Public Sub KeyDown(ByVal strName As String, ByVal strKey As String)
        Dim e As New KeyEventArgs(CType([Enum].Parse(GetType(Key), strKey, True), Key))
        Bubble(Find(strName), Sub(objElement) objElement.RaiseKeyDown(e))
    End Sub

    Public Sub SetText(ByVal strName As String, ByVal strText As String)
        Dim objTextBox As TextBox = TryCast(Find(strName), TextBox)
        If objTextBox Is Nothing Then Throw New ArgumentException(strName & " is not a text box")
        objTextBox.Text = strText
    End Sub

    Private Function Target(ByVal strName As String) As UIElement
        If UIElement.objCapturedElement IsNot Nothing Then Return UIElement.objCapturedElement
        Return Find(strName)
    End Function

    Private Sub Bubble(ByVal objElement As UIElement, ByVal objRaise As Action(Of UIElement))
        Do While objElement IsNot Nothing
            objRaise(objElement)
            objElement = objElement.objParent
        Loop
    End Sub

    ''' <summary>
    ''' The live tree, one element a line, indented by depth.
    ''' </summary>
    Public Function Dump() As String
        Dim objText As New StringBuilder
        DumpElement(Application.Current.RootVisual, 0, objText)
        Return objText.ToString()
    End Function

    Private Sub DumpElement(ByVal objElement As UIElement, ByVal intDepth As Integer, ByVal objText As StringBuilder)
        Dim objFramework As FrameworkElement = TryCast(objElement, FrameworkElement)
        objText.Append(New String(" "c, intDepth * 2)).Append(objElement.GetType().Name)
        If objFramework IsNot Nothing AndAlso objFramework.Name <> "" Then objText.Append(" "c).Append(objFramework.Name)
        objText.Append(" @").Append(Number(Canvas.GetLeft(objElement))).Append(","c).Append(Number(Canvas.GetTop(objElement)))
        If objFramework IsNot Nothing Then objText.Append(" "c).Append(Number(objFramework.Width)).Append("x"c).Append(Number(objFramework.Height))
        If objElement.Visibility = Visibility.Collapsed Then objText.Append(" Collapsed")
        If TypeOf objElement Is TextBlock Then objText.Append(" text=""").Append(CType(objElement, TextBlock).Text).Append(""""c)
        If TypeOf objElement Is TextBox Then objText.Append(" text=""").Append(CType(objElement, TextBox).Text).Append(""""c)
        If TypeOf objElement Is Button Then objText.Append(" content=""").Append(CType(objElement, Button).Content).Append(""""c)
        Dim objTranslate As TranslateTransform = TryCast(objElement.RenderTransform, TranslateTransform)
        If TypeOf objElement.RenderTransform Is TransformGroup Then
            objTranslate = CType(objElement.RenderTransform, TransformGroup).Children.OfType(Of TranslateTransform)().FirstOrDefault()
        End If
        If objTranslate IsNot Nothing Then objText.Append(" translate=").Append(Number(objTranslate.X)).Append(","c).Append(Number(objTranslate.Y))
        objText.AppendLine()
        For Each objChild As UIElement In objElement.VisualChildren()
            DumpElement(objChild, intDepth + 1, objText)
        Next
    End Sub

    Private Function Number(ByVal dblValue As Double) As String
        Return dblValue.ToString("0.##", CultureInfo.InvariantCulture)
    End Function

End Module
