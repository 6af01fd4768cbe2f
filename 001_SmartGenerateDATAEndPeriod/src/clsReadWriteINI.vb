''' <summary>
''' Reads an INI file: "[Section]" lines, then "Key=Value" lines. Section and key names match
''' without regard to case; the value is the trimmed text after the first "=".
''' </summary>
Public Class clsReadWriteINI
    Public Property FileName As String = ""

    ''' <summary>A missing file, section or key gives "".</summary>
    Public Function ReadINIFile(ByVal section As String, ByVal key As String) As String
        If Not IO.File.Exists(FileName) Then Return ""
        Dim inSection As Boolean = False
        For Each line As String In IO.File.ReadAllLines(FileName)
            Dim text As String = line.Trim
            Dim equals As Integer = text.IndexOf("="c)
            If text.StartsWith("[") AndAlso text.EndsWith("]") Then
                inSection = String.Equals(text.Substring(1, text.Length - 2).Trim, section, StringComparison.OrdinalIgnoreCase)
            ElseIf inSection AndAlso equals > 0 AndAlso String.Equals(text.Substring(0, equals).Trim, key, StringComparison.OrdinalIgnoreCase) Then
                Return text.Substring(equals + 1).Trim
            End If
        Next
        Return ""
    End Function
End Class
