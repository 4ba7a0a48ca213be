Imports System.Windows
Imports System.Windows.Controls


<System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1812:AvoidUninstantiatedInternalClasses")> _
Partial Public Class Page
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents LayoutRoot As Canvas
    Friend WithEvents txtStatus As TextBlock
    Friend WithEvents txtScore As TextBlock
    Friend WithEvents panelSounds As Canvas
    Friend WithEvents MissleExplode_wma As MediaElement
    Friend WithEvents MissleExplode_wma1 As MediaElement
    Friend WithEvents MissleExplode_wma2 As MediaElement
    Friend WithEvents MissleExplode_wma3 As MediaElement
    Friend WithEvents MissleLaunch_wma As MediaElement
    Friend WithEvents MissleLaunch_wma1 As MediaElement
    Friend WithEvents MissleLaunch_wma2 As MediaElement
    Friend WithEvents MissleLaunch_wma3 As MediaElement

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
        Application.LoadComponent(Me, New System.Uri("/MissleCommand;component/Page.xaml", System.UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"), Canvas)
        Me.txtStatus = CType(Me.FindName("txtStatus"), TextBlock)
        Me.txtScore = CType(Me.FindName("txtScore"), TextBlock)
        Me.panelSounds = CType(Me.FindName("panelSounds"), Canvas)
        Me.MissleExplode_wma = CType(Me.FindName("MissleExplode_wma"), MediaElement)
        Me.MissleExplode_wma1 = CType(Me.FindName("MissleExplode_wma1"), MediaElement)
        Me.MissleExplode_wma2 = CType(Me.FindName("MissleExplode_wma2"), MediaElement)
        Me.MissleExplode_wma3 = CType(Me.FindName("MissleExplode_wma3"), MediaElement)
        Me.MissleLaunch_wma = CType(Me.FindName("MissleLaunch_wma"), MediaElement)
        Me.MissleLaunch_wma1 = CType(Me.FindName("MissleLaunch_wma1"), MediaElement)
        Me.MissleLaunch_wma2 = CType(Me.FindName("MissleLaunch_wma2"), MediaElement)
        Me.MissleLaunch_wma3 = CType(Me.FindName("MissleLaunch_wma3"), MediaElement)
    End Sub
End Class
