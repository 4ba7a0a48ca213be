Imports System.Windows
Imports System.Windows.Controls

Partial Public Class GenericCharacter

	'Private Variables
	Private lastTick As Date
	''' <summary>
	''' Frame index into the active strip. It is kept across strip changes when it still fits the
	''' new strip.
	''' </summary>
	Private intCurrentFrame As Integer

	'Public Variables
	Public Property ActiveStrip As clsStrip
		Get
			Return objActiveStrip
		End Get
		Set(value As clsStrip)
			objActiveStrip = value
		End Set
	End Property
	Public Property Strips As Dictionary(Of String, clsStrip)
		Get
			Return dctStrips
		End Get
		Set(value As Dictionary(Of String, clsStrip))
			dctStrips = value
		End Set
	End Property
	''' <summary>
	''' Setting this resizes only LayoutRoot. The clip on ImageControl keeps its own size.
	''' </summary>
	Public Property ControlSize As Rect
		Set(value As Rect)
			rctControlSize = value
			LayoutRoot.Width = value.Width
			LayoutRoot.Height = value.Height
		End Set
		Get
			Return rctControlSize
		End Get
	End Property

	'Private Variables
	Private objActiveStrip As clsStrip
	Private dctStrips As Dictionary(Of String, clsStrip)
	Private rctControlSize As Rect

	Public Sub New()
		InitializeComponent()
	End Sub

	'Private Methods
	Private Sub GenericCharacter_Loaded(sender As Object, e As System.Windows.RoutedEventArgs)
		' Update measures elapsed time from here, so the first tick counts from when the control
		' loaded.
		lastTick = Now
		Canvas.SetLeft(ActiveImage, 0)
		Canvas.SetTop(ActiveImage, 0)
	End Sub

	'Adding Images
	Public Function AddStrip(ByVal strName As String, ByVal strFileName As String, ByVal intCellCount As Integer, _
							 ByVal intStripHeight As Integer, ByVal intStripWidth As Integer, _
							 ByVal intCellHeight As Integer, ByVal intCellWidth As Integer, _
							 ByVal intFrameRate As Integer, ByRef strErrMsg As String) As Boolean

		Dim blnReturn As Boolean = True
		Dim objImage As clsStrip = Nothing

		Try

			'Add image to dictionary
			If IsNothing(dctStrips) = True Then dctStrips = New Dictionary(Of String, clsStrip)
			' Keys are trimmed and lower-cased, so names differ only by case or spaces. A
			' duplicate returns False and leaves the dictionary unchanged.
			If dctStrips.ContainsKey(strName.Trim.ToLower) = True Then
				blnReturn = False
				strErrMsg = strName & " has already been added"
			Else
				objImage = New clsStrip(strName, intCellCount, strFileName, intStripHeight, intStripWidth, intCellHeight, intCellWidth, intFrameRate)
				dctStrips.Add(strName.Trim.ToLower, objImage)
			End If

			'Set Active Strip
			If dctStrips.Count = 1 Then
				If SetActiveStrip(strName, strErrMsg) = True Then
				Else
					blnReturn = False
				End If
			End If

		Catch ex As Exception
			blnReturn = False
			strErrMsg = ex.ToString
		End Try

		Return blnReturn
	End Function

	'Set the Current Image
	Public Function SetActiveStrip(ByVal strName As String, ByRef strErrMsg As String) As Boolean
		Dim blnReturn As Boolean = True

		Try

			'Get Strip
			If dctStrips.ContainsKey(strName.Trim.ToLower) = True Then
				objActiveStrip = dctStrips(strName.Trim.ToLower)
				'Set active image to current strip
				Dim UriSource As New Uri(objActiveStrip.File, UriKind.Relative)
				Dim ImageStream As System.Windows.Resources.StreamResourceInfo = Application.GetResourceStream(UriSource)
				Dim ImageFile As New System.Windows.Media.Imaging.BitmapImage()
				ImageFile.SetSource(ImageStream.Stream)
				ActiveImage.Source = ImageFile
				' Restart at frame 0 only when the old index lies past the new strip's last
				' frame.
				If intCurrentFrame >= objActiveStrip.FrameCount Then intCurrentFrame = 0
			Else
				blnReturn = False
				strErrMsg = "Strip name not found"
			End If

		Catch ex As Exception
			blnReturn = False
			strErrMsg = ex.ToString
		End Try

		Return blnReturn
	End Function

	'Get Next Frame
	Public Sub [Update]()

		Dim datAfterNow As Date = Now
		Dim tspTimeSpan As TimeSpan = datAfterNow - lastTick
		Dim sngFrames As Single = 0

		'Calculate the Number of whole Frames that need to be moved, base on time since last tick
		sngFrames = CSng(Math.Floor(tspTimeSpan.TotalMilliseconds / objActiveStrip.MillisecondsPerFrame))
		' Move the tick on by those frames alone, so the part of a frame left over counts in the
		' next call.
		lastTick = lastTick.AddMilliseconds(sngFrames * objActiveStrip.MillisecondsPerFrame)
		intCurrentFrame += sngFrames

		If intCurrentFrame >= objActiveStrip.FrameCount Then intCurrentFrame = 0

		' Slide the strip left by whole frames, so frame 3 with FrameWidth 64 sits at -192.
		Canvas.SetLeft(ActiveImage, 0 - (intCurrentFrame * objActiveStrip.FrameWidth))

	End Sub

End Class
