Imports System.Windows
Imports System.Windows.Controls


<System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1812:AvoidUninstantiatedInternalClasses")> _
Partial Public Class GenericCharacter
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents LayoutRoot As Canvas
    Friend WithEvents ImageControl As Canvas
    Friend WithEvents ScaleActiveImage As System.Windows.Media.ScaleTransform
    Friend WithEvents TranslateImage As System.Windows.Media.TranslateTransform
    Friend WithEvents ActiveImage As Image
    Friend WithEvents MouseControl As System.Windows.Shapes.Rectangle

    Private _contentLoaded As Boolean

    ''' <summary>
    ''' InitializeComponent
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Application.LoadComponent(Me, New System.Uri("/SilverScreen;component/GenericCharacter.xaml", System.UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"), Canvas)
        Me.ImageControl = CType(Me.FindName("ImageControl"), Canvas)
        Me.ScaleActiveImage = CType(Me.FindName("ScaleActiveImage"), System.Windows.Media.ScaleTransform)
        Me.TranslateImage = CType(Me.FindName("TranslateImage"), System.Windows.Media.TranslateTransform)
        Me.ActiveImage = CType(Me.FindName("ActiveImage"), Image)
        Me.MouseControl = CType(Me.FindName("MouseControl"), System.Windows.Shapes.Rectangle)
    End Sub
End Class
