Imports System.Windows
Imports System.Windows.Controls
Imports SilverScreen

Partial Public Class Instructions
    Inherits UserControl

    ''' <summary>
    ''' This panel has no timer; it stays visible until its OK button collapses it.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Control Click Methods
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' close form on button click
        Me.Visibility = Windows.Visibility.Collapsed
    End Sub
End Class
