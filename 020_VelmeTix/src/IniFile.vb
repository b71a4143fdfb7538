Namespace Global.MyINI
    ''' <summary>
    ''' An INI file held in memory: "[section]" lines open a section, "key=value" lines fill it
    ''' (";" starts a comment). Names are matched without regard to case.
    ''' </summary>
    Public Class IniFile
        Private ReadOnly _sections As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)

        Public Sub Load(filePath As String)
            _sections.Clear()
            Dim section As Dictionary(Of String, String) = Nothing
            For Each fileLine As String In IO.File.ReadAllLines(filePath)
                Dim line As String = fileLine.Trim()
                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    section = GetSection(line.Substring(1, line.Length - 2).Trim())
                ElseIf section IsNot Nothing AndAlso Not line.StartsWith(";") AndAlso line.Contains("=") Then
                    Dim equalsAt As Integer = line.IndexOf("="c)
                    section(line.Substring(0, equalsAt).Trim()) = line.Substring(equalsAt + 1).Trim()
                End If
            Next
        End Sub

        ''' <summary>The key's value, or "" when the section or the key is missing.</summary>
        Public Function GetKeyValue(sectionName As String, key As String) As String
            Dim section As Dictionary(Of String, String) = Nothing
            Dim value As String = Nothing
            If _sections.TryGetValue(sectionName, section) AndAlso section.TryGetValue(key, value) Then
                Return value
            End If
            Return ""
        End Function

        Public Sub SetKeyValue(sectionName As String, key As String, value As String)
            GetSection(sectionName)(key) = value
        End Sub

        Public Sub Save(filePath As String)
            Dim content As New Text.StringBuilder
            For Each section In _sections
                content.AppendLine("[" & section.Key & "]")
                For Each pair In section.Value
                    content.AppendLine(pair.Key & "=" & pair.Value)
                Next
            Next
            IO.File.WriteAllText(filePath, content.ToString())
        End Sub

        Private Function GetSection(sectionName As String) As Dictionary(Of String, String)
            If Not _sections.ContainsKey(sectionName) Then
                _sections(sectionName) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            End If
            Return _sections(sectionName)
        End Function
    End Class
End Namespace
