Imports System.IO

Namespace caltevex.com

    ''' <summary>
    ''' An INI-style settings file: "[section]" lines, each followed by its "key=value" lines.
    ''' </summary>
    Public NotInheritable Class DNSettings

        Private ReadOnly _filePath As String

        Public Sub New(ByVal filePath As String)
            _filePath = filePath
        End Sub

        Private Function ReadLines() As List(Of String)
            If Not File.Exists(_filePath) Then Return New List(Of String)
            Return File.ReadAllLines(_filePath).ToList()
        End Function

        ''' <summary>
        ''' Finds the line of the key inside the section; -1 when absent. sectionLine is the
        ''' section's header line, -1 when the section is absent.
        ''' </summary>
        Private Shared Function FindKey(ByVal lines As List(Of String), ByVal key As String, ByVal section As String, ByRef sectionLine As Integer) As Integer
            sectionLine = -1
            For i As Integer = 0 To lines.Count - 1
                Dim line As String = lines(i).Trim()
                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    If sectionLine >= 0 Then Exit For
                    If String.Equals(line.Substring(1, line.Length - 2), section, StringComparison.OrdinalIgnoreCase) Then sectionLine = i
                ElseIf sectionLine >= 0 AndAlso line.Contains("=") AndAlso String.Equals(line.Substring(0, line.IndexOf("=")).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                    Return i
                End If
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Returns the stored text, or the given default when the key is not stored.
        ''' </summary>
        Public Function getValue(ByVal key As String, ByVal defaultValue As Object, ByVal section As String) As Object
            Dim lines As List(Of String) = ReadLines()
            Dim index As Integer = FindKey(lines, key, section, 0)
            If index < 0 Then Return defaultValue
            Return lines(index).Substring(lines(index).IndexOf("=") + 1)
        End Function

        Public Sub setValue(ByVal key As String, ByVal value As String, ByVal section As String)
            Dim lines As List(Of String) = ReadLines()
            Dim sectionLine As Integer
            Dim index As Integer = FindKey(lines, key, section, sectionLine)
            If index >= 0 Then
                lines(index) = key & "=" & value
            ElseIf sectionLine >= 0 Then
                lines.Insert(sectionLine + 1, key & "=" & value)
            Else
                lines.Add("[" & section & "]")
                lines.Add(key & "=" & value)
            End If
            Directory.CreateDirectory(Path.GetDirectoryName(_filePath))
            File.WriteAllLines(_filePath, lines)
        End Sub

    End Class

End Namespace
