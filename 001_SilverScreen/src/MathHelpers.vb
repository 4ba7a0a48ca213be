Imports System.Windows

Public Module MathHelpers

    Dim objRandom As Random = Nothing

    Public Function DegreesToRadians(ByVal degrees As Double) As Double
        '---formula to convert angle to radian
        ' Example: 90 degrees gives 90 / 360 * 2 * pi = pi / 2, about 1.5708.
        Return degrees / 360 * 2 * Math.PI  '---math.pi approximates the value of pi---
    End Function

    Public Function CreateVectorFromAngle(ByVal angleInDegrees As Double, ByVal length As Double) As Vector
        '--get triangle sides from angle and length of the hypotenuse---
        Dim x As Double = Math.Sin(DegreesToRadians(180 - angleInDegrees)) * length
        Dim y As Double = Math.Cos(DegreesToRadians(180 - angleInDegrees)) * length
        Return New Vector(x, y)
    End Function

    Public Function Lerp(ByVal dblStartingValue As Double, _
                          ByVal dblEndingValue As Double, _
                          ByVal dblPercentChange As Double) _
                          As Double
        ' Not clamped: 0 gives the start, 1 gives the end, and values past 1 extrapolate. Example:
        ' Lerp(10, 20, 0.25) = 12.5.
        Return (dblStartingValue + ((dblEndingValue - dblStartingValue) * dblPercentChange))
    End Function

    Public Function GetRandomNumber() As Random
        '---to create a random number between 0 and 100
        '   use this - objRandom.Next(100)
        If IsNothing(objRandom) Then
            ' One Random, seeded from the clock's millisecond (0 to 999), is shared by every
            ' caller after the first.
            objRandom = New Random(Date.Now.Millisecond)
        End If
        Return objRandom
    End Function

    Public Function DistanceBetweenPoints(ByVal pt1 As Point, ByVal pt2 As Point) As Single
        'dist = sqrt((x1 - x2)2_ + (y1 - y2)2)

        Dim fltDistance As Single = 0

        ' Example: (0,0) to (3,4) gives 5. The result is narrowed to Single.
        fltDistance = Math.Sqrt(Math.Pow((pt1.X - pt2.X), 2) + Math.Pow((pt1.Y - pt2.Y), 2))
        Return fltDistance

    End Function

End Module
