' Loads an assembly embedded as a manifest resource, trying its bytes in memory first and
' otherwise a copy under the temp folder. If that copy cannot be loaded as managed code, it falls
' back to the Win32 loader. Loaded managed assemblies go into a shared dictionary keyed by full
' name, which GetLoadedAssembly reads.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices

Public NotInheritable Class AssemblyLoader
    <DllImport("kernel32.dll")>
    Private Shared Function LoadLibrary(fileName As String) As IntPtr
    End Function

    ''' <summary>
    ''' Created on the first LoadEmbeddedAssembly call; before that GetLoadedAssembly returns
    ''' Nothing.
    ''' </summary>
    Private Shared assembliesDictionary As Dictionary(Of String, Assembly) = Nothing

    Public Shared Sub LoadEmbeddedAssembly(ByVal token As String, ByVal libName As String)
        If (assembliesDictionary Is Nothing) Then
            assembliesDictionary = New Dictionary(Of String, Assembly)()
        End If
        Dim loaded_assembly As Assembly = Nothing
        Dim bytes() As Byte = Nothing

        Dim stream As Stream = Assembly.GetExecutingAssembly.GetManifestResourceStream(token)
        Try
            If IsNothing(stream) Then Throw New Exception(token & ResourceStrings.LookupString(-270349913))
            ReDim bytes(CInt(stream.Length) - 1)
            stream.Read(bytes, 0, CInt(stream.Length))

            Try
                loaded_assembly = Assembly.Load(bytes)
                assembliesDictionary.Add(loaded_assembly.FullName, loaded_assembly)
                ' Exit Sub still runs the Finally that disposes the stream. A load failure, or Add
                ' meeting a full name already present, is swallowed and control moves to the
                ' temp-file path.
                Exit Sub
            Catch : End Try

        Finally
            If Not (stream Is Nothing) Then
                stream.Dispose()
            End If
        End Try

        Dim check_external_file As Boolean = False
        Dim external_file_name_full As String = String.Empty
        Dim bytes_hash As String = ""

        ' Both hashes go through the same Replace, so an existing file identical to the resource
        ' yields an equal string and is not rewritten.
        Using sha As New Security.Cryptography.SHA1CryptoServiceProvider
            bytes_hash = BitConverter.ToString(sha.ComputeHash(bytes)).Replace(ResourceStrings.LookupString(-270349862), String.Empty)

            external_file_name_full = IO.Path.Combine(IO.Path.GetTempPath(), ResourceStrings.LookupString(-270349870), libName)
            If Not (Directory.Exists(Path.GetDirectoryName(external_file_name_full))) Then
                Directory.CreateDirectory(Path.GetDirectoryName(external_file_name_full))
            End If

            If (File.Exists(external_file_name_full)) Then
                Dim t_bytes() As Byte = ReadFileBytes(external_file_name_full)
                Dim t_hash As String = BitConverter.ToString(sha.ComputeHash(t_bytes)).Replace(ResourceStrings.LookupString(-270349862), String.Empty)
                If (bytes_hash = t_hash) Then
                    check_external_file = True
                Else
                    check_external_file = False
                End If
            Else
                check_external_file = False
            End If

        End Using

        If Not (check_external_file = True) Then
            File.WriteAllBytes(external_file_name_full, bytes)
        End If
        Try
            ' LoadFile throws for an image that is not a managed assembly, and Add throws on a
            ' duplicate full name; in either case the file then goes to LoadLibrary, whose return
            ' value is not checked.
            loaded_assembly = Assembly.LoadFile(external_file_name_full)
            assembliesDictionary.Add(loaded_assembly.FullName, loaded_assembly)
        Catch
            LoadLibrary(external_file_name_full)
        End Try
    End Sub

    Friend Shared Function ReadFileBytes(ByVal fname As String) As Byte()
        Try
            Return File.ReadAllBytes(fname)
        Catch ex As Exception
            ' Retry with FileShare.ReadWrite so a file that another process has open for writing
            ' can still be read; a failure here propagates to the caller.
            Using fs As FileStream = File.Open(fname, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Using ms As New MemoryStream
                    fs.CopyTo(ms)
                    Return ms.ToArray
                End Using
            End Using
        End Try
    End Function

    ''' <summary>
    ''' The key is Assembly.FullName as stored by LoadEmbeddedAssembly, not the resource token that
    ''' was passed to it.
    ''' </summary>
    Public Shared Function GetLoadedAssembly(ByVal token As String) As Assembly
        If (assembliesDictionary Is Nothing) OrElse (assembliesDictionary.Count = 0) Then Return Nothing
        If (assembliesDictionary.ContainsKey(token) = True) Then
            Return assembliesDictionary(token)
        Else
            Return Nothing
        End If
    End Function

End Class
