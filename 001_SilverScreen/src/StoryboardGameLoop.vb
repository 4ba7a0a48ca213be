' Drives GameLoop from an empty Storyboard that is restarted on each completion: Start begins it,
' each Completed calls Tick and then begins it again, and Stop only sets a flag, so the cycle ends
' at the next completion.
Imports System.Windows
Imports System.Windows.Media.Animation

Public Class StoryboardGameLoop
    Inherits GameLoop

    Private stopped As Boolean = True
    Private sbGameLoop As Storyboard = New Storyboard

    Public Sub New(ByVal parent As FrameworkElement)
        Me.New(parent, 0)
    End Sub

    Public Sub New(ByVal parent As FrameworkElement, ByVal milliseconds As Double)
        sbGameLoop.Duration = TimeSpan.FromMilliseconds(milliseconds)
        sbGameLoop.SetValue(FrameworkElement.NameProperty, "gameloop")
        ' Registered under a fixed resource key, so two loops on one parent would clash on it.
        parent.Resources.Add("gameLoop", sbGameLoop)
        AddHandler sbGameLoop.Completed, AddressOf Me.gameLoop_Completed
    End Sub

    Public Overrides Sub Start()
        stopped = False
        sbGameLoop.Begin()
        MyBase.Start()
    End Sub

    Public Overrides Sub [Stop]()
        stopped = True
        MyBase.[Stop]()
    End Sub

    Private Sub gameLoop_Completed(ByVal sender As Object, ByVal e As EventArgs)
        If stopped Then
            Return
        End If

        Tick()

        TryCast(sender, Storyboard).Begin()
    End Sub

End Class
