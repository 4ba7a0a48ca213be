' Plays short sounds from named banks, each holding several MediaElement instances of the same
' sound so plays can overlap. Bank and sound names are trimmed and lowercased on every call, so
' callers may pass any casing. A bank must be added before sounds go into it. PlaySound starts the
' first idle instance in the bank or, if none is idle, restarts the last one.
Imports System.Collections.Generic
Imports System.Windows.Controls

Public Class clsSounds

#Region "Private Members"
    Private dctSoundBanks As Dictionary(Of String, Dictionary(Of String, MediaElement))
#End Region

#Region "Properties"
    Public Property SoundBanks As Dictionary(Of String, Dictionary(Of String, MediaElement))
        Get
            Return dctSoundBanks
        End Get
        Set(ByVal value As Dictionary(Of String, Dictionary(Of String, MediaElement)))
            dctSoundBanks = value
        End Set
    End Property
#End Region

#Region "Methods"
    Public Sub New()
        dctSoundBanks = New Dictionary(Of String, Dictionary(Of String, MediaElement))
    End Sub

    Public Sub AddSoundBank(ByVal strSoundBankName As String)
        Dim dctSoundGroup As New Dictionary(Of String, MediaElement)
        ' Names that are equal after trimming and lowercasing, such as "Boom" and " boom ",
        ' collide, and Add raises an ArgumentException.
        dctSoundBanks.Add(strSoundBankName.Trim.ToLower, dctSoundGroup)
    End Sub

    Public Sub AddSoundToBank(ByVal strSoundBankName As String, ByVal strSoundName As String, ByRef objSound As MediaElement)
        Dim dctSoundBank As Dictionary(Of String, MediaElement) = Nothing

        ' An unknown bank name makes Item raise a KeyNotFoundException.
        dctSoundBank = dctSoundBanks.Item(strSoundBankName.Trim.ToLower)
        dctSoundBank.Add(strSoundName.Trim.ToLower, objSound)
    End Sub

    Public Sub PlaySound(ByVal strSoundBankName As String)
        Dim blnPlayed As Boolean = False
        Dim dctSoundBank As Dictionary(Of String, MediaElement) = Nothing
        Dim KVP As KeyValuePair(Of String, MediaElement)
        Dim objMediaElement As MediaElement = Nothing


        '---get sound---
        dctSoundBank = dctSoundBanks.Item(strSoundBankName.Trim.ToLower)
        For Each KVP In dctSoundBank
            objMediaElement = KVP.Value
            ' Only Closed or Stopped instances count as free; playing, paused or still-opening
            ' ones are skipped.
            If objMediaElement.CurrentState = Windows.Media.MediaElementState.Closed Or _
                objMediaElement.CurrentState = Windows.Media.MediaElementState.Stopped Then
                objMediaElement.Play()
                blnPlayed = True
                Exit For
            End If
        Next

        ' When no instance is free, objMediaElement still holds the last element the loop visited,
        ' and Stop returns it to the start before it plays again.
        If Not blnPlayed Then
            '---all instances of the particular sound is in use---
            '---stop and restart the last instance in the sound bank---
            objMediaElement.Stop()
            objMediaElement.Play()
        End If
    End Sub
#End Region

End Class
