''' <summary>
''' A displacement with X and Y parts, as CreateVectorFromAngle returns it.
''' </summary>
Public Structure Vector
    Public X As Double
    Public Y As Double

    Public Sub New(ByVal vdblX As Double, ByVal vdblY As Double)
        X = vdblX
        Y = vdblY
    End Sub
End Structure
