Namespace FltSim
''' <summary>
''' Reads and writes the simulator's .cfg files ([section] headers and key=value lines). Section and
''' key names match without regard to case; every write goes to the file at once.
''' </summary>
Public Class IniFile
    Private ReadOnly _fileName As String

    Public Sub New(ByVal fileName As String)
        _fileName = fileName
    End Sub

    ''' <summary>
    ''' The value of key in section, or defaultValue when the file, the section or the key is missing.
    ''' </summary>
    Public Function GetString(ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
        Dim lines = read_lines()
        Dim idx = find_key(lines, section, key)
        If idx < 0 Then Return defaultValue
        Dim line = lines(idx)
        Return line.Substring(line.IndexOf("="c) + 1).Trim
    End Function

    ''' <summary>
    ''' Sets key in section to value, adding the section at the end and the key at the end of its
    ''' section when they are missing. With no file name (a simulator not set up) nothing is written,
    ''' as the system's profile call fails without an error.
    ''' </summary>
    Public Sub WriteString(ByVal section As String, ByVal key As String, ByVal value As String)
        If String.IsNullOrEmpty(_fileName) Then Return
        Dim lines = read_lines()
        Dim idx = find_key(lines, section, key)
        If idx >= 0 Then
            lines(idx) = key & "=" & value
        Else
            Dim start = find_section(lines, section)
            If start < 0 Then
                If lines.Count > 0 AndAlso lines.Last.Trim <> String.Empty Then lines.Add(String.Empty)
                lines.Add("[" & section & "]")
                lines.Add(key & "=" & value)
            Else
                Dim last = start
                For i = start + 1 To lines.Count - 1
                    If is_section(lines(i)) Then Exit For
                    If lines(i).Trim <> String.Empty Then last = i
                Next
                lines.Insert(last + 1, key & "=" & value)
            End If
        End If
        IO.File.WriteAllLines(_fileName, lines)
    End Sub

    Private Function read_lines() As List(Of String)
        If Not IO.File.Exists(_fileName) Then Return New List(Of String)
        Return IO.File.ReadAllLines(_fileName).ToList
    End Function

    Private Shared Function is_section(line As String) As Boolean
        Return line.Trim.StartsWith("[")
    End Function

    Private Shared Function find_section(lines As List(Of String), section As String) As Integer
        For i = 0 To lines.Count - 1
            Dim t = lines(i).Trim
            If t.StartsWith("[") AndAlso t.IndexOf("]"c) > 0 AndAlso
               String.Equals(t.Substring(1, t.IndexOf("]"c) - 1).Trim, section.Trim, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return -1
    End Function

    Private Shared Function find_key(lines As List(Of String), section As String, key As String) As Integer
        Dim start = find_section(lines, section)
        If start < 0 Then Return -1
        For i = start + 1 To lines.Count - 1
            If is_section(lines(i)) Then Exit For
            Dim eq = lines(i).IndexOf("="c)
            If eq > 0 AndAlso Not lines(i).TrimStart.StartsWith(";") AndAlso
               String.Equals(lines(i).Substring(0, eq).Trim, key.Trim, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return -1
    End Function
End Class
End Namespace
