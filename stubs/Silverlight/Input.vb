' Stands in for the Silverlight runtime: the mouse and keyboard input types that the project calls.
Imports System.Windows.Controls

Namespace System.Windows.Input

    Public Delegate Sub MouseEventHandler(ByVal sender As Object, ByVal e As MouseEventArgs)
    Public Delegate Sub MouseButtonEventHandler(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
    Public Delegate Sub KeyEventHandler(ByVal sender As Object, ByVal e As KeyEventArgs)

    Public Class MouseEventArgs
        Inherits RoutedEventArgs

        ''' <summary>
        ''' The pointer in the root visual's coordinates.
        ''' </summary>
        Private ReadOnly ptPointer As Point

        Friend Sub New(ByVal vptPointer As Point)
            ptPointer = vptPointer
        End Sub

        ''' <summary>
        ''' The pointer less the Canvas offsets of relativeTo and each of its parents; Nothing gives
        ''' the pointer itself.
        ''' </summary>
        Public Function GetPosition(ByVal relativeTo As UIElement) As Point
            Dim ptResult As Point = ptPointer
            Dim objElement As UIElement = relativeTo
            Do While objElement IsNot Nothing
                ptResult.X -= Canvas.GetLeft(objElement)
                ptResult.Y -= Canvas.GetTop(objElement)
                objElement = objElement.objParent
            Loop
            Return ptResult
        End Function
    End Class

    Public Class MouseButtonEventArgs
        Inherits MouseEventArgs

        Friend Sub New(ByVal vptPointer As Point)
            MyBase.New(vptPointer)
        End Sub
    End Class

    Public Class KeyEventArgs
        Inherits RoutedEventArgs

        Public ReadOnly Property Key As Key

        Friend Sub New(ByVal venKey As Key)
            Key = venKey
        End Sub
    End Class

    Public Enum Key
        Enter = 3
        Left = 14
        Right = 16
        P = 45
    End Enum

    Public Class Cursor
    End Class

    Public NotInheritable Class Cursors
        Public Shared ReadOnly Property Hand As New Cursor
    End Class

End Namespace
