' Shows which processes hold locks on the update files and closes itself with OK once none remain.
' When the form is shown, a cancellable background worker polls RefreshLocks, which asks FileLocks
' for the locking processes and hands the list to AddProcessesToListBox for display on the UI
' thread. LockCount reads the list box, so it reflects the most recent refresh. Closing the form
' cancels the worker, and Cancel asks for confirmation before it ends the dialog.
Imports System.Threading
Public Class frmFileLocks

#Region " Declarations "

    Private UpdateFiles As String()
    Private WithEvents TimerBackgroundWorker As System.ComponentModel.BackgroundWorker

#End Region

#Region " Properties "

    Public ReadOnly Property LockCount() As Integer
        Get
            Return Me.lstProcesses.Items.Count
        End Get
    End Property

#End Region

#Region " Functions "

    ''' <summary>
    ''' With CheckForParentProcess set, the first locking process whose main module path matches
    ''' AppEXEPath (case-insensitively) is asked to close its main window, or is killed if that
    ''' request fails. ShouldRestartParentProgram is set either way. The process drops from the list
    ''' only if it exits within one second. If reading MainModule throws, the exception is swallowed
    ''' and that process stays listed.
    ''' </summary>
    Public Sub RefreshLocks(Optional ByVal CheckForParentProcess As Boolean = False)
        Dim pProcesses As List(Of Process) = FileLocks.GetProcessesLockingFile(Me.UpdateFiles)
        If CheckForParentProcess Then
            For i As Integer = 0 To pProcesses.Count - 1
                Try
                    If Not pProcesses(i).MainModule Is Nothing Then
                        If pProcesses(i).MainModule.FileName.ToLower = AppEXEPath.ToLower Then
                            ' Restart this application here so that it doesn't prevent the update
                            ShouldRestartParentProgram = True
                            If Not pProcesses(i).CloseMainWindow() Then
                                pProcesses(i).Kill()
                            End If
                            If pProcesses(i).WaitForExit(1000) Then
                                ' RemoveAt inside the indexed loop is harmless here because Exit
                                ' For follows immediately.
                                pProcesses.RemoveAt(i)
                            End If
                            Exit For
                        End If
                    End If
                Catch
                End Try
            Next
        End If
        Me.AddProcessesToListBox(pProcesses)
    End Sub

    Private Delegate Sub AddProcessesToListBoxDelegate(ByVal Procs As List(Of System.Diagnostics.Process))
    Private Delegate Sub RefreshLocksDelegate()

    Private Sub AddProcessesToListBox(ByVal Procs As List(Of Process))
        ' The worker calls this from its own thread. Invoke blocks until the list is rebuilt, so
        ' LockCount read right afterwards sees the new items.
        If Me.InvokeRequired Then
            Dim d As New AddProcessesToListBoxDelegate(AddressOf AddProcessesToListBox)
            Me.Invoke(d, New Object() {Procs})
        Else
            Me.lstProcesses.Items.Clear()
            For Each p As Process In Procs
                Me.lstProcesses.Items.Add(FileLocks.GetProcessDescription(p))
            Next
        End If
    End Sub

#End Region

#Region " Events "

#Region " Form "

    Private Sub TimerBackgroundWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles TimerBackgroundWorker.DoWork
        ' Polls every 1.5 seconds until no locks remain or FormClosing cancels the worker.
        Do While Not DirectCast(sender, System.ComponentModel.BackgroundWorker).CancellationPending
            Me.RefreshLocks()
            If Me.LockCount = 0 Then
                ' Setting DialogResult must happen on the UI thread; it ends the modal dialog and
                ' raises FormClosing. Exit Do then lets the worker finish.
                Me.Invoke(New MethodInvoker(Sub() Me.DialogResult = Windows.Forms.DialogResult.OK))
                Exit Do
            End If
            Thread.Sleep(1500)
        Loop
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        If MsgBox("Are you sure you want to cancel the update?", MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "Cancel Confirmation") = MsgBoxResult.Yes Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Private Sub frmFileLocks_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Do the first period immediately
        Me.TimerBackgroundWorker = New System.ComponentModel.BackgroundWorker()
        Me.TimerBackgroundWorker.WorkerSupportsCancellation = True
        Me.TimerBackgroundWorker.RunWorkerAsync()
    End Sub

    Private Sub frmFileLocks_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' CancelAsync only sets CancellationPending. The loop notices it at its next check, after
        ' the current refresh and sleep.
        Me.TimerBackgroundWorker.CancelAsync()
        Me.TimerBackgroundWorker = Nothing
    End Sub

#End Region

#End Region

#Region " Constructors "

    Public Sub New(ByVal UpdateFiles As String())

        InitializeComponent()
        ' CancelButton gave btnCancel the result Cancel, which would close the form before
        ' btnCancel_Click asks; the click sets it on Yes alone.
        Me.btnCancel.DialogResult = Windows.Forms.DialogResult.None
        ' Kept for every refresh; the constructor must set it before Shown starts polling.
        Me.UpdateFiles = UpdateFiles

    End Sub

#End Region

End Class
