' Checks, sizes and downloads remote files over HTTP with Chilkat.Http, and reports progress
' through three events. Each public method first normalizes the URL with CleanURL. It then puts a
' new Chilkat.Http in the shared DL field, unlocks it, and disposes and clears DL in a Finally
' block, so one instance should run one call at a time. FileExists and DownloadAsText send a HEAD
' request first and follow a 302 Found by calling themselves again with the Location header.
' Chilkat's percent-done and receive-rate events are passed on as FileProgress and
' DownloadRateChanged.
Imports System.Net
Imports System.IO
Imports OBVOTIX.Shared
''' <summary>
''' Carries a receive rate in bytes per second; FileDownloader also raises -1 when FileExists or a
''' download call finishes.
''' </summary>
Public Class DownloadRateChangedEventArgs
    Public ReadOnly BytesPerSecond As Integer

    Public Sub New(ByVal BytesPerSecond As Integer)
        Me.BytesPerSecond = BytesPerSecond

    End Sub
End Class

''' <summary>
''' Carries a download percentage taken from Chilkat's percent-done event; it is reset to 0 at the
''' start of FileExists and both download methods.
''' </summary>
Public Class FileProgressEventArgs
    Public ReadOnly PercentDone As Integer

    Public Sub New(ByVal PercentDone As Integer)
        Me.PercentDone = PercentDone
    End Sub
End Class

