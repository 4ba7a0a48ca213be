Imports System.Windows

''' <summary>
''' The example's start: the plug-in makes this class and raises Startup.
''' </summary>
Public Class App
    Inherits Application

    Private Sub Application_Startup(ByVal sender As Object, ByVal e As StartupEventArgs) Handles Me.Startup
        Me.RootVisual = New MainPage()
    End Sub
End Class
