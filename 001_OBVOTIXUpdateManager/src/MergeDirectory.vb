''' <summary>
''' Moves a directory tree into another, merging with whatever the destination already holds, and
''' deletes the source afterwards. Files are handled before subfolders, and each subfolder is merged
''' by a recursive call. On a name clash the source file replaces the destination one when Overwrite
''' is True; otherwise the destination copy is kept and the source file discarded. A missing source
''' does nothing.
''' </summary>
Friend Module MergeDirectory

    Public Sub MergeDirectories(ByVal SourcePath As String, ByVal DestPath As String, Optional ByVal Overwrite As Boolean = False)

        Dim sourceInfo As New IO.DirectoryInfo(SourcePath)
        Dim sourceFile As System.IO.FileInfo
        Dim sourceDirectory As System.IO.DirectoryInfo
        Dim sourceNewFile As String
        Dim sourceNewDirectory As String

        If Not sourceInfo.Exists Then Return

        IO.Directory.CreateDirectory(DestPath)

        For Each sourceFile In sourceInfo.GetFiles
            sourceNewFile = IO.Path.Combine(DestPath, sourceFile.Name)

            If Overwrite Then
                IO.File.Delete(sourceNewFile)
                IO.File.Move(sourceFile.FullName, sourceNewFile)
            ElseIf Not System.IO.File.Exists(sourceNewFile) Then
                IO.File.Move(sourceFile.FullName, sourceNewFile)
            Else
                IO.File.Delete(sourceFile.FullName)
            End If
        Next sourceFile

        For Each sourceDirectory In sourceInfo.GetDirectories
            sourceNewDirectory = IO.Path.Combine(DestPath, sourceDirectory.Name)

            If Not IO.Directory.Exists(sourceNewDirectory) Then
                IO.Directory.CreateDirectory(sourceNewDirectory)
            End If

            MergeDirectories(sourceDirectory.FullName, sourceNewDirectory, Overwrite)

        Next sourceDirectory

        ' Every file and subfolder has been moved or deleted by now, so the folder is empty.
        sourceInfo.Delete()

    End Sub

End Module
