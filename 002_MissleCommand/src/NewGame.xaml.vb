' Start screen that, once loaded, adds a hidden Instructions panel centred on its canvas. The
' instructions button reveals that panel, and the start button hides this screen and raises
' StartGame.
Imports System.Windows
Imports System.Windows.Automation.Peers
Imports System.Windows.Automation.Provider
Imports System.Windows.Controls

Public Partial Class NewGame
    Inherits UserControl

    Public Event StartGame()

    Private WithEvents objInstruction As Instructions = Nothing

#Region "CONSTRUTORES"

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region "EVENTS"

    Private Sub NewGame_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        objInstruction = New Instructions()
        ' Centring uses the explicit Height and Width of both elements: a 600 canvas and a 200
        ' panel give a top of 300 - 100 = 200.
        Canvas.SetTop(objInstruction, LayoutRoot.Height / 2 - objInstruction.Height / 2)
        Canvas.SetLeft(objInstruction, LayoutRoot.Width / 2 - objInstruction.Width / 2)
        objInstruction.Visibility = System.Windows.Visibility.Collapsed
        LayoutRoot.Children.Add(objInstruction)
    End Sub

    Private Sub cmdStartGame_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Collapsing first means the screen is already hidden when StartGame handlers run.
        Me.Visibility = System.Windows.Visibility.Collapsed
        RaiseEvent StartGame()
    End Sub

    Private Sub cmdInstructions_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        objInstruction.Visibility = System.Windows.Visibility.Visible
    End Sub

#End Region


End Class
