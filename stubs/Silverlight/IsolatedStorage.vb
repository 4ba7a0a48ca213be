' Stands in for the Silverlight runtime's isolated storage: one real folder each for the
' application store and the site store, under the user's local application data.
Namespace System.IO.IsolatedStorage

    Public NotInheritable Class IsolatedStorageFile
        Implements IDisposable

        ''' <summary>
        ''' Each store starts with a 1 MB quota, as Silverlight's do.
        ''' </summary>
        Private Const DefaultQuota As Long = 1024 * 1024
        Private Shared ReadOnly dctQuotas As New Dictionary(Of String, Long)
        Private ReadOnly strStore As String
        Private ReadOnly strFolder As String

        Private Sub New(ByVal vstrStore As String)
            strStore = vstrStore
            strFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "IsolatedStorage", vstrStore)
            Directory.CreateDirectory(strFolder)
            If Not dctQuotas.ContainsKey(strStore) Then dctQuotas(strStore) = DefaultQuota
        End Sub

        Public Shared Function GetUserStoreForApplication() As IsolatedStorageFile
            Return New IsolatedStorageFile("Application")
        End Function

        Public Shared Function GetUserStoreForSite() As IsolatedStorageFile
            Return New IsolatedStorageFile("Site")
        End Function

        Public ReadOnly Property AvailableFreeSpace As Long
            Get
                Dim lngUsed As Long = 0
                For Each strFile As String In Directory.GetFiles(strFolder, "*", SearchOption.AllDirectories)
                    lngUsed += New FileInfo(strFile).Length
                Next
                Return Math.Max(0, dctQuotas(strStore) - lngUsed)
            End Get
        End Property

        ''' <summary>
        ''' Raises the quota when asked for more than it is, and answers whether it did.
        ''' </summary>
        Public Function IncreaseQuotaTo(ByVal newQuotaSize As Long) As Boolean
            If newQuotaSize <= dctQuotas(strStore) Then Return False
            dctQuotas(strStore) = newQuotaSize
            Return True
        End Function

        Public Function FileExists(ByVal path As String) As Boolean
            Return File.Exists(FullPath(path))
        End Function

        Public Function CreateFile(ByVal path As String) As IsolatedStorageFileStream
            Return New IsolatedStorageFileStream(FullPath(path), FileMode.Create, FileAccess.ReadWrite)
        End Function

        Public Function OpenFile(ByVal path As String, ByVal mode As FileMode) As IsolatedStorageFileStream
            Return OpenFile(path, mode, FileAccess.ReadWrite)
        End Function

        Public Function OpenFile(ByVal path As String, ByVal mode As FileMode, ByVal access As FileAccess) As IsolatedStorageFileStream
            Return New IsolatedStorageFileStream(FullPath(path), mode, access)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Private Function FullPath(ByVal strPath As String) As String
            Return Path.Combine(strFolder, strPath)
        End Function
    End Class

    Public Class IsolatedStorageFileStream
        Inherits FileStream

        Friend Sub New(ByVal path As String, ByVal mode As FileMode, ByVal access As FileAccess)
            MyBase.New(path, mode, access)
        End Sub
    End Class

    ''' <summary>
    ''' One dictionary each for the application and the site, kept for the process's life.
    ''' </summary>
    Public NotInheritable Class IsolatedStorageSettings
        Inherits Dictionary(Of String, Object)

        Public Shared ReadOnly Property ApplicationSettings As New IsolatedStorageSettings
        Public Shared ReadOnly Property SiteSettings As New IsolatedStorageSettings
    End Class

End Namespace
