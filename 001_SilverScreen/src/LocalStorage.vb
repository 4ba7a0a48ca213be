' Wraps isolated storage so callers can save and load whole text files and reach the settings
' dictionaries and stores in either the per-application or the per-site scope. The public read and
' write functions only pick a store and pass it to WriteToStorageFile or ReadFromStorageFile,
' which do the stream work. No exception leaves the module: each function catches it and reports
' it as a False result, a -1 quota, or exception text in the ByRef strErrMsg argument. Settings
' objects are cached in module fields after the first request, while stores are fetched again on
' every call.
Imports System.IO
Imports System.IO.IsolatedStorage
Public Module LocalStorage
    ''' <summary>
    ''' Filled on the first GetAppSettings call and reused afterwards, so all callers of that getter
    ''' share one dictionary; siteSettings works the same way through GetSiteSettings.
    ''' </summary>
    Private appSettings As IsolatedStorageSettings = Nothing
    Private siteSettings As IsolatedStorageSettings = Nothing

    Public Function GetAppSettings() As IsolatedStorageSettings
        If IsNothing(appSettings) Then
            appSettings = IsolatedStorageSettings.ApplicationSettings
        End If

        Return appSettings
    End Function

    Public Function GetSiteSettings() As IsolatedStorageSettings
        If IsNothing(siteSettings) Then
            siteSettings = IsolatedStorageSettings.SiteSettings
        End If
        Return siteSettings
    End Function

    ''' <summary>
    ''' Unlike the settings getters, these ask the platform for the store on each call and keep
    ''' nothing.
    ''' </summary>
    Public Function GetAppStore() As IsolatedStorageFile
        Return IsolatedStorageFile.GetUserStoreForApplication
    End Function

    Public Function GetSiteStore() As IsolatedStorageFile
        Return IsolatedStorageFile.GetUserStoreForSite
    End Function

    ''' <summary>
    ''' Returns the free space left in the per-site store, not the quota total, and -1 when the
    ''' store cannot be opened or queried, so a negative value means failure rather than no space.
    ''' </summary>
    Public Function GetAppQuota() As Long
        Dim intQuotaSize As Long = 0
        Dim objStore As IsolatedStorageFile = Nothing
        Try
            objStore = IsolatedStorageFile.GetUserStoreForSite
            intQuotaSize = objStore.AvailableFreeSpace
        Catch ex As Exception
            intQuotaSize = -1
        End Try

        Return intQuotaSize
    End Function

    ''' <summary>
    ''' The result is whatever IncreaseQuotaTo returns, or False if getting the store or the request
    ''' throws.
    ''' </summary>
    Public Function IncreaseAppQuotaTo(ByVal intBytes As Long) As Boolean
        Dim blnResult As Boolean = True
        Dim objStore As IsolatedStorageFile = Nothing
        Try
            objStore = IsolatedStorageFile.GetUserStoreForSite
            blnResult = objStore.IncreaseQuotaTo(intBytes)
        Catch ex As Exception
            blnResult = False
        End Try

        Return blnResult
    End Function

    ''' <summary>
    ''' Returns True only when WriteToStorageFile succeeded; otherwise strErrMsg holds the exception
    ''' text, from either the inner write or from opening the site store.
    ''' </summary>
    Public Function WriteToSiteStorageFile(ByRef strFileName As String, ByRef strFileContents As String, ByRef strErrMsg As String) As Boolean
        Dim blnResult As Boolean = True
        Dim objStore As IsolatedStorageFile = Nothing
        Try
            objStore = IsolatedStorageFile.GetUserStoreForSite
            If WriteToStorageFile(strFileName, strFileContents, objStore, strErrMsg) Then

            Else
                blnResult = False
            End If
        Catch ex As Exception
            blnResult = False
            strErrMsg = ex.ToString
        End Try
        Return blnResult
    End Function

    Public Function WriteToAppStorageFile(ByRef strFileName As String, ByRef strFileContents As String, ByRef strErrMsg As String) As Boolean
        Dim blnResult As Boolean = True
        Dim objStore As IsolatedStorageFile = Nothing
        Try
            objStore = IsolatedStorageFile.GetUserStoreForApplication
            If WriteToStorageFile(strFileName, strFileContents, objStore, strErrMsg) Then

            Else
                blnResult = False
            End If
        Catch ex As Exception
            blnResult = False
            strErrMsg = ex.ToString
        End Try
        Return blnResult
    End Function

    ''' <summary>
    ''' Replaces the file's content with strFileContents. Returns False with the exception text in
    ''' strErrMsg if creating, opening or writing fails.
    ''' </summary>
    Public Function WriteToStorageFile(ByRef strFileName As String, ByRef strFileContents As String, _
                                        ByRef objStore As IsolatedStorageFile, ByRef strErrMsg As String) As Boolean
        Dim blnResult As Boolean = True
        Dim objStorageFile As IsolatedStorageFileStream = Nothing
        Dim objStream As StreamWriter = Nothing
        Try
            ' CreateFile hands back an open stream, which is closed at once so the OpenFile call
            ' below can open the file again.
            objStorageFile = objStore.CreateFile(strFileName)
            objStorageFile.Close()
            objStream = New StreamWriter(objStore.OpenFile(strFileName, FileMode.Create))
            ' WriteLine appends a line break, so saving "abc" stores "abc" plus a newline, and
            ' ReadFromStorageFile returns that trailing newline too.
            objStream.WriteLine(strFileContents)
            objStream.Close()
        Catch ex As Exception
            blnResult = False
            strErrMsg = ex.ToString
        Finally
            If Not IsNothing(objStream) Then objStream.Dispose()
            objStream = Nothing
        End Try

        Return blnResult
    End Function

    ''' <summary>
    ''' strFileContents is assigned only after the whole text has been read; on failure the result
    ''' is False and strErrMsg carries the exception text.
    ''' </summary>
    Public Function ReadFromAppStorageFile(ByRef strFileName As String, ByRef strFileContents As String, ByRef strErrMsg As String) As Boolean
        Dim blnResult As Boolean = True
        Dim objStore As IsolatedStorageFile = Nothing
        Try
            objStore = IsolatedStorageFile.GetUserStoreForApplication
            If ReadFromStorageFile(strFileName, strFileContents, objStore, strErrMsg) Then

            Else
                blnResult = False
            End If
        Catch ex As Exception
            blnResult = False
            strErrMsg = ex.ToString
        End Try
        Return blnResult
    End Function

    Public Function ReadFromSiteStorageFile(ByRef strFileName As String, ByRef strFileContents As String, ByRef strErrMsg As String) As Boolean
        Dim blnResult As Boolean = True
        Dim objStore As IsolatedStorageFile = Nothing
        Try
            objStore = IsolatedStorageFile.GetUserStoreForSite
            If ReadFromStorageFile(strFileName, strFileContents, objStore, strErrMsg) Then

            Else
                blnResult = False
            End If
        Catch ex As Exception
            blnResult = False
            strErrMsg = ex.ToString
        End Try
        Return blnResult
    End Function

    Public Function ReadFromStorageFile(ByRef strFileName As String, ByRef strFileContents As String, _
                                        ByRef objStore As IsolatedStorageFile, ByRef strErrMsg As String) As Boolean
        Dim blnResult As Boolean = True
        Dim objStream As StreamReader = Nothing
        Try
            ' FileMode.Open throws when the file does not exist, which surfaces as a False result
            ' rather than an empty string.
            objStream = New StreamReader(objStore.OpenFile(strFileName, FileMode.Open))
            strFileContents = objStream.ReadToEnd
            objStream.Close()
        Catch ex As Exception
            blnResult = False
            strErrMsg = ex.ToString
        Finally
            objStream = Nothing
        End Try

        Return blnResult
    End Function

    ''' <summary>
    ''' True when the application settings can be obtained and are not Nothing; an exception while
    ''' fetching them gives False. The reference is not stored in appSettings.
    ''' </summary>
    Public Function IsIsolatedStorageTurnedOn() As Boolean
        Dim blnResult As Boolean = True
        Dim objSettings As IsolatedStorageSettings = Nothing
        Try
            objSettings = IsolatedStorageSettings.ApplicationSettings
            If IsNothing(objSettings) Then
                blnResult = False
            End If
        Catch ex As Exception
            blnResult = False
        Finally
            objSettings = Nothing
        End Try

        Return blnResult
    End Function

End Module
