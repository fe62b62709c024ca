Imports OBVOTIX.TimeClock
Imports OBVOTIX.Connection.AS400
Imports OBVOTIX.Technical
Imports OBVOTIX.SharedModules

''' <summary>The Time Clock's main window against the test database that .ci/run makes with stubs/timeclock-db.sh.</summary>
Public Class TimeClockTests
    Implements IDisposable

    ''' <summary>
    ''' Product is the registry application name under GALRoot for the Time Clock. The constructor
    ''' deletes this key, and the tests write to it and read it back for the version and the window
    ''' position.
    ''' </summary>
    Private Const Product As String = "OBVOTIX Time Clock"
    ''' <summary>
    ''' A new Dialogs is made for each test instance. Tests set OnForm to drive a modal form and
    ''' check Shown or Messages for the texts that appeared. Dispose disposes it.
    ''' </summary>
    Private ReadOnly Dialogs As New Dialogs
    ''' <summary>
    ''' ProfileFile is Connection.ini in the CAE profile folder. The constructor and Dispose delete
    ''' it, so each test starts with no profile unless it writes one itself, as
    ''' AnUnapprovedConnectionProfileSignsOff does.
    ''' </summary>
    Private ReadOnly ProfileFile As String = Path.Combine(Information.CAEProfilePath, "Connection.ini")

    ''' <summary>
    ''' xUnit builds a new instance for each Fact, so this reset runs before every test. It clears
    ''' every punch, removes the locally stored tables and the profile, and removes the saved
    ''' settings under both the product key and the shared OBVOTIX key.
    ''' </summary>
    Public Sub New()
        Sql("DELETE FROM timeclock")
        ' With the local store gone, the first sign-on finds no tables and writes them from the
        ' server. SignsOnOnlyWithTheServersPassword checks this through Stored.
        If Directory.Exists(Tables.LocalStorePath) Then Directory.Delete(Tables.LocalStorePath, True)
        File.Delete(ProfileFile)
        ' Passing False makes DeleteSubKeyTree skip a key that does not exist instead of throwing.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(GALRoot & Product, False)
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(GALRoot & "OBVOTIX", False)
        ' The last action is recorded as now at the start of every test.
        ' InactivitySignsOffAndClosesOnceADialogIsClosed then lowers the inactivity limit on top
        ' of that.
        LastAction.SaveTimeOfLastAction()
    End Sub

    ''' <summary>Opens the main window as Main does and runs the test's steps on it.</summary>
    Private Sub WithForm(ByVal Steps As Action(Of frmCyneNia))
        ' Gui.Run is given the whole body, so the form is created, shown and driven inside that
        ' one call. DoEvents lets the messages queued by Show be handled before the steps read
        ' controls.
        Gui.Run(Sub()
                    Using frm As New frmCyneNia
                        frm.Show()
                        Application.DoEvents()
                        Steps(frm)
                        ' A step such as File Exit may already have disposed the form. Close is
                        ' called only when it is still alive, and Using then disposes it in either
                        ' case.
                        If Not frm.IsDisposed Then frm.Close()
                    End Using
                End Sub)
    End Sub

    ''' <summary>
    ''' Sign-on goes through the log panel's controls, looked up by name, and clicks its button as a
    ''' user would. Renaming txtUserID, txtPassword or btnSignOn breaks every test that signs on.
    ''' </summary>
    Private Shared Sub SignOn(ByVal frm As frmCyneNia, ByVal UserID As String, ByVal Password As String)
        frm.log.Controls("txtUserID").Text = UserID
        frm.log.Controls("txtPassword").Text = Password
        CType(frm.log.Controls("btnSignOn"), Button).PerformClick()
    End Sub

    ''' <summary>
    ''' A table counts as stored when a file named after it with .txt exists in LocalStorePath.
    ''' </summary>
    Private Shared Function Stored(ByVal Table As String) As Boolean
        Return File.Exists(Path.Combine(Tables.LocalStorePath, Table & ".txt"))
    End Function

    <Fact>
    Public Sub StartsWhereItWasWithTheInstalledVersionInTheTitle()
        ' The version and screen position are saved before the form opens. The asserts expect the
        ' title "PC/JIMS " + "1.0.7" + " - Time Clock" and the window at (123, 45).
        SaveGALSetting(Product, "", "VersionString.NET", "1.0.7")
        SaveGALSetting(Product, "ScreenPos\frmCyneNia", "Left", "123")
        SaveGALSetting(Product, "ScreenPos\frmCyneNia", "Top", "45")
        WithForm(Sub(frm)
                     Assert.Equal("PC/JIMS 1.0.7 - Time Clock", frm.Text)
                     Assert.Equal(New Drawing.Point(123, 45), frm.Location)
                     Assert.True(frm.log.Visible)
                 End Sub)
    End Sub

    <Fact>
    Public Sub SignsOnOnlyWithTheServersPassword()
        WithForm(Sub(frm)
                     SignOn(frm, "jsmith", "wrong")
                     ' The refusal message is polled for with WaitFor rather than checked at once.
                     ' Database.Current staying Nothing shows that no session was kept after the
                     ' wrong password.
                     Assert.True(WaitFor(Function() Dialogs.Shown("Could not sign on")))
                     Assert.True(frm.log.Enabled)
                     Assert.False(frm.fraTimeClock.Visible)
                     Assert.Null(Database.Current)

                     SignOn(frm, "jsmith", "clock1")
                     Assert.True(frm.fraTimeClock.Visible)
                     Assert.True(frm.SessionInfo.Visible)
                     Assert.False(frm.log.Visible)
                     Assert.Equal("You are not clocked in.", frm.lblClockStatus.Text)
                     Assert.True(frm.mnuAppTechnicalPropagateTables.Enabled)
                     ' The county was blank, so every system table was propagated.
                     Assert.Equal("LAKE COUNTY", ARYSFT.CountyName)
                     ' ARYSCT being on disk confirms that more than the county table was written
                     ' by this first sign-on.
                     Assert.True(Stored("ARYSCT"))
                 End Sub)
    End Sub

    <Fact>
    Public Sub ClocksInAndOutWithTheOneButton()
        WithForm(Sub(frm)
                     SignOn(frm, "MJONES", "clock2")
                     ' A single button both clocks in and clocks out. Its caption switches between
                     ' "Clock In" and "Clock Out", and IsClockedIn returns the stored time through
                     ' its ByRef argument.
                     frm.cmdClockIn.PerformClick()
                     Dim ClockedIn As DateTime
                     Assert.True(OBVOTIX.EmployeeManagement.TimeClock.IsClockedIn("MJONES", ClockedIn))
                     ' The status text formats the stored punch as h:mm tt and M/d/yyyy. For
                     ' example, a punch at 13:05 reads "1:05 PM".
                     Assert.Equal(String.Format("You clocked IN at {0:h:mm tt} on {0:M/d/yyyy}.", ClockedIn), frm.lblClockStatus.Text)
                     Assert.Equal("Clock Out", frm.cmdClockIn.Text)
                     frm.cmdClockIn.PerformClick()
                     Assert.StartsWith("You clocked OUT at ", frm.lblClockStatus.Text)
                     Assert.Equal("Clock In", frm.cmdClockIn.Text)
                     ' After the clock-out, no earlier day is left open for this user.
                     Assert.False(OBVOTIX.EmployeeManagement.TimeClock.HasPriorNonClockedOutDays("MJONES"))
                 End Sub)
    End Sub

    <Fact>
    Public Sub AClockInLeftOpenOnAnEarlierDayAsksTheClockOutTime()
        ' The punch is yesterday at 08:00 with no clock-out, an open day that sign-on has to deal
        ' with.
        Dim ClockIn As DateTime = Today.AddDays(-1).AddHours(8)
        ' The clock-in is written in yyyy-MM-dd HH:mm form with no clock-out value.
        Sql(String.Format("INSERT INTO timeclock (user_id, clock_in) VALUES ('JSMITH', '{0:yyyy-MM-dd HH:mm}')", ClockIn))
        ' The handler runs while frmClockOut is shown. A time one hour before the clock-in leaves
        ' OK disabled. Close is refused at that point, since the form is still visible afterwards.
        ' A time 8.5 hours after the clock-in is then accepted with OK.
        Dialogs.OnForm = Sub(f)
                             Dim Asked As frmClockOut = CType(f, frmClockOut)
                             Asked.ClockOutDateTime = ClockIn.AddHours(-1)
                             Assert.False(Asked.btnOK.Enabled)
                             Asked.Close()
                             Assert.True(Asked.Visible)
                             Asked.ClockOutDateTime = ClockIn.AddHours(8.5)
                             Asked.btnOK.PerformClick()
                         End Sub
        WithForm(Sub(frm)
                     SignOn(frm, "JSMITH", "clock1")
                     Assert.True(Dialogs.Shown("You clocked in on a previous day and did not clock out."))
                     Assert.Equal("Clock Out", frm.cmdClockIn.Text)
                     frm.cmdClockIn.PerformClick()
                     Assert.True(Dialogs.Shown("You cannot clock out before you clocked in."))
                     ' The status shows the time entered in the dialog: 08:00 plus 8.5 hours is
                     ' 16:30, shown as "4:30 PM" on yesterday's date.
                     Assert.Equal(String.Format("You clocked OUT at {0:h:mm tt} on {0:M/d/yyyy}.", ClockIn.AddHours(8.5)), frm.lblClockStatus.Text)
                 End Sub)
    End Sub

    <Fact>
    Public Sub SignOffAndExitAreRefusedWhileAnotherWindowIsOpen()
        WithForm(Sub(frm)
                     SignOn(frm, "JSMITH", "clock1")
                     ' Even a plain empty Form counts as another open window. While it is shown,
                     ' both Sign Off and Exit are refused with their own messages and the main
                     ' form stays visible.
                     Using Other As New Form
                         Other.Show()
                         frm.mnuAppFileSignOff.PerformClick()
                         Assert.True(Dialogs.Shown("You must close active transaction or report windows before signoff."))
                         frm.mnuAppFileExit.PerformClick()
                         Assert.True(Dialogs.Shown("You must close active transaction or report windows before exit."))
                         Assert.True(frm.Visible)
                     End Using
                     ' Once Other is disposed, sign-off goes through. The log panel returns
                     ' enabled, the clock frame and session info hide, server settings become
                     ' available and CAE settings do not, and the session is closed.
                     frm.mnuAppFileSignOff.PerformClick()
                     Assert.True(frm.log.Visible AndAlso frm.log.Enabled)
                     Assert.False(frm.fraTimeClock.Visible OrElse frm.SessionInfo.Visible)
                     Assert.True(frm.mnuAppTechnicalOtherServerSettings.Enabled)
                     Assert.False(frm.mnuAppTechnicalOtherCAESettings.Enabled)
                     Assert.Null(Database.Current)

                     SignOn(frm, "JSMITH", "clock1")
                     ' The window is moved before Exit so the test can see that Exit saves Left
                     ' under ScreenPos\frmCyneNia as the string "200".
                     frm.Left = 200
                     frm.mnuAppFileExit.PerformClick()
                     Assert.True(frm.IsDisposed)
                     Assert.Null(Database.Current)
                     Assert.Equal("200", GetGALSetting(Product, "ScreenPos\frmCyneNia", "Left", ""))
                 End Sub)
    End Sub

    <Fact>
    Public Sub PropagatesAllTablesOnlyAfterTheServerChanged()
        ' ARYSFT.txt is seeded with a header and an old county, so the store is not empty. The
        ' first sign-on is expected to refresh the county to LAKE COUNTY without writing ARYSCT.
        Directory.CreateDirectory(Tables.LocalStorePath)
        File.WriteAllLines(Path.Combine(Tables.LocalStorePath, "ARYSFT.txt"), {"county_name", "OLD COUNTY"})
        Dialogs.OnForm = Sub(f) Dialogs.Enter(f, "127.0.0.1:5432")
        WithForm(Sub(frm)
                     SignOn(frm, "JSMITH", "clock1")
                     Assert.Equal("LAKE COUNTY", ARYSFT.CountyName)
                     Assert.False(Stored("ARYSCT"))
                     frm.mnuAppFileSignOff.PerformClick()

                     ' After the server settings change, the next sign-on is expected to write all
                     ' tables again, which ARYSCT appearing confirms.
                     frm.mnuAppTechnicalOtherServerSettings.PerformClick()
                     Assert.Equal("127.0.0.1", Database.ReadProfile()("Server"))
                     SignOn(frm, "JSMITH", "clock1")
                     Assert.True(Stored("ARYSCT"))

                     ' ARYSCT.txt is deleted first, so its return proves that the Propagate Tables
                     ' command itself wrote it.
                     File.Delete(Path.Combine(Tables.LocalStorePath, "ARYSCT.txt"))
                     frm.mnuAppTechnicalPropagateTables.PerformClick()
                     Assert.True(Dialogs.Shown("System tables propagated."))
                     Assert.True(Stored("ARYSCT"))
                 End Sub)
    End Sub

    <Fact>
    Public Sub AnUnapprovedConnectionProfileSignsOff()
        WithForm(Sub(frm)
                     ' Opened while signed off, the File menu disables Sign Off.
                     frm.mnuAppFile.ShowDropDown()
                     frm.mnuAppFile.HideDropDown()
                     SignOn(frm, "JSMITH", "clock1")
                     ' With no profile file, running CAE settings shows no message and leaves the
                     ' clock frame in place.
                     frm.mnuAppTechnicalOtherCAESettings.PerformClick()
                     Assert.Empty(Dialogs.Messages)
                     Assert.True(frm.fraTimeClock.Visible)

                     Directory.CreateDirectory(Information.CAEProfilePath)
                     ' A profile is written that holds only a Server line. Running CAE settings
                     ' again then signs the user off with a message and closes the session.
                     File.WriteAllLines(ProfileFile, {"Server=127.0.0.1"})
                     frm.mnuAppTechnicalOtherCAESettings.PerformClick()
                     Assert.True(Dialogs.Shown("The system will now log you off."))
                     Assert.True(frm.log.Visible AndAlso frm.log.Enabled)
                     Assert.Null(Database.Current)
                 End Sub)
    End Sub

    <Fact>
    Public Sub InactivitySignsOffAndClosesOnceADialogIsClosed()
        ' 0.02 minutes is 1.2 seconds, so the handler's 3-second wait outlasts the limit while the
        ' modal grid settings dialog is open.
        SaveGALSetting("OBVOTIX", "Session", "InactivityMinutes", "0.02")
        Dim OpenPastTheTime As Boolean
        WithForm(Sub(frm)
                     SignOn(frm, "JSMITH", "clock1")
                     Dialogs.OnForm = Sub(f)
                                          WaitFor(Function() False, 3)
                                          ' The main form must still exist after the limit has
                                          ' passed while the dialog is open. After f.Close it is
                                          ' expected to be disposed within 10 seconds, with the
                                          ' session closed.
                                          OpenPastTheTime = Not frm.IsDisposed
                                          f.Close()
                                      End Sub
                     frm.mnuAppTechnicalOtherGridSettings.PerformClick()
                     Assert.True(OpenPastTheTime)
                     Assert.True(WaitFor(Function() frm.IsDisposed, 10))
                     Assert.Null(Database.Current)
                 End Sub)
    End Sub

    <Fact>
    Public Sub ServerSettingsRefuseAPortOutOfRange()
        WithForm(Sub(frm)
                     ' "abc" is not a number and 99999 is above 65535. Each is refused with the
                     ' same message, which gives the count of 2. No profile is written, so sign-on
                     ' still reaches the default server.
                     For Each Port As String In {"abc", "99999"}
                         Dialogs.OnForm = Sub(f) Dialogs.Enter(f, "localhost:" & Port)
                         frm.mnuAppTechnicalOtherServerSettings.PerformClick()
                     Next
                     Assert.Equal(2, Dialogs.Messages.Where(Function(m) m = "The port must be a number from 1 to 65535.").Count)
                     Assert.False(File.Exists(ProfileFile))
                     SignOn(frm, "JSMITH", "clock1")
                     Assert.True(frm.fraTimeClock.Visible)
                 End Sub)
    End Sub

    <Fact>
    Public Sub UpdaterSettingsAreTheAddressTheUpdateManagerReads()
        Dialogs.OnForm = Sub(f) Dialogs.Enter(f, "127.0.0.1:8765\site")
        WithForm(Sub(frm) frm.mnuAppTechnicalOtherUpdaterSettings.PerformClick())
        ' AppEXEPath is set to the running executable, so LoadGlobalVariables picks up the setting
        ' the menu command saved for this program.
        OBVOTIX.UpdateManager.Globals.AppEXEPath = Application.ExecutablePath
        OBVOTIX.UpdateManager.Globals.LoadGlobalVariables()
        Assert.Equal("http://127.0.0.1:8765/site/", OBVOTIX.UpdateManager.Globals.MainUpdateURL)
    End Sub

    <Fact>
    Public Sub HelpUpdateStartsTheUpdateManagerOnThisProgram()
        ' The Update Manager is looked for beside the running program (here the test host).
        WithForm(Sub(frm) frm.mnuAppHelpUpdate.PerformClick())
        ' The expected message names OBVOTIXUpdateManager.exe beside StartupPath, with two spaces
        ' after the colon.
        Assert.True(Dialogs.Shown("The Update Manager was not found:  " & Path.Combine(Application.StartupPath, "OBVOTIXUpdateManager.exe")))
        Dim Folder As String = NewFolder()
        Dim Updater As String = Path.Combine(Folder, "updater.sh")
        ' The script writes its arguments to a file named args in the same folder. Update is then
        ' expected to pass the running program's path as its argument.
        File.WriteAllText(Updater, "#!/bin/sh" & vbLf & "echo ""$@"" > """ & Folder & "/args""" & vbLf)
        ' Process.Start runs the script file directly, which needs the execute bit set.
        Process.Start("chmod", "+x " & Updater).WaitForExit()
        OBVOTIXUpdaterNet.Updater.Update(Updater, Nothing, Nothing, True, True, False, False)
        Assert.Equal(Application.ExecutablePath, File.ReadAllText(Path.Combine(Folder, "args")).Trim)
    End Sub

    <Fact>
    Public Sub GridDisplaySettingsAreKept()
        Dim Shown As String = Nothing
        ' The first Grid Settings run enters Navy. The second run reads the first TextBox of the
        ' dialog back and closes without changing it.
        Dialogs.OnForm = Sub(f) Dialogs.Enter(f, "Navy")
        WithForm(Sub(frm)
                     frm.mnuAppTechnicalOtherGridSettings.PerformClick()
                     Dialogs.OnForm = Sub(f)
                                          Shown = Dialogs.All(f).OfType(Of TextBox).First.Text
                                          f.Close()
                                      End Sub
                     frm.mnuAppTechnicalOtherGridSettings.PerformClick()
                 End Sub)
        Assert.Equal("Navy", Shown)
        ' The colour is saved under the shared OBVOTIX root, not under the product key.
        Assert.Equal("Navy", GetGALSetting("OBVOTIX", "GridColors", "BackColor", ""))
    End Sub

    <Fact>
    Public Sub AboutBoxHandsMailAndWebToTheShell()
        ' The shell's opener is the stand-in stubs/xdg-open, on PATH in .ci/run.
        Dim Opened As String = "/tmp/obvotix-opened.txt"
        ' The file is removed first, so the later wait sees only lines written during this test.
        File.Delete(Opened)
        Using Site As New SiteServer
            Gui.Run(Sub()
                        Using frm As New frmAbout
                            frm.Show()
                            Assert.Equal("PC/JIMS-Time Clock", frm.sysAbout.Title)
                            Assert.Equal("OBVOTIX Time Clock", frm.sysAbout.ApplicationID)
                            Assert.True(frm.mnuAppHelpEMail.Enabled AndAlso frm.mnuAppHelpOnlineSupport.Enabled)
                            frm.mnuAppHelpEMail.PerformClick()
                            frm.mnuAppHelpOnlineSupport.PerformClick()
                            frm.mnuAppFileExit.PerformClick()
                            ' Exit may either dispose the About form or only hide it, and both are
                            ' accepted.
                            Assert.True(frm.IsDisposed OrElse Not frm.Visible)
                        End Using
                    End Sub)
        End Using
        ' The opener writes its lines some time after the clicks, so the test polls for up to 10
        ' seconds until both lines are there: the mail link first, then the web link.
        Assert.True(WaitFor(Function() File.Exists(Opened) AndAlso File.ReadAllLines(Opened).Length = 2, 10))
        Assert.Equal({"mailto:support@vendor-support.example", "http://www.vendor-support.example"}, File.ReadAllLines(Opened))
    End Sub

    <Fact>
    Public Sub UnhandledErrorsAreMailedToTheDeveloper()
        ' Attaching the mail handler to Main's type lets the report sent by HandleException be
        ' read back with LastMail.
        AttachMailHandler(GetType(Main))
        Main.HandleException(New InvalidOperationException("time clock test failure"))
        Dim Mail As String = LastMail()
        Assert.Contains("developer@support.example", Mail)
        Assert.Contains("time clock test failure", Mail)
    End Sub

    ''' <summary>
    ''' Runs after every test. It closes any session still open so the next test starts without one,
    ''' and removes the profile file.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dialogs.Dispose()
        If Database.Current IsNot Nothing Then Database.Current.Close()
        File.Delete(ProfileFile)
    End Sub
End Class
