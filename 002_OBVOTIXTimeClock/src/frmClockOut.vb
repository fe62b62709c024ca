''' <summary>
''' Dialog that asks for a clock-out time later than the clock-in time given to the constructor. The
''' constructor stores that time, formats it into the message label and sets the picker to it.
''' ValueChanged enables OK only for a later time, and FormClosing refuses to close for any other
''' time. The caller then reads ClockOutDateTime.
''' </summary>
Public Class frmClockOut

    Private ClockInDateTime As Date

    Public Property ClockOutDateTime() As Date
        Get
            Return dtpClockOut.Value
        End Get
        Set(ByVal Value As Date)
            dtpClockOut.Value = Value
        End Set
    End Property


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub dtpClockOut_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpClockOut.ValueChanged
        ' The test is strictly greater, so a time equal to clock-in keeps OK disabled, matching
        ' the <= check in FormClosing.
        btnOK.Enabled = dtpClockOut.Value > ClockInDateTime
    End Sub

    Private Sub frmClockOut_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' This runs whatever the close reason, so even the title-bar close is refused until a
        ' later time is picked.
        If Me.dtpClockOut.Value <= ClockInDateTime Then
            MsgBox("You cannot clock out before you clocked in.", MsgBoxStyle.Exclamation, "Invalid Time")
            e.Cancel = True
        End If
    End Sub

    Private Sub frmClockOut_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Beep()
    End Sub

    Public Sub New(ByVal ClockInDateTime As Date)
        MyBase.New()
        InitializeComponent()
        Me.ClockInDateTime = ClockInDateTime
        ' The designer text of lblMessage is the format string, and any {0} placeholder in it
        ' receives the clock-in time.
        Me.lblMessage.Text = String.Format(Me.lblMessage.Text, ClockInDateTime)
        dtpClockOut.Value = ClockInDateTime
    End Sub

End Class
