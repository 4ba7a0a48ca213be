''' <summary>
''' Holds one high-score entry as a data contract, so it is written and read as part of the list
''' that clsHighScores serializes. The score is kept as text and turned into a number with Val only
''' when entries are compared. This lets List.Sort order entries numerically, from the lowest score
''' to the highest.
''' </summary>
<System.Runtime.Serialization.DataContract()> _
Public Class clsHighScoreItem
    Implements IComparable

    <System.Runtime.Serialization.DataMember()> _
    Public Property Name As String
        Get
            Return strName
        End Get
        Set(ByVal value As String)
            strName = value
        End Set
    End Property

    <System.Runtime.Serialization.DataMember()> _
    Public Property Score As String
        Get
            Return strScore
        End Get
        Set(ByVal value As String)
            strScore = value
        End Set
    End Property

    <System.Runtime.Serialization.DataMember()> _
    Public Property Group As String
        Get
            Return strGroup
        End Get
        Set(ByVal value As String)
            strGroup = value
        End Set
    End Property

    Sub New(ByVal vstrName As String, ByVal vstrScore As String)
        ' Entries created without a group all share this fixed group name.
        Me.New(vstrName, vstrScore, "Default Group")
    End Sub

    Sub New(ByVal vstrName As String, ByVal vstrScore As String, ByVal vstrGroup As String)
        strName = vstrName
        strScore = vstrScore
        strGroup = vstrGroup
    End Sub

    Public Overrides Function ToString() As String
        Return strName & " " & strScore
    End Function

    '---used to sort the high score items---
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        ' Orders by ascending score, so a sorted list puts the lowest first. Equal scores return
        ' 0. A Nothing or non-clsHighScoreItem argument returns 0.
        Dim intValue As Short = 0
        Dim objHighScoreItem As clsHighScoreItem = Nothing

        Try
            objHighScoreItem = CType(obj, clsHighScoreItem)
            ' Val reads the leading number in the text, so "150" ranks above "90" even though as
            ' plain strings "90" would sort higher; text with no leading digits, including "",
            ' counts as 0.
            If Val(objHighScoreItem.strScore) < Val(strScore) Then
                intValue = 1
            ElseIf Val(objHighScoreItem.strScore) > Val(strScore) Then
                intValue = -1
            End If
        Catch ex As Exception
            '---skip errors---
        End Try
        Return intValue
    End Function

#Region "Private Data"
    Private strName As String = ""
    Private strScore As String = ""
    Private strGroup As String = ""
#End Region

End Class
