' Stands in for the Silverlight runtime's XAML parser, behind Application.LoadComponent: it builds a
' component from the XAML embedded in its assembly.
Imports System.Globalization
Imports System.Reflection
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Xml.Linq

Namespace System.Windows

    ''' <summary>
    ''' Rebuilds the component from its XAML by recursion: attributes go onto the element being
    ''' built, child elements are created by type name and attached to their parent, and x:Name
    ''' entries are recorded on the component. Silverlight's parser throws a XamlParseException for
    ''' an unknown property or a value it cannot convert, but this one skips both.
    ''' </summary>
    Friend Module XamlLoader

        Private ReadOnly xnsXaml As XNamespace = "http://schemas.microsoft.com/winfx/2006/xaml"
        Private ReadOnly arrNamespaces() As String = {"System.Windows.Controls", "System.Windows.Shapes", "System.Windows.Media", "System.Windows.Media.Animation", "System.Windows"}

        ''' <summary>
        ''' Reads "/Assembly;component/path" from that assembly's resources: the root's attributes go
        ''' on the component and its content into Content.
        ''' </summary>
        Public Sub Load(ByVal objComponent As FrameworkElement, ByVal uriLocator As Uri)
            Dim strLocator As String = uriLocator.OriginalString.TrimStart("/"c)
            Dim intSplit As Integer = strLocator.IndexOf(";component/", StringComparison.Ordinal)
            Dim strAssembly As String = strLocator.Substring(0, intSplit)
            Dim strPath As String = strLocator.Substring(intSplit + ";component/".Length)
            Dim objAssembly As Assembly = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(Function(a) a.GetName().Name = strAssembly)
            If objAssembly Is Nothing Then objAssembly = Assembly.Load(New AssemblyName(strAssembly))
            Using objStream As IO.Stream = objAssembly.GetManifestResourceStream(strPath)
                If objStream Is Nothing Then Throw New IO.FileNotFoundException("No XAML resource " & strPath & " in " & strAssembly)
                ApplyElement(objComponent, XElement.Load(objStream), objComponent)
            End Using
        End Sub

        Private Sub ApplyElement(ByVal objTarget As Object, ByVal xElement As XElement, ByVal objComponent As FrameworkElement)
            For Each xAttribute As XAttribute In xElement.Attributes()
                ApplyAttribute(objTarget, xAttribute, objComponent)
            Next
            For Each xChild As XElement In xElement.Elements()
                Dim strLocal As String = xChild.Name.LocalName
                If strLocal.Contains("."c) Then
                    ' A property element, such as UserControl.Resources or Canvas.Clip.
                    Dim strProperty As String = strLocal.Substring(strLocal.IndexOf("."c) + 1)
                    For Each xValue As XElement In xChild.Elements()
                        Dim objValue As Object = CreateElement(xValue, objComponent)
                        If strProperty = "Resources" Then
                            ' Resource keys come only from x:Name here. Silverlight also accepts
                            ' x:Key, which this stub never reads.
                            CType(objTarget, FrameworkElement).Resources.Add(CStr(xValue.Attribute(xnsXaml + "Name")), objValue)
                        Else
                            objTarget.GetType().GetProperty(strProperty).SetValue(objTarget, objValue)
                        End If
                    Next
                Else
                    AddChild(objTarget, CreateElement(xChild, objComponent))
                End If
            Next
        End Sub

        Private Function CreateElement(ByVal xElement As XElement, ByVal objComponent As FrameworkElement) As Object
            Dim objElement As Object = Activator.CreateInstance(FindType(xElement.Name.LocalName))
            ApplyElement(objElement, xElement, objComponent)
            Return objElement
        End Function

        Private Sub AddChild(ByVal objParent As Object, ByVal objChild As Object)
            If TypeOf objParent Is Panel Then
                CType(objParent, Panel).Children.Add(CType(objChild, UIElement))
            ElseIf TypeOf objParent Is TransformGroup Then
                CType(objParent, TransformGroup).Children.Add(CType(objChild, Transform))
            Else
                CType(objParent, UserControl).Content = CType(objChild, UIElement)
            End If
        End Sub

        Private Function FindType(ByVal strName As String) As Type
            ' Types are looked up only in these namespaces of this assembly. A custom control that
            ' Silverlight would find through a clr-namespace mapping fails here with
            ' NotSupportedException.
            For Each strNamespace As String In arrNamespaces
                Dim objType As Type = GetType(XamlLoader).Assembly.GetType(strNamespace & "." & strName)
                If objType IsNot Nothing Then Return objType
            Next
            Throw New NotSupportedException("Unknown XAML element " & strName)
        End Function

        ''' <summary>
        ''' Sets x:Name, attached and plain attributes, and joins event attributes to the component's
        ''' method of that name. What it cannot convert (brushes, image paths) it skips.
        ''' </summary>
        Private Sub ApplyAttribute(ByVal objTarget As Object, ByVal xAttribute As XAttribute, ByVal objComponent As FrameworkElement)
            Dim strName As String = xAttribute.Name.LocalName
            If xAttribute.IsNamespaceDeclaration Then Return
            If xAttribute.Name.Namespace = xnsXaml Then
                If strName = "Name" Then
                    objComponent.dctNames(xAttribute.Value) = objTarget
                    CType(objTarget, DependencyObject).SetValue(FrameworkElement.NameProperty, xAttribute.Value)
                End If
                Return
            End If
            If xAttribute.Name.Namespace <> XNamespace.None Then Return

            If strName.Contains("."c) Then
                Dim arrParts() As String = strName.Split("."c)
                Dim objSetter As MethodInfo = FindType(arrParts(0)).GetMethod("Set" & arrParts(1), BindingFlags.Public Or BindingFlags.Static)
                If objSetter Is Nothing Then Return
                Dim objValue As Object = ConvertValue(xAttribute.Value, objSetter.GetParameters()(1).ParameterType)
                If objValue IsNot Nothing Then objSetter.Invoke(Nothing, {objTarget, objValue})
                Return
            End If

            Dim objEvent As EventInfo = objTarget.GetType().GetEvent(strName)
            If objEvent IsNot Nothing Then
                Dim objHandler As MethodInfo = objComponent.GetType().GetMethod(xAttribute.Value, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance)
                If objHandler Is Nothing Then Throw New MissingMethodException(objComponent.GetType().Name, xAttribute.Value)
                objEvent.AddEventHandler(objTarget, [Delegate].CreateDelegate(objEvent.EventHandlerType, objComponent, objHandler))
                Return
            End If

            Dim objProperty As PropertyInfo = objTarget.GetType().GetProperty(strName)
            If objProperty Is Nothing OrElse Not objProperty.CanWrite Then Return
            Dim objConverted As Object = ConvertValue(xAttribute.Value, objProperty.PropertyType)
            If objConverted IsNot Nothing Then objProperty.SetValue(objTarget, objConverted)
        End Sub

        Private Function ConvertValue(ByVal strValue As String, ByVal objType As Type) As Object
            Dim dblValue As Double
            If objType Is GetType(String) OrElse objType Is GetType(Object) Then Return strValue
            If objType.IsEnum Then Return [Enum].Parse(objType, strValue, True)
            If objType Is GetType(Boolean) Then Return Boolean.Parse(strValue)
            If objType Is GetType(Rect) Then
                Dim arrParts() As Double = strValue.Split(","c).Select(Function(s) Double.Parse(s, CultureInfo.InvariantCulture)).ToArray()
                Return New Rect(arrParts(0), arrParts(1), arrParts(2), arrParts(3))
            End If
            If objType.IsPrimitive AndAlso Double.TryParse(strValue, NumberStyles.Float, CultureInfo.InvariantCulture, dblValue) Then
                Return Convert.ChangeType(dblValue, objType, CultureInfo.InvariantCulture)
            End If
            Return Nothing
        End Function

    End Module

End Namespace
