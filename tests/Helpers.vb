Imports System.Net
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs test bodies on one thread with the Windows Forms context, as a program's UI thread (Mono's
''' context marshals to the thread that first made one).
''' </summary>
Public Module Gui

    Private ReadOnly Work As New Concurrent.BlockingCollection(Of Action)
    Private UI As Thread

    Public Sub Run(ByVal Body As Action)
        SyncLock Work
            If UI Is Nothing Then
                UI = New Thread(Sub()
                                    SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
                                    For Each Item As Action In Work.GetConsumingEnumerable()
                                        Item()
                                    Next
                                End Sub) With {.IsBackground = True}
                UI.SetApartmentState(ApartmentState.STA)
                UI.Start()
            End If
        End SyncLock
        Dim Failure As Exception = Nothing
        Using Done As New ManualResetEventSlim
            Work.Add(Sub()
                         Try
                             Body()
                         Catch ex As Exception
                             Failure = ex
                         Finally
                             Done.Set()
                         End Try
                     End Sub)
            Done.Wait()
        End Using
        If Failure IsNot Nothing Then Throw New Exception(Failure.Message, Failure)
    End Sub

    ''' <summary>Pumps messages until the condition holds; False after the timeout.</summary>
    Public Function WaitFor(ByVal Condition As Func(Of Boolean), Optional ByVal Seconds As Integer = 30) As Boolean
        Dim Deadline As DateTime = Now.AddSeconds(Seconds)
        Do Until Condition()
            If Now > Deadline Then Return False
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Return True
    End Function

    ''' <summary>Runs SQL on the test database as the server's superuser.</summary>
    Public Sub Sql(ByVal Command As String)
        Using p As Process = Process.Start(New ProcessStartInfo("su", "postgres -c ""psql -q -d obvotix -v ON_ERROR_STOP=1""") With {
            .UseShellExecute = False, .RedirectStandardInput = True})
            p.StandardInput.WriteLine(Command)
            p.StandardInput.Close()
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
        End Using
    End Sub

    Public Const MailFolder As String = "/tmp/obvotix-test-mail"

    ''' <summary>The newest mail in the pickup folder of the tests' App.config.</summary>
    Public Function LastMail() As String
        Return File.ReadAllText(Directory.GetFiles(MailFolder).OrderBy(Function(f) File.GetLastWriteTime(f)).Last)
    End Function

    Public Function NewFolder() As String
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "obvotix-test-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Folder)
        Return Folder
    End Function

    ''' <summary>Attaches a program's own private handler of ErrorHandler.BeforeEmailSend, as its Main does.</summary>
    Public Sub AttachMailHandler(ByVal MainModule As Type)
        Dim Handler As MethodInfo = MainModule.GetMethod("ErrorHandler_BeforeEmailSend", BindingFlags.NonPublic Or BindingFlags.Static)
        Dim Evt As EventInfo = GetType(OBVOTIX.CommonTools.ErrorHandler).GetEvent("BeforeEmailSend")
        Evt.AddEventHandler(Nothing, [Delegate].CreateDelegate(Evt.EventHandlerType, Handler))
    End Sub

End Module

''' <summary>
''' Answers the message boxes and drives the other modal dialogs that a test opens, so that none
''' waits for a click. Message texts are kept in Messages.
''' </summary>
Public Class Dialogs
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    Public Answer As Func(Of String, DialogResult) = Function(Text) DialogResult.No
    Public OnForm As Action(Of Form)
    Private ReadOnly Seen As New HashSet(Of Form)
    Private ReadOnly Poll As Timer

    Public Sub New()
        Poll = New Timer(AddressOf Check, Nothing, 200, 200)
    End Sub

    Public Function Shown(ByVal Part As String) As Boolean
        SyncLock Messages
            Return Messages.Any(Function(m) m.Contains(Part))
        End SyncLock
    End Function

    Private Sub Check(ByVal State As Object)
        Try
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
                If f.Modal AndAlso f.IsHandleCreated AndAlso f.Visible AndAlso Seen.Add(f) Then f.BeginInvoke(New Action(Sub() Drive(f)))
            Next
        Catch ex As InvalidOperationException
            ' The list of forms changed while it was read: the next poll reads it again.
        End Try
    End Sub

    Private Sub Drive(ByVal f As Form)
        Dim TextField As FieldInfo = f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If TextField IsNot Nothing Then
            Dim Text As String = CStr(TextField.GetValue(f))
            SyncLock Messages
                Messages.Add(Text)
            End SyncLock
            f.DialogResult = Answer(Text)
        ElseIf OnForm IsNot Nothing Then
            OnForm(f)
        End If
    End Sub

    ''' <summary>For an input box or preference dialog: the first text box gets the text, then OK.</summary>
    Public Shared Sub Enter(ByVal f As Form, ByVal Text As String)
        Dim Box As TextBox = All(f).OfType(Of TextBox).First
        Box.Text = Text
        All(f).OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
    End Sub

    Public Shared Function All(ByVal Parent As Control) As IEnumerable(Of Control)
        Return Parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(All(c)))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Poll.Dispose()
    End Sub
End Class

''' <summary>A local update site: the files of a folder over HTTP on 127.0.0.1, HEAD included,
''' with /redirect/NAME answering 302 to /NAME and /error answering 500.</summary>
Public Class SiteServer
    Implements IDisposable

    Public ReadOnly Root As String = NewFolder()
    Public ReadOnly Address As String
    Private ReadOnly Listener As New HttpListener

    Public Sub New()
        Dim Probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        Probe.Start()
        Address = "127.0.0.1:" & CType(Probe.LocalEndpoint, IPEndPoint).Port
        Probe.Stop()
        Listener.Prefixes.Add("http://" & Address & "/")
        Listener.Start()
        Dim Serving As New Thread(AddressOf Serve) With {.IsBackground = True}
        Serving.Start()
        ' The internet check goes through the default proxy: point it here.
        WebRequest.DefaultWebProxy = New WebProxy("http://" & Address)
    End Sub

    Public Sub Put(ByVal Name As String, ByVal Content As String)
        Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(Root, Name)))
        File.WriteAllText(Path.Combine(Root, Name), Content)
    End Sub

    Private Sub Serve()
        Do While Listener.IsListening
            Dim Context As HttpListenerContext
            Try
                Context = Listener.GetContext()
            Catch ex As Exception
                Return
            End Try
            Dim Name As String = Uri.UnescapeDataString(Context.Request.RawUrl).TrimStart("/"c)
            Dim Response As HttpListenerResponse = Context.Response
            Dim FilePath As String = Path.Combine(Root, Name)
            If Name.StartsWith("redirect/") Then
                Response.StatusCode = 302
                ' As servers send it, the path stays escaped.
                Response.AddHeader("Location", "http://" & Address & Context.Request.RawUrl.Substring(9))
            ElseIf Name = "error" Then
                Response.StatusCode = 500
            ElseIf File.Exists(FilePath) Then
                Dim Data() As Byte = File.ReadAllBytes(FilePath)
                Response.ContentLength64 = Data.Length
                If Context.Request.HttpMethod <> "HEAD" Then Response.OutputStream.Write(Data, 0, Data.Length)
            Else
                Response.StatusCode = 404
            End If
            Response.Close()
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Listener.Close()
        WebRequest.DefaultWebProxy = Nothing
    End Sub
End Class
