' Runs a time clock window. The log control signs a user in. That opens a Database into the AS400
' field, hands it to SessionInfo, propagates the system tables and swaps the login panel for the
' time clock group box. The clock button reads its own caption to decide whether to clock in or
' out, then UpdateClockStatus queries the clock again and resets that caption. Signing off closes
' and clears AS400 and restores the login panel. Closing the form, a session timeout and an
' invalid configuration check all go through the sign-off handler.
Imports OBVOTIX.SharedModules
Imports OBVOTIX.SessionTools
Imports OBVOTIX.EmployeeManagement
Imports OBVOTIX.Technical
Imports OBVOTIX.Connection

Public Class frmCyneNia

    ''' <summary>
    ''' Connection for the signed-in user. It is Nothing after a failed login and after sign-off,
    ''' and the server settings handler borrows it only briefly.
    ''' </summary>
    Private AS400 As Database
    ''' <summary>
    ''' Set when the server connection is changed, so the next successful login runs a full table
    ''' propagation instead of the passive check. It is cleared once that propagation has run.
    ''' </summary>
    Private ForcePropagate As Boolean
    ''' <summary>
    ''' Set only by the session timeout. It lets the open-window checks in sign-off and FormClosing
    ''' be skipped, so an idle shutdown is not blocked.
    ''' </summary>
    Private InactivityShutdown As Boolean

    ''' <summary>
    ''' These captions also hold state: cmdClockIn_Click compares the button text against them to
    ''' pick the action, so editing one string changes both the display and the behavior.
    ''' </summary>
    Private Const ClockInCaption As String = "Clock In"
    Private Const ClockOutCaption As String = "Clock Out"

#Region " Form Functions "

    Private Sub UpdateStatus(ByVal NewStatus As String)
        lblSts.Text = NewStatus
        ' Refresh forces an immediate repaint, so progress messages appear during the blocking
        ' login work on the UI thread.
        lblSts.Refresh()
    End Sub

    ''' <summary>
    ''' Asks the time clock whether the user is clocked in, which also fills ClockedTime by
    ''' reference. It then sets the button caption to the opposite action.
    ''' </summary>
    Private Sub UpdateClockStatus(Optional ByVal ShowClockOutMessage As Boolean = False)

        Dim IsClockedIn As Boolean
        Dim ClockedTime As DateTime
        Dim ClockAction As String

        'Determine clock info.
        IsClockedIn = EmployeeManagement.TimeClock.IsClockedIn(AS400.UserID, ClockedTime)
        If IsClockedIn Then
            ClockAction = "IN"
            cmdClockIn.Text = ClockOutCaption
        Else
            ClockAction = "OUT"
            cmdClockIn.Text = ClockInCaption
        End If

        'Update the clock status label.
        lblClockStatus.Text = String.Empty
        lblClockStatus.Visible = True
        ' Comparing a DateTime to Nothing tests for its default value, so this branch runs when no
        ' punch time came back. Otherwise the same ClockedTime is formatted twice, first as a time
        ' and then as a date, so a 17:05 punch reads as 5:05 PM.
        If ClockedTime = Nothing Then
            lblClockStatus.Text = "You are not clocked in."
        Else
            lblClockStatus.Text = String.Format("You clocked {0} at {1:h:mm tt} on {1:M/d/yyyy}.", ClockAction, ClockedTime)
            ' Only the login passes True, so the reminder about earlier unclosed days appears once
            ' per sign-on and not after each punch.
            If ShowClockOutMessage Then
                If EmployeeManagement.TimeClock.HasPriorNonClockedOutDays(AS400.UserID) Then
                    MsgBox("You clocked in on a previous day and did not clock out." & Chr(13) & Chr(10) & "Please see a supervisor to set your clock out time.", MsgBoxStyle.Information, "Notification")
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Paired with EndMenuOption around the Technical menu actions that open editors or run
    ''' propagation.
    ''' </summary>
    Private Sub StartMenuOption()
        MyBase.Cursor = Cursors.WaitCursor
        LastAction.SaveTimeOfLastAction()
    End Sub

    Private Sub EndMenuOption()
        MyBase.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Applies the signed-in menu state. Sign-off sets three of these items back the other way, so
    ''' keep both places in step.
    ''' </summary>
    Private Sub SecureMenus()
        mnuAppTechnical.Enabled = True
        mnuAppTechnicalOtherServerSettings.Enabled = False
        mnuAppTechnicalOtherCAESettings.Enabled = True
        mnuAppTechnicalPropagateTables.Enabled = True
    End Sub

#End Region

