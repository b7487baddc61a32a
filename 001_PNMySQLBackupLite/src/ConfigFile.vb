''' <summary>
''' Reads a Windows-style ini file such as hw2000.ini. Both programs compile this file.
''' </summary>
Public Class ConfigFile

    Private ReadOnly FileName As String

    Public Sub New(ByVal FileName As String)
        Me.FileName = FileName
    End Sub

    ''' <summary>
    ''' Returns the value of Key in [Section], names matched without regard to case, or DefaultValue
    ''' when the file, the section or the key is missing. Like a buffer of Size characters, the
    ''' value holds at most Size - 1 of them.
    ''' </summary>
    Public Function ReadValue(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As String, ByVal Size As Integer) As String

        Dim Value As String = DefaultValue
        Dim InSection As Boolean = False

        If IO.File.Exists(FileName) Then
            For Each Line As String In IO.File.ReadAllLines(FileName, Text.Encoding.Default)
                Line = Line.Trim()
                If Line.StartsWith("[") AndAlso Line.EndsWith("]") Then
                    InSection = String.Equals(Line.Substring(1, Line.Length - 2).Trim(), Section, StringComparison.OrdinalIgnoreCase)
                ElseIf InSection AndAlso Line.Contains("=") Then
                    Dim Pos As Integer = Line.IndexOf("=")
                    If String.Equals(Line.Substring(0, Pos).Trim(), Key, StringComparison.OrdinalIgnoreCase) Then
                        Value = Line.Substring(Pos + 1).Trim()
                        Exit For
                    End If
                End If
            Next
        End If

        If Value.Length >= Size Then Value = Value.Substring(0, Size - 1)
        Return Value

    End Function

End Class
