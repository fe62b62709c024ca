''' <summary>
''' Displays an UpdateLog one line per list item and lets the user save those lines to a text file.
''' The log comes from the constructor, and the list is filled on Load, which also sizes the
''' horizontal scroll range to the widest line.
''' </summary>
Public Class frmLogViewer

    Private log As UpdateLog

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        ' Ends ShowDialog, which hides the form without disposing it, so it can be shown again.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim dialog As New System.Windows.Forms.SaveFileDialog()
        dialog.DefaultExt = ".txt"
        dialog.Filter = "Text file (*.txt) | *.txt"
        If dialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            Using s As New System.IO.StreamWriter(dialog.FileName)
                ' The file gets the list items, which are the log split on CRLF, each written back
                ' with a line terminator.
                For Each sLine As String In Me.lstLog.Items
                    s.WriteLine(sLine)
                Next
            End Using
        End If
    End Sub

    Private Sub LogViewerForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim NewWidth As Integer = 0, CurWidth As Integer

        Dim g As Drawing.Graphics = Me.lstLog.CreateGraphics

        Me.lstLog.Items.Clear()
        ' An empty log still gives one empty item, because Split returns a single empty string, so
        ' index 0 exists for the later selection. A trailing CRLF also adds an empty last item.
        For Each sLine As String In Split(Me.log.ToString, vbCrLf)
            Me.lstLog.Items.Add(sLine)
            CurWidth = CInt(g.MeasureString(sLine, Me.lstLog.Font).Width)
            If CurWidth > NewWidth Then
                NewWidth = CurWidth
            End If
            Me.lstLog.SelectedIndex = Me.lstLog.Items.Count - 1
        Next
        g.Dispose()
        Me.lstLog.SelectedIndex = 0
        ' HorizontalExtent is the widest measured line in pixels, letting the list scroll far
        ' enough to show the longest line in full.
        Me.lstLog.HorizontalExtent = NewWidth

    End Sub

    Public Sub New(ByVal log As UpdateLog)

        InitializeComponent()
        Me.log = log

    End Sub

End Class
