Imports System.Net

Namespace OBVOTIX.Shared

    Public Class GALException
        Inherits Exception
        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub
    End Class

    Public Class StatusChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Status As String
        Public Sub New(ByVal Status As String)
            Me.Status = Status
        End Sub
    End Class

End Namespace

Namespace OBVOTIX.Shared.Net

    Public Module Internet

        ''' <summary>True when an HTTP request to the host gets any answer (through the default proxy).</summary>
        Public Function IsInternetAccessible(ByVal Host As String) As Boolean
            Dim Request As HttpWebRequest = DirectCast(WebRequest.Create("http://" & Host & "/"), HttpWebRequest)
            Request.Method = "HEAD"
            Request.Timeout = 10000
            Try
                Request.GetResponse().Close()
                Return True
            Catch ex As WebException When ex.Response IsNot Nothing
                ex.Response.Close()
                Return True
            Catch ex As WebException
                Return False
            End Try
        End Function

    End Module

    ''' <summary>Hands mail and web addresses to the desktop's shell.</summary>
    Public Class Contact

        Public Const SupportEMail As String = "support@vendor-support.example"

        Public Shared Sub SendEMail()
            GotoWeb("mailto:" & SupportEMail)
        End Sub

        Public Shared Sub GotoWeb(ByVal URL As String)
            If Environment.OSVersion.Platform = PlatformID.Unix Then
                ' Off Windows the desktop's opener is xdg-open; Mono's shell execute does not reach it.
                Process.Start(New ProcessStartInfo("xdg-open", """" & URL & """") With {.UseShellExecute = False})
            Else
                Process.Start(New ProcessStartInfo(URL) With {.UseShellExecute = True})
            End If
        End Sub

    End Class

End Namespace
