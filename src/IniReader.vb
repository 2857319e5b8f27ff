Namespace Org.Mentalis.Files

    ''' <summary>
    ''' Reads and writes the settings of a plain INI text file: [Section] lines and key=value lines.
    ''' Section and key names match regardless of case.
    ''' </summary>
    Public Class IniReader

        Public Property Filename As String

        Public Sub New(file As String)
            Filename = file
        End Sub

        ''' <summary>The value of key in section, or defVal when the file, the section or the key is missing.</summary>
        Public Function ReadString(section As String, key As String, defVal As String) As String
            Dim lines As List(Of String) = ReadLines()
            Dim i As Integer = Find(lines, section, key)
            If i < 0 Then Return defVal
            Return lines(i).Substring(lines(i).IndexOf("="c) + 1).Trim()
        End Function

        ''' <summary>The value of key in section, or defVal when it is missing or not a whole number.</summary>
        Public Function ReadInteger(section As String, key As String, defVal As Integer) As Integer
            Dim value As Integer
            If Integer.TryParse(ReadString(section, key, ""), value) Then Return value
            Return defVal
        End Function

        ''' <summary>Sets key in section to value, creating the file, the section or the key as needed.</summary>
        Public Sub Write(section As String, key As String, value As String)
            Dim lines As List(Of String) = ReadLines()
            Dim i As Integer = Find(lines, section, key)
            If i >= 0 Then
                lines(i) = key & "=" & value
            Else
                Dim header As Integer = Find(lines, section, Nothing)
                If header < 0 Then
                    lines.Add("[" & section & "]")
                    header = lines.Count - 1
                End If
                ' The new key goes at the end of its section, before the next section's header.
                i = header + 1
                While i < lines.Count AndAlso Not lines(i).Trim().StartsWith("[")
                    i += 1
                End While
                lines.Insert(i, key & "=" & value)
            End If
            IO.File.WriteAllLines(Filename, lines)
        End Sub

        Private Function ReadLines() As List(Of String)
            If Not IO.File.Exists(Filename) Then Return New List(Of String)
            Return New List(Of String)(IO.File.ReadAllLines(Filename))
        End Function

        ''' <summary>
        ''' The index of the line that holds key in section, or of the section's header when key is
        ''' Nothing; -1 when it is missing.
        ''' </summary>
        Private Shared Function Find(lines As List(Of String), section As String, key As String) As Integer
            Dim inSection As Boolean = False
            For i As Integer = 0 To lines.Count - 1
                Dim line As String = lines(i).Trim()
                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    inSection = String.Equals(line.Substring(1, line.Length - 2).Trim(), section, StringComparison.OrdinalIgnoreCase)
                    If inSection AndAlso key Is Nothing Then Return i
                ElseIf inSection AndAlso key IsNot Nothing AndAlso line.Contains("=") Then
                    If String.Equals(line.Substring(0, line.IndexOf("="c)).Trim(), key, StringComparison.OrdinalIgnoreCase) Then Return i
                End If
            Next
            Return -1
        End Function

    End Class

End Namespace
