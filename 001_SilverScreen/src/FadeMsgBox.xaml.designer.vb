Imports System.Windows
Imports System.Windows.Controls


<System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1812:AvoidUninstantiatedInternalClasses")> _
Partial Public Class FadeMsgBox
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents animFlare As System.Windows.Media.Animation.Storyboard
    Friend WithEvents LayoutRoot As Canvas
    Friend WithEvents txtTextBlock As TextBlock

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
        Application.LoadComponent(Me, New System.Uri("/SilverScreen;component/FadeMsgBox.xaml", System.UriKind.Relative))
        Me.animFlare = CType(Me.FindName("animFlare"), System.Windows.Media.Animation.Storyboard)
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"), Canvas)
        Me.txtTextBlock = CType(Me.FindName("txtTextBlock"), TextBlock)
    End Sub
End Class
