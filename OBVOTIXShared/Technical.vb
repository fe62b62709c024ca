Imports Npgsql
Imports OBVOTIX.Connection
Imports OBVOTIX.Connection.AS400

Namespace OBVOTIX.Technical

    ''' <summary>Copies the server's system tables (schema "system") into the local store, a tab-separated file a table.</summary>
    Public Class Tables

        ''' <summary>
        ''' The one system table that PropagateSpecialTables copies and that ARYSFT reads back from
        ''' the local store.
        ''' </summary>
        Public Const SpecialTable As String = "ARYSFT"

        Public Shared ReadOnly Property LocalStorePath As String
            Get
                ' The Tables folder under the common files path, shared by all users of the
                ' machine. Propagate creates it when needed.
                Return IO.Path.Combine(FolderFunctions.GALCommonFilesPath(), "Tables")
            End Get
        End Property

        Public Shared Sub PropagateTables(ByVal WorkstationID As String)
            Dim Names As New List(Of String)
            ' All names are read and the reader closed before any table is copied, because Npgsql
            ' allows only one open reader per connection and Propagate opens its own on the same
            ' session.
            Using Command As NpgsqlCommand = Database.Current.CreateCommand( _
                "SELECT table_name FROM information_schema.tables WHERE table_schema = 'system' ORDER BY table_name"), Reader As NpgsqlDataReader = Command.ExecuteReader()
                Do While Reader.Read()
                    Names.Add(Reader.GetString(0))
                Loop
            End Using
            For Each Name As String In Names
                Propagate(Name, WorkstationID)
            Next
        End Sub

        Public Shared Sub PropagateSpecialTables(ByVal WorkstationID As String)
            Propagate(SpecialTable, WorkstationID)
        End Sub

        Private Shared Sub Propagate(ByVal TableName As String, ByVal WorkstationID As String)
            ' The first line records the table, workstation and time, and starts with "'" so
            ' readers such as CountyName can skip it.
            Dim Lines As New List(Of String) From {"' " & TableName.ToUpper & " propagated to " & WorkstationID & " at " & Now.ToString("s")}
            ' The lower-case name is quoted, so "ARYSFT" queries system."arysft". The schema is
            ' fixed to system.
            Dim Table As String = New NpgsqlCommandBuilder().QuoteIdentifier(TableName.ToLower)
            Using Command As NpgsqlCommand = Database.Current.CreateCommand("SELECT * FROM system." & Table), Reader As NpgsqlDataReader = Command.ExecuteReader()
                ' The header row of column names is written even when the table has no rows.
                Lines.Add(String.Join(vbTab, Enumerable.Range(0, Reader.FieldCount).Select(Function(i) Reader.GetName(i))))
                Do While Reader.Read()
                    ' Convert.ToString turns a NULL into an empty field, so every row keeps the
                    ' same number of tab-separated fields as the header.
                    Lines.Add(String.Join(vbTab, Enumerable.Range(0, Reader.FieldCount).Select(Function(i) Convert.ToString(Reader.GetValue(i)))))
                Loop
            End Using
            IO.Directory.CreateDirectory(LocalStorePath)
            ' The file name is the upper-case table name, such as ARYSFT.txt, and each propagation
            ' replaces the previous file.
            IO.File.WriteAllLines(IO.Path.Combine(LocalStorePath, TableName.ToUpper & ".txt"), Lines)
        End Sub

    End Class

    ''' <summary>The local copy of the system table ARYSFT.</summary>
    Public Class ARYSFT

        ''' <summary>The county of this installation; "" before any propagation.</summary>
        Public Shared ReadOnly Property CountyName As String
            Get
                Dim Filename As String = IO.Path.Combine(Tables.LocalStorePath, Tables.SpecialTable & ".txt")
                If Not IO.File.Exists(Filename) Then Return String.Empty
                ' After the "'" lines are dropped, Rows(0) is the header and Rows(1) the first
                ' data row. Only that row is read.
                Dim Rows() As String = IO.File.ReadAllLines(Filename).Where(Function(l) Not l.StartsWith("'")).ToArray
                If Rows.Length < 2 Then Return String.Empty
                ' The column is found by its exact header name. With a header "id<tab>county_name"
                ' and a row "1<tab>Adams ", the result is "Adams".
                Return Rows(1).Split(CChar(vbTab))(Array.IndexOf(Rows(0).Split(CChar(vbTab)), "county_name")).Trim
            End Get
        End Property

    End Class

    ''' <summary>A dialog that edits named preferences kept as GAL settings.</summary>
    Public Class PreferenceDialog

        ''' <summary>
        ''' The program name under which every preference is kept, whatever program opens the
        ''' dialog.
        ''' </summary>
        Public Const AppName As String = "OBVOTIX"

        ''' <summary>
        ''' Each row of NamesAndDefaults holds a setting name in column 0 and its default in column
        ''' 1. The dialog grows 28 pixels per row: three rows give a height of 40 + 84 = 124.
        ''' </summary>
        Public Shared Sub Edit(ByVal Title As String, ByVal Section As String, ByVal NamesAndDefaults(,) As String)
            Using Dialog As New Form With {.Text = Title, .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterParent,
                                          .MinimizeBox = False, .MaximizeBox = False, .ClientSize = New Drawing.Size(320, 40 + 28 * NamesAndDefaults.GetLength(0))}
                Dim Boxes As New List(Of TextBox)
                For i As Integer = 0 To NamesAndDefaults.GetLength(0) - 1
                    Dialog.Controls.Add(New Label With {.Text = NamesAndDefaults(i, 0), .Location = New Drawing.Point(8, 11 + 28 * i), .AutoSize = True})
                    ' The box's Name holds the setting name, which is how the save loop below
                    ' knows where each value goes. Its text starts from the saved value, or from
                    ' the default when none is saved.
                    Boxes.Add(New TextBox With {.Name = NamesAndDefaults(i, 0), .Location = New Drawing.Point(150, 8 + 28 * i), .Width = 160,
                                                .Text = GetGALSetting(AppName, Section, NamesAndDefaults(i, 0), NamesAndDefaults(i, 1))})
                Next
                Dialog.Controls.AddRange(Boxes.ToArray)
                ' Both buttons sit 30 pixels above the bottom edge. Enter and Escape reach them
                ' through AcceptButton and CancelButton.
                Dim OK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Drawing.Point(154, Dialog.ClientSize.Height - 30)}
                Dim Cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Drawing.Point(235, Dialog.ClientSize.Height - 30)}
                Dialog.Controls.AddRange(New Control() {OK, Cancel})
                Dialog.AcceptButton = OK
                Dialog.CancelButton = Cancel
                If Dialog.ShowDialog() = DialogResult.OK Then
                    For Each Box As TextBox In Boxes
                        ' On OK every box is saved, changed or not. On Cancel nothing is written.
                        SaveGALSetting(AppName, Section, Box.Name, Box.Text)
                    Next
                End If
            End Using
        End Sub

    End Class

    Public Class HTMLReportPref
        Public Shared Sub Edit()
            ' Three report preferences edited in the HTMLReport section, each with its default.
            PreferenceDialog.Edit("HTML Report Preferences", "HTMLReport", {{"FontName", "Arial"}, {"FontSize", "10"}, {"HeaderColor", "Navy"}})
        End Sub
    End Class

    Public Class GridColors
        Public Shared Sub Edit()
            ' Three grid colours edited in the GridColors section, stored as the text typed.
            PreferenceDialog.Edit("Grid Display Settings", "GridColors", {{"BackColor", "White"}, {"AlternatingBackColor", "Gainsboro"}, {"ForeColor", "Black"}})
        End Sub
    End Class

End Namespace
