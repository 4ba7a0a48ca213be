Imports System.Windows
Imports System.Windows.Controls


<System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1812:AvoidUninstantiatedInternalClasses")> _
Partial Public Class Missle
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents animPulse As System.Windows.Media.Animation.Storyboard
    Friend WithEvents animExplode As System.Windows.Media.Animation.Storyboard
    Friend WithEvents LayoutRoot As Canvas
    Friend WithEvents ellipse As System.Windows.Shapes.Ellipse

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
        Application.LoadComponent(Me, New System.Uri("/MissleCommand;component/Missle.xaml", System.UriKind.Relative))
        Me.animPulse = CType(Me.FindName("animPulse"), System.Windows.Media.Animation.Storyboard)
        Me.animExplode = CType(Me.FindName("animExplode"), System.Windows.Media.Animation.Storyboard)
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"), Canvas)
        Me.ellipse = CType(Me.FindName("ellipse"), System.Windows.Shapes.Ellipse)
    End Sub
End Class