Public Class FileDownloader

    Public Event DownloadRateChanged(ByVal sender As Object, ByVal e As DownloadRateChangedEventArgs)
    Public Event FileProgress(ByVal sender As Object, ByVal e As FileProgressEventArgs)
    Public Event StatusChanged(ByVal sender As Object, ByVal e As StatusChangedEventArgs)

    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to whatever instance is assigned; each call
    ''' replaces it and sets it to Nothing afterward, so events only arrive while a call is running.
    ''' </summary>
    Private WithEvents DL As Chilkat.Http

    Private Const GALChilkatKey As String = "YOUR_CHILKAT_UNLOCK_CODE"

    ''' <summary>
    ''' Escapes characters that are not valid in a URI, such as a space: "a b.txt" becomes
    ''' "a%20b.txt"; an escape already there, such as "%20", is kept.
    ''' </summary>
    Private Function CleanURL(ByVal URL As String) As String
        ' The Uri constructor throws on a relative or malformed URL, so bad input fails before any
        ' event or request.
        Return New Uri(URL).AbsoluteUri
    End Function


    ''' <summary>
    ''' Returns True on 200 and False on 404 or a 302 with no Location header; it throws when there
    ''' is no response or on any other status, so a 301, for example, throws.
    ''' </summary>
    Public Function FileExists(ByVal URL As String) As Boolean
        URL = CleanURL(URL)
        OnStatusChanged(New StatusChangedEventArgs("FileExists:" & vbTab & URL)) : OnFileProgress(New FileProgressEventArgs(0))

        DL = New Chilkat.Http

        Try
            DL.UnlockComponent(GALChilkatKey)

            Dim Response As Chilkat.HttpResponse = DL.GetHead(URL)
            If Response Is Nothing Then
                Throw New GALException("Failed to receive a response.  Please check your firewall and verify that this application can access the internet.")
            End If
            Dim StatusCode As HttpStatusCode = Response.StatusCode

            OnStatusChanged(New StatusChangedEventArgs("ResponseStatus: " & vbTab & StatusCode.ToString))

            Select Case StatusCode
                Case HttpStatusCode.Found
                    'we need to redirect
                    URL = GetRedirectURL(Response)
                    If URL Is Nothing Then Return False
                    ' The current instance is disposed here because the recursive call assigns a
                    ' new one to DL; that call's Finally sets DL to Nothing, so this call's
                    ' Finally skips disposal but still raises another -1 rate.
                    DL.Dispose()
                    Return FileExists(URL)
                Case HttpStatusCode.NotFound
                    Return False
                Case HttpStatusCode.OK
                    Return True
                Case Else
                    Throw New GALException(String.Format("Download check failed with status code {0}: {1}", _
                        Response.StatusCode, StatusCode.ToString))
            End Select
        Finally
            If DL IsNot Nothing Then
                DL.Dispose()
                DL = Nothing
            End If
            OnDownloadRateChanged(New DownloadRateChangedEventArgs(-1))
        End Try

    End Function

    Private Function GetRedirectURL(ByVal Response As Chilkat.HttpResponse) As String
        For I As Integer = 0 To Response.NumHeaderFields - 1
            ' Gives back the value of the first header whose name matches Location, or Nothing,
            ' which callers treat as a failed lookup.
            If Response.GetHeaderName(I) = "Location" Then
                Return Response.GetHeaderValue(I)
            End If
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Checks the URL with HEAD like FileExists, then fetches the body with a separate GET and
    ''' writes it to OutputFilename; it returns False on a 404 at either stage or on an empty
    ''' result.
    ''' </summary>
    Public Function DownloadAsText(ByVal URL As String, ByVal OutputFilename As String) As Boolean
        URL = CleanURL(URL)
        OnStatusChanged(New StatusChangedEventArgs("DownloadAsText:" & vbTab & URL)) : OnFileProgress(New FileProgressEventArgs(0))

        DL = New Chilkat.Http
        ' Asks caches along the way not to answer from a stored copy.
        DL.SetRequestHeader("Cache-Control", "no-cache")

        ' Chilkat's session log is written beside the output file.
        DL.SessionLogFilename = Path.Combine(Path.GetDirectoryName(OutputFilename), "Chilkat.log")

        Try
            DL.UnlockComponent(GALChilkatKey)

            DL.EnableEvents = True

            Dim Response As Chilkat.HttpResponse = DL.GetHead(URL)
            If Response Is Nothing Then
                Throw New GALException("Failed to receive a response.  Please check your firewall and verify that this application can access the internet.")
            End If

            Dim StatusCode As HttpStatusCode = Response.StatusCode
            OnStatusChanged(New StatusChangedEventArgs("ResponseStatus: " & vbTab & StatusCode.ToString))

            Select Case StatusCode
                Case HttpStatusCode.Found
                    'we need to redirect
                    URL = GetRedirectURL(Response)
                    If URL Is Nothing Then Return False
                    DL.Dispose()
                    Return DownloadAsText(URL, OutputFilename)
                Case HttpStatusCode.NotFound
                    Return False
                Case HttpStatusCode.OK
                    'keep processing below
                Case Else
                    Throw New GALException(String.Format("Download failed with status code {0}: {1}", _
                        Response.StatusCode, StatusCode.ToString))
            End Select

            Dim ResponseString As String = DL.QuickGetStr(URL)

            ' This is the status of the GET, which may differ from the HEAD status checked above.
            StatusCode = DL.LastStatus

            If ResponseString Is Nothing OrElse StatusCode = HttpStatusCode.NotFound Then
                If ResponseString Is Nothing Then OnStatusChanged(New StatusChangedEventArgs("LastErrorText: " & vbTab & DL.LastErrorText))
                OnStatusChanged(New StatusChangedEventArgs("LastStatus: " & vbTab & StatusCode.ToString))
                Return False
            End If

            ' FileMode.Create overwrites any existing file, and WriteLine adds a line terminator
            ' after the body.
            Using w As New StreamWriter(New FileStream(OutputFilename, FileMode.Create))
                w.WriteLine(ResponseString)
            End Using

            OnStatusChanged(New StatusChangedEventArgs("File Exists: " & vbTab & File.Exists(OutputFilename).ToString))
            Return File.Exists(OutputFilename)
        Finally
            If DL IsNot Nothing Then
                DL.Dispose()
                DL = Nothing
            End If
            OnDownloadRateChanged(New DownloadRateChangedEventArgs(-1))
        End Try

    End Function

    ''' <summary>
    ''' Does no HEAD check or redirect handling of its own; the result depends on Chilkat's Download
    ''' succeeding and the file existing afterwards.
    ''' </summary>
    Public Function DownloadAsBinary(ByVal URL As String, ByVal OutputFilename As String) As Boolean
        URL = CleanURL(URL)
        OnStatusChanged(New StatusChangedEventArgs("DownloadAsBinary:" & vbTab & URL)) : OnFileProgress(New FileProgressEventArgs(0))
        DL = New Chilkat.Http
        Try
            DL.UnlockComponent(GALChilkatKey)

            ' Needed for the OnPercentDone and OnReceiveRate handlers below to fire; FileExists
            ' and GetServerFileSize leave it unset.
            DL.EnableEvents = True

            If Not DL.Download(URL, OutputFilename) Then Return False

            Return File.Exists(OutputFilename)
        Finally
            If DL IsNot Nothing Then
                DL.Dispose()
                DL = Nothing
            End If
            OnDownloadRateChanged(New DownloadRateChangedEventArgs(-1))
        End Try
    End Function

    ''' <summary>
    ''' Returns the HEAD ContentLength on 200 and -1 on any other status, including a 302, since
    ''' redirects are not followed here; it throws when there is no response and raises no events.
    ''' </summary>
    Public Function GetServerFileSize(ByVal URL As String) As Long
        URL = CleanURL(URL)
        DL = New Chilkat.Http
        Dim Response As Chilkat.HttpResponse
        Try
            DL.UnlockComponent(GALChilkatKey)

            Response = DL.GetHead(URL)
            If Response Is Nothing Then
                Throw New GALException("Failed to receive a response.  Please check your firewall and verify that this application can access the internet.")
            End If

            Dim StatusCode As HttpStatusCode = Response.StatusCode

            If StatusCode <> HttpStatusCode.OK Then Return -1

            Return Response.ContentLength
        Finally
            If DL IsNot Nothing Then
                DL.Dispose()
                DL = Nothing
            End If
            Response = Nothing
        End Try
    End Function

    Protected Sub OnFileProgress(ByVal e As FileProgressEventArgs)
        RaiseEvent FileProgress(Me, e)
    End Sub

    Protected Sub OnDownloadRateChanged(ByVal e As DownloadRateChangedEventArgs)
        RaiseEvent DownloadRateChanged(Me, e)
    End Sub

    Protected Sub OnStatusChanged(ByVal e As StatusChangedEventArgs)
        RaiseEvent StatusChanged(Me, e)
    End Sub

    Private Sub DL_PercentDone(ByVal sender As Object, ByVal e As Chilkat.PercentDoneEventArgs) Handles DL.OnPercentDone

        OnFileProgress(New FileProgressEventArgs(e.PercentDone))
    End Sub

    Private Sub DL_OnReceiveRate(ByVal sender As Object, ByVal e As Chilkat.DataRateEventArgs) Handles DL.OnReceiveRate
        OnDownloadRateChanged(New DownloadRateChangedEventArgs(CInt(e.BytesPerSec)))
    End Sub

End Class
