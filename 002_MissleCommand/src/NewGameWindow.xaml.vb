' Code-behind for a user control whose constructor only loads its markup.
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class NewGameWindow
    Inherits UserControl

#Region "CONSTRUTORES"

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region


End Class
