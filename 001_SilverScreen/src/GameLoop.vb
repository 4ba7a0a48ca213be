' Base timing loop: Start stamps the clock and each Tick raises Update with the time since the
' previous Tick or Start; subclasses decide when Tick runs.
Imports System.Windows
Imports System.Windows.Threading

Public MustInherit Class GameLoop
    Protected lastTick As Date

    Public Event Update(ByVal sender As Object, ByVal elapsed As TimeSpan)

    Public Sub Tick()
        Dim now As DateTime = System.DateTime.Now
        Dim elapsed As TimeSpan = now - lastTick
        lastTick = now
        RaiseEvent Update(Me, elapsed)
    End Sub

    Public Overridable Sub Start()
        lastTick = System.DateTime.Now
    End Sub

    Public Overridable Sub [Stop]()
    End Sub

End Class
