' Shows error text as a browser alert when objDebugMode is enShowMessageBox and drops it
' otherwise; a failure while showing the alert is swallowed.
Imports System.Windows.Controls
Public Module CommonHelpers
    Public objDebugMode As enDebugMode = enDebugMode.enShowMessageBox
    Public Sub HandleError(ByVal strErrMsg As String)
        Try
            If objDebugMode = enDebugMode.enShowMessageBox Then
                System.Windows.Browser.HtmlPage.Window.Alert(strErrMsg)
            Else
                'do nothing
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Enum enDebugMode
        enSuppressErrorMessages = 0
        enShowMessageBox = 1
    End Enum

End Module
