Imports System.Windows
Imports System.Windows.Controls


<System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1812:AvoidUninstantiatedInternalClasses")> _
Partial Public Class City
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents LayoutRoot As Canvas
    Friend WithEvents rectCity As System.Windows.Shapes.Rectangle
    Friend WithEvents rectRubble As System.Windows.Shapes.Rectangle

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
        Application.LoadComponent(Me, New System.Uri("/MissleCommand;component/City.xaml", System.UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"), Canvas)
        Me.rectCity = CType(Me.FindName("rectCity"), System.Windows.Shapes.Rectangle)
        Me.rectRubble = CType(Me.FindName("rectRubble"), System.Windows.Shapes.Rectangle)
    End Sub
End Class
