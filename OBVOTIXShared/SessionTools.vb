Imports OBVOTIX.Connection
Imports OBVOTIX.SharedModules

Namespace OBVOTIX.SessionTools

    ''' <summary>
    ''' Carries the trimmed, upper-case user ID from the sign-on box. The password is not included
    ''' and stays in the control's Password property.
    ''' </summary>
    Public Class LoginEventArgs
        Inherits EventArgs
        Public ReadOnly UserID As String
        Public Sub New(ByVal UserID As String)
            Me.UserID = UserID
        End Sub
    End Class

    ''' <summary>The sign-on control: user ID, password and a button that raises Login.</summary>
    Public Class OBVOTIXLogin
        Inherits UserControl

        Public Event Login(ByVal sender As Object, ByVal e As LoginEventArgs)

        ''' <summary>
        ''' A session slot for the form that hosts the control. None of the control's own code reads
        ''' or sets it.
        ''' </summary>
        Public Property Database As Database
        ''' <summary>
        ''' CharacterCasing.Upper turns typed letters to capitals, so UserID is always upper case.
        ''' </summary>
        Private ReadOnly txtUserID As New TextBox With {.Name = "txtUserID", .Location = New Drawing.Point(12, 28), .Width = 200, .CharacterCasing = CharacterCasing.Upper}
        Private ReadOnly txtPassword As New TextBox With {.Name = "txtPassword", .Location = New Drawing.Point(12, 76), .Width = 200, .UseSystemPasswordChar = True}
        Private WithEvents btnSignOn As New Button With {.Name = "btnSignOn", .Text = "Sign On", .Location = New Drawing.Point(12, 110), .Width = 200}

        Public Sub New()
            Controls.Add(New Label With {.Text = "User ID:", .Location = New Drawing.Point(12, 10), .AutoSize = True})
            Controls.Add(New Label With {.Text = "Password:", .Location = New Drawing.Point(12, 58), .AutoSize = True})
            Controls.AddRange(New Control() {txtUserID, txtPassword, btnSignOn})
        End Sub

        Public ReadOnly Property UserID As String
            Get
                Return txtUserID.Text.Trim
            End Get
        End Property

        ''' <summary>
        ''' Returned untrimmed, unlike UserID, since spaces may be part of a password.
        ''' </summary>
        Public ReadOnly Property Password As String
            Get
                Return txtPassword.Text
            End Get
        End Property

        ''' <summary>
        ''' The getter reports the user ID box, while the setter limits both boxes to the same
        ''' length.
        ''' </summary>
        Public Property MaxLength As Integer
            Get
                Return txtUserID.MaxLength
            End Get
            Set(ByVal Value As Integer)
                txtUserID.MaxLength = Value
                txtPassword.MaxLength = Value
            End Set
        End Property

        Public Sub Clear()
            txtUserID.Clear()
            txtPassword.Clear()
        End Sub

        ''' <summary>Whether this workstation can run the program: a screen of 800 x 600 at least.</summary>
        Public Function MeetsRequirements(ByVal CheckScreen As Boolean, ByVal ShowMessage As Boolean) As Boolean
            Dim Area As Drawing.Rectangle = Screen.PrimaryScreen.Bounds
            ' With CheckScreen False the screen is not tested at all. Otherwise the primary screen
            ' must reach both limits: 1024 x 768 passes, 800 x 480 fails.
            If Not CheckScreen OrElse (Area.Width >= 800 AndAlso Area.Height >= 600) Then Return True
            If ShowMessage Then MsgBox("This program needs a screen of 800 x 600 or more.", MsgBoxStyle.Critical, "Requirements")
            Return False
        End Function

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            ' Focus given to the control itself is passed on to the user ID box, so typing can
            ' begin at once.
            txtUserID.Focus()
        End Sub

        Private Sub btnSignOn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSignOn.Click
            ' An empty user ID raises nothing and puts the cursor back in the box.
            If UserID = String.Empty Then
                txtUserID.Focus()
                Return
            End If
            ' Handlers run before the next line, so they must read Password during the event,
            ' because the box is cleared once they return.
            RaiseEvent Login(Me, New LoginEventArgs(UserID))
            txtPassword.Clear()
        End Sub

    End Class

    ''' <summary>Shows the signed-on session and raises TimeOut after the inactivity time (a GAL setting, in minutes).</summary>
    Public Class OBVOTIXSessionInfo
        Inherits UserControl

        Public Event TimeOut(ByVal sender As Object, ByVal e As EventArgs)

        Private ReadOnly lblSession As New Label With {.Name = "lblSession", .Dock = DockStyle.Fill}
        ''' <summary>
        ''' Ticks once a second but only while a session is set. The Database setter turns it on and
        ''' off.
        ''' </summary>
        Private WithEvents tmrInactivity As New Timer With {.Interval = 1000}
        Private m_Database As Database

        Public Sub New()
            Controls.Add(lblSession)
        End Sub

        Public Shared ReadOnly Property InactivityMinutes As Double
            Get
                ' Re-read from the settings at each tick, so a change takes effect without
                ' restarting. Val keeps the leading number, so "15.5" gives 15.5, and text with no
                ' number gives 0, which times out at the first tick.
                Return Val(GetGALSetting("OBVOTIX", "Session", "InactivityMinutes", "30"))
            End Get
        End Property

        Public Property Database As Database
            Get
                Return m_Database
            End Get
            Set(ByVal Value As Database)
                m_Database = Value
                ' The timer runs only while a session is set, so clearing Database stops the
                ' timeout.
                tmrInactivity.Enabled = Value IsNot Nothing
                If Value Is Nothing Then
                    lblSession.Text = String.Empty
                Else
                    ' The profile is read when the session is set, and the sign-on time shown is
                    ' the moment of that assignment.
                    Dim Profile As Dictionary(Of String, String) = Database.ReadProfile()
                    lblSession.Text = String.Format("User:  {1}{0}Workstation:  {2}{0}Server:  {3}:{4}/{5}{0}Signed on:  {6:g}", _
                        vbCrLf, Value.UserID, Value.WorkstationID, Profile("Server"), Profile("Port"), Profile("Database"), Now)
                End If
            End Set
        End Property

        Private Sub tmrInactivity_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrInactivity.Tick
            ' For example, with a last action at 10:00 and 30 minutes allowed, the tick at or just
            ' after 10:30 raises TimeOut.
            If Now.Subtract(LastAction.TimeOfLastAction).TotalMinutes >= InactivityMinutes Then
                ' The timer is stopped before raising, so ticks that arrive while handlers run,
                ' for example during a dialog, cannot raise TimeOut again.
                tmrInactivity.Enabled = False
                RaiseEvent TimeOut(Me, EventArgs.Empty)
                ' Still signed on (a modal dialog kept the form from closing): raised again at the next tick.
                tmrInactivity.Enabled = m_Database IsNot Nothing
            End If
        End Sub

    End Class

End Namespace
