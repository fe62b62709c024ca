' Sets up process-wide error reporting, runs the main form, then removes the handlers and exits.
' Main attaches handlers for AppDomain unhandled exceptions, Windows Forms thread exceptions and
' the error handler's pre-send email event, then runs the form. Every error path goes through
' HandleException to ErrorHandler.Report and then calls ShutDown.
Imports OBVOTIX.CommonTools

Module Main

    Private Sub AppDomain_CurrentDomain_UnhandledException( _
    ByVal sender As Object, _
    ByVal e As UnhandledExceptionEventArgs)
        Dim ErrorObject As Exception ' In .NET 1.1 UnhandledExceptionEventArgs just has an object in a .ExceptionObject property
        ' ExceptionObject is typed Object and may be Nothing or a non-Exception, so each case is
        ' wrapped to give HandleException a real Exception.
        If Not e.ExceptionObject Is Nothing Then
            If TypeOf (e.ExceptionObject) Is Exception Then
                ErrorObject = DirectCast(e.ExceptionObject, Exception)
            Else
                ErrorObject = New Exception( _
                "AppDomain.CurrentDomain.UnhandledException: " & _
                e.ExceptionObject.ToString)
            End If
        Else
            ErrorObject = New Exception( _
            "AppDomain.CurrentDomain.UnhandledException: " & _
            "An error occurred, but no ExceptionObject was given.")
        End If
        HandleException(ErrorObject)
        ShutDown()
    End Sub

    Private Sub Application_ThreadException( _
    ByVal sender As System.Object, _
    ByVal e As System.Threading.ThreadExceptionEventArgs)
        HandleException(e.Exception)
        ShutDown()
    End Sub

    Public Sub HandleException(ByVal ex As Exception)
        ErrorHandler.Report(ex, Nothing)
    End Sub

    Private Sub ErrorHandler_BeforeEmailSend( _
    ByVal sender As Object, _
    ByVal e As EmailEventArgs)
        ' Clearing first makes the single added address the only recipient of each report email.
        e.Email.To.Clear()
        e.Email.To.Add(New System.Net.Mail.MailAddress("developer@support.example"))
    End Sub

    Private Sub ShutDown()
        ' Once removed, these handlers no longer receive errors raised while the application
        ' exits.
        RemoveHandler AppDomain.CurrentDomain.UnhandledException, AddressOf AppDomain_CurrentDomain_UnhandledException
        RemoveHandler Application.ThreadException, AddressOf Application_ThreadException
        RemoveHandler ErrorHandler.BeforeEmailSend, AddressOf ErrorHandler_BeforeEmailSend
        Application.Exit()
    End Sub
''' <summary>
''' The main entry point for the application.
''' </summary>
<STAThread()> _
Public Sub Main()
        Try
            ' Handlers are attached before any form is created, so exceptions from startup onward
            ' are reported.
            AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf AppDomain_CurrentDomain_UnhandledException
            AddHandler Application.ThreadException, AddressOf Application_ThreadException
            'set the error handle to use 
            AddHandler ErrorHandler.BeforeEmailSend, AddressOf ErrorHandler_BeforeEmailSend

            Application.EnableVisualStyles()

            ' Using disposes the form once Application.Run returns.
            Using frmCyneNia1 As New frmCyneNia()

                Application.Run(frmCyneNia1)

            End Using


        Catch ex As Exception
            HandleException(ex)

        Finally

            ' Finally runs ShutDown after both a normal close and a caught exception.
            ShutDown()

        End Try

    End Sub

End Module
