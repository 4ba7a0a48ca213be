' Keeps a list of clsHighScoreItem sorted from the lowest score to the highest, capped at
' MaxHighScores, and saves it to or loads it from the site's isolated storage with
' DataContractSerializer. AddHighScore appends the new entry, sorts the list and trims it from the
' front, so the lowest scores are dropped first. The load method replaces the caller's variable
' through ByRef. If the file is missing or cannot be read, the caller gets a new empty object
' instead. MaxHighScores has no DataMember attribute, so it is not part of the saved file.
Imports System.IO
Imports System.Collections.Generic
Imports System.IO.IsolatedStorage
Imports System.Windows

<System.Runtime.Serialization.DataContract()> _
Public Class clsHighScores

    <System.Runtime.Serialization.DataMember()> _
    Public Property HighScoreList As List(Of clsHighScoreItem)
        Get
            ' Creates an empty list on demand, so readers never get Nothing when the field was
            ' never set.
            If IsNothing(objHighScoreList) Then
                objHighScoreList = New List(Of clsHighScoreItem)
            End If
            Return objHighScoreList
        End Get
        Set(ByVal value As List(Of clsHighScoreItem))
            objHighScoreList = value
        End Set
    End Property

    Public Property MaxHighScores As Integer
        Get
            Return intMaxHighScores
        End Get
        Set(ByVal value As Integer)
            intMaxHighScores = value
        End Set
    End Property

    Public Sub New()
        intMaxHighScores = 999
        objHighScoreList = New List(Of clsHighScoreItem)
    End Sub

    Public Sub AddHighScore(ByRef objHighScoreItem As clsHighScoreItem)
        Dim S As Short = 0
        Dim E As Short = 0

        objHighScoreList.Add(objHighScoreItem)
        objHighScoreList.Sort()

        '---trim excess high scores---
        E = CType(objHighScoreList.Count, Short)
        ' With a cap of 10 and 11 entries, the loop runs once, for S = 10, and removes index 0,
        ' the lowest score after the ascending sort.
        If E > intMaxHighScores Then
            For S = intMaxHighScores To E - 1
                objHighScoreList.RemoveAt(0)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Returns True if at least one stored score is at or below intScore. With stored scores 50 and
    ''' 80, a score of 60 gives True and 40 gives False. An empty list gives False.
    ''' </summary>
    Public Function IsHighScore(ByVal intScore As Integer) As Boolean
        Dim blnValue As Boolean = False

        For Each objHighScoreItem As clsHighScoreItem In objHighScoreList
            If Val(objHighScoreItem.Score) <= intScore Then
                blnValue = True
            End If
        Next
        Return blnValue
    End Function
    Public Sub RemoveHighScore(ByRef objHighScoreItem As clsHighScoreItem)
        ' clsHighScoreItem does not override Equals, so only this exact instance is removed (its
        ' first occurrence), not an entry that merely has the same name and score.
        objHighScoreList.Remove(objHighScoreItem)
    End Sub

    ''' <summary>
    ''' Save and load share this file name within the user's site store.
    ''' </summary>
    Private Shared strIsolatedStorageFileName As String = "MissileCommandHighScores.txt"


    Public Shared Sub SaveHighScoresToIsolatedStorage(ByRef objHighScores As clsHighScores)
        Using ISF As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForSite
            ' CreateFile replaces any existing file, so each save overwrites the previous list;
            ' errors here are not caught, unlike in the load method.
            Using objStreamWriter As IsolatedStorageFileStream = ISF.CreateFile(strIsolatedStorageFileName)
                '---create serializer for this type
                Dim objSerializer As _
                   New System.Runtime.Serialization.DataContractSerializer(GetType(clsHighScores))
                '---serializes the object
                objSerializer.WriteObject(objStreamWriter, objHighScores)
                '---closes the file stream
                objStreamWriter.Close()
            End Using
        End Using
    End Sub

    Public Shared Sub LoadHighScoresFromIsolatedStorage(ByRef objHighScores As clsHighScores)
        Try
            Using ISF As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForSite
                ' A missing file is the normal first-run case and gives an empty high-score
                ' object.
                If ISF.FileExists(strIsolatedStorageFileName) Then
                    Using objStreamReader As IsolatedStorageFileStream = _
                             ISF.OpenFile(strIsolatedStorageFileName, _
                             FileMode.Open, _
                             FileAccess.Read)
                        '---create serializer for this type
                        Dim objSerializer = New System.Runtime.Serialization.DataContractSerializer(GetType(clsHighScores))
                        '---deserializes the object
                        objHighScores = CType(objSerializer.ReadObject(objStreamReader), clsHighScores)
                        '---closes the file stream
                        objStreamReader.Close()
                    End Using
                Else
                    '---just create the object----
                    objHighScores = New clsHighScores
                End If
            End Using
        Catch ex As Exception
            '---file corruption error - start with a new object---
            objHighScores = New clsHighScores
        End Try
    End Sub

    Private objHighScoreList As List(Of clsHighScoreItem)
    Private intMaxHighScores As Integer


End Class
