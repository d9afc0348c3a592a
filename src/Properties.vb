Namespace SyroTec
''' <summary>
''' Reads a Java properties file: "key=value" or "key: value" lines, "#" and "!" comments. Values
''' are kept as written, escapes included (a colon stays "\:").
''' </summary>
Class Properties
    Private ReadOnly values As New Dictionary(Of String, String)

    Public Sub Load(ByVal reader As System.IO.StreamReader)
        Dim line As String = reader.ReadLine()
        Do While line IsNot Nothing
            line = line.TrimStart()
            If line <> "" AndAlso Not line.StartsWith("#") AndAlso Not line.StartsWith("!") Then
                Dim i As Integer = 0
                Do While i < line.Length AndAlso line(i) <> "="c AndAlso line(i) <> ":"c
                    If line(i) = "\"c Then i += 1
                    i += 1
                Loop
                If i < line.Length Then
                    values(line.Substring(0, i).Trim()) = line.Substring(i + 1).Trim()
                Else
                    values(line.Trim()) = ""
                End If
            End If
            line = reader.ReadLine()
        Loop
    End Sub

    ''' <summary>The value of key, or Nothing when the file does not hold it.</summary>
    Public Function GetProperty(ByVal key As String) As String
        Dim value As String = Nothing
        values.TryGetValue(key, value)
        Return value
    End Function
End Class
End Namespace
