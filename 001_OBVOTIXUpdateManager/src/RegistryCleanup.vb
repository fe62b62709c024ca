''' <summary>
''' Removes the class-root registry entries left by .NET types. GetExportedTypeNames loads an
''' assembly from its bytes and lists the full names of its public types. CleanupExportedTypes takes
''' such a list and deletes each matching type's ProgID key and CLSID key. GetRegistryValue is the
''' read-only helper both of its lookups go through.
''' </summary>
Friend Module RegistryCleanup
    Public Function GetExportedTypeNames(ByVal Filename As String) As String()
        Dim ProgramAssembly As System.Reflection.Assembly
        Dim Bytes As Byte()
        Try
            Bytes = IO.File.ReadAllBytes(Filename)
            ' Loading from a byte array means the assembly is not tied to the file on disk.
            ProgramAssembly = Reflection.Assembly.Load(Bytes)
            Dim ExportedTypesNames As New List(Of String)
            For Each ExportType As Type In ProgramAssembly.GetExportedTypes()
                ExportedTypesNames.Add(ExportType.FullName)
            Next
            Return ExportedTypesNames.ToArray
        Catch
            Return Nothing
        Finally
            Bytes = Nothing
            ProgramAssembly = Nothing
        End Try
    End Function

    Private Function GetRegistryValue(ByVal BaseRegistryKey As Microsoft.Win32.RegistryKey, _
                                     ByVal SubKeyName As String, _
                                     ByVal ValueName As String) As Object

        Dim SubKey As Microsoft.Win32.RegistryKey = Nothing

        Try
            SubKey = BaseRegistryKey.OpenSubKey(SubKeyName, False)
            If SubKey Is Nothing Then Return Nothing
            Return SubKey.GetValue(ValueName)
        Finally
            If SubKey IsNot Nothing Then
                SubKey.Close()
                SubKey = Nothing
            End If
        End Try

    End Function

    Public Sub CleanupExportedTypes(ByVal TypeNames As String())
        Dim ClassID As String
        For Each TypeName As String In TypeNames
            If Not TypeName.StartsWith("OBVOTIX") Then Continue For
            ' An empty value name reads the key's default value, which holds the CLSID string.
            ClassID = DirectCast(GetRegistryValue(Microsoft.Win32.Registry.ClassesRoot, _
                                       String.Format("{0}\CLSID", _
                                       TypeName), ""), String)
            If String.IsNullOrEmpty(ClassID) Then Continue For
            If Not TypeName.Equals(GetRegistryValue(Microsoft.Win32.Registry.ClassesRoot, _
                                                    String.Format("CLSID\{0}", ClassID), "")) _
            Then Continue For
            ' Do cleanup only if registry entries point to each other
            Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree(TypeName)
            Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree( _
                String.Format("CLSID\{0}", ClassID))
        Next
    End Sub

End Module
