Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports OBVOTIX.Connection
Imports OBVOTIX.App

Namespace OBVOTIX.SharedModules

    ''' <summary>The time of the user's last action, which the session's inactivity timeout counts from.</summary>
    Public Class LastAction
        Public Shared Property TimeOfLastAction As DateTime = Now

        Public Shared Sub SaveTimeOfLastAction()
            TimeOfLastAction = Now
        End Sub
    End Class

    Public Module OpenWindows

        Public Function InIDE() As Boolean
            Return Debugger.IsAttached
        End Function

        ''' <summary>How many windows of this program are open, the one with the given handle included.</summary>
        Public Function GetProcessCount(ByVal Handle As IntPtr) As Integer
            Return Application.OpenForms.Cast(Of Form).Count(Function(f) f.Visible OrElse f.Handle = Handle)
        End Function

    End Module

    ''' <summary>A window's place, kept between runs as GAL settings of the program.</summary>
    Public Class ScreenPos

        Private Shared Function Section(ByVal frm As Form) As String
            Return "ScreenPos\" & frm.Name
        End Function

        Private Shared Function Value(ByVal frm As Form, ByVal Name As String, ByVal [Default] As Integer) As Integer
            Return CInt(GetGALSetting(ProductOf(frm.GetType.Assembly), Section(frm), Name, CStr([Default])))
        End Function

        Public Shared Sub CheckScreenPos(ByVal frm As Form, ByVal RestoreSize As Boolean, ByVal RestoreWindowState As Boolean, _
                                         ByVal RestoreLocation As Boolean, ByVal CenterOnScreen As Boolean)
            If RestoreSize Then frm.Size = New Drawing.Size(Value(frm, "Width", frm.Width), Value(frm, "Height", frm.Height))
            If RestoreLocation Then frm.Location = New Drawing.Point(Value(frm, "Left", frm.Left), Value(frm, "Top", frm.Top))
            Dim Area As Drawing.Rectangle = Screen.GetWorkingArea(frm)
            If CenterOnScreen Then frm.Location = New Drawing.Point(Area.Left + (Area.Width - frm.Width) \ 2, Area.Top + (Area.Height - frm.Height) \ 2)
            ' Keep the window on a screen that is still there.
            frm.Left = Math.Max(Area.Left, Math.Min(frm.Left, Area.Right - frm.Width))
            frm.Top = Math.Max(Area.Top, Math.Min(frm.Top, Area.Bottom - frm.Height))
            If RestoreWindowState Then frm.WindowState = CType(Value(frm, "WindowState", frm.WindowState), FormWindowState)
        End Sub

        Public Shared Sub SaveScreenPos(ByVal frm As Form)
            Dim Bounds As Drawing.Rectangle = If(frm.WindowState = FormWindowState.Normal, frm.Bounds, frm.RestoreBounds)
            Dim Product As String = ProductOf(frm.GetType.Assembly)
            SaveGALSetting(Product, Section(frm), "Left", CStr(Bounds.Left))
            SaveGALSetting(Product, Section(frm), "Top", CStr(Bounds.Top))
            SaveGALSetting(Product, Section(frm), "Width", CStr(Bounds.Width))
            SaveGALSetting(Product, Section(frm), "Height", CStr(Bounds.Height))
            SaveGALSetting(Product, Section(frm), "WindowState", CStr(CInt(frm.WindowState)))
        End Sub

    End Class

    ''' <summary>Counts a click on any item of the parent form's menu as the user's action.</summary>
    Public Class OBVOTIXMenuManagement
        Inherits Component
        Implements ISupportInitialize

        Public Property ParentForm As Form

        Public Sub New(ByVal Container As IContainer)
            Container.Add(Me)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If ParentForm IsNot Nothing AndAlso ParentForm.MainMenuStrip IsNot Nothing Then
                AddHandler ParentForm.MainMenuStrip.MenuActivate, Sub() LastAction.SaveTimeOfLastAction()
            End If
        End Sub

    End Class

End Namespace

Namespace OBVOTIX.App

    ''' <summary>The running program's title and the version that the Update Manager installed.</summary>
    Public Module App

        ''' <summary>The program: the entry assembly, or the one that asks where there is none.</summary>
        Private Function Program(ByVal Caller As Reflection.Assembly) As Reflection.Assembly
            Return If(Reflection.Assembly.GetEntryAssembly(), Caller)
        End Function

        Public Function ProductOf(ByVal Program As Reflection.Assembly) As String
            Return Program.GetCustomAttributes(GetType(Reflection.AssemblyProductAttribute), False).Cast(Of Reflection.AssemblyProductAttribute).First.Product
        End Function

        Public ReadOnly Property Title As String
            <MethodImpl(MethodImplOptions.NoInlining)>
            Get
                Return Program(Reflection.Assembly.GetCallingAssembly()).GetCustomAttributes(GetType(Reflection.AssemblyTitleAttribute), False).Cast(Of Reflection.AssemblyTitleAttribute).First.Title
            End Get
        End Property

        ''' <summary>The "VersionString.NET" that the Update Manager saves for the program after an update.</summary>
        Public ReadOnly Property InstalledVersionString As String
            <MethodImpl(MethodImplOptions.NoInlining)>
            Get
                Return GetGALSetting(ProductOf(Program(Reflection.Assembly.GetCallingAssembly())), String.Empty, "VersionString.NET", "")
            End Get
        End Property

    End Module

End Namespace
