Imports System.Windows
Imports System.Windows.Controls


<System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1812:AvoidUninstantiatedInternalClasses")> _
Partial Public Class MainPage
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents LayoutRoot As Canvas
    Friend WithEvents ParallaxRoot As Canvas
    Friend WithEvents ucDragBox As UserControl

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
        Application.LoadComponent(Me, New System.Uri("/SilverScreenExample;component/MainPage.xaml", System.UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"), Canvas)
        Me.ParallaxRoot = CType(Me.FindName("ParallaxRoot"), Canvas)
        Me.ucDragBox = CType(Me.FindName("ucDragBox"), UserControl)
    End Sub
End Class
