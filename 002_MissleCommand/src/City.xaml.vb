Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' One of the cities that the meteors fall on. A nuked city shows as rubble until ResetCity.
''' </summary>
Partial Public Class City
    Inherits UserControl

    Private blnDead As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    Public ReadOnly Property Dead() As Boolean
        Get
            Return blnDead
        End Get
    End Property

    Public Sub NukeCity()
        blnDead = True
        rectCity.Visibility = Visibility.Collapsed
        rectRubble.Visibility = Visibility.Visible
    End Sub

    Public Sub ResetCity()
        blnDead = False
        rectCity.Visibility = Visibility.Visible
        rectRubble.Visibility = Visibility.Collapsed
    End Sub
End Class
