Imports System.IO
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test gets its own isolated-storage folder and fails on any ALERT the code writes.
''' </summary>
Public MustInherit Class HostTest
    Implements IDisposable

    Protected ReadOnly objOutput As New StringWriter

    Private ReadOnly objConsole As TextWriter = Console.Out

    Protected Sub New()
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Directory.CreateTempSubdirectory("storage").FullName)
        Console.SetOut(objOutput)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Console.SetOut(objConsole)
        Assert.DoesNotContain("ALERT", objOutput.ToString())
    End Sub
End Class
