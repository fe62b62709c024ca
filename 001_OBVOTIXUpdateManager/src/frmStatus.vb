Imports System.Security.Permissions
Imports Microsoft.Win32
Imports System.IO
Imports System.ComponentModel
Imports OBVOTIXUpdaterNet
Imports GaLQueryString
Imports OBVOTIXSharedModules


''' <summary>
''' Runs a self-update of an installed application on a BackgroundWorker and shows its progress in
''' this window. Load prepares a fresh temp folder and the logs, and Shown starts UpdateWorker.
''' DoWork then runs its steps in a fixed order: connectivity and site checks, download of the
''' _Latest, control-list and FGI files, building the remote and pending file collections, optional
''' confirmation, downloading, a lock check, unregistering, copying with backups, and registering.
''' Worker-thread steps reach the controls only through the Invoke-marshalling setters. A
''' GALException ends the run, while lesser problems are collected in Errors and surfaced at
''' completion or through View Log.
''' </summary>
Public Class frmStatus
    ''' <summary>Used by Win32 Interop to set window to always on top.</summary>
    Private Const HWND_TOPMOST As Integer = -1

    ''' <summary>Used by Win32 Interop to set window to always on top.</summary>
    Private Const SWP_NOSIZE As Integer = 1

    ''' <summary>Used by Win32 Interop to set window to always on top.</summary>
    Private Const SWP_NOMOVE As Integer = 2

    ''' <summary>Used by Win32 Interop to set window to always on top.</summary>
    Private Declare Function SetWindowPos Lib "user32.dll" (ByVal hWnd As IntPtr,
        ByVal hWndInsertAfter As Integer, ByVal X As Integer, ByVal Y As Integer,
        ByVal CX As Integer, ByVal CY As Integer, ByVal uFlags As UInteger) As Boolean

    ''' <summary>Used by Win32 Interop to focus our window.</summary>
    Private Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hWnd As IntPtr) As Boolean

    ''' <summary>
    ''' Created anew in StatusForm_Shown and set to Nothing in RunWorkerCompleted; while it is not
    ''' Nothing, FormClosing refuses to close the form.
    ''' </summary>
    Private WithEvents UpdateWorker As BackgroundWorker
    ''' <summary>
    ''' Created at the start of DoWork and set to Nothing in its Finally block, so its events and
    ''' download calls are live only during a run.
    ''' </summary>
    Private WithEvents DL As FileDownloader

    ''' <summary>
    ''' Non-fatal problems gathered during a run. A non-empty list makes AskToDownload stop in
    ''' check-first mode and makes completion offer the log; View Log moves the entries into log and
    ''' empties the list.
    ''' </summary>
    Private Errors As List(Of String)
    ''' <summary>
    ''' Short names of files that CopyFiles actually replaced; RestoreBackupFiles uses it to tell
    ''' which existing targets were never overwritten.
    ''' </summary>
    Private UpdatedFiles As List(Of String)
    Private Retried As Boolean

    ''' <summary>Main update log for reporting user's progress at the end.</summary>
    Private log As UpdateLog

    ''' <summary>User-defined log file to keep track of what's going on.</summary>
    Private EventLog As EventLog

    ''' <summary>
    ''' These delegates let worker-thread code re-enter the matching method on the UI thread through
    ''' Invoke, which blocks the worker until the UI call returns.
    ''' </summary>
    Private Delegate Sub SetStatusDelegate(ByVal Status As String)
    Private Delegate Sub AddDetailDelegate(ByVal Detail As String)
    Private Delegate Sub SetOverallProgressDelegate(ByVal Value As Integer, ByVal Maximum As Integer)
    Private Delegate Sub SetFileProgressDelegate(ByVal PercentDone As Integer)
    Private Delegate Sub SetDownloadRateDelegate(ByVal BytesPerSecond As Integer)
    Private Delegate Function AskToDownloadDelegate(ByVal UpdatesToDo As Boolean) As Boolean
    Private Delegate Function HasFileLocksDelegate() As Boolean

    ''' <summary>
    ''' Every status line is also appended to the detail list, so the list holds a full history
    ''' while the label shows only the latest status.
    ''' </summary>
    Private Sub SetStatus(ByVal Status As String)
        If Me.InvokeRequired Then
            Dim d As New SetStatusDelegate(AddressOf SetStatus)
            Me.Invoke(d, New Object() {Status})
        Else
            lblStatus.Text = Status
            Me.AddDetail(Status)
        End If
    End Sub
    ''' <summary>
    ''' Selecting the last item keeps the list scrolled to the newest line.
    ''' </summary>
    Private Sub AddDetail(ByVal Detail As String)
        If Me.InvokeRequired Then
            Dim d As New AddDetailDelegate(AddressOf AddDetail)
            Me.Invoke(d, New Object() {Detail})
        Else
            lstStatus.Items.Add(Detail)
            lstStatus.SelectedIndex = lstStatus.Items.Count - 1
        End If
    End Sub
    ''' <summary>
    ''' Maximum is assigned before Value because ProgressBar rejects a Value outside its range; a
    ''' value above the old maximum is only accepted once the new maximum is in place.
    ''' </summary>
    Private Sub SetOverallProgress(ByVal Value As Integer, ByVal Maximum As Integer)
        If Me.InvokeRequired Then
            Dim d As New SetOverallProgressDelegate(AddressOf SetOverallProgress)
            Me.Invoke(d, New Object() {Value, Maximum})
        Else
            prgOverall.Maximum = Maximum
            prgOverall.Value = Value
        End If
    End Sub
    Private Sub SetFileProgress(ByVal PercentDone As Integer)
        If Me.InvokeRequired Then
            Dim d As New SetFileProgressDelegate(AddressOf SetFileProgress)
            Me.Invoke(d, New Object() {PercentDone})
        Else
            Me.prgFile.Value = PercentDone
        End If
    End Sub
    Private Sub SetDownloadRate(ByVal BytesPerSecond As Integer)
        If Me.InvokeRequired Then
            Dim d As New SetDownloadRateDelegate(AddressOf SetDownloadRate)
            Me.Invoke(d, New Object() {BytesPerSecond})
        Else
            ' Load passes -1 to blank the label before any download starts.
            If BytesPerSecond = -1 Then
                lblBytesPerSecond.Text = String.Empty
            Else
                ' The first matching case wins, so larger units are tested first. For example,
                ' 1572864 shows "1.5 MB/sec", 1536 shows "1.5 KB/sec" and 500 shows "500 B/sec".
                Select Case BytesPerSecond
                    Case Is >= 1048576
                        lblBytesPerSecond.Text = String.Format("{0:0.0} MB/sec", BytesPerSecond / 1048576)
                    Case Is >= 1024
                        lblBytesPerSecond.Text = String.Format("{0:0.0} KB/sec", BytesPerSecond / 1024)
                    Case Else
                        lblBytesPerSecond.Text = String.Format("{0} B/sec", BytesPerSecond)
                End Select
            End If
            ' Repaints the status strip at once instead of waiting for the next paint cycle.
            stsStatus.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' The GALException ends DoWork, and RunWorkerCompleted shows its message to the user.
    ''' </summary>
    Private Sub CheckInternetConnection()
        SetStatus("Detecting internet connection...")
        If IsInternetAccessible("www.google.com") Then
            Return
        Else
            EventLog.Add("Internet connection disabled or inaccessible.")
            Throw New GALException("No internet connection was detected.")
        End If
    End Sub
    ''' <summary>
    ''' When the down-marker file exists on the main site, only whitelisted counties may continue.
    ''' When it is absent, blacklisted counties are stopped with the same error.
    ''' </summary>
    Private Sub CheckUpdateSiteAvailable()
        EventLog.Add("Checking availability of JIMS Update site.")
        If DL.FileExists(MainUpdateURL & UpdateDownFile) Then
            If Not IsWhitelisted() Then
                EventLog.Add("Updates down, and not Whitelisted; bailing out...")
                Throw New GALException(ERR_JIMS_UPDATE_DOWN)
            End If
        Else
            EventLog.Add("JIMS Update site appears up.")
            If IsBlacklisted() Then
                EventLog.Add("Updates are available, but are currently disabled.  Code:  BL1")
                Throw New GALException(ERR_JIMS_UPDATE_DOWN)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Downloads the list from the main site and scans it, then does the same with the application
    ''' site's copy. A line matches when it contains the upper-cased county name anywhere, so "LAKE"
    ''' also matches a line reading "BLAKELY". Returns False when neither download succeeds or no
    ''' line matches.
    ''' </summary>
    Private Function IsCountyListedInFile(ByVal Filename As String) As Boolean
        Dim County As String = ARYSFT.CountyName.ToUpper
        Dim Listfile As String = Path.Combine(TempPath, Filename)
        If DL.DownloadAsText(MainUpdateURL & Filename, Listfile) Then
            Using sr As New StreamReader(New FileStream(Listfile, FileMode.Open, FileAccess.Read))
                Do Until sr.EndOfStream
                    Dim line As String = sr.ReadLine()
                    If line.ToUpper.Contains(County) Then Return True
                Loop
            End Using
        End If

        ' Clears the first copy before the second download writes to the same temp path.
        File.Delete(Listfile)
        If DL.DownloadAsText(AppUpdateURL & Filename, Listfile) Then
            Using sr As New StreamReader(New FileStream(Listfile, FileMode.Open, FileAccess.Read))
                Do Until sr.EndOfStream
                    Dim line As String = sr.ReadLine()
                    If line.ToUpper.Contains(County) Then Return True
                Loop
            End Using
        End If

        Return False
    End Function
    Private Function IsWhitelisted() As Boolean
        Return IsCountyListedInFile(WhitelistFile)
    End Function
    Private Function IsBlacklisted() As Boolean
        Return IsCountyListedInFile(BlacklistFile)
    End Function

    ''' <summary>
    ''' The _Latest file feeds the enabled flag, the minimum-version check and the file list that
    ''' follow, so failing to fetch it ends the run.
    ''' </summary>
    Private Sub DownloadLatestFile()
        EventLog.Add("Attempting to get _Latest file.  Fetching:  " & LatestFile)
        If DL.DownloadAsText(AppUpdateURL & LatestFile, Path.Combine(TempPath, LatestFile)) Then
            EventLog.Add("Success getting _Latest file.")
        Else
            EventLog.Add("Failed to get _Latest file.")
            Errors.Add(MSG_FILEGET & AppUpdateURL & LatestFile)
            Throw New GALException("There are no updates available at this time." & vbCrLf & vbCrLf & MSG_FILEGET & AppUpdateURL & LatestFile)
        End If
    End Sub
    Private Sub CheckThatUpdatesAreEnabled()
        ' Because of AndAlso, the whitelist is downloaded and checked only when the file's
        ' Available flag reads false.
        If Not GetInstallShieldBooleanFromFile(Path.Combine(TempPath, LatestFile), VariablesOption.Available, True) AndAlso Not IsWhitelisted() Then
            EventLog.Add("The _Latest file indicates that updates are currently unavailable, and your county is not whitelisted.")
            Dim errMessage As String = "Sorry, but updates for this product are temporarily disabled."
            Dim customMessage As String
            customMessage = GetInstallShieldStringFromFile(Path.Combine(TempPath, LatestFile), VariablesOption.CustomMessage)
            If Not String.IsNullOrEmpty(customMessage) Then
                EventLog.Add("A custom message was found in the _Latest file.  It will be shown to the user.  Custom Message:  " & customMessage)
                errMessage &= vbCrLf & vbCrLf & customMessage
            End If
            Throw New GALException(errMessage)
        End If
    End Sub
    ''' <summary>
    ''' An empty minimum version disables the check. Otherwise, any AppVersion below it stops the
    ''' run, with the file's custom message appended when one is present.
    ''' </summary>
    Private Sub CheckMinimumVersionRequirements()
        Dim MinVerRequired As New PatchVersion(GetInstallShieldStringFromFile(Path.Combine(TempPath, LatestFile), VariablesOption.MinVerRequired))
        If Not MinVerRequired.IsEmpty AndAlso AppVersion < MinVerRequired Then
            EventLog.Add("The _Latest file indicates that the user did not have a new enough version to access the available updates.  User version:  " & AppVersion.ToString & vbTab & "Required version:  " & MinVerRequired.ToString)
            Dim errMessage As String = "Sorry, but the updates are currently restricted to versions greater than or equal to " & MinVerRequired.ToString & "."
            Dim customMessage As String
            customMessage = GetInstallShieldStringFromFile(Path.Combine(TempPath, LatestFile), VariablesOption.CustomMessage)
            If Not String.IsNullOrEmpty(customMessage) Then
                EventLog.Add("A custom message was found in the _Latest file.  It will be shown to the user.  Custom Message:  " & customMessage)
                errMessage &= vbCrLf & vbCrLf & customMessage
            End If
            Throw New GALException(errMessage)
        End If
    End Sub
    ''' <summary>
    ''' The control list decides which _Latest entries are considered at all; see
    ''' FileIsUnderUpdateControl.
    ''' </summary>
    Private Sub DownloadUpdateControlList()
        EventLog.Add("Getting 'UpdaterControlList'.")
        If DL.DownloadAsText(MainUpdateURL & UpdateControlList, Path.Combine(TempPath, UpdateControlList)) Then
            EventLog.Add("Success getting 'UpdateControlList'.")
        Else
            EventLog.Add("Failed to get 'UpdateControlList'.")
            Errors.Add(ERR_FILEGET & UpdateControlList & " from:  " & AppUpdateURL)
            Throw New GALException(ERR_FILEGET & UpdateControlList & " from:  " & AppUpdateURL)
        End If
    End Sub
    ''' <summary>
    ''' The FGI file describes the file groups (name, Target path, properties such as
    ''' SelfRegistering) that CreateFileCollections and GetTargetPathForGroup read.
    ''' </summary>
    Private Sub DownloadFGIFile()
        EventLog.Add("Attempting to get _FGI file:  " & FGIFile)
        If DL.DownloadAsText(AppUpdateURL & FGIFile, Path.Combine(TempPath, FGIFile)) Then
            EventLog.Add("Success getting _FGI file.")
        Else
            EventLog.Add("Failed to get _FGI file.")
            Errors.Add(ERR_FILEGET & FGIFile & " from:  " & AppUpdateURL)
            Throw New GALException(ERR_FILEGET & FGIFile & " from:  " & AppUpdateURL)
        End If
    End Sub
    ''' <summary>
    ''' RemoteFiles holds the controlled files listed in _Latest by group. UpdateFiles holds the
    ''' subset that needs replacing, keyed by full local path. The two Failed collections record
    ''' registration failures per group. RemoteFileDetails and UpdateDetails map short file names to
    ''' version and size.
    ''' </summary>
    Private RemoteFiles As FileGroupCollection
    Private UpdateFiles As FileGroupCollection
    Private UnregisterFailedFiles As FileGroupCollection
    Private RegisterFailedFiles As FileGroupCollection
    Private RemoteFileDetails As UpdateFileCollection
    Private UpdateDetails As UpdateFileCollection
    ''' <summary>
    ''' All four group collections receive the same group entries from the FGI file, so later
    ''' indexing by group name, for example UpdateFiles(GroupName), finds an existing group.
    ''' </summary>
    Private Sub CreateFileCollections()
        EventLog.Add("Instantiating file collections.")
        RemoteFiles = New FileGroupCollection
        UpdateFiles = New FileGroupCollection
        UnregisterFailedFiles = New FileGroupCollection
        RegisterFailedFiles = New FileGroupCollection
        RemoteFileDetails = New UpdateFileCollection
        UpdateDetails = New UpdateFileCollection

        EventLog.Add("Populating collections with File Group info")
        Dim fgi As New FGIFileObject(Path.Combine(TempPath, FGIFile))
        fgi.AddGroupInfoToFileGroupCollection(RemoteFiles)
        fgi.AddGroupInfoToFileGroupCollection(UpdateFiles)
        fgi.AddGroupInfoToFileGroupCollection(UnregisterFailedFiles)
        fgi.AddGroupInfoToFileGroupCollection(RegisterFailedFiles)
        fgi = Nothing
        EventLog.Add("Collections populated with File Group info.")
    End Sub
    ''' <summary>
    ''' Each non-empty line not starting with an apostrophe is split on tabs into group, file name,
    ''' version and size. Any other line is checked for IS:VersionString, and NewVersion takes the
    ''' text after the key and one separator character; for example, "'IS:VersionString=1.2.3"
    ''' yields "1.2.3". An exception stops parsing and records the offending line, while entries
    ''' added earlier stay in place.
    ''' </summary>
    Private Sub ParseLatestFile()
        Dim CurrentLine As String = String.Empty
        EventLog.Add("Parsing _Latest file.")

        If Not File.Exists(Path.Combine(TempPath, LatestFile)) Then
            Errors.Add(ERR_OPEN_LATEST_FILE)
            Exit Sub
        End If

        Try
            Dim Filename As String
            Dim GroupName As String
            Using sr As New StreamReader(Path.Combine(TempPath, LatestFile))
                Do Until sr.EndOfStream
                    CurrentLine = sr.ReadLine
                    If (CurrentLine <> String.Empty) And Not (Strings.Left(CurrentLine, 1) = "'") Then
                        Dim sLine() As String = Split(CurrentLine, vbTab)
                        GroupName = sLine(0)
                        Filename = sLine(1)
                        If FileIsUnderUpdateControl(Filename) Then
                            ' The file name is both key and value, so a repeated entry overwrites
                            ' rather than duplicates.
                            RemoteFiles.Item(GroupName).Files.Item(Filename) = Filename
                            RemoteFileDetails(Filename) = New UpdateFileInfo(Filename, New FileVersion(sLine(2)), CInt(sLine(3)))
                        End If
                    ElseIf CurrentLine.Contains("IS:VersionString") Then
                        NewVersion = New PatchVersion(CurrentLine.Substring(CurrentLine.IndexOf("IS:VersionString") + "IS:VersionString".Length + 1))
                    End If
                Loop
            End Using
        Catch ex As Exception
            Errors.Add(ERR_PARSE_LATEST_FILE & vbCrLf & CurrentLine)
        End Try
    End Sub
    ''' <summary>
    ''' Compares upper-cased short names by substring, so "A.DLL" also matches a control line
    ''' reading "DATA.DLL". A missing list records an error and returns False, so no file counts as
    ''' controlled.
    ''' </summary>
    Private Function FileIsUnderUpdateControl(ByVal Filename As String) As Boolean
        If File.Exists(Path.Combine(TempPath, UpdateControlList)) Then
            Dim upFilename As String = Path.GetFileName(Filename).ToUpper
            Using sr As New StreamReader(Path.Combine(TempPath, UpdateControlList))
                Do Until sr.EndOfStream
                    Dim mFile As String = sr.ReadLine
                    If mFile.ToUpper.Contains(upFilename) Then
                        Return True
                    End If
                Loop
            End Using
        Else
            EventLog.Add("Could not find UpdateControl list!")
            Errors.Add("Could not find UpdateControl list!")
        End If
        Return False
    End Function
    ''' <summary>
    ''' Checks every remote file at its group's resolved target path without stopping early, so
    ''' every needed file is queued; returns True when at least one was.
    ''' </summary>
    Private Function BuildUpdateInfo() As Boolean
        Dim DoWork As Boolean = False

        For Each fg As FileGroup In RemoteFiles.Items
            Dim GroupPath As String = Me.GetTargetPathForGroup(fg.Name)
            For Each f As String In fg.Files.Values
                If AddFileToDownload(fg.Name, Path.Combine(GroupPath, f)) Then
                    DoWork = True
                End If
            Next
        Next

        If Not DoWork Then
            Me.AddDetail("Nothing to update!")
        End If

        Return DoWork
    End Function
    ''' <summary>
    ''' A file missing locally is always queued. An existing one is queued when CompareVersions
    ''' reports a difference. Remote version and size are copied into UpdateDetails under the short
    ''' name, so DownloadUpdates can verify the downloaded size.
    ''' </summary>
    Private Function AddFileToDownload(ByVal GroupName As String, ByVal Filename As String) As Boolean
        Dim ShortFile As String = Path.GetFileName(Filename)
        Dim AddedFile As Boolean

        If Not File.Exists(Filename) Then
            EventLog.Add("Server says client needs a file they don't have at all:" & vbTab & Filename)
            EventLog.Add("Adding """ & Filename & """ to UpdateFiles.")
            UpdateFiles(GroupName).Files(Filename) = Filename

            UpdateDetails(ShortFile) = New UpdateFileInfo(ShortFile, RemoteFileDetails(ShortFile).Version, RemoteFileDetails(ShortFile).Size)
            AddedFile = True
        ElseIf CompareVersions(RemoteFileDetails(ShortFile), Filename) Then
            EventLog.Add("Result: Different")
            EventLog.Add("Adding """ & Filename & """ to UpdateFiles.")
            UpdateFiles(GroupName).Files(Filename) = Filename

            UpdateDetails(ShortFile) = New UpdateFileInfo(ShortFile, RemoteFileDetails(ShortFile).Version, RemoteFileDetails(ShortFile).Size)
            AddedFile = True
        Else
            EventLog.Add("Result: Same")
            EventLog.Add("Skipping update of """ & Filename & """.")
        End If
        EventLog.Add(String.Empty)

        Return AddedFile
    End Function
    ''' <summary>
    ''' Names containing ".DA0" in any case are downloaded straight over the local file and never
    ''' queued. A server entry without a version is compared by byte length; for example, a server
    ''' size of 2048 against a local 2000 means an update. Any other entry is queued when the
    ''' versions differ in either direction. A caught exception records an error and returns False,
    ''' so the file is skipped.
    ''' </summary>
    Private Function CompareVersions(ByVal ServerFile As UpdateFileInfo, ByVal LocalFilename As String) As Boolean
        Dim ClientFileVersion As FileVersion = FileVersion.FromFile(LocalFilename)
        Dim NeedsUpdate As Boolean
        Dim LogMessage As String

        Try
            EventLog.Add("Comparing client file:" & vbTab & LocalFilename)
            EventLog.Add("Client version:" & vbTab & ClientFileVersion.ToString)
            EventLog.Add("Remote file:" & vbTab & ServerFile.Name)
            EventLog.Add("Remote version:" & vbTab & ServerFile.Version.ToString)

            If ServerFile.Name.ToUpper.Contains(".DA0") Then
                DL.DownloadAsBinary(AppUpdateURL & ServerFile.Name, LocalFilename)
                NeedsUpdate = False
            ElseIf ServerFile.Version.IsEmpty Then
                LogMessage = "File does not contain version information.  Comparing file size." & vbCrLf
                LogMessage &= "Client file:" & vbTab & FileLen(LocalFilename) & vbCrLf
                LogMessage &= "Remote (our) file:" & vbTab & ServerFile.Size
                EventLog.Add(LogMessage)

                NeedsUpdate = ServerFile.Size <> FileLen(LocalFilename)
            Else
                NeedsUpdate = ServerFile.Version <> ClientFileVersion
            End If
        Catch ex As IOException
            Errors.Add("SUPDTA ERR:  " & ERR_VERSION_STRING & "   File1:  " & ServerFile.Name & vbCrLf & "   File2:  " & LocalFilename)
        Catch ex As Exception
            Errors.Add(ERR_VERSION_STRING & vbCrLf & vbTab & "Remote File:  " & ServerFile.Name & vbCrLf & vbTab & "Client File:  " & LocalFilename)
        End Try

        Return NeedsUpdate
    End Function

    ''' <summary>
    ''' Resolves the group's Target by replacing each "&lt;...&gt;" token with its directory value;
    ''' for example, "&lt;X&gt;\Bin" becomes the value of &lt;X&gt; followed by "\Bin". The next
    ''' search starts after the inserted value, so text inside a substituted value is not expanded
    ''' again. Every "&lt;" is expected to have a closing "&gt;".
    ''' </summary>
    Private Function GetTargetPathForGroup(ByVal GroupName As String) As String
        Dim fgi As New FGIFileObject(Path.Combine(TempPath, FGIFile))
        Dim TargetPath As String = fgi.PropertyValue(GroupName, "Target")
        fgi = Nothing

        Dim iStartVariable As Integer = TargetPath.IndexOf("<")
        Do Until iStartVariable < 0
            Dim iEndVariable As Integer = TargetPath.IndexOf(">", iStartVariable)
            Dim slVariable As String = TargetPath.Substring(iStartVariable, iEndVariable - iStartVariable + 1)
            Dim slValue As String = GetInstallShieldDirectoryVariable(slVariable, Path.Combine(TempPath, FGIFile))
            TargetPath = TargetPath.Replace(slVariable, slValue)
            iStartVariable = TargetPath.IndexOf("<", iStartVariable + slValue.Length)
        Loop

        Return TargetPath
    End Function

    ''' <summary>
    ''' Runs on the UI thread so the message box belongs to it; the Object that Invoke returns is
    ''' converted back to Boolean. Without CheckFirst it always returns True. With CheckFirst it
    ''' returns False when errors were recorded, when there is nothing to update, or when the user
    ''' answers No.
    ''' </summary>
    Private Function AskToDownload(ByVal UpdatesToDo As Boolean) As Boolean
        If Me.InvokeRequired Then
            Dim d As New AskToDownloadDelegate(AddressOf AskToDownload)
            Return Me.Invoke(d, New Object() {UpdatesToDo})
        Else
            If CheckFirst Then
                EventLog.Add("Checking for updates first - confirmation will be required.")
                SetStatus("Check complete.")
                EventLog.Add("Updates available:  " & UpdatesToDo)
                If Errors.Count = 0 Then
                    If UpdatesToDo Then
                        If MsgBox("There are updates available.  Would you like to retrieve them now?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                            Return False
                        End If
                    Else
                        SetStatus("There are no updates available at this time.")
                        Return False
                    End If
                Else
                    SetStatus("There were errors.  Please view the log.")
                    Return False
                End If
            Else
                EventLog.Add("Continuing with update process without confirmation.")
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' For each queued file, this backs up the existing target as name.backup in TempPath, copies
    ''' the downloaded file over it, deletes the temp copy, and logs the old and new versions. A
    ''' missing download or a failed copy restores every backup made so far and returns False, which
    ''' DoWork treats as cancellation. Backups are deleted only after all files succeed.
    ''' </summary>
    Private Function CopyFiles() As Boolean
        Dim PathFromBackup As String
        Dim BackupFiles As New Dictionary(Of String, String)

        For Each fg As FileGroup In UpdateFiles.Items
            Dim GroupPath As String = GetTargetPathForGroup(fg.Name)
            ' Creates the group's target folder when a new file lands in a folder that does not
            ' exist yet; an existing folder is left as is.
            IO.Directory.CreateDirectory(GroupPath)
            For Each f As String In fg.Files.Values
                Dim RemoteFile As String = Path.Combine(TempPath, Path.GetFileName(f))
                PathFromBackup = Path.Combine(TempPath, Path.GetFileName(f) & ".backup")
                Dim OldVersion As String
                Dim NewVersion As String

                AddDetail("  Updating:  " & Path.GetFileName(f))

                If Not File.Exists(RemoteFile) Then
                    EventLog.Add("Could not locate: " & RemoteFile)
                    Errors.Add(ERR_LOCATING_UPDATE & RemoteFile)
                    RestoreBackupFiles(BackupFiles)
                    Return False
                Else
                    If File.Exists(f) Then
                        OldVersion = FileVersion.FromFile(f).ToString
                    Else
                        OldVersion = "N/A"
                    End If
                    If File.Exists(RemoteFile) Then
                        NewVersion = FileVersion.FromFile(RemoteFile).ToString
                    Else
                        NewVersion = String.Format("ERROR: COULT NOT GET FILE VERSION FOR '{0}'", RemoteFile)
                    End If
                    Try
                        If File.Exists(f) Then
                            File.Copy(f, PathFromBackup, True)
                            ' Maps backup path to original path so RestoreBackupFiles knows where
                            ' each backup goes.
                            BackupFiles.Add(PathFromBackup, f)
                        End If
                        File.Copy(RemoteFile, f, True)
                        File.Delete(RemoteFile)

                        log.AddUpdatedFile(Path.GetFileName(f), OldVersion, NewVersion)
                        UpdatedFiles.Add(Path.GetFileName(f))
                    Catch ex As Exception
                        EventLog.Add("Could not update: " & Path.GetFileName(f))
                        EventLog.Add("Error:  " & ex.GetType.ToString)
                        EventLog.Add("Message:  " & ex.Message)
                        Errors.Add(ERR_UNKNOWN & vbTab & "Function:  CopyFiles" & vbTab & "  Error:  " & ex.GetType().ToString & " - " & ex.Message)
                        RestoreBackupFiles(BackupFiles)
                        Return False
                    End Try
                End If
            Next
        Next
        EventLog.Add(String.Empty)
        EventLog.Add("Removing backup files")
        For Each f As String In BackupFiles.Keys
            File.Delete(f)
        Next

        Return True
    End Function
    ''' <summary>
    ''' Copies each backup back and deletes it, then re-registers components. This is needed because
    ''' UnregisterObsolete unregistered every queued file before copying began. Files that fail to
    ''' register are added to RegisterFailedFiles, and any exception is logged and recorded in
    ''' Errors.
    ''' </summary>
    Private Sub RestoreBackupFiles(ByVal BackupFiles As Dictionary(Of String, String))
        EventLog.Add(String.Empty)
        EventLog.Add("Restoring backup files")

        Try
            For Each f As String In BackupFiles.Keys
                EventLog.Add("Restoring " & BackupFiles(f))
                File.Copy(f, BackupFiles(f), True)
                File.Delete(f)
            Next

            For Each fg As FileGroup In UpdateFiles.Items
                Dim isSelfRegistering As Boolean = fg.Properties("SelfRegistering").ToUpper = "YES"
                For Each f As String In fg.Files.Values
                    ' Re-registers a file if it was restored from backup, or if it exists but was
                    ' never replaced. A queued file that had no earlier copy and was never written
                    ' is skipped.
                    If BackupFiles.ContainsValue(f) OrElse (File.Exists(f) AndAlso Not UpdatedFiles.Contains(Path.GetFileName(f))) Then
                        If isSelfRegistering Then
                            If Not RegSvr32.RegServer(f) Then
                                RegisterFailedFiles(fg.Name).Files(f) = f
                            End If
                        Else
                            If COMEnabledAssemblies.Contains(Path.GetFileName(f).ToLower()) Then
                                If Not RegAsm(f, RegAsmAction.RegisterQuiet) Then
                                    RegisterFailedFiles(fg.Name).Files(f) = f
                                End If
                            End If
                        End If
                    End If
                Next
            Next

            ' Empties the caller's dictionary so the restored backups are not processed again.
            BackupFiles.Clear()
        Catch ex As Exception
            EventLog.Add("Could not restore backup files")
            EventLog.Add("Error:  " & ex.GetType.ToString)
            EventLog.Add("Message:  " & ex.Message)
            Errors.Add(ERR_UNKNOWN & vbTab & "Function:  RestoreBackupFiles" & vbTab & "  Error:  " & ex.GetType().ToString & " - " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Collects every queued target path and shows the lock dialog only when some file is in use.
    ''' Returns True only when the user cancels the wait, which DoWork turns into cancellation; runs
    ''' on the UI thread because it shows a modal dialog.
    ''' </summary>
    Private Function HasFileLocks() As Boolean
        If Me.InvokeRequired Then
            Dim d As New HasFileLocksDelegate(AddressOf HasFileLocks)
            Return Me.Invoke(d)
        Else
            Dim flist As New List(Of String)
            For Each fg As FileGroup In UpdateFiles.Items
                For Each f As String In fg.Files.Values
                    flist.Add(f)
                Next
            Next
            Dim frm As New frmFileLocks(flist.ToArray)
            frm.RefreshLocks(True)
            If frm.LockCount > 0 Then
                EventLog.Add("Had file locks... waiting for close.")
                If frm.ShowDialog(Me) = DialogResult.Cancel Then
                    EventLog.Add("User cancelled file lock wait... Aborting.")
                    frm.Dispose()
                    Return True
                Else
                    EventLog.Add("All file locks were released.")
                    frm.Dispose()
                End If
            Else
                frm.Dispose()
            End If
            frm = Nothing
            Return False
        End If
    End Function
    ''' <summary>
    ''' Runs before CopyFiles so components are unregistered from the binaries still installed.
    ''' Self-registering groups use RegSvr32. Other groups act only on names in
    ''' COMEnabledAssemblies, through RegAsm. Any failure is recorded per group.
    ''' </summary>
    Private Sub UnregisterObsolete()
        For Each fg As FileGroup In UpdateFiles.Items
            Dim isSelfRegistering As Boolean = fg.Properties("SelfRegistering").ToUpper = "YES"
            For Each f As String In fg.Files.Values
                If isSelfRegistering Then
                    If Not RegSvr32.UnRegServer(f) Then
                        UnregisterFailedFiles(fg.Name).Files(f) = f
                    End If
                Else
                    If COMEnabledAssemblies.Contains(Path.GetFileName(f).ToLower) Then
                        ' The exported type names are read from the file before unregistering, and
                        ' are then passed to the registry cleanup once RegAsm succeeds.
                        Dim ExportedTypes() As String = RegistryCleanup.GetExportedTypeNames(f)
                        If RegAsm(f, RegAsmAction.UnRegisterQuiet) = True Then
                            RegistryCleanup.CleanupExportedTypes(ExportedTypes)
                        Else
                            UnregisterFailedFiles(fg.Name).Files(f) = f
                        End If
                        ExportedTypes = Nothing
                    End If
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Mirrors UnregisterObsolete after CopyFiles, registering the new binaries by the same group
    ''' rules and recording failures per group.
    ''' </summary>
    Private Sub RegisterUpdates()
        For Each fg As FileGroup In UpdateFiles.Items
            Dim isSelfRegistering As Boolean = fg.Properties("SelfRegistering").ToUpper = "YES"
            For Each f As String In fg.Files.Values
                If isSelfRegistering Then
                    If Not RegSvr32.RegServer(f) Then
                        RegisterFailedFiles(fg.Name).Files(f) = f
                    End If
                Else
                    If COMEnabledAssemblies.Contains(Path.GetFileName(f).ToLower) Then
                        If Not RegAsm(f, RegAsmAction.RegisterQuiet) Then
                            RegisterFailedFiles(fg.Name).Files(f) = f
                        End If
                    End If
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Each file gets up to five attempts, and an attempt counts only if the download succeeds and
    ''' the byte length equals the expected size in UpdateDetails. After the fifth failure a
    ''' GALException ends the run before any installed file is touched.
    ''' </summary>
    Private Sub DownloadUpdates()
        Dim fInfo As System.IO.FileInfo
        Dim FilesToDownload As Integer
        Dim FilesDownloaded As Integer
        For Each fg As FileGroup In UpdateFiles.Items
            FilesToDownload += fg.Files.Count
        Next
        ' The extra slot keeps the bar short of full during downloads. For example, 3 files give a
        ' maximum of 4, and the bar shows 0, 1 and 2 of 4; completion later sets 100 of 100.
        FilesToDownload += 1        'For the sake of overall progress, add a file...
        For Each fg As FileGroup In UpdateFiles.Items
            For Index As Integer = 0 To fg.Files.Count - 1
                SetOverallProgress(FilesDownloaded, FilesToDownload)
                FilesDownloaded += 1
                Dim ShortFile As String = System.IO.Path.GetFileName(fg.Files(Index))
                ' Entries whose short name is empty are skipped without being counted as failures.
                If Not String.IsNullOrEmpty(ShortFile) Then
                    AddDetail("  Retrieving:  " & ShortFile)
                    Dim LocalFile As String = Path.Combine(TempPath, ShortFile)
                    EventLog.Add(String.Empty)

                    For RetryCount As Integer = 1 To 5
                        If DL.DownloadAsBinary(AppUpdateURL & ShortFile, LocalFile) Then
                            fInfo = New System.IO.FileInfo(LocalFile)
                            EventLog.Add(String.Format("Checking file size: {0}, Expected: {1}, Found {2}", ShortFile, UpdateDetails(ShortFile).Size, fInfo.Length))
                            If UpdateDetails(ShortFile).Size <> fInfo.Length Then
                                AddDetail("  File size mismatch:  " & ShortFile)
                                EventLog.Add("Error: File size mismatch:  " & ShortFile)
                            Else
                                Exit For
                            End If
                        Else
                            AddDetail("  Error retrieving:  " & ShortFile)
                            EventLog.Add("Error retrieving:  " & ShortFile)
                        End If
                        If RetryCount = 5 Then
                            AddDetail("  Download failed...")
                            EventLog.Add("Download failed...")
                            EventLog.Add(String.Empty)
                            Throw New GALException("Error downloading """ & ShortFile & """")
                        Else
                            AddDetail("  Retrying (attempt #" & RetryCount + 1 & ")...")
                            EventLog.Add("Retrying (attempt #" & RetryCount + 1 & ")...")
                        End If
                    Next
                End If
            Next Index
        Next
        EventLog.Add(String.Empty)
    End Sub

    ''' <summary>
    ''' Starts the application and polls every 10 ms, for up to about one second, until it has a
    ''' main window. It then brings the updater back to the foreground. Refresh is needed because
    ''' Process caches MainWindowHandle.
    ''' </summary>
    Private Sub RestartParentProgram()
        Dim Application As Process = Process.Start(AppEXEPath)
        Dim AppWaitMax As Integer = My.Computer.Clock.TickCount + 1000
        Do Until Application.MainWindowHandle <> IntPtr.Zero Or (My.Computer.Clock.TickCount >= AppWaitMax)
            Threading.Thread.Sleep(10)
            Application.Refresh()
        Loop
        SetForegroundWindow(Me.Handle)
        Me.Focus()
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        EventLog.Add("btnExit_Click")
        Me.Close()
    End Sub
    ''' <summary>
    ''' Moves pending errors and registration failures into the update log as warnings before
    ''' showing it. The Failed collections become Nothing, and the IsNot Nothing checks guard the
    ''' next click.
    ''' </summary>
    Private Sub btnViewLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewLog.Click
        Dim ErrString As String

        For Each ErrString In Errors
            log.AddWarning(ErrString)
        Next

        If UnregisterFailedFiles IsNot Nothing Then
            Dim FV As System.Diagnostics.FileVersionInfo
            For Each fg As FileGroup In UnregisterFailedFiles.Items
                For Each f As String In fg.Files.Values
                    FV = System.Diagnostics.FileVersionInfo.GetVersionInfo(f)
                    log.AddUnregisterFailedFile(f & vbTab & FV.FileVersion)
                Next
            Next
        End If

        If RegisterFailedFiles IsNot Nothing Then
            For Each fg As FileGroup In RegisterFailedFiles.Items
                For Each f As String In fg.Files.Values
                    Dim FV As System.Diagnostics.FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(f)
                    log.AddRegisterFailedFile(f & vbTab & FV.FileVersion)
                Next
            Next
        End If
        ' They stay in the log: a second View Log adds them no more.
        Errors.Clear()
        UnregisterFailedFiles = Nothing
        RegisterFailedFiles = Nothing

        Using frm As New frmLogViewer(log)
            frm.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' The setters marshal to the UI thread themselves, so these downloader events may be raised
    ''' from the worker thread.
    ''' </summary>
    Private Sub DL_DownloadRateChanged(ByVal sender As Object, ByVal e As DownloadRateChangedEventArgs) Handles DL.DownloadRateChanged
        SetDownloadRate(e.BytesPerSecond)
    End Sub
    Private Sub DL_FileProgress(ByVal sender As Object, ByVal e As FileProgressEventArgs) Handles DL.FileProgress
        SetFileProgress(e.PercentDone)
    End Sub
    Private Sub DL_StatusChanged(ByVal sender As Object, ByVal e As StatusChangedEventArgs) Handles DL.StatusChanged
        EventLog.Add(e.Status)
    End Sub

    ''' <summary>
    ''' Lower-case short names of assemblies registered through RegAsm when their group is not
    ''' self-registering; names are lower-cased before lookup.
    ''' </summary>
    Private ReadOnly COMEnabledAssemblies() As String = {"jimasimagingviewer.dll"}

    ''' <summary>
    ''' The steps run in dependency order: each check reads files downloaded just before it, and the
    ''' collections must exist before parsing and comparing. GALException is rethrown unchanged.
    ''' Other exceptions are logged with stack traces and rethrown. BackgroundWorker passes either
    ''' kind to RunWorkerCompleted as e.Error, while setting e.Cancel reports the run as cancelled.
    ''' </summary>
    Private Sub UpdateWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles UpdateWorker.DoWork
        Try
            SetStatus("Performing update...")
            DL = New FileDownloader

            Me.CheckInternetConnection()
            Me.CheckUpdateSiteAvailable()

            SetStatus("Retrieving update version info...")
            EventLog.Add("Version for " & AppName & "/" & AppProductName & ":  " & AppVersion.ToString)
            DownloadLatestFile()
            CheckThatUpdatesAreEnabled()
            CheckMinimumVersionRequirements()

            Me.DownloadUpdateControlList()
            Me.DownloadFGIFile()

            SetStatus("Comparing version info...")
            Me.CreateFileCollections()
            Me.ParseLatestFile()
            EventLog.Add("_Latest file parsed.")
            EventLog.Add("Building update info.")
            Dim UpdatesToDo As Boolean = Me.BuildUpdateInfo()
            EventLog.Add("Update info built.  Work to do:  " & UpdatesToDo)

            If Not Me.AskToDownload(UpdatesToDo) Then
                e.Cancel = True
                Exit Sub
            Else
                If UpdatesToDo Then
                    EventLog.Add("There are updates to get.  Retrieving.")
                    SetStatus("Retrieving updated files...")

                    Me.DownloadUpdates()
                    ' Resets the per-file bar once downloading is over, before the lock check and
                    ' the apply steps.
                    SetFileProgress(0)

                    SetStatus("Checking for file locks...")

                    If Me.HasFileLocks Then
                        e.Cancel = True
                        Exit Sub
                    End If
                    ' Writes the ForcePropagate value under the product's machine registry key
                    ' before any installed file changes.
                    SaveRegSetting(jmSettingType.LocalMachineSetting, "SOFTWARE\Talrazo Associates, Ltd\" & AppProductName, "ForcePropagate", "1")

                    SetStatus("Applying updates...")
                    EventLog.Add("Unregistering old versions of components.")
                    Me.UnregisterObsolete()
                    EventLog.Add("Updating old versions of components.")
                    If Not Me.CopyFiles() Then
                        e.Cancel = True
                        Exit Sub
                    End If
                    SetFileProgress(100)
                    EventLog.Add("Registering new versions of components.")
                    Me.RegisterUpdates()
                Else
                    EventLog.Add("There was no work to do.")
                End If
            End If

            ' Stores NewVersion as the installed version whenever the run reaches this point,
            ' including when no file needed updating. The temp control files are deleted only on
            ' this path.
            EventLog.Add("Updating app version info for app:  " & AppProductName & ".  Old version:  " & AppVersion.ToString & ".  New version:  " & NewVersion.ToString)
            SaveGALSetting(AppProductName, String.Empty, "VersionString.NET", NewVersion.ToString)
            File.Delete(Path.Combine(TempPath, LatestFile))
            File.Delete(Path.Combine(TempPath, FGIFile))
            File.Delete(Path.Combine(TempPath, UpdateControlList))
        Catch ex As GALException
            Throw
        Catch ex As Exception
            EventLog.Add("Error in UpdateWorker_DoWork:  " & ex.Message)
            EventLog.Add("StackTrace:  " & ex.StackTrace)
            If ex.InnerException IsNot Nothing Then
                EventLog.Add("InnerException:  " & ex.InnerException.Message)
                EventLog.Add("StackTrace:  " & ex.InnerException.StackTrace)
            End If
            Throw
        Finally
            DL = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Runs on the UI thread. Cancelled and failed runs show a status, and only errors get a
    ''' message box. The log is sent unless both CheckFirst and SuppressUI are set.
    ''' </summary>
    Private Sub UpdateWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles UpdateWorker.RunWorkerCompleted
        If e.Cancelled Then
            SetStatus("Update aborted!")
        End If
        If e.Error IsNot Nothing Then
            SetStatus("Update failed!")
            MsgBox(e.Error.Message, MsgBoxStyle.Information, My.Application.Info.ProductName)
        End If
        ' Must be cleared before any close request below, because FormClosing cancels while
        ' UpdateWorker is not Nothing.
        UpdateWorker = Nothing

        If Not CheckFirst Or Not SuppressUI Then
            SetStatus("Sending log...")
            EventLog.Send()
        End If

        'We're done just keep the app open until user exits.
        btnViewLog.Enabled = True
        btnExit.Enabled = True
        If e.Error Is Nothing AndAlso Not e.Cancelled Then
            SetStatus("Done!")
            SetOverallProgress(100, 100)
            SetFileProgress(100)
            ' Errors can be non-empty even after a successful run, for example from
            ' CompareVersions or ParseLatestFile.
            If Errors IsNot Nothing AndAlso Errors.Count > 0 Then
                If MsgBox("There may be additional error messages that could assist tech support in tracking down the problem.  Would you like to view them?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    btnViewLog.PerformClick()
                End If
            End If
            ' The parent program is restarted only after a run that neither failed nor was
            ' cancelled.
            If ShouldRestartParentProgram Then RestartParentProgram()
        End If

        'End the running of the updater.
        If SuppressUI Or e.Cancelled Then
            btnExit.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Makes the window topmost as soon as it has a handle; the NOSIZE and NOMOVE flags make
    ''' SetWindowPos ignore the zero position and size.
    ''' </summary>
    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        MyBase.OnHandleCreated(e)

        Me.Focus()
        SetWindowPos(Handle, HWND_TOPMOST, 0, 0, 0, 0, SWP_NOSIZE Or SWP_NOMOVE)
    End Sub
    ''' <summary>
    ''' Merges the old shortcut folders into the new ones, in both the per-user and the common
    ''' Programs folders. A failure is only reported and does not stop the update. The worker is
    ''' started from Shown so the form has a handle for the Invoke calls it makes.
    ''' </summary>
    Private Sub StatusForm_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        Try
            Dim OldPath As String = Path.Combine(FolderFunctions.GetSpecialFolder(FolderFunctions.CSIDL_FOLDERS.CSIDL_PROGRAMS), "J I M A S")
            Dim NewPath As String = Path.Combine(FolderFunctions.GetSpecialFolder(FolderFunctions.CSIDL_FOLDERS.CSIDL_PROGRAMS), "PC JIMS")
            MergeDirectories(OldPath, NewPath, False)

            OldPath = Path.Combine(FolderFunctions.GetSpecialFolder(FolderFunctions.CSIDL_FOLDERS.CSIDL_COMMON_PROGRAMS), "J I M A S")
            NewPath = Path.Combine(FolderFunctions.GetSpecialFolder(FolderFunctions.CSIDL_FOLDERS.CSIDL_COMMON_PROGRAMS), "PC JIMS")
            MergeDirectories(OldPath, NewPath, False)
        Catch ex As Exception
            MsgBox("Error moving shortcut folders: " & ex.Message, MsgBoxStyle.Information, "Error")
        End Try
        UpdateWorker = New BackgroundWorker
        UpdateWorker.WorkerReportsProgress = True
        UpdateWorker.WorkerSupportsCancellation = False

        UpdateWorker.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Deletes and recreates TempPath so leftover files from an earlier run cannot be taken for
    ''' fresh downloads. CopyFiles uses any file there with a matching name. A failed delete is
    ''' ignored, and CreateDirectory then leaves the existing folder in place.
    ''' </summary>
    Private Sub StatusForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.lstStatus.Items.Clear()
        Retried = False
        ' Errors and UpdatedFiles must exist before Shown starts the worker, which writes to both.
        Me.Errors = New List(Of String)
        Me.UpdatedFiles = New List(Of String)
        If Directory.Exists(TempPath) Then
            Try
                Directory.Delete(TempPath, True)
            Catch ex As Exception

            End Try
        End If
        Directory.CreateDirectory(TempPath)
        Me.log = New UpdateLog
        Me.EventLog = New EventLog
        EventLog.Add("AppEXEPath: " & AppEXEPath)
        EventLog.Add("TempPath: " & TempPath)
        EventLog.Add("AppProductName: " & AppProductName)
        EventLog.Add("AppName: " & AppName)
        EventLog.Add("AppVersion: " & AppVersion.ToString)
        EventLog.Add("LatestFile: " & LatestFile)
        EventLog.Add("FGIFile: " & FGIFile)
        EventLog.Add("MainUpdateURL: " & MainUpdateURL)
        EventLog.Add("AppUpdateURL: " & AppUpdateURL)
        AddDetail("TempPath:  " & TempPath)
        Me.AddDetail("Logging to:  " & EventLog.Filename)

        AddDetail("Load:  Done.")
        SetDownloadRate(-1)
    End Sub
    ''' <summary>
    ''' Blocks every close, including btnExit, while a run is in progress.
    ''' </summary>
    Private Sub StatusForm_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        If UpdateWorker IsNot Nothing Then e.Cancel = True
    End Sub
    ''' <summary>
    ''' Drops the run's collections and log once the form has closed.
    ''' </summary>
    Private Sub StatusForm_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        RemoteFiles = Nothing
        UpdateFiles = Nothing
        UnregisterFailedFiles = Nothing
        RegisterFailedFiles = Nothing
        RemoteFileDetails = Nothing
        UpdateDetails = Nothing
        Errors = Nothing
        UpdatedFiles = Nothing
        log = Nothing
    End Sub
End Class
