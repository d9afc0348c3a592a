Namespace SyroTec
Class language

    Private languageCode As Short
    Private languageName As String
    Private INIFile As String ' Complete path to the file containing a row with the key and its value

    ''' <summary>
    ''' ANSI entry point, so strings pass through the system code page.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" _
        (ByVal lpApplicationName As String, _
        ByVal lpKeyName As String, _
        ByVal lpDefault As String, _
        ByVal lpReturnedString As String, _
        ByVal nSize As Integer, _
        ByVal lpFileName As String) As Integer

    Public Sub Init(ByRef filename As String, ByRef langName As String)
        languageCode = 0
        languageName = "de"
        INIFile = filename
        Dim buffer As String
        ' 1) Determine language
        buffer = getProperty("ColumnName")
        If buffer <> "" Then
            If InStr(buffer, langName) > 0 Then
                languageName = langName ' Umstellen auf neu verwendete Sprache / Änderung ID Z# 49135
                Dim nn As Short
                ' The column index is the number of semicolons up to where langName starts.
                ' "de;en;fr" with "en" matches at 4, one semicolon before it, so languageCode = 1.
                ' No match leaves 0.
                For nn = 1 To InStr(buffer, langName, vbBinaryCompare)
                    If Mid(buffer, nn, 1) = ";" Then
                        languageCode = languageCode + 1
                    End If
                Next
            End If
        End If

    End Sub

    Public Function getText(ByRef Text As String) As String
        ' 2) Determine value for the key name (Übergabeparameter Text)

        getText = getProperty(Text)
        If getText <> "" Then
            Dim sPos As Short = 0, i As Short, ePos As Short
            ' Select the nth semicolon-separated text
            For i = 0 To languageCode - 1
                ' After the loop, sPos holds the position of the languageCode-th semicolon, or 0
                ' if there are fewer.
                sPos = InStr(sPos + 1, getText, ";")
            Next

            ' Column 0 and a missing column both start extraction after position 1.
            If sPos = 0 Then sPos = 1
            ' get the next semicolon
            ePos = InStr(sPos + 1, getText, ";") - 1
            ' With no later semicolon, the field runs to the end of the value.
            If ePos = -1 Then ePos = Len(getText)
            ' Extract the nth or first value

            getText = Mid(getText, sPos + 1, ePos - sPos)
            ' Wenn keine Werte vorhanden, dann wird der Key zurückgegeben 
            If getText = "" Then getText = Text
        Else
            ' Wenn keine Werte vorhanden, dann wird der Key zurückgegeben 
            getText = Text
        End If


    End Function

    Private Function getProperty(ByRef keyText As String) As String

        Dim ErrNo As Integer
        Dim Buffer As String
        Dim BufferSize As Integer
        Dim GetPrivateProfileStringList() As String = Nothing
        BufferSize = 2000
        Buffer = Space(BufferSize)

        ' Read the value (or default value) from the INI file, section "language"
        ErrNo = GetPrivateProfileString("language", keyText, "", Buffer, BufferSize, INIFile)

        ' The return value is the count of characters copied, without the null, so 0 means the key
        ' is absent or empty. Values longer than the buffer are cut off.
        If ErrNo > 0 Then
            ' A row with the key has been found in the file; the following instruction returns the list containing its value
            Call StringToList(Buffer, GetPrivateProfileStringList)
            ' Index 0 is never filled. Index 1 holds the text before the first null, which is
            ' non-empty here.
            getProperty = GetPrivateProfileStringList(1)
        Else
            getProperty = ""
        End If

    End Function

    Private Sub StringToList(ByRef Buffer As String, ByRef List1() As String)

        Dim MyArray(0) As String, i, N As Short

        N = SplitString(Buffer, MyArray)
        ReDim List1(N)
        For i = 1 To N
            List1(i) = MyArray(i)
        Next i

    End Sub

    Private Function SplitString(ByRef Text As String, ByRef Field() As String) As Short

        Dim PosX As Short, PosY As Short
        ReDim Field(0)
        PosY = 0

        Do
            PosX = InStr(PosY + 1, Text, vbNullChar)
            If PosX = 0 Then Exit Do
            Dim temp As String
            temp = Mid(Text, PosY + 1, PosX - PosY - 1)
            ' An empty segment ends the split, so a double null stops it. The spaces after the
            ' last null are never read.
            If temp = "" Then Exit Do
            ReDim Preserve Field(UBound(Field) + 1)
            Field(UBound(Field)) = temp

            PosY = PosX
        Loop

        ' The count equals the highest index because Field(0) stays empty.
        SplitString = UBound(Field)

    End Function

End Class
End Namespace
