Imports System.Windows
Imports System.Windows.Controls


<System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1812:AvoidUninstantiatedInternalClasses")> _
Partial Public Class HighScores
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents LayoutRoot As Canvas
    Friend WithEvents Heading As TextBlock
    Friend WithEvents txtUserPrompt As TextBlock
    Friend WithEvents Name1 As TextBlock
    Friend WithEvents Name2 As TextBlock
    Friend WithEvents Name3 As TextBlock
    Friend WithEvents Name4 As TextBlock
    Friend WithEvents Name5 As TextBlock
    Friend WithEvents Score1 As TextBlock
    Friend WithEvents Score2 As TextBlock
    Friend WithEvents Score3 As TextBlock
    Friend WithEvents Score4 As TextBlock
    Friend WithEvents Score5 As TextBlock
    Friend WithEvents txtPlayerName As TextBox
    Friend WithEvents cmdPlay As Button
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
        Application.LoadComponent(Me, New System.Uri("/MissleCommand;component/props/HighScores.xaml", System.UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"), Canvas)
        Me.Heading = CType(Me.FindName("Heading"), TextBlock)
        Me.txtUserPrompt = CType(Me.FindName("txtUserPrompt"), TextBlock)
        Me.Name1 = CType(Me.FindName("Name1"), TextBlock)
        Me.Name2 = CType(Me.FindName("Name2"), TextBlock)
        Me.Name3 = CType(Me.FindName("Name3"), TextBlock)
        Me.Name4 = CType(Me.FindName("Name4"), TextBlock)
        Me.Name5 = CType(Me.FindName("Name5"), TextBlock)
        Me.Score1 = CType(Me.FindName("Score1"), TextBlock)
        Me.Score2 = CType(Me.FindName("Score2"), TextBlock)
        Me.Score3 = CType(Me.FindName("Score3"), TextBlock)
        Me.Score4 = CType(Me.FindName("Score4"), TextBlock)
        Me.Score5 = CType(Me.FindName("Score5"), TextBlock)
        Me.txtPlayerName = CType(Me.FindName("txtPlayerName"), TextBox)
        Me.cmdPlay = CType(Me.FindName("cmdPlay"), Button)
        Me.cmdOK = CType(Me.FindName("cmdOK"), Button)
    End Sub
End Class
