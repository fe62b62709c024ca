Imports OBVOTIX.Connection
Imports System.Windows.Forms
Imports System.Threading

Friend Module Main

    ''' <summary>
    ''' Named per product and held from startup until ShutDown releases it, so a second updater for
    ''' the same product exits at once.
    ''' </summary>
    Private ApplicationMutex As Mutex
    Public Sub HandleException(ByVal ex As Exception)
        ErrorHandler.Report(ex, Nothing)
    End Sub
    ''' <summary>
    ''' Reached from Main's Finally and from the AppDomain handler; it unhooks the three handlers
    ''' added in Main before releasing the mutex and exiting.
    ''' </summary>
    Private Sub ShutDown()
        RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf AppDomain_CurrentDomain_UnhandledException
        RemoveHandler Application.ThreadException, AddressOf Application_ThreadException
        RemoveHandler ErrorHandler.BeforeEmailSend, AddressOf ErrorHandler_BeforeEmailSend
        ApplicationMutex.ReleaseMutex()
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Wraps a non-Exception or missing payload in a new Exception so HandleException receives an
    ''' Exception in every case.
    ''' </summary>
    Private Sub AppDomain_CurrentDomain_UnhandledException( _
        ByVal sender As Object, _
        ByVal e As System.UnhandledExceptionEventArgs)
        Dim ErrorObject As Exception
        If Not e.ExceptionObject Is Nothing Then
            If TypeOf e.ExceptionObject Is Exception Then
                ErrorObject = DirectCast(e.ExceptionObject, Exception)
            Else
                ErrorObject = New Exception("AppDomain.CurrentDomain.UnhandledException: " & e.ExceptionObject.ToString)
            End If
        Else
            ErrorObject = New Exception("AppDomain.CurrentDomain.UnhandledException: An error occurred, but no ExceptionObject was given.")
        End If
        HandleException(ErrorObject)
        ShutDown()
    End Sub

    Private Sub Application_ThreadException( _
        ByVal sender As Object, ByVal e As Threading.ThreadExceptionEventArgs)
        HandleException(e.Exception)
        ' Application.Run returns, and Main's Finally shuts down.
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Clearing first leaves the fixed reporting list as the only recipient of each error report.
    ''' </summary>
    Private Sub ErrorHandler_BeforeEmailSend( _
        ByVal sender As Object, _
        ByVal e As EmailEventArgs)
        ' Set the email address of the OBVOTIX Error Reporting mailing list
        e.Email.To.Clear()
        e.Email.To.Add( _
            New System.Net.Mail.MailAddress("errorreports@mailhost.example"))
    End Sub

    ''' <summary>
    ''' Order matters: arguments and globals come first because the mutex name needs AppProductName,
    ''' then the single-instance check, then the handlers and the status form.
    ''' </summary>
    <STAThread()> Public Sub Main()

        Try
            ParseCommandLineArguments()
            LoadGlobalVariables()
        Catch ex As ParseException
            MsgBox(ex.Message() & vbNewLine & vbNewLine & _
                   "Aborting...", MsgBoxStyle.Critical, _
                   My.Application.Info.ProductName)
            ' Leaves before the mutex exists, so ShutDown, which releases it, must not run here.
            Exit Sub
        End Try

        ApplicationMutex = New Mutex(False, Updater.GetUpdaterMutexName(AppProductName))
        ' TimeSpan.Zero tests ownership without waiting; failure means another instance holds this
        ' product's mutex.
        If Not ApplicationMutex.WaitOne(TimeSpan.Zero, False) Then
            MsgBox("Only one instance of this application may run at a time.", , "Multiple Instances")
            Application.Exit()
            Exit Sub
        End If


        Try
            AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf AppDomain_CurrentDomain_UnhandledException
            AddHandler Application.ThreadException, AddressOf Application_ThreadException
            AddHandler ErrorHandler.BeforeEmailSend, AddressOf ErrorHandler_BeforeEmailSend

            Application.EnableVisualStyles()
            Application.Run(New frmStatus)
        Catch ex As Exception
            HandleException(ex)
        Finally
            ' Runs whether the form closes normally or Run throws, so the mutex is released and
            ' the handlers removed on both paths.
            ShutDown()
        End Try


    End Sub


End Module
