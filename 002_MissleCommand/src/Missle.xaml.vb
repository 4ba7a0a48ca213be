' Code-behind for a user control that hides itself once its animExplode animation completes, but
' stays in its parent's children.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Public Partial Class Missle
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "EVENTS"

    Private Sub animExplode_Completed(ByVal sender As Object, ByVal e As EventArgs) Handles animExplode.Completed
        Me.Visibility = System.Windows.Visibility.Collapsed
    End Sub

#End Region


End Class
