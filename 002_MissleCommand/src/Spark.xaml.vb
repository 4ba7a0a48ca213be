' Code-behind for a user control whose constructor only loads its markup.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Partial Public Class Spark
    Inherits UserControl

#Region "CONSTRUTORES"

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region


End Class
