Imports OBVOTIX.Connection.AS400

Friend Module InstallShieldVariables

    Public Const DLLExt As String = ".dll"
    Public Const OCXExt As String = ".ocx"
    Public Const EXEExt As String = ".exe"
    Public Const TLBExt As String = ".tlb"
    Public Const OLBExt As String = ".olb"
    Public Const INIExt As String = ".ini"
    Public Const HelpEXT As String = ".chm"

    Public Const FirstFileGroup As Integer = 0
    Public Const LastFileGroup As Integer = 5

#Region " File I/O "
    Private Const ISPrefix As String = "IS:"
    Private Const InstallShieldInfoHeader As String = "' IS:"
    ''' <summary>
    ''' Each member maps to a tag through GetVariableLiteral; PatchNumber and Version share the same
    ''' tag and differ only in how GetInstallShieldStringFromFile cuts the value from the line.
    ''' </summary>
    Public Enum VariablesOption As Integer
        PatchNumber
        AppGUID
        BaseComponentGUID
        ProjectPath
        AppName
        AppEXEName
        Version
        Available
        MinVerRequired
        CustomMessage
        PostDate
    End Enum

    ''' <summary>
    ''' Returns the text that follows the IS: prefix in a file tag; an unmapped value gives an empty
    ''' string, which makes the search tag just IS: and so matches the first tagged line of any
    ''' kind.
    ''' </summary>
    Private Function GetVariableLiteral(ByVal Variable As VariablesOption) As String
        Select Case Variable
            Case VariablesOption.PatchNumber
                Return "VersionString"
            Case VariablesOption.AppGUID
                Return "AppGUID"
            Case VariablesOption.BaseComponentGUID
                Return "BaseComponentGUID"
            Case VariablesOption.ProjectPath
                Return "ProjectPath"
            Case VariablesOption.AppName
                Return "AppName"
            Case VariablesOption.AppEXEName
                Return "AppEXEName"
            Case VariablesOption.Version
                Return "VersionString"
            Case VariablesOption.Available
                Return "UpdateAvailable"
            Case VariablesOption.MinVerRequired
                Return "MinVer"
            Case VariablesOption.CustomMessage
                Return "CustomMessage"
            Case VariablesOption.PostDate
                Return "PostDate"
            Case Else
                Return String.Empty
        End Select
    End Function


    ''' <summary>
    ''' Maps a placeholder token, matched exactly and case-sensitively including its angle brackets,
    ''' to a folder path; unknown tokens give an empty string. Only &lt;TARGETDIR&gt; reads
    ''' Filename, taking the folder name from its AppName tag; a missing file yields an empty name,
    ''' so the result is the base folder itself.
    ''' </summary>
    Public Function GetInstallShieldDirectoryVariable(ByVal DirectoryVariable As String, ByVal Filename As String) As String
        Select Case DirectoryVariable
            Case "<PROGRAMFILES>"
                Return My.Computer.FileSystem.SpecialDirectories.ProgramFiles
            Case "<TARGETDIR>"
                Return IO.Path.Combine(FolderFunctions.GALProgramFilesPath(), GetInstallShieldStringFromFile(Filename, VariablesOption.AppName))
            Case "<WINSYSDIR>"
                Return FolderFunctions.GetSystemFolder
            Case "<GALCOMMONDIR>"
                Return FolderFunctions.GALCommonFilesPath()
            Case "<CAEINSTALLDIR>", "<CAEPROFILEDIR>"
                Return OBVOTIX.Connection.AS400.Information.CAEProfilePath
            Case Else
                Return String.Empty
        End Select
        Return String.Empty
    End Function
    ''' <summary>
    ''' Scans the file line by line and returns the value from the first line containing IS: plus
    ''' the tag. A missing file gives String.Empty, while an existing file without a matching line
    ''' gives Nothing, so callers can tell the two apart.
    ''' </summary>
    Public Function GetInstallShieldStringFromFile( _
        ByVal Filename As String, ByVal Variable As VariablesOption) _
        As String

        Dim ISLongString As String

        If Not IO.File.Exists(Filename) Then Return String.Empty

        ISLongString = ISPrefix & GetVariableLiteral(Variable)

        Dim ReadInFile As New IO.StreamReader(New IO.FileStream(Filename, IO.FileMode.Open, IO.FileAccess.Read))
        Dim FileLine As String

        Dim LineArray() As String
        Dim FileVersionString As String
        Dim GroupFileVersion() As String

        Try
            While Not ReadInFile.EndOfStream
                FileLine = ReadInFile.ReadLine
                If FileLine.Contains(ISLongString) Then
                    Select Case Variable
                        Case VariablesOption.AppGUID, VariablesOption.BaseComponentGUID, VariablesOption.Version, VariablesOption.Available, VariablesOption.MinVerRequired
                            ' Split without a delimiter cuts on single spaces, so the value is the
                            ' third token: "' IS:AppGUID {X}" gives "{X}"; doubled spaces add
                            ' empty tokens and shift the index.
                            LineArray = Split(FileLine)
                            Return LineArray(2)
                        Case VariablesOption.ProjectPath, VariablesOption.AppName, VariablesOption.CustomMessage, VariablesOption.PostDate
                            ' Skips the tag and one separator character, keeping the rest
                            ' including spaces: "' IS:AppName Fleet Tracker" gives "Fleet
                            ' Tracker".
                            Return FileLine.Substring(FileLine.IndexOf(ISLongString) + ISLongString.Length + 1)
                        Case VariablesOption.AppEXEName
                            Return IO.Path.GetFileName(FileLine.Substring(FileLine.IndexOf(ISLongString) + ISLongString.Length + 1))
                        Case VariablesOption.PatchNumber
                            LineArray = Split(FileLine)
                            FileVersionString = LineArray(2)
                            GroupFileVersion = Split(FileVersionString, ".")
                            ' Takes the third dot-separated part of the version token: "1.4.27"
                            ' gives "27".
                            Return GroupFileVersion(2)

                    End Select
                End If
            End While
        Finally
            ' Runs on the early Return inside the loop too, so the file is closed on every path
            ' out of the scan.
            If Not ReadInFile Is Nothing Then ReadInFile.Dispose()
        End Try

        Return Nothing

    End Function


    ''' <summary>
    ''' Boolean.TryParse accepts only True or False in any letter case; other text, an empty string
    ''' or Nothing gives DefaultValue.
    ''' </summary>
    Public Function GetInstallShieldBooleanFromFile( _
        ByVal Filename As String, ByVal Variable As VariablesOption, _
        ByVal DefaultValue As Boolean) As Boolean

        Dim Value As Boolean
        If Boolean.TryParse(GetInstallShieldStringFromFile(Filename, Variable), Value) Then
            Return Value
        Else
            Return DefaultValue
        End If

    End Function

#End Region

End Module
