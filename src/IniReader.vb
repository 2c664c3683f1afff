''' <summary>
''' Reads and writes a plain text INI file: [section] lines followed by key=value lines. Section
''' and key names match without regard to case. Every Write goes straight through to the file.
''' </summary>
Public Class IniReader
    Private Path As String
    Public Sub New(ByVal path As String)
        Me.Path = path
    End Sub
    ''' <summary>
    ''' A missing file reads as no lines, so every read returns its default and the first Write
    ''' creates the file.
    ''' </summary>
    Private Function ReadLines() As List(Of String)
        If System.IO.File.Exists(Path) Then
            Return New List(Of String)(System.IO.File.ReadAllLines(Path))
        End If
        Return New List(Of String)
    End Function
    Private Function IsSection(ByVal line As String) As Boolean
        line = line.Trim
        Return line.StartsWith("[") AndAlso line.EndsWith("]")
    End Function
    Private Function SectionName(ByVal line As String) As String
        line = line.Trim
        ' Called only after IsSection, so the line has both brackets; "[]" gives an empty name.
        Return line.Substring(1, line.Length - 2).Trim
    End Function
    ''' <summary>
    ''' The index of the section's header line, or -1.
    ''' </summary>
    Private Function FindSection(ByVal lines As List(Of String), ByVal section As String) As Integer
        ' The first matching header wins; a later section of the same name is never searched.
        For i As Integer = 0 To lines.Count - 1
            If IsSection(lines(i)) AndAlso String.Equals(SectionName(lines(i)), section, StringComparison.OrdinalIgnoreCase) Then
                Return i
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' The index of the key's line in the section starting at sectionIndex, or -1.
    ''' </summary>
    Private Function FindKey(ByVal lines As List(Of String), ByVal sectionIndex As Integer, ByVal key As String) As Integer
        ' The scan stops at the next header. A key is the trimmed text before the first "=", so
        ' lines without one, or starting with it, are skipped.
        Dim i As Integer = sectionIndex + 1
        While i < lines.Count AndAlso Not IsSection(lines(i))
            Dim equal As Integer = lines(i).IndexOf("="c)
            If equal > 0 AndAlso String.Equals(lines(i).Substring(0, equal).Trim, key, StringComparison.OrdinalIgnoreCase) Then
                Return i
            End If
            i += 1
        End While
        Return -1
    End Function
    Public Function ReadString(ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
        Dim lines As List(Of String) = ReadLines()
        Dim sectionIndex As Integer = FindSection(lines, section)
        If sectionIndex <> -1 Then
            Dim keyIndex As Integer = FindKey(lines, sectionIndex, key)
            If keyIndex <> -1 Then
                ' Everything after the first "=" is the value, so "a = b=c" reads as "b=c".
                Return lines(keyIndex).Substring(lines(keyIndex).IndexOf("="c) + 1).Trim
            End If
        End If
        Return defaultValue
    End Function
    Public Function ReadInteger(ByVal section As String, ByVal key As String, ByVal defaultValue As Integer) As Integer
        Dim value As Integer
        ' A missing key reads as an empty string, which fails to parse, so it gets the default
        ' just as a non-numeric value does.
        If Integer.TryParse(ReadString(section, key, ""), value) Then
            Return value
        End If
        Return defaultValue
    End Function
    Public Sub Write(ByVal section As String, ByVal key As String, ByVal value As String)
        Dim lines As List(Of String) = ReadLines()
        Dim sectionIndex As Integer = FindSection(lines, section)
        ' A missing section is appended at the end of the file together with its key.
        If sectionIndex = -1 Then
            lines.Add("[" & section & "]")
            lines.Add(key & "=" & value)
        Else
            Dim keyIndex As Integer = FindKey(lines, sectionIndex, key)
            If keyIndex <> -1 Then
                ' The whole line is replaced, so the key takes the caller's spelling and case.
                lines(keyIndex) = key & "=" & value
            Else
                ' A new key goes after the last non-blank line of its section.
                Dim last As Integer = sectionIndex
                ' Example: header at 2, "a=1" at 3, blank at 4, next header at 5: last ends at 3,
                ' so the key goes in at 4, ahead of the blank line. An empty section gets it right
                ' after its header.
                Dim i As Integer = sectionIndex + 1
                While i < lines.Count AndAlso Not IsSection(lines(i))
                    If lines(i).Trim <> "" Then last = i
                    i += 1
                End While
                lines.Insert(last + 1, key & "=" & value)
            End If
        End If
        ' The whole file is rewritten from the lines read at the start of this call.
        System.IO.File.WriteAllLines(Path, lines.ToArray)
    End Sub
    Public Sub Write(ByVal section As String, ByVal key As String, ByVal value As Integer)
        Write(section, key, CStr(value))
    End Sub
End Class
