Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports SilverScreen
Partial Public Class HighScores
    Inherits UserControl

#Region "Design Time Members"

    ''' <summary>
    ''' Raised once the panel hides itself after the display time; not raised when Play is clicked,
    ''' which raises PlayAgain instead.
    ''' </summary>
    Public Event DisplayTimeEnded()
    Public Event PlayAgain()
    ''' <summary>
    ''' WithEvents is what wires objGameLoop_Update to the loop's Update event.
    ''' </summary>
    Private WithEvents objGameLoop As StoryboardGameLoop = Nothing
    Private objHighScores As clsHighScores = Nothing
    Private blnWindowIsClosable As Boolean = False
    Private dtOpenTime As DateTime = Now
    Dim intHighScoreDisplayTime As Integer = 30
    ''' <summary>
    ''' The score is kept as text and parsed only to test whether it makes the list.
    ''' </summary>
    Dim strNewHighScore As String = "0"
#End Region

    ''' <summary>
    ''' Given in seconds, compared against DateDiff in the game loop.
    ''' </summary>
    Public Property HighScoreDisplayTime() As Integer
        Get
            Return intHighScoreDisplayTime
        End Get
        Set(ByVal value As Integer)
            intHighScoreDisplayTime = value
        End Set
    End Property

    Public Property NewHighScore() As String
        Get
            Return strNewHighScore
        End Get
        Set(ByVal value As String)
            strNewHighScore = value
        End Set
    End Property

    ''' <summary>
    ''' Class Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal vintHighScoreDisplayTime As Integer)
        InitializeComponent()
        blnWindowIsClosable = False
        Me.intHighScoreDisplayTime = vintHighScoreDisplayTime
    End Sub

    Private Sub HighScores_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MyBase.Loaded
        Try
            blnWindowIsClosable = False
            objGameLoop = New StoryboardGameLoop(Me)

            'load the high scores if possible
            Try
                ' A failed load is reported, and the panel carries on with a new, empty list.
                clsHighScores.LoadHighScoresFromIsolatedStorage(objHighScores)
            Catch ex As Exception
                CommonHelpers.HandleError(ex.ToString)
            End Try

            'Create a new high score object
            If IsNothing(Me.objHighScores) Then
                Me.objHighScores = New clsHighScores()
            End If

            'Set the maximum number of highscores to save. This should match the number of names and scores being displayed on the screen
            Me.objHighScores.MaxHighScores = 5
            ' This must run after MaxHighScores is set, because each default is added only while
            ' the list is short of that size.
            AddDefaultHighScores()
            objGameLoop.Start()
        Catch ex As Exception
            CommonHelpers.HandleError(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Call Public Routine to set variables each time the form it to be displayed
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ShowHighScores(ByVal vstrNewHighScore As String)
        '' params are values to check if the just completed game is a high score
        '' if it is a hig score then the user is asked to enter their name
        Try
            ''make sure visible even if was not closed correctly before
            Me.Visibility = Windows.Visibility.Visible

            Me.strNewHighScore = vstrNewHighScore
            ' Restarting the clock here gives every showing its full display time.
            dtOpenTime = Now
            DisplayAllHighScores()
            'Determine if score should be on the high score list
            'User can then enter their name
            If objHighScores.IsHighScore(CInt(Val(Me.strNewHighScore))) Then
                ' While the name prompt is up the panel is not closable, so the timeout waits for
                ' the name.
                DisplayUserPrompt(True)
            Else
                DisplayUserPrompt(False)
            End If
        Catch ex As Exception
            CommonHelpers.HandleError(ex.ToString)
        End Try

    End Sub

    Private Sub cmdOK_MouseEnter(ByVal sender As Object, ByVal e As MouseEventArgs)
    End Sub

    Private Sub cmdOK_MouseLeave(ByVal sender As Object, ByVal e As MouseEventArgs)
    End Sub
    Private Sub DisplayUserPrompt(ByVal blnDisplay As Boolean)
        If blnDisplay Then
            'the user needs to enter their name
            blnWindowIsClosable = False
            Me.txtUserPrompt.Visibility = Windows.Visibility.Visible
            Me.txtPlayerName.Visibility = Windows.Visibility.Visible
            Me.cmdOK.Visibility = Windows.Visibility.Visible
        Else
            blnWindowIsClosable = True
            Me.txtUserPrompt.Visibility = Windows.Visibility.Collapsed
            Me.txtPlayerName.Visibility = Windows.Visibility.Collapsed
            Me.cmdOK.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub
    ''' <summary>
    ''' User can press enter to confirm the name
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub txtPlayerName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles txtPlayerName.KeyDown
        '' Enter key presed to close dialog
        If e.Key = Key.Enter Then
            ' cmdOK_Click never reads its arguments, so Nothing is passed for both.
            cmdOK_Click(Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Control Click Methods
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim strName As String = ""
        'OK Was pressed by the user
        Try
            ' Restarts the timeout so the updated list stays up for the full display time after a
            ' name is entered.
            dtOpenTime = Now
            ''name was entered
            strName = Me.txtPlayerName.Text
            objHighScores.AddHighScore(New clsHighScoreItem(strName, Me.strNewHighScore))
            '' New high score added will resort the list and create a new list end save if high scores are valid
            Try
                ' If the save fails, the new entry still shows, but only in memory.
                clsHighScores.SaveHighScoresToIsolatedStorage(objHighScores)
            Catch ex As Exception
                ''ignore error
            End Try
            Me.DisplayAllHighScores()
            Me.DisplayUserPrompt(False)
        Catch ex As Exception
            CommonHelpers.HandleError(ex.ToString)
        End Try
    End Sub

    Private Sub DisplayAllHighScores()
        ' The list is read in reverse, so entry 4 fills the top row. This needs five entries,
        ' which AddDefaultHighScores supplies when MaxHighScores is 5.
        Name1.Text = objHighScores.HighScoreList(4).Name
        Name2.Text = objHighScores.HighScoreList(3).Name
        Name3.Text = objHighScores.HighScoreList(2).Name
        Name4.Text = objHighScores.HighScoreList(1).Name
        Name5.Text = objHighScores.HighScoreList(0).Name

        Score1.Text = objHighScores.HighScoreList(4).Score
        Score2.Text = objHighScores.HighScoreList(3).Score
        Score3.Text = objHighScores.HighScoreList(2).Score
        Score4.Text = objHighScores.HighScoreList(1).Score
        Score5.Text = objHighScores.HighScoreList(0).Score

    End Sub

    ''' <summary>
    ''' Debug Procedures
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AddDefaultHighScores()
        'This is for debug only
        'Neo - 32000
        'Morpheus - 16000
        'Trinity - 8000
        'Tank – 4000
        'Switch - 2000
        If objHighScores.HighScoreList.Count < objHighScores.MaxHighScores Then
            ' A stored list that is already full gets no defaults; a list of two gets only the
            ' first three of these.
            objHighScores.AddHighScore(New clsHighScoreItem("Neo", "32000"))
        End If
        If objHighScores.HighScoreList.Count < objHighScores.MaxHighScores Then
            objHighScores.AddHighScore(New clsHighScoreItem("Morpheus", "16000"))
        End If
        If objHighScores.HighScoreList.Count < objHighScores.MaxHighScores Then
            objHighScores.AddHighScore(New clsHighScoreItem("Trinity", "8000"))
        End If
        If objHighScores.HighScoreList.Count < objHighScores.MaxHighScores Then
            objHighScores.AddHighScore(New clsHighScoreItem("Tank", "4000"))
        End If
        If objHighScores.HighScoreList.Count < objHighScores.MaxHighScores Then
            objHighScores.AddHighScore(New clsHighScoreItem("Switch", "2000"))
        End If
    End Sub

#Region "Animation and Game Loop"
    Private Sub objGameLoop_Update(ByVal sender As System.Object, ByVal elapsed As System.TimeSpan) Handles objGameLoop.Update
        '' closes form after a set time
        '' at the moment the clostime should be the same as the time the (cmomputer) screen saver kicks in .
        If blnWindowIsClosable Then
            ' With the default of 30, the panel hides once more than 30 whole seconds have passed
            ' since dtOpenTime.
            If (DateDiff(DateInterval.Second, dtOpenTime, Now) > Me.intHighScoreDisplayTime) Then
                ' Clearing the flag first stops the next tick from raising DisplayTimeEnded again.
                blnWindowIsClosable = False
                Me.Visibility = Windows.Visibility.Collapsed
                RaiseEvent DisplayTimeEnded()
            End If
        End If
    End Sub
#End Region

    Private Sub cmdPlay_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdPlay.Click
        ' Clearing the flag keeps the timer from also raising DisplayTimeEnded after PlayAgain.
        blnWindowIsClosable = False
        Me.Visibility = Windows.Visibility.Collapsed
        RaiseEvent PlayAgain()
    End Sub
End Class
