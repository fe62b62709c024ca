Imports Npgsql
Imports OBVOTIX.Connection.AS400

Namespace OBVOTIX.Connection

    ''' <summary>
    ''' Chooses the registry root that SaveRegSetting writes under: LocalMachine for the first
    ''' member, CurrentUser otherwise.
    ''' </summary>
    Public Enum jmSettingType
        LocalMachineSetting
        CurrentUserSetting
    End Enum

    ''' <summary>The settings of the maker's programs, kept in the registry (under Mono, in its files).</summary>
    Public Module Registry

        ''' <summary>
        ''' Root of every GAL setting. GALKeyPath appends the program and section to it.
        ''' </summary>
        Public Const GALRoot As String = "SOFTWARE\Talrazo Associates, Ltd\"

        Private Function GALKeyPath(ByVal AppName As String, ByVal Section As String) As String
            ' TrimEnd drops the trailing backslash left by an empty Section. For example, AppName
            ' "OBVOTIX" with Section "" gives the root followed by "OBVOTIX", which is the
            ' program's own key.
            Return (GALRoot & AppName & "\" & Section).TrimEnd("\"c)
        End Function

        ''' <summary>
        ''' Reads only under CurrentUser. It returns Default both when the key path is missing and
        ''' when the value name is missing under an existing key.
        ''' </summary>
        Public Function GetGALSetting(ByVal AppName As String, ByVal Section As String, ByVal Key As String, ByVal [Default] As String) As String
            Using RegKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(GALKeyPath(AppName, Section))
                If RegKey Is Nothing Then Return [Default]
                Return CStr(RegKey.GetValue(Key, [Default]))
            End Using
        End Function

        Public Sub SaveGALSetting(ByVal AppName As String, ByVal Section As String, ByVal Key As String, ByVal Value As String)
            ' Always writes under CurrentUser, the same root GetGALSetting reads from, so a saved
            ' value is read back by the same user.
            SaveRegSetting(jmSettingType.CurrentUserSetting, GALKeyPath(AppName, Section), Key, Value)
        End Sub

        Public Sub SaveRegSetting(ByVal SettingType As jmSettingType, ByVal KeyPath As String, ByVal Name As String, ByVal Value As String)
            Dim Root As Microsoft.Win32.RegistryKey = If(SettingType = jmSettingType.LocalMachineSetting, _
                Microsoft.Win32.Registry.LocalMachine, Microsoft.Win32.Registry.CurrentUser)
            ' CreateSubKey opens the key, or creates it and any missing parents, so saving never
            ' needs the path to exist beforehand.
            Using RegKey As Microsoft.Win32.RegistryKey = Root.CreateSubKey(KeyPath)
                RegKey.SetValue(Name, Value)
            End Using
        End Sub

    End Module

    ''' <summary>
    ''' A session on the AS400; here a PostgreSQL server, where each employee signs on as a server role
    ''' of its own. The server's address is the connection profile kept at Information.CAEProfilePath.
    ''' </summary>
    Public Class Database

        Public Enum CAEValidationResult
            Valid
            Invalid
        End Enum

        ''' <summary>The open session that TimeClock and Tables work through.</summary>
        Public Shared Property Current As Database

        ''' <summary>
        ''' Fixed by the constructor. When True, Open reports a failed sign-on in a message box, and
        ''' it returns False either way.
        ''' </summary>
        Private ReadOnly ShowErrors As Boolean
        ''' <summary>
        ''' Set only by a successful Open, in upper case, so it stays Nothing before sign-on and
        ''' after a failed attempt.
        ''' </summary>
        Private m_UserID As String
        ''' <summary>
        ''' The live PostgreSQL connection. It is Nothing before Open, after a failed Open and after
        ''' Close, and CreateCommand binds new commands to it.
        ''' </summary>
        Private Connection As NpgsqlConnection

        Public Sub New(ByVal ShowErrors As Boolean)
            Me.ShowErrors = ShowErrors
        End Sub

        Public ReadOnly Property UserID As String
            Get
                Return m_UserID
            End Get
        End Property

        Public ReadOnly Property WorkstationID As String
            Get
                ' The machine name in upper case, which OBVOTIXSessionInfo shows and which is
                ' passed on where a workstation ID is needed.
                Return Environment.MachineName.ToUpper
            End Get
        End Property

        Private Shared ReadOnly Property ProfileFile As String
            Get
                ' Connection.ini sits in the CAE folder under the common files path, so every user
                ' of the machine shares one profile.
                Return IO.Path.Combine(Information.CAEProfilePath, "Connection.ini")
            End Get
        End Property

        ''' <summary>The connection profile: Server, Port and Database, one "Name=Value" a line.</summary>
        Public Shared Function ReadProfile() As Dictionary(Of String, String)
            ' The defaults apply to any key the file lacks. The comparer makes keys
            ' case-insensitive, so a line "server=db2" replaces the default "Server".
            Dim Profile As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
                {"Server", "localhost"}, {"Port", "5432"}, {"Database", "obvotix"}}
            If IO.File.Exists(ProfileFile) Then
                For Each Line As String In IO.File.ReadAllLines(ProfileFile)
                    ' The key is the text before the first "=" and the value is everything after
                    ' it, both trimmed. "Server = db2" gives Server "db2", and "Note=a=b" gives
                    ' Note "a=b". Lines without "=" are skipped, and a later line with the same
                    ' key wins.
                    If Line.Contains("=") Then Profile(Line.Split("="c)(0).Trim) = Line.Substring(Line.IndexOf("="c) + 1).Trim
                Next
            End If
            Return Profile
        End Function

        ''' <summary>
        ''' The role name sent to the server is the trimmed user ID in lower case, while UserID
        ''' keeps it in upper case: " jdoe " signs on as jdoe and shows as JDOE. CInt on Port throws
        ''' if the profile holds a non-number.
        ''' </summary>
        Public Function Open(ByVal UserID As String, ByVal Password As String, ByVal Pooling As Boolean) As Boolean
            Dim Profile As Dictionary(Of String, String) = ReadProfile()
            Dim Builder As New NpgsqlConnectionStringBuilder With {
                .Host = Profile("Server"), .Port = CInt(Profile("Port")), .Database = Profile("Database"),
                .Username = UserID.Trim.ToLower, .Password = Password, .Pooling = Pooling}
            Connection = New NpgsqlConnection(Builder.ConnectionString)
            Try
                Connection.Open()
            Catch ex As Exception When TypeOf ex Is NpgsqlException OrElse TypeOf ex Is Net.Sockets.SocketException
                Connection.Dispose()
                Connection = Nothing
                If ShowErrors Then MsgBox("Could not sign on:  " & ex.Message, MsgBoxStyle.Exclamation, "Sign On")
                Return False
            End Try
            m_UserID = UserID.Trim.ToUpper
            ' A successful Open makes this instance the shared session that TimeClock and Tables
            ' use, replacing any earlier one without closing it.
            Current = Me
            Return True
        End Function

        Public Sub Close()
            If Connection IsNot Nothing Then Connection.Dispose()
            Connection = Nothing
            ' Current is cleared only when it points at this instance, so closing an older session
            ' leaves a newer one in place.
            If Current Is Me Then Current = Nothing
        End Sub

        ''' <summary>
        ''' NamesAndValues holds pairs in order, name then value, such as "user", UserID, "today",
        ''' Today. Each name is used without the "@" that marks it in the SQL.
        ''' </summary>
        Public Function CreateCommand(ByVal SQL As String, ParamArray NamesAndValues() As Object) As NpgsqlCommand
            Dim Command As New NpgsqlCommand(SQL, Connection)
            For i As Integer = 0 To NamesAndValues.Length - 1 Step 2
                Command.Parameters.AddWithValue(CStr(NamesAndValues(i)), NamesAndValues(i + 1))
            Next
            Return Command
        End Function

        ''' <summary>The Server Settings dialog; True when the user changed the server.</summary>
        Public Function ChangeConnection() As Boolean
            Dim Profile As Dictionary(Of String, String) = ReadProfile()
            Dim OldServer As String = Profile("Server") & ":" & Profile("Port")
            ' InputBox returns an empty string on Cancel, which the next line treats the same as
            ' making no change.
            Dim NewServer As String = InputBox("Server (host:port) of the database " & Profile("Database") & ":", "Server Settings", OldServer).Trim
            ' The comparison ignores case, so "DB1:5432" against "db1:5432" counts as no change
            ' and writes nothing.
            If NewServer = String.Empty OrElse NewServer.Equals(OldServer, StringComparison.OrdinalIgnoreCase) Then Return False
            Profile("Server") = NewServer.Split(":"c)(0)
            ' "db2:5433" sets Server db2 and Port 5433. A bare "db2" keeps the profile's port.
            ' Only the first two ":" parts are used.
            If NewServer.Contains(":") Then Profile("Port") = NewServer.Split(":"c)(1)
            Dim Port As Integer
            ' The port is checked before anything is written, so a rejected port leaves
            ' Connection.ini as it was.
            If Not Integer.TryParse(Profile("Port"), Port) OrElse Port < 1 OrElse Port > 65535 Then
                MsgBox("The port must be a number from 1 to 65535.", MsgBoxStyle.Exclamation, "Server Settings")
                Return False
            End If
            IO.Directory.CreateDirectory(Information.CAEProfilePath)
            ' The whole profile is rewritten, defaults included, one "Name=Value" a line, so
            ' ReadProfile reads it back unchanged.
            IO.File.WriteAllLines(ProfileFile, Profile.Select(Function(p) p.Key & "=" & p.Value))
            Return True
        End Function

        ''' <summary>Checks this workstation's connection profile against those the server approves.</summary>
        Public Function IsApprovedConfiguration() As CAEValidationResult
            Dim Profile As Dictionary(Of String, String) = ReadProfile()
            ' The server name is compared without regard to case, while port and database must
            ' match exactly. A profile with a non-numeric Port makes CInt throw before the query
            ' runs.
            Using Command As NpgsqlCommand = CreateCommand( _
                "SELECT count(*) FROM approved_config WHERE lower(server) = lower(@server) AND port = @port AND database = @database", _
                "server", Profile("Server"), "port", CInt(Profile("Port")), "database", Profile("Database"))
                Return If(CLng(Command.ExecuteScalar()) > 0, CAEValidationResult.Valid, CAEValidationResult.Invalid)
            End Using
        End Function

    End Class

End Namespace

Namespace OBVOTIX.Connection.AS400

    Public Class FolderFunctions

        Public Enum CSIDL_FOLDERS
            CSIDL_PROGRAMS = &H2
            CSIDL_COMMON_PROGRAMS = &H17
        End Enum

        ''' <summary>Environment's folder; where the platform has none (Mono off Windows), one of that name under the user's data folder.</summary>
        Private Shared Function SpecialFolder(ByVal Folder As Environment.SpecialFolder) As String
            ' Environment.GetFolderPath returns an empty string for a folder the platform lacks.
            ' That case falls back to a folder under LocalApplicationData named after the enum
            ' member, such as "ProgramFiles".
            Dim FolderPath As String = Environment.GetFolderPath(Folder)
            If FolderPath = String.Empty Then FolderPath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), Folder.ToString)
            Return FolderPath
        End Function

        Public Shared Function GALProgramFilesPath() As String
            Return IO.Path.Combine(SpecialFolder(Environment.SpecialFolder.ProgramFiles), "Talrazo Associates, Ltd")
        End Function

        Public Shared Function GALCommonFilesPath() As String
            Return IO.Path.Combine(SpecialFolder(Environment.SpecialFolder.CommonProgramFiles), "Talrazo Associates, Ltd")
        End Function

        Public Shared Function GetSystemFolder() As String
            Return SpecialFolder(Environment.SpecialFolder.System)
        End Function

        Public Shared Function GetSpecialFolder(ByVal Folder As CSIDL_FOLDERS) As String
            ' Any value other than CSIDL_PROGRAMS maps to CommonPrograms. The enum's numbers
            ' themselves are only compared here, never used.
            Return SpecialFolder(If(Folder = CSIDL_FOLDERS.CSIDL_PROGRAMS, Environment.SpecialFolder.Programs, Environment.SpecialFolder.CommonPrograms))
        End Function

    End Class

    Public Class Information

        ''' <summary>Where the client-access (connection) profile is kept.</summary>
        Public Shared ReadOnly Property CAEProfilePath As String
            Get
                ' The CAE folder under the common files path, which holds Connection.ini and which
                ' ChangeConnection creates before writing to it.
                Return IO.Path.Combine(FolderFunctions.GALCommonFilesPath(), "CAE")
            End Get
        End Property

    End Class

End Namespace
