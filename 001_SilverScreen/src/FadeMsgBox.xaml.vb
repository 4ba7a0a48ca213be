' Shows a message and optionally plays the flare animation; when it completes, FadeOutComplete is
' raised and the control collapses.
Imports System.Windows.Controls

Partial Public Class FadeMsgBox
    Inherits UserControl

    Public Event FadeOutComplete(ByRef sender As Object, ByVal e As System.EventArgs)

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Call this to show the message
    ''' </summary>
    ''' <param name="strMessage">The message you wish to show</param>
    Public Sub ShowMsg(ByVal strMessage As String, Optional ByVal blnShowFlareAnimation As Boolean = True)
        Visibility = Windows.Visibility.Visible
        ' Stopping resets a running flare so each message replays it; without the flare, Completed
        ' never fires and the box stays visible.
        animFlare.Stop()
        txtTextBlock.Text = strMessage
        If blnShowFlareAnimation Then
            animFlare.Begin()
        End If
    End Sub

    Private Sub animFlare_Completed(ByVal sender As Object, ByVal e As System.EventArgs) Handles animFlare.Completed
        RaiseEvent FadeOutComplete(sender, e)
        Visibility = Windows.Visibility.Collapsed
    End Sub
End Class
