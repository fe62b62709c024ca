Imports System.IO
Imports OBVOTIX.Connection
Imports Microsoft.VisualBasic.FileIO

Friend Module Globals

    ' Options
    Public AppEXEPath As String
    Public ShouldRestartParentProgram As Boolean
    ''' <summary>
    ''' LoadGlobalVariables sets this and SuppressUI back to False, so anything assigned before that
    ''' call is lost.
    ''' </summary>
    Public CheckFirst As Boolean
    Public SuppressUI As Boolean

    ' Version info
    Public AppProductName As String
    Public AppName As String
    ''' <summary>
    ''' AppVersion is read from the registry in LoadGlobalVariables, and its Major part is forced to
    ''' 1 when the stored version is empty; NewVersion is not set in this module.
    ''' </summary>
    Public AppVersion, NewVersion As PatchVersion

    ' Files
    Public FGIFile As String
    ''' <summary>
    ''' Folder named Temp beside the target executable, e.g. C:\Apps\Tool.exe gives C:\Apps\Temp.
    ''' </summary>
    Public TempPath As String
    ''' <summary>
    ''' Built from AppName, the major version and a suffix, so product "Fleet Tracker" at major 3
    ''' gives FleetTracker3_Latest.txt; FGIFile follows the same pattern with _FGI.txt.
    ''' </summary>
    Public LatestFile As String

    ' URLs
    Public MainUpdateURL As String
    Public AppUpdateURL As String
    ''' <summary>
    ''' Fallback used when the registry has no URL setting; the protocol is prepended later in
    ''' LoadGlobalVariables, so this constant must not carry one.
    ''' </summary>
    Private Const DefaultURL As String = "updates.example/jims_update/dotNET"
    Private Const JIMSUpdateProtocol As String = "http://"

    ' Constants
    Public Const UpdateDownFile As String = "no.html"
    Public Const WhitelistFile As String = "wlist.txt"
    Public Const BlacklistFile As String = "blist.txt"
    Public Const LFNBatch As String = "LFNBatch.bat"
    Public Const UpdateHeader As String = "JIMS Version List"
    Public Const UpdateControlList As String = "masterlist.txt"
    Public Const FGIExtension As String = "_FGI.txt"
    Public Const LatestExtension As String = "_Latest.txt"

    ' Error Messages
    Public Const ERR_JIMS_UPDATE_DOWN As String = "Sorry, but the JIMS Update site is temporarily unavailable.  Please try again later.", _
        ERR_FILEGET As String = "Error retrieving file:  ", _
        ERR_UNKNOWN As String = "An unknown error occurred.", _
        ERR_COULD_NOT_CONNECT As String = "Could not connect to JIMS Update site.  Please check your internet connection and try again.", _
        ERR_COULD_NOT_GET_AVAIL_UPDATES As String = "Could not download the list of available updates from the JIMS Update site.  Please check your internet connection and try again.", _
        ERR_LATEST_FILE_CORRUPT As String = "An error has been detected in the list of available updates.  Please try again.", _
        ERR_SERVER_FILE_NOT_FOUND As String = "One or more requested updates cannot be found on the JIMS Update site.  Please contact Fabrikam Tech Support.", _
        ERR_FILE_RETRIEVAL As String = "There was an error retrieving one or more files.  Please try running JIMS Update again.", _
        ERR_OPEN_LATEST_FILE As String = "There was a problem accessing the downloaded list of updates.  Please run JIMS Update again.", _
        ERR_PARSE_LATEST_FILE As String = "There was a problem reading the list of updates - the file is probably corrupt.  Please run JIMS Update again.  Problem line:  ", _
        ERR_VERSION_STRING As String = "There was in error in comparing file versions.  Please contact Fabrikam tech support.", _
        ERR_COLLECTION_ADD As String = "There was an error adding a file to a file group.", _
        ERR_LOCATING_UPDATE As String = "There was an error copying an updated file:  ", _
        ERR_UNKNOWN_OS_TYPE As String = "Unknown operating system.", _
        ERR_TIMEOUT As String = "A communications timeout has occurred.  Please try running the updater again later."


    ' Status Messages
    Public Const MSG_FILEGET As String = "Could not retrieve file: "

    ''' <summary>
    ''' Reads only the first command-line argument, which must be an existing .exe path; further
    ''' arguments are ignored. Every failure throws ParseException, which Main turns into a message
    ''' box and an early return, and AppEXEPath stays unset in that case.
    ''' </summary>
    Public Sub ParseCommandLineArguments()
        Dim cmdArgs As String() = My.Application.CommandLineArgs.ToArray

        If cmdArgs.Length < 1 Then
            Throw New ParseException("Invalid number of command line arguments.")
        End If

        If Not IO.File.Exists(cmdArgs(0)) Then
            Throw New ParseException("The given file path does not exist.")
        End If

        ' ToLower makes the check case-insensitive, so TOOL.EXE is accepted too.
        If IO.Path.GetExtension(cmdArgs(0)).ToLower <> ".exe" Then
            Throw New ParseException("The given file path is not an executable file.")
        Else
            AppEXEPath = cmdArgs(0)
        End If

    End Sub


    ''' <summary>
    ''' Requires AppEXEPath from ParseCommandLineArguments; every value set here is derived from
    ''' that path, the executable's version resource and the registry.
    ''' </summary>
    Public Sub LoadGlobalVariables()

        TempPath = IO.Path.Combine(IO.Path.GetDirectoryName(AppEXEPath), "Temp")
        Dim AppEXEInfo As FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(AppEXEPath)

        AppProductName = AppEXEInfo.ProductName
        ' Spaces are removed for use in file names, while AppUpdateURL below keeps them.
        AppName = AppProductName.Replace(" ", String.Empty)
        AppVersion = New PatchVersion(Registry.GetGALSetting( _
            AppProductName, String.Empty, "VersionString.NET", ""))
        ' An unset registry version still yields a usable major number, so the file names below
        ' get 1 instead of an empty version.
        If AppVersion.IsEmpty Then AppVersion.Major = 1

        LatestFile = AppName & AppVersion.Major & LatestExtension
        FGIFile = AppName & AppVersion.Major & FGIExtension

        ' The registry key here is the executable's file name without extension, not the product
        ' name used for the version lookup above.
        MainUpdateURL = Registry.GetGALSetting( _
            IO.Path.GetFileNameWithoutExtension(AppEXEPath), _
            "", "OBVOTIXUpdateURL.NET", DefaultURL)
        If MainUpdateURL.Contains("\") Then MainUpdateURL = Replace(MainUpdateURL, "\", "/")
        If Not MainUpdateURL.EndsWith("/") Then MainUpdateURL &= "/"
        MainUpdateURL = JIMSUpdateProtocol & MainUpdateURL
        ' Only slashes are stripped from the product name, so "A/B Tool" appends "AB Tool/" to the
        ' main URL.
        AppUpdateURL = MainUpdateURL & AppProductName.Replace("/", "") & "/"

        ' Default options 
        CheckFirst = False
        SuppressUI = False

    End Sub

End Module
