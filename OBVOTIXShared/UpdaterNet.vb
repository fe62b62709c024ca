Imports System.Collections.Specialized
Imports OBVOTIX.CommonTools
Imports OBVOTIX.Connection

Namespace OBVOTIXUpdaterNet

    ''' <summary>
    ''' Starts the separate Update Manager program and keeps, per program, the address of the update
    ''' site it reads.
    ''' </summary>
    Public Class Updater

        Public Const UpdateManagerEXE As String = "OBVOTIXUpdateManager.exe"

        Public Shared Function GetUpdaterMutexName(ByVal ProductName As String) As String
            ' A backslash in a kernel object name marks a namespace such as "Global\", so it is
            ' replaced: "Suite\App" gives "OBVOTIXUpdateManager_Suite_App".
            Return "OBVOTIXUpdateManager_" & ProductName.Replace("\", "_")
        End Function

        ''' <summary>The address of the update site that the Update Manager reads for the running program.</summary>
        Public Shared Sub ChangeSettings()
            ' The setting is keyed by the executable's name without its extension, so two copies
            ' of a program with the same name share one address.
            Dim AppName As String = IO.Path.GetFileNameWithoutExtension(Application.ExecutablePath)
            Dim URL As String = GetGALSetting(AppName, "", "OBVOTIXUpdateURL.NET", "")
            ' The box starts with the stored address. Cancel returns an empty string, the same as
            ' clearing the box.
            URL = InputBox("Address of the update site:", "Updater Settings", URL).Trim
            ' An empty answer leaves the stored address as it was, so this dialog cannot clear the
            ' setting.
            If URL <> String.Empty Then SaveGALSetting(AppName, "", "OBVOTIXUpdateURL.NET", URL)
        End Sub

        ''' <summary>
        ''' Starts the Update Manager (by default the one beside the running program) on a program
        ''' (by default the running one).
        ''' </summary>
        Public Shared Sub Update(ByVal UpdaterPath As String, ByVal AppEXEPath As String, ByVal WorkingDirectory As String, _
                                 ByVal ShowErrors As Boolean, ByVal WaitForExit As Boolean, ByVal HideWindow As Boolean, ByVal UseShellExecute As Boolean)
            ' Only Nothing selects a default. An empty string is kept and then fails the existence
            ' check below.
            If UpdaterPath Is Nothing Then UpdaterPath = IO.Path.Combine(Application.StartupPath, UpdateManagerEXE)
            If AppEXEPath Is Nothing Then AppEXEPath = Application.ExecutablePath
            If Not IO.File.Exists(UpdaterPath) Then
                If ShowErrors Then MsgBox("The Update Manager was not found:  " & UpdaterPath, MsgBoxStyle.Exclamation, "Update")
                Return
            End If
            ' The program path is wrapped in quotes so a path with spaces reaches the Update
            ' Manager as one argument. The working directory defaults to the Update Manager's own
            ' folder.
            Dim Info As New ProcessStartInfo(UpdaterPath, """" & AppEXEPath & """") With {
                .UseShellExecute = UseShellExecute, .WorkingDirectory = If(WorkingDirectory, IO.Path.GetDirectoryName(UpdaterPath))}
            If HideWindow Then Info.WindowStyle = ProcessWindowStyle.Hidden
            ' Disposing releases only the process handle; the Update Manager keeps running.
            ' Without WaitForExit this returns as soon as it has started.
            Using UpdaterProcess As Process = Process.Start(Info)
                If WaitForExit Then UpdaterProcess.WaitForExit()
            End Using
        End Sub

    End Class

    ''' <summary>A product's version, such as 1.4.2.</summary>
    Public Class PatchVersion
        ''' <summary>
        ''' Parts missing from the string stay 0, so "1.4" reads as 1.4.0.
        ''' </summary>
        Public Major, Minor, Patch As Integer
        Private ReadOnly m_IsEmpty As Boolean

        Public Sub New(ByVal VersionString As String)
            ' A string of only spaces counts as empty, the same as Nothing or "".
            m_IsEmpty = String.IsNullOrEmpty(VersionString) OrElse VersionString.Trim = String.Empty
            If m_IsEmpty Then Return
            Dim Parts() As String = VersionString.Trim.Split("."c)
            Major = CInt(Parts(0))
            If Parts.Length > 1 Then Minor = CInt(Parts(1))
            If Parts.Length > 2 Then Patch = CInt(Parts(2))
        End Sub

        Public ReadOnly Property IsEmpty As Boolean
            Get
                ' The fields are public, so an empty version becomes non-empty once any of them is
                ' set to a non-zero value.
                Return m_IsEmpty AndAlso Major = 0 AndAlso Minor = 0 AndAlso Patch = 0
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return String.Format("{0}.{1}.{2}", Major, Minor, Patch)
        End Function

        ''' <summary>
        ''' Parts are compared as numbers in order, so 1.10.0 is greater than 1.9.5 because 10 &gt;
        ''' 9. Equal versions make both operators below return False.
        ''' </summary>
        Private Function CompareTo(ByVal Other As PatchVersion) As Integer
            If Major <> Other.Major Then Return Major.CompareTo(Other.Major)
            If Minor <> Other.Minor Then Return Minor.CompareTo(Other.Minor)
            Return Patch.CompareTo(Other.Patch)
        End Function

        Public Shared Operator <(ByVal a As PatchVersion, ByVal b As PatchVersion) As Boolean
            ' A Nothing left operand throws a NullReferenceException, because the comparison is
            ' called on it.
            Return a.CompareTo(b) < 0
        End Operator

        Public Shared Operator >(ByVal a As PatchVersion, ByVal b As PatchVersion) As Boolean
            Return a.CompareTo(b) > 0
        End Operator
    End Class

    ''' <summary>A file's version, such as 1.0.2.0; empty for a file that has none.</summary>
    Public Class FileVersion
        Private ReadOnly Parts() As Integer

        Public Sub New(ByVal VersionString As String)
            If String.IsNullOrEmpty(VersionString) Then VersionString = String.Empty
            Parts = VersionString.Replace(","c, "."c).Split(New Char() {"."c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(p) CInt(p.Trim)).ToArray
        End Sub

        Public Shared Function FromFile(ByVal Filename As String) As FileVersion
            ' FileVersionInfo gives Nothing for a file without a version resource, which becomes
            ' an empty version here.
            Return New FileVersion(FileVersionInfo.GetVersionInfo(Filename).FileVersion)
        End Function

        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return Parts.Length = 0
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return String.Join(".", Parts)
        End Function

        Private Function Part(ByVal Index As Integer) As Integer
            ' Positions past the end read as 0, which lets versions of different lengths be
            ' compared.
            Return If(Index < Parts.Length, Parts(Index), 0)
        End Function

        Public Shared Operator =(ByVal a As FileVersion, ByVal b As FileVersion) As Boolean
            For i As Integer = 0 To Math.Max(a.Parts.Length, b.Parts.Length) - 1
                If a.Part(i) <> b.Part(i) Then Return False
            Next
            Return True
        End Operator

        Public Shared Operator <>(ByVal a As FileVersion, ByVal b As FileVersion) As Boolean
            Return Not a = b
        End Operator
    End Class

    Public Class UpdateFileInfo
        Public ReadOnly Name As String
        Public ReadOnly Version As FileVersion
        Public ReadOnly Size As Integer

        Public Sub New(ByVal Name As String, ByVal Version As FileVersion, ByVal Size As Integer)
            Me.Name = Name
            Me.Version = Version
            Me.Size = Size
        End Sub
    End Class

    Public Class UpdateFileCollection
        ''' <summary>
        ''' File names are matched without regard to case.
        ''' </summary>
        Private ReadOnly Files As New Dictionary(Of String, UpdateFileInfo)(StringComparer.OrdinalIgnoreCase)

        Default Public Property Item(ByVal Name As String) As UpdateFileInfo
            Get
                ' An unknown name throws KeyNotFoundException. The setter adds a new entry or
                ' replaces an existing one.
                Return Files(Name)
            End Get
            Set(ByVal Value As UpdateFileInfo)
                Files(Name) = Value
            End Set
        End Property
    End Class

    ''' <summary>A group of files that go to one target folder; Files is keyed by path and read by position too.</summary>
    Public Class FileGroup
        Public ReadOnly Name As String
        ''' <summary>
        ''' With an OrderedDictionary, entries can be read by key (case-insensitive) or by their
        ''' insertion position.
        ''' </summary>
        Public ReadOnly Files As New OrderedDictionary(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Properties As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(ByVal Name As String)
            Me.Name = Name
        End Sub
    End Class

    Public Class FileGroupCollection
        Private ReadOnly Groups As New Dictionary(Of String, FileGroup)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(ByVal GroupName As String) As FileGroup
            Get
                ' An unknown group name throws KeyNotFoundException.
                Return Groups(GroupName)
            End Get
        End Property

        Public ReadOnly Property Items As ICollection(Of FileGroup)
            Get
                Return Groups.Values
            End Get
        End Property

        Public Sub Add(ByVal Group As FileGroup)
            ' A group whose name matches an existing one, in any case, replaces it.
            Groups(Group.Name) = Group
        End Sub
    End Class

    ''' <summary>
    ''' An _FGI file: "[Group]" starts a group, "Name=Value" lines below it are its properties, and
    ''' lines that start with "'" (such as "' IS:AppName ...") are not groups.
    ''' </summary>
    Public Class FGIFileObject
        Private ReadOnly Groups As New FileGroupCollection

        Public Sub New(ByVal Filename As String)
            Dim Group As FileGroup = Nothing
            ' Lines are trimmed first. Lines before the first "[...]" header are ignored because
            ' Group is still Nothing.
            For Each Line As String In IO.File.ReadAllLines(Filename).Select(Function(l) l.Trim)
                If Line.StartsWith("[") AndAlso Line.EndsWith("]") Then
                    ' Spaces inside the brackets are dropped: "[ Main ]" names the group "Main".
                    Group = New FileGroup(Line.Substring(1, Line.Length - 2).Trim)
                    ' If a header repeats, the new group replaces the earlier one in Groups, so
                    ' the earlier group's properties are lost.
                    Groups.Add(Group)
                ElseIf Group IsNot Nothing AndAlso Line.Contains("=") AndAlso Not Line.StartsWith("'") Then
                    ' The key is the text before the first "=", and the value is everything after
                    ' it, so "Cmd=a=b" gives "Cmd" = "a=b". A repeated key keeps its last value.
                    Group.Properties(Line.Split("="c)(0).Trim) = Line.Substring(Line.IndexOf("="c) + 1).Trim
                End If
            Next
        End Sub

        Public Sub AddGroupInfoToFileGroupCollection(ByVal Collection As FileGroupCollection)
            For Each Source As FileGroup In Groups.Items
                ' Each group is copied so that this object and the collection do not share
                ' Properties dictionaries. Files is not copied; the parser never fills it.
                Dim Group As New FileGroup(Source.Name)
                For Each p As KeyValuePair(Of String, String) In Source.Properties
                    ' Add cannot meet a duplicate, because the source dictionary uses the same
                    ' case-insensitive comparer.
                    Group.Properties.Add(p.Key, p.Value)
                Next
                ' A group already in the collection with the same name is replaced, along with its
                ' Files.
                Collection.Add(Group)
            Next
        End Sub

        Public Function PropertyValue(ByVal GroupName As String, ByVal PropertyName As String) As String
            ' A missing group or a missing property throws KeyNotFoundException.
            Return Groups(GroupName).Properties(PropertyName)
        End Function
    End Class

    ''' <summary>What an update did, for the log viewer.</summary>
    Public Class UpdateLog
        Private ReadOnly Lines As New List(Of String)

        Public Sub AddWarning(ByVal Warning As String)
            Lines.Add("Warning:  " & Warning)
        End Sub

        Public Sub AddUnregisterFailedFile(ByVal FileInfo As String)
            Lines.Add("Unregister failed:  " & FileInfo)
        End Sub

        Public Sub AddRegisterFailedFile(ByVal FileInfo As String)
            Lines.Add("Register failed:  " & FileInfo)
        End Sub

        Public Sub AddUpdatedFile(ByVal Name As String, ByVal OldVersion As String, ByVal NewVersion As String)
            Lines.Add(String.Format("Updated:  {0}{1}{2} -> {3}", Name, vbTab, OldVersion, NewVersion))
        End Sub

        Public Overrides Function ToString() As String
            Return String.Join(vbCrLf, Lines)
        End Function
    End Class

    ''' <summary>A log file of what happens during an update, mailed at the end.</summary>
    Public Class EventLog
        ''' <summary>
        ''' The name is fixed when the object is created. The millisecond stamp keeps names apart,
        ''' except for logs created in the same millisecond.
        ''' </summary>
        Public ReadOnly Filename As String = IO.Path.Combine(IO.Path.GetTempPath(), "OBVOTIXUpdateManager_" & Now.ToString("yyyyMMdd_HHmmss_fff") & ".log")

        Public Sub Add(ByVal Line As String)
            ' The lock serializes appends from threads that share this instance. It does not guard
            ' other instances or processes writing the same file.
            SyncLock Me
                IO.File.AppendAllText(Filename, Now.ToString("HH:mm:ss") & vbTab & Line & vbCrLf)
            End SyncLock
        End Sub

        Public Sub Send()
            ' The file exists only after the first Add, so calling Send before any Add makes
            ' ReadAllText throw FileNotFoundException.
            ErrorHandler.Send("Update log: " & IO.Path.GetFileName(Filename), IO.File.ReadAllText(Filename))
        End Sub
    End Class

    Public Enum RegAsmAction
        RegisterQuiet
        UnRegisterQuiet
    End Enum

    Public Module Registration

        ''' <summary>Runs the framework's RegAsm tool on an assembly; False when it fails or is not there.</summary>
        Public Function RegAsm(ByVal Filename As String, ByVal Action As RegAsmAction) As Boolean
            ' The directory belongs to the runtime running this code, so the RegAsm found matches
            ' that framework version and bitness.
            Dim Tool As String = IO.Path.Combine(Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory(), "RegAsm.exe")
            If Not IO.File.Exists(Tool) Then Return False
            ' For registration this gives "\"path\" /codebase /silent"; /codebase records the
            ' assembly's file location in the registry.
            Dim Arguments As String = """" & Filename & If(Action = RegAsmAction.RegisterQuiet, """ /codebase /silent", """ /unregister /silent")
            Using RegAsmProcess As Process = Process.Start(New ProcessStartInfo(Tool, Arguments) With {.UseShellExecute = False, .CreateNoWindow = True})
                RegAsmProcess.WaitForExit()
                ' The method blocks until RegAsm ends. Only exit code 0 counts as success.
                Return RegAsmProcess.ExitCode = 0
            End Using
        End Function

    End Module

    Public Class FileLocks

        ''' <summary>The other processes that have one of the files mapped (matched by full path).</summary>
        Public Shared Function GetProcessesLockingFile(ByVal Filenames() As String) As List(Of Process)
            ' Full paths let relative names match the absolute paths that processes report.
            ' Matching ignores case.
            Dim Paths As New HashSet(Of String)(Filenames.Select(Function(f) IO.Path.GetFullPath(f)), StringComparer.OrdinalIgnoreCase)
            Dim Locking As New List(Of Process)
            Dim Own As Integer = Process.GetCurrentProcess.Id
            For Each p As Process In Process.GetProcesses()
                Try
                    ' The current process is skipped. A process that exits or refuses access
                    ' throws here and is left out.
                    If p.Id <> Own AndAlso MappedFiles(p).Any(Function(f) Paths.Contains(f)) Then Locking.Add(p)
                Catch ex As Exception
                    ' A process that ended or can't be read holds nothing we can see.
                End Try
            Next
            Return Locking
        End Function

        ''' <summary>
        ''' The full paths of the files the process has mapped: from /proc/PID/maps where there is one
        ''' (Mono gives every module the runtime's FileName), else from its modules.
        ''' </summary>
        Private Shared Function MappedFiles(ByVal p As Process) As IEnumerable(Of String)
            Dim Maps As String = "/proc/" & p.Id & "/maps"
            ' With no maps file, for example on Windows, only the modules the process has loaded
            ' are seen, not files it opened in other ways.
            If Not IO.File.Exists(Maps) Then Return p.Modules.Cast(Of ProcessModule).Select(Function(m) m.FileName)
            ' A line ends with the mapped file's path, from its first "/".
            Return IO.File.ReadAllLines(Maps).Where(Function(l) l.Contains("/")).Select(Function(l) l.Substring(l.IndexOf("/"c)))
        End Function

        ''' <summary>The process's name and ID, and the programs it runs (under Mono the process is mono's).</summary>
        Public Shared Function GetProcessDescription(ByVal p As Process) As String
            ' Only module names ending in ".exe" are kept. ModuleName has no folder.
            Dim Programs As IEnumerable(Of String) = p.Modules.Cast(Of ProcessModule).Select(Function(m) m.ModuleName).Where(Function(m) m.EndsWith(".exe", StringComparison.OrdinalIgnoreCase))
            ' The result looks like "notepad (process 42):  notepad.exe".
            Return String.Format("{0} (process {1}):  {2}", p.ProcessName, p.Id, String.Join(", ", Programs))
        End Function

    End Class

End Namespace
