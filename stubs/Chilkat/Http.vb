' Stand-in for the Chilkat HTTP component (outside code that no registry serves): just the
' members that Downloader calls, doing the requests through HttpWebRequest.

Public Class PercentDoneEventArgs
    Inherits EventArgs
    Public ReadOnly PercentDone As Integer
    Public Sub New(ByVal PercentDone As Integer)
        Me.PercentDone = PercentDone
    End Sub
End Class

Public Class DataRateEventArgs
    Inherits EventArgs
    Public ReadOnly BytesPerSec As Long
    Public Sub New(ByVal BytesPerSec As Long)
        Me.BytesPerSec = BytesPerSec
    End Sub
End Class

Public Class HttpResponse
    Public ReadOnly StatusCode As Integer
    Public ReadOnly ContentLength As Long
    Private ReadOnly Headers As WebHeaderCollection

    Friend Sub New(ByVal Response As HttpWebResponse)
        StatusCode = CInt(Response.StatusCode)
        ContentLength = Response.ContentLength
        Headers = Response.Headers
    End Sub

    Public ReadOnly Property NumHeaderFields() As Integer
        Get
            Return Headers.Count
        End Get
    End Property

    Public Function GetHeaderName(ByVal Index As Integer) As String
        Return Headers.GetKey(Index)
    End Function

    Public Function GetHeaderValue(ByVal Index As Integer) As String
        Return Headers.Get(Index)
    End Function
End Class

Public Class Http
    Implements IDisposable

    Public Event OnPercentDone(ByVal sender As Object, ByVal e As PercentDoneEventArgs)
    Public Event OnReceiveRate(ByVal sender As Object, ByVal e As DataRateEventArgs)

    Public EnableEvents As Boolean
    Public SessionLogFilename As String
    Public LastStatus As Integer
    Public LastErrorText As String = String.Empty
    Private ReadOnly RequestHeaders As New WebHeaderCollection

    ''' <summary>This stand-in knows no unlock code: it refuses every one.</summary>
    Public Function UnlockComponent(ByVal UnlockCode As String) As Boolean
        LastErrorText = "No unlock code is accepted."
        Return False
    End Function

    Public Sub SetRequestHeader(ByVal Name As String, ByVal Value As String)
        RequestHeaders(Name) = Value
    End Sub

    ''' <summary>Sends the request without following redirects; an error status still answers.</summary>
    Private Function Send(ByVal Method As String, ByVal URL As String) As HttpWebResponse
        Dim Request As HttpWebRequest = DirectCast(WebRequest.Create(URL), HttpWebRequest)
        Request.Method = Method
        ' Redirects come back as they are, with 3xx status, in this stub. Chilkat's Http follows
        ' them by default through its FollowRedirects property.
        Request.AllowAutoRedirect = False
        Request.Timeout = 30000
        Request.Headers.Add(RequestHeaders)
        Dim Response As HttpWebResponse
        Try
            Response = DirectCast(Request.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            Response = DirectCast(ex.Response, HttpWebResponse)
        Catch ex As WebException
            LastErrorText = ex.Message
            LogSession(Method & " " & URL & ": " & ex.Message)
            Return Nothing
        End Try
        LastStatus = CInt(Response.StatusCode)
        LogSession(Method & " " & URL & ": " & LastStatus)
        Return Response
    End Function

    Private Sub LogSession(ByVal Line As String)
        If Not String.IsNullOrEmpty(SessionLogFilename) Then
            ' Each request writes one line with method, URL and status here. Chilkat's session log
            ' records the full HTTP traffic sent and received.
            File.AppendAllText(SessionLogFilename, Now.ToString("s") & " " & Line & vbCrLf)
        End If
    End Sub

    Public Function GetHead(ByVal URL As String) As HttpResponse
        Dim Response As HttpWebResponse = Send("HEAD", URL)
        If Response Is Nothing Then Return Nothing
        Using Response
            Return New HttpResponse(Response)
        End Using
    End Function

    ''' <summary>The body as text, whatever the status; Nothing when no answer came.</summary>
    Public Function QuickGetStr(ByVal URL As String) As String
        Dim Response As HttpWebResponse = Send("GET", URL)
        If Response Is Nothing Then Return Nothing
        Using Response
            Using Reader As New StreamReader(Response.GetResponseStream())
                Return Reader.ReadToEnd()
            End Using
        End Using
    End Function

    ''' <summary>Saves a 2xx body to the file, raising progress and rate while EnableEvents.</summary>
    Public Function Download(ByVal URL As String, ByVal Filename As String) As Boolean
        Dim Response As HttpWebResponse = Send("GET", URL)
        If Response Is Nothing Then Return False
        Using Response
            If LastStatus < 200 OrElse LastStatus > 299 Then
                LastErrorText = "Status " & LastStatus
                Return False
            End If
            Dim Total As Long = Response.ContentLength, Done As Long
            Dim Clock As Stopwatch = Stopwatch.StartNew()
            Dim Buffer(65535) As Byte
            Using Source As Stream = Response.GetResponseStream(), Target As New FileStream(Filename, FileMode.Create)
                Do
                    Dim Count As Integer = Source.Read(Buffer, 0, Buffer.Length)
                    If Count = 0 Then Exit Do
                    Target.Write(Buffer, 0, Count)
                    Done += Count
                    If EnableEvents Then
                        If Total > 0 Then RaiseEvent OnPercentDone(Me, New PercentDoneEventArgs(CInt(Done * 100 \ Total)))
                        RaiseEvent OnReceiveRate(Me, New DataRateEventArgs(CLng(Done / Math.Max(Clock.Elapsed.TotalSeconds, 0.001))))
                    End If
                Loop
            End Using
        End Using
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        RequestHeaders.Clear()
    End Sub
End Class
