' A user control that carries a start point and an end point as plain properties, storing whatever
' values are assigned without checking them or redrawing anything.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class Meteor
    Inherits UserControl

    ''' <summary>
    ''' Both points stay at (0,0) until a caller assigns them.
    ''' </summary>
    Private ptStartPoint As Point
    Private ptEndPoint As Point

    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Simple declarations for meteor bullets and targets
    ''' </summary>
    ''' <remarks></remarks>
    Public Property StartPoint() As Point
        Get
            Return ptStartPoint
        End Get
        Set(ByVal value As Point)
            ptStartPoint = value
        End Set
    End Property
    Public Property EndPoint() As Point
        Get
            Return ptEndPoint
        End Get
        Set(ByVal value As Point)
            ptEndPoint = value
        End Set
    End Property
End Class
