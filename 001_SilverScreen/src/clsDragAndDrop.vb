Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

''' <summary>
''' Lets the player drag one UserControl by changing its Canvas.Left and Canvas.Top while the left
''' button is held. The control only moves visibly when it sits in a Canvas.
''' </summary>
Public Class clsDragAndDrop

    Private IsMouseCaptured As Boolean = False
    Private MousePosition As Point

    Dim TargetItem As UserControl = Nothing

    ''' <summary>
    ''' vTargetItem must be a UserControl, or the assignment fails. The handlers stay attached for
    ''' as long as the control lives.
    ''' </summary>
    Public Sub New(ByRef vTargetItem As Object)
        '---store a reference to the usercontrol that the mouse will move---
        TargetItem = vTargetItem

        '---add event handlers to the target UserControl---
        AddHandler TargetItem.MouseLeftButtonDown, AddressOf MouseLeftButtonDown
        AddHandler TargetItem.MouseLeftButtonUp, AddressOf MouseLeftButtonUp
        AddHandler TargetItem.MouseMove, AddressOf MouseMove
    End Sub

    ''' <summary>
    ''' Capturing the mouse keeps MouseMove and the button-up event coming to this control even when
    ''' a fast drag leaves its bounds.
    ''' </summary>
    Private Sub MouseLeftButtonDown(ByVal sender As Object, _
    ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim el As FrameworkElement = CType(sender, FrameworkElement)

        '---store the mouse position---
        MousePosition = e.GetPosition(Nothing)

        '---set the flag to indicate that the mouse was captured---
        IsMouseCaptured = True

        '---sets the mouse cursor---
        el.CaptureMouse()
        el.Cursor = System.Windows.Input.Cursors.Hand
    End Sub

    Private Sub MouseLeftButtonUp(ByVal sender As Object, _
    ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim el As FrameworkElement = CType(sender, FrameworkElement)

        '---set the flag to indicate that the mouse was released---
        IsMouseCaptured = False

        '---release the mouse capture and restore the cursor---
        el.ReleaseMouseCapture()
        MousePosition.X = 0
        MousePosition.Y = 0
        el.Cursor = Nothing
    End Sub

    Private Sub MouseMove(ByVal sender As Object, _
    ByVal e As System.Windows.Input.MouseEventArgs)
        Dim el As FrameworkElement = CType(sender, FrameworkElement)
        ' Each move adds only the shift since the last event, then stores the new pointer
        ' position, so the element tracks the pointer. Example: a pointer moving from (100,50) to
        ' (110,45) takes Left 20, Top 30 to Left 30, Top 25.
        If IsMouseCaptured = True Then
            Dim deltaV As Double
            Dim deltaH As Double

            Dim newTop As Double
            Dim newLeft As Double

            '---calculate the shift of the mouse---
            deltaV = e.GetPosition(Nothing).Y - MousePosition.Y
            deltaH = e.GetPosition(Nothing).X - MousePosition.X
            newTop = deltaV + el.GetValue(Canvas.TopProperty)
            newLeft = deltaH + el.GetValue(Canvas.LeftProperty)
            '---move the element the appropriate delta---
            el.SetValue(Canvas.TopProperty, newTop)
            el.SetValue(Canvas.LeftProperty, newLeft)

            '---store the current position of the mouse---
            MousePosition = e.GetPosition(Nothing)
        End If
    End Sub

End Class