#Region " File Menu "

    ''' <summary>
    ''' The log control is enabled only while signed off, so its Enabled flag serves as the
    ''' signed-in test here and in FormClosed.
    ''' </summary>
    Private Sub mnuAppFile_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAppFile.DropDownOpening

        ' Enable sign off only if NOT currently signed off
        mnuAppFileSignOff.Enabled = Not log.Enabled

    End Sub

    Private Sub mnuAppFileSignOff_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAppFileSignOff.Click

        ' Refuses sign-off while this process has other windows open, unless it is running in the
        ' IDE or during an inactivity shutdown. The same test guards closing the form.
        If Not InIDE() AndAlso Not InactivityShutdown AndAlso GetProcessCount(MyBase.Handle) > 1 Then
            MsgBox("You must close active transaction or report windows before signoff.", MsgBoxStyle.OkOnly, "PC/JIMS")
            Exit Sub
        End If

        ' Closes the connection before releasing it and detaching it from SessionInfo, which
        ' leaves AS400 as Nothing for the signed-off state.
        AS400.Close()
        AS400 = Nothing
        SessionInfo.Database = Nothing

        SessionInfo.Visible = False
        lblClockStatus.Visible = False
        fraTimeClock.Visible = False
        fraTimeClock.Enabled = False

        log.Clear()
        log.Visible = True
        log.Enabled = True

        ' Server settings are available only while signed off, because that handler replaces AS400
        ' with a fresh Database and then sets it to Nothing.
        mnuAppTechnicalOtherServerSettings.Enabled = True
        mnuAppTechnicalOtherCAESettings.Enabled = False
        mnuAppTechnicalPropagateTables.Enabled = False

        lblSts.Visible = True
        UpdateStatus("")

        log.Focus()

    End Sub

    Private Sub mnuAppFileExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAppFileExit.Click
        Me.Close()
    End Sub

#End Region

#Region " Technical Menu (Other) "

    Private Sub mnuAppTechnicalOtherServerSettings_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAppTechnicalOtherServerSettings.Click
        ' A temporary Database is used only to edit connection settings. A confirmed change sets
        ' ForcePropagate for the next login.
        AS400 = New Database(True)
        If AS400.ChangeConnection() Then
            ForcePropagate = True
        End If
        AS400 = Nothing
    End Sub

    Private Sub mnuAppTechnicalOtherCAESettings_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAppTechnicalOtherCAESettings.Click
        MyBase.Cursor = Cursors.WaitCursor
        ' Only an Invalid result forces sign-off; any other result leaves the session open with no
        ' message.
        Dim ValidationResult As Database.CAEValidationResult = AS400.IsApprovedConfiguration()
        MyBase.Cursor = Cursors.Default
        If ValidationResult = Database.CAEValidationResult.Invalid Then
            MsgBox("The system will now log you off.  Please contact Harbor Systems for assistance with CAE configuration.", MsgBoxStyle.Exclamation, "Error")
            ' Calls the sign-off handler directly, so its open-window check can still refuse the
            ' sign-off.
            mnuAppFileSignOff_Click(mnuAppFileSignOff, EventArgs.Empty)
        End If
    End Sub

    Private Sub mnuAppTechnicalOtherUpdaterSettings_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAppTechnicalOtherUpdaterSettings.Click
        StartMenuOption()
        Updater.ChangeSettings()
        EndMenuOption()
    End Sub

    Private Sub mnuAppTechnicalOtherHTMLPrefs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAppTechnicalOtherHTMLPrefs.Click
        StartMenuOption()
        HTMLReportPref.Edit()
        EndMenuOption()
    End Sub

    Private Sub mnuAppTechnicalOtherGridSettings_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAppTechnicalOtherGridSettings.Click
        StartMenuOption()
        GridColors.Edit()
        EndMenuOption()
    End Sub

    Private Sub mnuAppTechnicalPropagateTables_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAppTechnicalPropagateTables.Click
        StartMenuOption()
        ' Propagates for the current workstation ID. The confirmation appears only after the
        ' cursor has been restored.
        Tables.PropagateTables(AS400.WorkstationID)
        EndMenuOption()
        MsgBox("System tables propagated.", MsgBoxStyle.Information)
    End Sub

#End Region

#Region " Help Menu "

    Private Sub mnuAppHelpAbout_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAppHelpAbout.Click
        My.Forms.frmAbout.ShowDialog()
    End Sub

    Private Sub mnuAppHelpUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAppHelpUpdate.Click
        Updater.Update(Nothing, Nothing, Nothing, True, False, False, False)
    End Sub

#End Region

