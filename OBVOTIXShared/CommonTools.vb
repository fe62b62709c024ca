Imports System.Net.Mail

Namespace OBVOTIX.CommonTools

    Public Class EmailEventArgs
        Inherits EventArgs
        Public ReadOnly Email As MailMessage
        Public Sub New(ByVal Email As MailMessage)
            Me.Email = Email
        End Sub
    End Class

    ''' <summary>
    ''' Mails reports through the mail settings of the program's App.config (system.net/mailSettings).
    ''' BeforeEmailSend is raised first, so each program sets its own recipients.
    ''' </summary>
    Public Class ErrorHandler

        Public Shared Event BeforeEmailSend(ByVal sender As Object, ByVal e As EmailEventArgs)

        ''' <summary>Mails a report of the exception; Details, where given, follows it.</summary>
        Public Shared Sub Report(ByVal ex As Exception, ByVal Details As String)
            Send("Error report: " & ex.Message, String.Format("{0} {1} on {2} at {3}{4}{4}{5}{4}{6}", _
                Application.ProductName, Application.ProductVersion, Environment.MachineName, Now, vbCrLf, ex.ToString, Details))
        End Sub

        ''' <summary>Raises BeforeEmailSend, then sends.</summary>
        Public Shared Sub Send(ByVal Subject As String, ByVal Body As String)
            Using Client As New SmtpClient(), Email As New MailMessage()
                Email.Subject = Subject
                Email.Body = Body
                RaiseEvent BeforeEmailSend(Nothing, New EmailEventArgs(Email))
                ' Mono's SmtpClient reads the host from the settings but not the pickup folder.
                Dim Settings As Net.Configuration.SmtpSection = CType(Configuration.ConfigurationManager.GetSection("system.net/mailSettings/smtp"), Net.Configuration.SmtpSection)
                If Settings IsNot Nothing AndAlso Settings.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory Then
                    Client.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory
                    Client.PickupDirectoryLocation = Settings.SpecifiedPickupDirectory.PickupDirectoryLocation
                    IO.Directory.CreateDirectory(Client.PickupDirectoryLocation)
                End If
                Client.Send(Email)
            End Using
        End Sub

    End Class

End Namespace
