Imports Npgsql
Imports OBVOTIX.Connection

Namespace Global.OBVOTIX.EmployeeManagement

    ''' <summary>An employee's clock-ins and clock-outs, in the server's table timeclock.</summary>
    Public Class TimeClock

        ''' <summary>
        ''' Reads the user's newest row by clock_in and returns its id, or 0 when the user has no
        ''' rows, in which case ClockIn and ClockOut keep what the caller passed. ClockOut comes
        ''' back as Nothing for an open row, else as a boxed DateTime, so callers can tell an open
        ''' row from a closed one.
        ''' </summary>
        Private Shared Function LastRow(ByVal UserID As String, ByRef ClockIn As DateTime, ByRef ClockOut As Object) As Integer
            Using Command As NpgsqlCommand = Database.Current.CreateCommand( _
                "SELECT id, clock_in, clock_out FROM timeclock WHERE user_id = @user ORDER BY clock_in DESC LIMIT 1", "user", UserID), _
                Reader As NpgsqlDataReader = Command.ExecuteReader()
                If Not Reader.Read() Then Return 0
                ClockIn = Reader.GetDateTime(1)
                ' The IsDBNull test comes first because GetDateTime cannot read a NULL clock_out.
                ClockOut = If(Reader.IsDBNull(2), Nothing, CObj(Reader.GetDateTime(2)))
                Return Reader.GetInt32(0)
            End Using
        End Function

        ''' <summary>True with the clock-in time while clocked in; else False with the last clock-out time, or none.</summary>
        Public Shared Function IsClockedIn(ByVal UserID As String, ByRef ClockedTime As DateTime) As Boolean
            Dim ClockIn As DateTime, ClockOut As Object = Nothing
            ' Cleared first, so a user with no rows gets DateTime's default value along with
            ' False.
            ClockedTime = Nothing
            If LastRow(UserID, ClockIn, ClockOut) = 0 Then Return False
            If ClockOut Is Nothing Then
                ClockedTime = ClockIn
                Return True
            End If
            ClockedTime = CDate(ClockOut)
            Return False
        End Function

        ''' <summary>
        ''' Counts open rows that began before midnight today, so a row opened today gives False on
        ''' its own.
        ''' </summary>
        Public Shared Function HasPriorNonClockedOutDays(ByVal UserID As String) As Boolean
            Using Command As NpgsqlCommand = Database.Current.CreateCommand( _
                "SELECT count(*) FROM timeclock WHERE user_id = @user AND clock_out IS NULL AND clock_in < @today", "user", UserID, "today", Today)
                Return CLng(Command.ExecuteScalar()) > 0
            End Using
        End Function

        ''' <summary>
        ''' Each call inserts a new open row, stamped with the workstation's clock rather than the
        ''' server's.
        ''' </summary>
        Public Shared Sub ClockIn(ByVal UserID As String)
            Using Command As NpgsqlCommand = Database.Current.CreateCommand( _
                "INSERT INTO timeclock (user_id, clock_in) VALUES (@user, @now)", "user", UserID, "now", Now)
                Command.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>Records the clock-out; for a clock-in from an earlier day, the time the employee gives in frmClockOut.</summary>
        Public Shared Sub ClockOut(ByVal UserID As String)
            Dim ClockIn As DateTime, LastClockOut As Object = Nothing
            Dim ID As Integer = LastRow(UserID, ClockIn, LastClockOut)
            ' Nothing is written when the user has no rows or the newest row is already closed, so
            ' a repeated ClockOut call does nothing.
            If ID = 0 OrElse LastClockOut IsNot Nothing Then Return
            Dim ClockOutTime As DateTime = Now
            ' For example, a clock-in at 22:00 yesterday opens the dialog for the employee's own
            ' time, while a clock-in from earlier today is closed at Now.
            If ClockIn.Date < Today Then
                Using frm As New Global.OBVOTIX.TimeClock.frmClockOut(ClockIn)
                    frm.ShowDialog()
                    ClockOutTime = frm.ClockOutDateTime
                End Using
            End If
            ' Only the row found above is updated, identified by its id.
            Using Command As NpgsqlCommand = Database.Current.CreateCommand( _
                "UPDATE timeclock SET clock_out = @out WHERE id = @id", "out", ClockOutTime, "id", ID)
                Command.ExecuteNonQuery()
            End Using
        End Sub

    End Class

End Namespace
