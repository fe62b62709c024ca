Imports System.Runtime.InteropServices

Public Module RegSvr32
#Region " Code to run DllRegisterServer and DllUnregisterServer "
    ''' <summary>
    ''' ANSI entry point, so the path is marshaled as an ANSI string.
    ''' </summary>
    Private Declare Function LoadLibrary Lib "kernel32" Alias "LoadLibraryA" ( _
        ByVal LibFilePath As String) _
        As IntPtr
    Private Declare Function GetProcAddress Lib "kernel32" ( _
        ByVal ModuleHandle As IntPtr, _
        ByVal ProcName As String) _
        As IntPtr
    Private Declare Function FreeLibrary Lib "kernel32" ( _
        ByVal ModuleHandle As IntPtr) _
        As Boolean
    ''' <summary>
    ''' Shape of the self-registration exports: no arguments and an integer status where 0 means
    ''' success.
    ''' </summary>
    Private Delegate Function DllSelfRegister() As Integer

    ' Run RegServer/UnregServer routines in the given dynamic link library.
    Private Function ExecuteDLLRoutine( _
        ByVal Filename As String, _
        ByVal MethodName As String) _
        As Boolean

        ' The result is False if the library cannot be loaded or does not export MethodName; the
        ' routine runs only when both succeed.
        Dim ModuleHandle As IntPtr = _
            LoadLibrary(Filename)
        If ModuleHandle <> IntPtr.Zero Then
            Try
                Dim ProcessAddress As IntPtr = _
                    GetProcAddress(ModuleHandle, MethodName)
                If ProcessAddress <> IntPtr.Zero Then
                    Dim RegisterExitCode As Integer = CInt( _
                        Marshal.GetDelegateForFunctionPointer( _
                        ProcessAddress, _
                        GetType(DllSelfRegister)) _
                        .DynamicInvoke(New Object() {}))
                    ' Only 0 counts as success; any other status, S_FALSE (1) included, gives
                    ' False.
                    Return RegisterExitCode = 0
                End If
            Finally
                ' Frees the library on every path once it has loaded, including when the routine
                ' throws.
                FreeLibrary(ModuleHandle)
            End Try
        End If

        Return False

    End Function

    ''' <summary>
    ''' Starts the executable with the switch as its only argument and blocks until it exits, with
    ''' no timeout; exit code 0 means success.
    ''' </summary>
    Private Function RegServerEXE(ByVal Filename As String, ByVal MethodName As String) As Boolean
        Using AppProcess As New Process
            AppProcess.StartInfo.FileName = Filename
            AppProcess.StartInfo.Verb = "open"
            AppProcess.StartInfo.Arguments = MethodName
            AppProcess.Start()
            AppProcess.WaitForExit()
            Return AppProcess.ExitCode = 0
        End Using
    End Function

    ''' <summary>
    ''' Add the objects of the given file to the registry.
    ''' </summary>
    Public Function RegServer(ByVal Filename As String) As Boolean

        ' ToUpper makes the check case-insensitive; every other extension, such as .dll or .ocx,
        ' goes through the exported DLL routine.
        If System.IO.Path.GetExtension(Filename).ToUpper = ".EXE" Then
            Return RegServerEXE(Filename, "/RegServer")
        Else
            Return ExecuteDLLRoutine(Filename, "DllRegisterServer")
        End If

    End Function

    ''' <summary>
    ''' Remove the objects of the given file from the registry.
    ''' </summary>
    Public Function UnRegServer(ByVal Filename As String) As Boolean

        If System.IO.Path.GetExtension(Filename).ToUpper = ".EXE" Then
            Return RegServerEXE(Filename, "/UnregServer")
        Else
            Return ExecuteDLLRoutine(Filename, "DllUnregisterServer")
        End If

    End Function
#End Region
End Module
