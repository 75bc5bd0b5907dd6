Imports System.IO

''' <summary>
''' Reads and writes keys of one section of a plain INI file ("[Section]" lines followed by
''' "key=value" lines). Writing creates the file when it is missing and keeps every other section
''' and key. Section and key names compare without regard to case, as on Windows.
''' </summary>
Public Class IniReader

    Private ReadOnly _path As String
    Private _section As String = String.Empty

    Public Sub New(ByVal path As String)
        _path = path
    End Sub

    Public Property Section() As String
        Get
            Return _section
        End Get
        Set(ByVal Value As String)
            _section = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns defaultValue when the file, section or key is missing or the value is not a whole
    ''' number.
    ''' </summary>
    Public Function ReadInteger(ByVal key As String, ByVal defaultValue As Integer) As Integer
        Dim value As Integer
        Try
            Dim lines As List(Of String) = ReadLines()
            Dim index As Integer = FindKey(lines, FindSection(lines), key)
            If index >= 0 AndAlso Integer.TryParse(ValueOf(lines(index)), value) Then Return value
        Catch ex As IOException
        End Try
        Return defaultValue
    End Function

    Public Function Write(ByVal key As String, ByVal value As Integer) As Boolean
        Return Write(key, value.ToString())
    End Function

    ''' <summary>
    ''' Returns False when the file cannot be read or written.
    ''' </summary>
    Public Function Write(ByVal key As String, ByVal value As String) As Boolean
        Try
            Dim lines As List(Of String) = ReadLines()
            Dim sectionLine As Integer = FindSection(lines)
            If sectionLine < 0 Then
                lines.Add("[" & _section & "]")
                lines.Add(key & "=" & value)
            Else
                Dim index As Integer = FindKey(lines, sectionLine, key)
                If index >= 0 Then
                    lines(index) = key & "=" & value
                Else
                    lines.Insert(SectionEnd(lines, sectionLine), key & "=" & value)
                End If
            End If
            File.WriteAllLines(_path, lines.ToArray())
            Return True
        Catch
            Return False
        End Try
    End Function

    Private Function ReadLines() As List(Of String)
        If File.Exists(_path) Then Return New List(Of String)(File.ReadAllLines(_path))
        Return New List(Of String)
    End Function

    Private Function FindSection(ByVal lines As List(Of String)) As Integer
        Return lines.FindIndex(Function(line) String.Equals(line.Trim(), "[" & _section & "]", StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' The index of the first line after the section's last key line, skipping trailing blanks.
    ''' </summary>
    Private Shared Function SectionEnd(ByVal lines As List(Of String), ByVal sectionLine As Integer) As Integer
        Dim index As Integer = sectionLine + 1
        Dim last As Integer = index
        While index < lines.Count AndAlso Not lines(index).TrimStart().StartsWith("[")
            index += 1
            If lines(index - 1).Trim().Length > 0 Then last = index
        End While
        Return last
    End Function

    Private Shared Function FindKey(ByVal lines As List(Of String), ByVal sectionLine As Integer, ByVal key As String) As Integer
        If sectionLine < 0 Then Return -1
        For index As Integer = sectionLine + 1 To SectionEnd(lines, sectionLine) - 1
            Dim separator As Integer = lines(index).IndexOf("="c)
            If separator > 0 AndAlso String.Equals(lines(index).Substring(0, separator).Trim(), key, StringComparison.OrdinalIgnoreCase) Then Return index
        Next
        Return -1
    End Function

    Private Shared Function ValueOf(ByVal line As String) As String
        Return line.Substring(line.IndexOf("="c) + 1).Trim()
    End Function

End Class
