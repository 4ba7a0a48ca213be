' Shows one frame at a time from a grid image of frames and lets a mouse drag step between them.
' The constructor sizes the image to the whole grid, clips the visible control to a single frame
' and starts the translation on the middle frame. The button handlers begin and end a drag and
' capture the mouse. While a drag is active, each mouse move adds to a per-axis counter. Once that
' counter reaches the dampening value, the image shifts by one frame width or height and is then
' wrapped or clamped to the grid.
Imports System.Windows
Imports System.Windows.Input

Public Class VrCntrl

	Private MouseSensitivity As Point
	''' <summary>
	''' Counts mouse-move events per axis since the last frame step, in either direction, and is
	''' reset to zero each time a step is taken.
	''' </summary>
	Private MouseCounter As Point
	''' <summary>
	''' Pixel size of one frame, used as the translation step on each axis.
	''' </summary>
	Private FrameStep As Point
	Private Columns As Integer
	Private Rows As Integer
	Private WrapColumns As Boolean
	Private WrapRows As Boolean
	Private FlipMouse As Boolean

	Private CurrentMouse As Point
	''' <summary>
	''' Position from the previous move event, compared with the current one to choose the step
	''' direction.
	''' </summary>
	Private OldMouse As Point

	Private DragInProgress As Boolean = False
	Private DragStart As Point

	Public Sub New(ByVal FrameWidth As Double, ByVal FrameHeight As Double, _
					ByVal NumColumns As Integer, ByVal NumRows As Integer, _
					ByVal ColumnWrap As Boolean, ByVal RowWrap As Boolean, _
					ByVal ImageName As String, ByVal DampenMouseMovement As Integer, _
					ByVal FlipMouseControl As Boolean)

		MyBase.New()

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		Me.ActiveImage.Width = FrameWidth * NumColumns
		Me.ActiveImage.Height = FrameHeight * NumRows
		Me.MouseControl.Width = FrameWidth
		Me.Width = FrameWidth
		Me.FrameStep.X = FrameWidth
		Me.MouseControl.Height = FrameHeight
		Me.Height = FrameHeight
		Me.FrameStep.Y = FrameHeight

		Me.Columns = NumColumns
		Me.Rows = NumRows
		Me.WrapColumns = ColumnWrap
		Me.WrapRows = RowWrap

		Dim UriSource As New Uri(ImageName, UriKind.Relative)
		Dim ImageStream As System.Windows.Resources.StreamResourceInfo = Application.GetResourceStream(UriSource)
		Dim ImageFile As New System.Windows.Media.Imaging.BitmapImage()
		ImageFile.SetSource(ImageStream.Stream)

		ActiveImage.Source = ImageFile

		Dim myRectangleGeometry As New System.Windows.Media.RectangleGeometry()

		' Clips the control to one frame, so only the frame under the translation offset is
		' visible.
		myRectangleGeometry.Rect = New Rect(0, 0, FrameWidth, FrameHeight)
		ImageControl.Clip = myRectangleGeometry

		' Starts on the middle frame. For 5 columns of width 100, Floor(5/2)*100 gives X = -200,
		' which is the third column.
		TranslateImage.X = -(Math.Floor(Me.Columns / 2) * FrameWidth)
		TranslateImage.Y = -(Math.Floor(Me.Rows / 2) * FrameHeight)

		If Me.Columns = 1 Then TranslateImage.Y = 0
		If Me.Rows = 1 Then TranslateImage.X = 0

		Me.FlipMouse = FlipMouseControl
		Me.MouseSensitivity.X = DampenMouseMovement
		Me.MouseSensitivity.Y = DampenMouseMovement
		Me.MouseCounter.Y = 0
		Me.MouseCounter.X = 0

		AddHandler MouseControl.MouseMove, AddressOf MouseControl_MouseMove
		AddHandler MouseControl.MouseLeftButtonDown, AddressOf MouseControl_MouseLeftButtonDown
		AddHandler MouseControl.MouseLeftButtonUp, AddressOf MouseControl_MouseLeftButtonUp

	End Sub

	Private Sub MouseControl_MouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
		Me.DragInProgress = False
		Me.MouseControl.ReleaseMouseCapture()
		Me.MouseControl.Cursor = Nothing
	End Sub

	Private Sub MouseControl_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
		DragInProgress = True
		' Capturing the mouse keeps move events coming while the pointer leaves the control during
		' a drag.
		Me.MouseControl.CaptureMouse()
		DragStart = e.GetPosition(Me.LayoutRoot)
		Me.MouseControl.Cursor = System.Windows.Input.Cursors.Hand
	End Sub

	Private Sub MouseControl_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)

		If Me.DragInProgress Then

			CurrentMouse = e.GetPosition(Me)

			' Any movement on an axis counts toward the dampening threshold, whatever its
			' direction.
			If CurrentMouse.X < OldMouse.X Then MouseCounter.X += 1
			If CurrentMouse.X > OldMouse.X Then MouseCounter.X += 1
			If CurrentMouse.Y < OldMouse.Y Then MouseCounter.Y += 1
			If CurrentMouse.Y > OldMouse.Y Then MouseCounter.Y += 1

			' FlipMouse reverses which way the image moves relative to the drag.
			If Me.FlipMouse = True Then
				If CurrentMouse.X < OldMouse.X AndAlso MouseCounter.X >= MouseSensitivity.X Then
					TranslateImage.X += FrameStep.X
					MouseCounter.X = 0
				End If
				If CurrentMouse.X > OldMouse.X AndAlso MouseCounter.X >= MouseSensitivity.Y Then
					TranslateImage.X -= FrameStep.X
					MouseCounter.X = 0
				End If
				If CurrentMouse.Y < OldMouse.Y AndAlso MouseCounter.Y >= MouseSensitivity.Y Then
					TranslateImage.Y += FrameStep.Y
					MouseCounter.Y = 0
				End If
				If CurrentMouse.Y > OldMouse.Y AndAlso MouseCounter.Y >= MouseSensitivity.Y Then
					TranslateImage.Y -= FrameStep.Y
					MouseCounter.Y = 0
				End If
			Else
				If CurrentMouse.X < OldMouse.X AndAlso MouseCounter.X >= MouseSensitivity.X Then
					TranslateImage.X -= FrameStep.X
					MouseCounter.X = 0
				End If
				If CurrentMouse.X > OldMouse.X AndAlso MouseCounter.X >= MouseSensitivity.Y Then
					TranslateImage.X += FrameStep.X
					MouseCounter.X = 0
				End If
				If CurrentMouse.Y < OldMouse.Y AndAlso MouseCounter.Y >= MouseSensitivity.Y Then
					TranslateImage.Y -= FrameStep.Y
					MouseCounter.Y = 0
				End If
				If CurrentMouse.Y > OldMouse.Y AndAlso MouseCounter.Y >= MouseSensitivity.Y Then
					TranslateImage.Y += FrameStep.Y
					MouseCounter.Y = 0
				End If
			End If

			' With wrapping, stepping past the last column (X equal to -Columns*step) returns to
			' the first column. Without wrapping, X is held at the last column. For 4 columns of
			' width 100 the range is 0 to -300, so -400 becomes 0 when wrapping and -300 when not.
			If Me.WrapColumns AndAlso TranslateImage.X = -(Columns * FrameStep.X) Then
				TranslateImage.X = 0
			ElseIf Me.WrapColumns = False AndAlso TranslateImage.X < -((Columns - 1) * FrameStep.X) Then
				TranslateImage.X = -((Columns - 1) * FrameStep.X)
			End If

			' Stepping left of the first column wraps to the last column at -(Columns-1)*step, or
			' stops at 0 when wrapping is off.
			If Me.WrapColumns AndAlso TranslateImage.X > 0 Then
				TranslateImage.X = -(Columns * FrameStep.X) + FrameStep.X
			ElseIf Me.WrapColumns = False AndAlso TranslateImage.X > 0 Then
				TranslateImage.X = 0
			End If

			' Rows follow the same wrap and clamp rules as columns, applied to the Y offset.
			If Me.WrapRows AndAlso TranslateImage.Y = -(Rows * FrameStep.Y) Then
				TranslateImage.Y = 0
			ElseIf Me.WrapRows = False AndAlso TranslateImage.Y < -((Rows - 1) * FrameStep.Y) Then
				TranslateImage.Y = -((Rows - 1) * FrameStep.Y)
			End If

			If Me.WrapRows AndAlso TranslateImage.Y > 0 Then
				TranslateImage.Y = -(Rows * FrameStep.Y) + FrameStep.Y
			ElseIf Me.WrapRows = False AndAlso TranslateImage.Y > 0 Then
				TranslateImage.Y = 0
			End If

			' Kept so the next move event can compare against it to choose its direction.
			OldMouse = CurrentMouse

		End If

	End Sub

End Class
