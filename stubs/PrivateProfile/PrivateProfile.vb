' Stand-in for the Windows private-profile (INI) functions of kernel32, which Mono lacks:
' a managed replacement with their Windows behaviour, used by TechTools and ProjectSpecPrint.
' Section and key names compare without case; the file and its folder are created on a write.
Imports System.IO
Imports System.Text

Public Module PrivateProfile

    ''' Copies the value of key in section (or def when either is missing) into retVal and
    ''' returns the number of characters copied, at most size - 1.
    Public Function GetPrivateProfileString(ByVal section As String, ByVal key As String, ByVal def As String,
                                            ByVal retVal As StringBuilder, ByVal size As Integer, ByVal file As String) As Integer
        Dim value As String = If(def, "")
        If IO.File.Exists(file) Then
            Dim lines As New List(Of String)(IO.File.ReadAllLines(file))
            Dim start As Integer = FindSection(lines, section)
            If start >= 0 Then
                Dim at As Integer = FindKey(lines, start, key)
                If at >= 0 Then value = lines(at).Substring(lines(at).IndexOf("="c) + 1).Trim()
            End If
        End If
        If value.Length > size - 1 Then value = value.Substring(0, Math.Max(size - 1, 0))
        retVal.Length = 0
        retVal.Append(value)
        Return value.Length
    End Function

    ''' Sets key in section to value. A Nothing key deletes the whole section, a Nothing value the key.
    Public Function WritePrivateProfileString(ByVal section As String, ByVal key As String, ByVal value As String,
                                              ByVal file As String) As Boolean
        Dim lines As New List(Of String)
        If IO.File.Exists(file) Then
            lines.AddRange(IO.File.ReadAllLines(file))
        ElseIf key Is Nothing OrElse value Is Nothing Then
            Return True
        End If
        Dim start As Integer = FindSection(lines, section)
        If key Is Nothing Then
            If start >= 0 Then lines.RemoveRange(start, SectionEnd(lines, start) - start)
        ElseIf value Is Nothing Then
            Dim at As Integer = If(start >= 0, FindKey(lines, start, key), -1)
            If at >= 0 Then lines.RemoveAt(at)
        Else
            If start < 0 Then
                lines.Add("[" & section & "]")
                start = lines.Count - 1
            End If
            Dim at As Integer = FindKey(lines, start, key)
            If at >= 0 Then
                lines(at) = key & "=" & value
            Else
                lines.Insert(SectionEnd(lines, start), key & "=" & value)
            End If
        End If
        Dim folder As String = Path.GetDirectoryName(file)
        If folder <> "" Then Directory.CreateDirectory(folder)
        IO.File.WriteAllLines(file, lines)
        Return True
    End Function

    ' Index of the section's header line, or -1.
    Private Function FindSection(ByVal lines As List(Of String), ByVal section As String) As Integer
        For i As Integer = 0 To lines.Count - 1
            Dim l As String = lines(i).Trim()
            If l.StartsWith("[") AndAlso l.EndsWith("]") AndAlso
               String.Equals(l.Substring(1, l.Length - 2).Trim(), section, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return -1
    End Function

    ' Index of the line after the section's last line that is not blank.
    Private Function SectionEnd(ByVal lines As List(Of String), ByVal start As Integer) As Integer
        Dim last As Integer = start
        For i As Integer = start + 1 To lines.Count - 1
            If lines(i).TrimStart().StartsWith("[") Then Exit For
            If lines(i).Trim() <> "" Then last = i
        Next
        Return last + 1
    End Function

    ' Index of the key's line within the section that starts at start, or -1.
    Private Function FindKey(ByVal lines As List(Of String), ByVal start As Integer, ByVal key As String) As Integer
        For i As Integer = start + 1 To SectionEnd(lines, start) - 1
            Dim eq As Integer = lines(i).IndexOf("="c)
            If eq > 0 AndAlso String.Equals(lines(i).Substring(0, eq).Trim(), key, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return -1
    End Function

End Module
