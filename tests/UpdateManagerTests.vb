Imports OBVOTIX.UpdateManager
Imports OBVOTIXUpdaterNet
Imports OBVOTIX.Connection.AS400
Imports OBVOTIX.Technical

''' <summary>The Update Manager updating a program, Target.exe (a copy of its own exe), from a local site.</summary>
Public Class UpdateManagerTests
    Implements IDisposable

    ''' <summary>
    ''' Product is the Update Manager's registry name and also the folder on the site that the
    ''' update files are served from.
    ''' </summary>
    Private Const Product As String = "OBVOTIX Update Manager"
    ''' <summary>
    ''' Each instance gets its own site server and a fresh install folder, and Dispose stops the
    ''' server.
    ''' </summary>
    Private ReadOnly Site As New SiteServer
    Private ReadOnly InstallPath As String = NewFolder()
    Private ReadOnly Program As String = Path.Combine(InstallPath, "Target.exe")
    Private ReadOnly Dialogs As New Dialogs

    ''' <summary>
    ''' The install starts with Target.exe and Data.txt holding "data" (4 bytes). Target's update
    ''' URL is pointed at the site. The site then offers a new Target.exe (15 bytes), New.txt (3
    ''' bytes) and a Data.txt whose "atad" has the same 4-byte size.
    ''' </summary>
    Public Sub New()
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "OBVOTIXUpdateManager.exe"), Program)
        File.WriteAllText(Path.Combine(InstallPath, "Data.txt"), "data")
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(GALRoot & Product, False)
        SaveGALSetting("Target", "", "OBVOTIXUpdateURL.NET", Site.Address)
        ' AppEXEPath is set and the globals are loaded only after the URL is saved under "Target",
        ' so the loaded values include that URL.
        Globals.AppEXEPath = Program
        Globals.LoadGlobalVariables()
        AttachMailHandler(GetType(Main))
        ' masterlist.txt lists the file names the site offers, one per line. Later tests replace
        ' it when they add or drop files.
        Site.Put("masterlist.txt", "Target.exe" & vbLf & "Data.txt" & vbLf & "New.txt")
        FGI()
        Site.Put(Product & "/Target.exe", "the new program")
        Site.Put(Product & "/New.txt", "new")
        Site.Put(Product & "/Data.txt", "atad")
    End Sub

    ''' <summary>The FGI file: the group Program Files, Target.exe's folder, then the given lines.</summary>
    Private Sub FGI(ParamArray Lines() As String)
        ' The FGI file starts with the AppName header and a [Program Files] group whose Target is
        ' the install folder. Any sections passed in are appended after it, and all lines are
        ' joined with LF.
        Site.Put(Product & "/OBVOTIXUpdateManager1_FGI.txt", String.Join(vbLf, {"' IS:AppName Target", "[Program Files]", "Target=" & InstallPath, "SelfRegistering=No"}.Concat(Lines)))
    End Sub

    Private Sub Latest(ParamArray Lines() As String)
        ' The Latest file starts with the version header 1.0.1. Each further line has group, file
        ' name, file version (empty for unversioned files) and size in bytes, separated by tabs.
        Site.Put(Product & "/OBVOTIXUpdateManager1_Latest.txt", String.Join(vbLf, {"' IS:VersionString 1.0.1"}.Concat(Lines)))
    End Sub

    ''' <summary>
    ''' These sizes match the site content: 15, 4 and 3 bytes. Data.txt is unversioned and the same
    ''' size as the installed copy, so it is expected to be left alone.
    ''' </summary>
    Private Shared ReadOnly Usual() As String = {"Program Files" & vbTab & "Target.exe" & vbTab & "1.0.1.0" & vbTab & "15",
                                                 "Program Files" & vbTab & "Data.txt" & vbTab & vbTab & "4",
                                                 "Program Files" & vbTab & "New.txt" & vbTab & vbTab & "3"}

    ''' <summary>Runs frmStatus until the update ends; the status list, or Nothing where the form closed itself.</summary>
    Private Function RunUpdate(Optional ByVal Check As Action(Of frmStatus) = Nothing) As List(Of String)
        ' RunUpdate returns Nothing when frmStatus disposed itself before Exit was enabled. Tests
        ' use that result to detect an aborted update.
        Dim Status As List(Of String) = Nothing
        Gui.Run(Sub()
                    Dim frm As New frmStatus
                    frm.Show()
                    ' WaitFor polls while the update runs and stops when the form is gone or when
                    ' Exit becomes enabled at the end.
                    Assert.True(WaitFor(Function() frm.IsDisposed OrElse frm.btnExit.Enabled))
                    If frm.IsDisposed Then Return
                    Status = frm.lstStatus.Items.Cast(Of String).ToList
                    If Check IsNot Nothing Then Check(frm)
                    frm.btnExit.PerformClick()
                End Sub)
        Return Status
    End Function

    <Fact>
    Public Sub ArgumentsAreCheckedBeforeAnything()
        ' Under the test host the first argument is not a path of a file.
        Gui.Run(Sub() Main.Main())
        ' The abort message is built from two vbCrLf pairs between the sentences.
        Assert.True(Dialogs.Shown("The given file path does not exist." & vbCrLf & vbCrLf & "Aborting..."))
    End Sub

    <Fact>
    Public Sub OneUpdateManagerPerProduct()
        ' The main thread takes the product's mutex with initiallyOwned True. The check runs on
        ' another thread because a Mutex is owned per thread, so the owning thread would simply
        ' acquire it again. The other thread finds this product's name taken and the Time Clock's
        ' name free.
        Using Held As New Threading.Mutex(True, Updater.GetUpdaterMutexName(Globals.AppProductName))
            Dim Second As Boolean, Other As Boolean
            Dim t As New Threading.Thread(Sub()
                                              Second = New Threading.Mutex(False, Updater.GetUpdaterMutexName(Globals.AppProductName)).WaitOne(0, False)
                                              Other = New Threading.Mutex(False, Updater.GetUpdaterMutexName("OBVOTIX Time Clock")).WaitOne(0, False)
                                          End Sub)
            t.Start() : t.Join()
            Assert.False(Second)
            Assert.True(Other)
        End Using
    End Sub

    <Fact>
    Public Sub UpdatesChangedAndMissingFilesThenLogsAndMails()
        ' A program-menu folder under the old name holds a shortcut. After the update it is
        ' expected in a PC JIMS folder beside it.
        Dim OldMenu As String = Path.Combine(FolderFunctions.GetSpecialFolder(FolderFunctions.CSIDL_FOLDERS.CSIDL_PROGRAMS), "J I M A S")
        Directory.CreateDirectory(OldMenu)
        File.WriteAllText(Path.Combine(OldMenu, "Time Clock.desktop"), "menu")
        ' A variable this version does not know resolves to nothing, and the next one still resolves.
        FGI("[CAE]", "Target=<SUPPORTDIR><CAEINSTALLDIR>", "SelfRegistering=No")
        ' Cae.txt is added to both masterlist.txt and a CAE group. The FGI resolves that group's
        ' Target to the CAE profile path, where the file is expected to land.
        Site.Put("masterlist.txt", "Target.exe" & vbLf & "Data.txt" & vbLf & "New.txt" & vbLf & "Cae.txt")
        Site.Put(Product & "/Cae.txt", "cae")
        Latest(Usual.Concat({"CAE" & vbTab & "Cae.txt" & vbTab & vbTab & "3"}).ToArray)
        Dim LogLines As List(Of String) = Nothing
        Dim ViewerEnded As Boolean
        ' The handler copies the log viewer's lines, clicks Exit and records whether that set a
        ' DialogResult.
        Dialogs.OnForm = Sub(f)
                             LogLines = CType(f, frmLogViewer).lstLog.Items.Cast(Of String).ToList
                             CType(f, frmLogViewer).btnExit.PerformClick()
                             ' Exit must end ShowDialog; the Close is there so that a failure here does not hang.
                             ViewerEnded = f.DialogResult <> DialogResult.None
                             f.Close()
                         End Sub
        ' The mail count is taken before the run, so the later check proves that this run wrote a
        ' new mail.
        Dim MailsBefore As Integer = If(Directory.Exists(MailFolder), Directory.GetFiles(MailFolder).Length, 0)
        Dim Status As List(Of String) = RunUpdate(Sub(frm)
                                                      Assert.Equal(100, frm.prgOverall.Value)
                                                      Assert.True(frm.btnViewLog.Enabled)
                                                      frm.btnViewLog.PerformClick()
                                                  End Sub)

        ' Target.exe is updated by version and New.txt because it is missing. Data.txt differs
        ' only in content, not in size, so it is skipped.
        Assert.Contains("  Updating:  Target.exe", Status)
        Assert.Contains("  Updating:  New.txt", Status)
        Assert.DoesNotContain("  Updating:  Data.txt", Status)
        Assert.Equal("the new program", File.ReadAllText(Program))
        Assert.Equal("new", File.ReadAllText(Path.Combine(InstallPath, "New.txt")))
        Assert.Equal("cae", File.ReadAllText(Path.Combine(Information.CAEProfilePath, "Cae.txt")))
        File.Delete(Path.Combine(Information.CAEProfilePath, "Cae.txt"))
        Assert.Equal("1.0.1", GetGALSetting(Product, "", "VersionString.NET", ""))
        ' Besides the version in the user settings, the update sets ForcePropagate to "1" under
        ' the product key in LocalMachine.
        Assert.Equal("1", Microsoft.Win32.Registry.LocalMachine.OpenSubKey(GALRoot & Product).GetValue("ForcePropagate"))
        Assert.Contains(LogLines, Function(l) l.StartsWith("Updated:  Target.exe" & vbTab & "1.0.0.0 -> "))
        Assert.True(ViewerEnded)
        Assert.True(File.Exists(Path.Combine(Path.GetDirectoryName(OldMenu), "PC JIMS", "Time Clock.desktop")))
        ' "Logging to:  " is 13 characters long, so Substring(13) leaves only the log file path.
        Dim LogFile As String = Status.First(Function(s) s.StartsWith("Logging to:  ")).Substring(13)
        Assert.Contains("Removing backup files", File.ReadAllText(LogFile))
        Dim Mail As String = LastMail()
        Assert.True(Directory.GetFiles(MailFolder).Length > MailsBefore)
        Assert.Contains("errorreports@mailhost.example", Mail)

        ' The same site again: nothing differs in version or size.
        Latest("Program Files" & vbTab & "Target.exe" & vbTab & vbTab & "15", Usual(1), Usual(2))
        Assert.Contains("Nothing to update!", RunUpdate())
    End Sub

    <Fact>
    Public Sub StopsWhereTheSiteOrTheLatestFileSaysSo()
        ' The county that the Time Clock propagates from the server is the one checked.
        Dim Session As New Database(False)
        Assert.True(Session.Open("TBROWN", "clock3", False))
        Tables.PropagateSpecialTables(Session.WorkstationID)
        Session.Close()
        Latest(Usual)
        Site.Put("blist.txt", "Lake County")
        RunUpdate()
        Assert.True(Dialogs.Shown("temporarily unavailable"))
        Assert.NotEqual("the new program", File.ReadAllText(Program))

        ' With blist.txt gone, no.html on the site stops the update in the same way. A wlist.txt
        ' naming the county then lets the run reach "Done!" even though no.html is still present.
        File.Delete(Path.Combine(Site.Root, "blist.txt"))
        Site.Put("no.html", "down")
        Dialogs.Messages.Clear()
        RunUpdate()
        Assert.True(Dialogs.Shown("temporarily unavailable"))
        Site.Put(Product & "/wlist.txt", "LAKE COUNTY")
        Assert.Contains("Done!", RunUpdate())
        File.Delete(Path.Combine(Site.Root, "no.html"))

        ' Each entry holds two header lines for the Latest file and the message text the run is
        ' expected to show.
        For Each Expected As String() In {
            ({"' IS:UpdateAvailable False", "' IS:CustomMessage Back on Monday.", "temporarily disabled." & vbCrLf & vbCrLf & "Back on Monday."}),
            ({"' IS:MinVer 2.0.0", "' IS:CustomMessage x", "restricted to versions greater than or equal to 2.0.0"})}
            ' wlist.txt is removed, so only the Latest headers decide whether the run stops.
            File.Delete(Path.Combine(Site.Root, Product, "wlist.txt"))
            Latest(Expected(0), Expected(1))
            RunUpdate()
            Assert.True(Dialogs.Shown(Expected(2)))
        Next
        ' Without any Latest file, the run reports that no updates are available.
        File.Delete(Path.Combine(Site.Root, Product, "OBVOTIXUpdateManager1_Latest.txt"))
        RunUpdate()
        Assert.True(Dialogs.Shown("There are no updates available at this time."))
    End Sub

    <Fact>
    Public Sub ChecksSizesRetriesAndRestoresBackupsOnFailure()
        ' The line claims 99 bytes while the site copy is 15, so the download is reported as an
        ' error and Target.exe is left as it was.
        Latest("Program Files" & vbTab & "Target.exe" & vbTab & "1.0.1.0" & vbTab & "99")
        RunUpdate()
        Assert.True(Dialogs.Shown("Error downloading ""Target.exe"""))
        Dim Old As Byte() = File.ReadAllBytes(Program)

        ' A second group wants Target.exe too: the first copy takes the downloaded file, the second
        ' finds none, and the first group's file is restored; the self-registering Tool.exe, never
        ' reached, is registered again.
        FGI("[Copy]", "Target=" & Path.Combine(InstallPath, "Copy"), "SelfRegistering=No", "[Tools]", "Target=" & InstallPath, "SelfRegistering=Yes")
        ' Tool.exe is a script that appends its first argument to Tool.exe.log, which records each
        ' unregister and register call made on it.
        Dim Tool As String = Path.Combine(InstallPath, "Tool.exe")
        File.WriteAllText(Tool, "#!/bin/sh" & vbLf & "echo $1 >> " & Tool & ".log" & vbLf)
        Process.Start("chmod", "+x " & Tool).WaitForExit()
        Site.Put("masterlist.txt", "Target.exe" & vbLf & "New.txt" & vbLf & "Tool.exe")
        Site.Put(Product & "/Tool.exe", "tool 2")
        ' The Tools line's size of 6 matches "tool 2". The Copy line asks for Target.exe a second
        ' time.
        Latest(Usual(0), "Copy" & vbTab & "Target.exe" & vbTab & "1.0.1.0" & vbTab & "15", "Tools" & vbTab & "Tool.exe" & vbTab & vbTab & "6")
        ' Nothing here means frmStatus closed itself after the failure, and the program bytes
        ' match those from before the run.
        Assert.Null(RunUpdate())
        Assert.Equal(Old, File.ReadAllBytes(Program))
        Assert.Equal({"/UnregServer", "/RegServer"}, File.ReadAllLines(Tool & ".log"))

        ' A line of a group that the FGI file does not have is reported; the lines before it go on.
        Latest(Usual(0), "Nowhere" & vbTab & "New.txt" & vbTab & vbTab & "3")
        ' "Done!" still appears, and the unknown group is reported only as a warning about further
        ' errors.
        Assert.Contains("Done!", RunUpdate())
        Assert.True(Dialogs.Shown("There may be additional error messages"))
    End Sub

    <Fact>
    Public Sub WaitsForTheProgramHoldingAFileOrCancels()
        Latest(Usual)
        ' The program itself running (here it stops at its argument check) holds Target.exe; a copy
        ' of it in another folder holds nothing of this one.
        Dim Launch As Func(Of String, Process) = Function(Exe)
                                                     ' The exe runs under mono with MONO_PATH set to the
                                                     ' test folder, so the copy outside that folder can
                                                     ' still load its assemblies.
                                                     Dim Start As New ProcessStartInfo("mono", """" & Exe & """") With {.UseShellExecute = False}
                                                     Start.EnvironmentVariables("MONO_PATH") = AppDomain.CurrentDomain.BaseDirectory
                                                     Return Process.Start(Start)
                                                 End Function
        Dim Running As Process = Launch(Program)
        Dim Copy As String = Path.Combine(NewFolder(), "Target.exe")
        File.Copy(Program, Copy)
        Dim Elsewhere As Process = Launch(Copy)
        ' The two-second pause gives both processes time to start and open their executables
        ' before the update checks for locks.
        Threading.Thread.Sleep(2000)
        Dim Listed As New List(Of String)
        Dim StillWaiting As Boolean
        ' Cancel answered No goes on waiting, and the update goes on when the program ends.
        Dialogs.OnForm = Sub(f)
                             ' The process list is captured before Cancel. Both processes are then
                             ' killed, so the lock clears and the update can go on.
                             Listed.AddRange(CType(f, frmFileLocks).lstProcesses.Items.Cast(Of String))
                             CType(f, frmFileLocks).btnCancel.PerformClick()
                             StillWaiting = f.DialogResult = DialogResult.None
                             Running.Kill()
                             Elsewhere.Kill()
                         End Sub
        Assert.Contains("Done!", RunUpdate())
        Assert.True(Dialogs.Shown("Are you sure you want to cancel the update?"))
        Assert.True(StillWaiting)
        ' Only the process running the installed Target.exe is listed, and the copy in the other
        ' folder is not.
        Assert.Contains(Listed, Function(l) l.Contains("(process " & Running.Id & "):  Target.exe"))
        Assert.DoesNotContain(Listed, Function(l) l.Contains("(process " & Elsewhere.Id & ")"))
        Assert.Equal("the new program", File.ReadAllText(Program))

        Site.Put(Product & "/Target.exe", "the program 2.0")
        ' The Update Manager exe is copied back, so a fresh launch holds Target.exe again.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "OBVOTIXUpdateManager.exe"), Program, True)
        Running = Launch(Program)
        Threading.Thread.Sleep(2000)
        ' Yes is answered only to the cancel confirmation, so Cancel now ends the update.
        Dialogs.Answer = Function(Text) If(Text.StartsWith("Are you sure"), DialogResult.Yes, DialogResult.No)
        Dialogs.OnForm = Sub(f) CType(f, frmFileLocks).btnCancel.PerformClick()
        Try
            Assert.Null(RunUpdate())
            Assert.True(Dialogs.Shown("Are you sure you want to cancel the update?"))
            Assert.NotEqual("the program 2.0", File.ReadAllText(Program))
        Finally
            ' The process is killed in Finally, so it is stopped even when an assertion fails.
            Running.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub UnhandledErrorsAreMailedToErrorReports()
        ' The mail handler was attached in the constructor, so this report can be read back with
        ' LastMail.
        Main.HandleException(New InvalidOperationException("update manager test failure"))
        Dim Mail As String = LastMail()
        Assert.Contains("errorreports@mailhost.example", Mail)
        Assert.Contains("update manager test failure", Mail)
    End Sub

    <Fact>
    Public Sub DownloaderFollowsFoundAndRefusesOtherStatuses()
        Dim DL As New FileDownloader
        ' The test expects that a redirected path counts as existing, a missing one does not, and
        ' an error status throws GALException.
        Assert.True(DL.FileExists("http://" & Site.Address & "/masterlist.txt"))
        Assert.True(DL.FileExists("http://" & Site.Address & "/redirect/masterlist.txt"))
        Assert.False(DL.FileExists("http://" & Site.Address & "/missing.txt"))
        Assert.Throws(Of OBVOTIX.Shared.GALException)(Function() DL.FileExists("http://" & Site.Address & "/error"))
        Dim Copy As String = Path.Combine(InstallPath, "copy.txt")
        Assert.True(DL.DownloadAsText("http://" & Site.Address & "/redirect/" & Product & "/New.txt", Copy))
        ' DownloadAsText saves the text with a line ending added at the end.
        Assert.Equal("new" & Environment.NewLine, File.ReadAllText(Copy))
        ' A missing file makes DownloadAsBinary return False rather than throw.
        Assert.False(DL.DownloadAsBinary("http://" & Site.Address & "/missing.txt", Copy & ".bin"))
    End Sub

    <Fact>
    Public Sub TargetVariablesOfTheFGIFile()
        ' This standalone FGI file names the application "OBVOTIX Time Clock". <TARGETDIR>
        ' resolves to that name under the program files path, while PropertyValue returns the raw
        ' text with section and key given in lower case.
        Dim FGI As String = Path.Combine(InstallPath, "x_FGI.txt")
        File.WriteAllText(FGI, "' IS:AppName OBVOTIX Time Clock" & vbLf & "[Program Files]" & vbLf & "Target=<TARGETDIR>")
        Assert.Equal(Path.Combine(FolderFunctions.GALProgramFilesPath, "OBVOTIX Time Clock"), InstallShieldVariables.GetInstallShieldDirectoryVariable("<TARGETDIR>", FGI))
        Assert.Equal(FolderFunctions.GALCommonFilesPath, InstallShieldVariables.GetInstallShieldDirectoryVariable("<GALCOMMONDIR>", FGI))
        Assert.Equal("<TARGETDIR>", New FGIFileObject(FGI).PropertyValue("program files", "target"))
        ' COM registration is Windows-only: without the framework's RegAsm it says it failed.
        Assert.False(RegAsm(Program, RegAsmAction.RegisterQuiet))
    End Sub

    ''' <summary>
    ''' Besides the dialogs and the site, Dispose removes LocalStorePath, which
    ''' StopsWhereTheSiteOrTheLatestFileSaysSo fills by propagating tables.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dialogs.Dispose()
        Site.Dispose()
        If Directory.Exists(Tables.LocalStorePath) Then Directory.Delete(Tables.LocalStorePath, True)
    End Sub
End Class
