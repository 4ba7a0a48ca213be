' Stands in for the browser plug-in that hosts a Silverlight app: it starts the app named by its
' assembly path and entry type, then reads one command a line from standard input until it ends.
Imports System.Globalization

Module Program

    Function Main(ByVal args() As String) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: Host APP.dll ENTRY.TYPE < commands")
            Return 2
        End If
        Host.StartApp(args(0), args(1))
        Dim strLine As String = Console.ReadLine()
        Do While strLine IsNot Nothing
            Try
                RunCommand(strLine.Trim())
            Catch ex As Exception
                Console.WriteLine("error: " & strLine & ": " & ex.Message)
            End Try
            strLine = Console.ReadLine()
        Loop
        Return 0
    End Function

    ''' <summary>
    ''' wait MS, click NAME, down/move/up NAME X Y, key NAME KEY, text NAME TEXT, dump; "-" as
    ''' NAME is the root visual.
    ''' </summary>
    Private Sub RunCommand(ByVal strLine As String)
        If strLine = "" Then Return
        Dim arrWords() As String = strLine.Split(" "c, 3, StringSplitOptions.RemoveEmptyEntries)
        Select Case arrWords(0)
            Case "wait"
                Host.RunFrames(Integer.Parse(arrWords(1), CultureInfo.InvariantCulture))
            Case "click"
                Host.Click(arrWords(1))
            Case "down", "move", "up"
                Dim arrPoint() As String = arrWords(2).Split(" "c, StringSplitOptions.RemoveEmptyEntries)
                Dim dblX As Double = Double.Parse(arrPoint(0), CultureInfo.InvariantCulture)
                Dim dblY As Double = Double.Parse(arrPoint(1), CultureInfo.InvariantCulture)
                If arrWords(0) = "down" Then Host.MouseDown(arrWords(1), dblX, dblY)
                If arrWords(0) = "move" Then Host.MouseMove(arrWords(1), dblX, dblY)
                If arrWords(0) = "up" Then Host.MouseUp(arrWords(1), dblX, dblY)
            Case "key"
                Host.KeyDown(arrWords(1), arrWords(2))
            Case "text"
                Host.SetText(arrWords(1), If(arrWords.Length > 2, arrWords(2), ""))
            Case "dump"
                Console.Write(Host.Dump())
            Case Else
                Throw New ArgumentException("unknown command")
        End Select
    End Sub

End Module