#Region " Session Info Object Events "

    Private Sub SessionInfo_TimeOut(ByVal sender As Object, ByVal e As EventArgs) Handles SessionInfo.TimeOut
        ' The flag must be set before Close, so FormClosing skips its open-window check and
        ' FormClosed then signs off.
        InactivityShutdown = True
        MyBase.Close()
    End Sub

#End Region

#Region " Login Object Events "

    Private Sub log_Login(ByVal sender As Object, ByVal e As LoginEventArgs) Handles log.Login
        MyBase.Cursor = Cursors.WaitCursor

        UpdateStatus("Connecting to server...")
        AS400 = New Database(True)
        ' On failure the field is reset to Nothing, focus returns to the login control, and the
        ' window stays in its signed-off layout.
        If AS400.Open(log.UserID, log.Password, False) Then
            SessionInfo.Database = AS400
            LastAction.SaveTimeOfLastAction()

            UpdateStatus("Instantiating files...")

            SecureMenus()
            mnuAppTechnical.Visible = True

            UpdateStatus("Retrieving system information...")

            ' After a server change the propagation is always full. Otherwise an empty county name
            ' means the tables were never filled and triggers a full run, while a filled one
            ' refreshes only the special tables.
            If ForcePropagate Then
                'Populate System table.
                UpdateStatus("Propagating system tables (active)...")
                Tables.PropagateTables(AS400.WorkstationID)
                ForcePropagate = False
            Else
                'Check that the system file is populated.  This will be valid until the table is populated (the current installation only.)
                UpdateStatus("Verifying table propagation status...")
                If String.IsNullOrEmpty(ARYSFT.CountyName.Trim) Then
                    UpdateStatus("Propagating system tables (passive)...")
                    Tables.PropagateTables(AS400.WorkstationID)
                Else
                    UpdateStatus("Propagating system table (passive)...")
                    Tables.PropagateSpecialTables(AS400.WorkstationID)
                End If
            End If

            ' Make all component visible for signed on user
            lblSts.Visible = False
            SessionInfo.Visible = True
            log.Enabled = False
            log.Visible = False

            ' Setup time clock group box
            fraTimeClock.SetBounds(log.Left, log.Top, log.Width, log.Height)
            fraTimeClock.Enabled = True
            fraTimeClock.Visible = True
            UpdateClockStatus(ShowClockOutMessage:=True)

            ' Update and refresh splash text
            UpdateStatus(String.Empty)
            cmdClockIn.Focus()

        Else
            AS400 = Nothing
            log.Focus()
        End If

        MyBase.Cursor = Cursors.Default
    End Sub

#End Region

    Private Sub cmdClockIn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClockIn.Click

        MyBase.Cursor = Cursors.WaitCursor

        ' Dispatches on the caption set by UpdateClockStatus. Any other text skips the punch and
        ' only refreshes the status.
        Select Case cmdClockIn.Text
            Case ClockInCaption
                EmployeeManagement.TimeClock.ClockIn(AS400.UserID)
            Case ClockOutCaption
                EmployeeManagement.TimeClock.ClockOut(AS400.UserID)
        End Select

        ' Reading the status again after the punch flips the caption, so the next click performs
        ' the opposite action.
        UpdateClockStatus(ShowClockOutMessage:=False)

        MyBase.Cursor = Cursors.Default

    End Sub

    Private Sub frmCyneNia_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown

        ' Requirement check
        If Not log.MeetsRequirements(True, True) Then
            ' If the login control reports unmet requirements, the form closes before it can be
            ' used.
            MyBase.Close()
            Return
        End If

        ScreenPos.CheckScreenPos(Me, False, False, True, False)

    End Sub

    Private Sub frmCyneNia_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ' Setup title bar
        MyBase.Text = String.Format("{0} {1} - {2}", App.App.Title, App.App.InstalledVersionString, MyBase.Text)

    End Sub

    Private Sub frmCyneNia_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing

        If Not InIDE() AndAlso Not InactivityShutdown AndAlso GetProcessCount(MyBase.Handle) > 1 Then
            ' Setting e.Cancel keeps the form open. The inactivity flag bypasses this check, so a
            ' timeout close is not cancelled here.
            e.Cancel = True
            MsgBox("You must close active transaction or report windows before exit.", MsgBoxStyle.OkOnly, "PC/JIMS")
            Exit Sub
        End If

    End Sub

    Private Sub frmCyneNia_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed

        ' The window position is saved first. Sign-off then runs only if a user is still signed
        ' in, which is when the login control is disabled.
        ScreenPos.SaveScreenPos(Me)

        ' Sign off if is a current session
        If Not log.Enabled Then mnuAppFileSignOff_Click(mnuAppFileSignOff, EventArgs.Empty)

    End Sub

End Class
