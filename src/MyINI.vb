Namespace MyINI

    Public Class IniFile

        ''' <summary>
        ''' Maps each section name to its key/value pairs; section names and keys both ignore case,
        ''' so GetKeyValue("UPDATE", "updateurl") finds updateURL.
        ''' </summary>
        Private _sections As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)

        'Reads [section] and key=value lines; blank lines and ; or # comments are skipped
        Public Sub Load(fileName As String)
            ' A second Load replaces what the first one read; it does not merge with it.
            _sections.Clear()
            ' Stays Nothing until the first section header, so key lines before any header are
            ' dropped.
            Dim current As Dictionary(Of String, String) = Nothing
            For Each raw In File.ReadAllLines(fileName)
                Dim line As String = raw.Trim()
                If line = "" OrElse line.StartsWith(";") OrElse line.StartsWith("#") Then Continue For
                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    Dim name As String = line.Substring(1, line.Length - 2).Trim()
                    ' A repeated header reuses the earlier dictionary, so its keys merge and a
                    ' later duplicate key overwrites the earlier value.
                    If Not _sections.TryGetValue(name, current) Then
                        current = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                        _sections(name) = current
                    End If
                ElseIf current IsNot Nothing AndAlso line.Contains("=") Then
                    ' Splits at the first =, so a=b=c gives key a and value b=c.
                    Dim pos As Integer = line.IndexOf("="c)
                    current(line.Substring(0, pos).Trim()) = line.Substring(pos + 1).Trim()
                End If
            Next
        End Sub

        'The value of that key in that section, Nothing when there is none
        Public Function GetKeyValue(section As String, key As String) As String
            Dim keys As Dictionary(Of String, String) = Nothing
            Dim value As String = Nothing
            If _sections.TryGetValue(section, keys) Then keys.TryGetValue(key, value)
            Return value
        End Function

    End Class

End Namespace
