Imports System.Windows
Imports System.Windows.Controls


<System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1812:AvoidUninstantiatedInternalClasses")> _
Partial Public Class Instructions
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents LayoutRoot As Canvas
    Friend WithEvents Heading As TextBlock
    Friend WithEvents txtUserPrompt As TextBlock
    Friend WithEvents cmdOK As Button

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
        Application.LoadComponent(Me, New System.Uri("/MissleCommand;component/props/Instructions.xaml", System.UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"), Canvas)
        Me.Heading = CType(Me.FindName("Heading"), TextBlock)
        Me.txtUserPrompt = CType(Me.FindName("txtUserPrompt"), TextBlock)
        Me.cmdOK = CType(Me.FindName("cmdOK"), Button)
    End Sub
End Class
