''' <summary>
''' Reads one section of an INI file through the ANSI kernel32 profile functions and turns it into
''' an array of name/value pairs. GetIniValues calls the GetPrivateProfileSection wrapper, which
''' forwards to the Declare import. The buffer doubles until the whole section fits. The text is
''' then cut at the closing double null and split into entries on single nulls. Each entry fills the
''' next free array slot, except a "desc" key, which goes out through the desc parameter.
''' </summary>
Public Structure INIDatas
    Dim Name As String
    Dim Value As String
    Public Shared Sub GetIniValues(ByRef Data() As INIDatas, ByRef section As String, ByRef file As String, ByRef desc As String)

        Dim strBuf As String = New String(vbNullChar, 1000)
        Dim x As Integer
        Dim length As Integer

        '1000 Zeichen erzeugen und mit Nullzeichen gefuellt

        Dim a() As String
        Dim c As String

        Dim bufSize As Integer = 1000
        Do
            ' A return value of bufSize - 2 means the section did not fit, so the buffer is doubled.
            If GetPrivateProfileSection(section, strBuf, bufSize, file) < bufSize - 2 Then Exit Do
            bufSize = bufSize * 2
            strBuf = New String(vbNullChar, bufSize)
        Loop
        ' The section ends with two null characters, so only the text before them holds entries,
        ' each separated by a single null.
        strBuf = Microsoft.VisualBasic.Left$(strBuf, InStr(1, strBuf, vbNullChar + vbNullChar) - 1)

        If strBuf = "" Then
            ' An empty section still yields a two-element array, and only Data(0).Name and
            ' Data(1).Value are set to empty strings.
            ReDim Data(0 To 1)
            Data(0).Name = ""
            Data(1).Value = ""

        Else

            a = Split(strBuf, vbNullChar)
            ' The array first gets one slot per entry, and length is the index of the next slot to
            ' fill.
            ReDim Data(0 To UBound(a))
            length = 0

            For x = 0 To UBound(a)
                If InStr(1, a(x), "=") Then
                    ' The name is the text before the first "=", and the value is the text after
                    ' it with quotes removed. Example: name="a=b" gives name and a=b.
                    c = Microsoft.VisualBasic.Left$(a(x), InStr(1, a(x), "=") - 1)

                    ' Every quote in the value is dropped, not just the outer ones.
                    Dim strInhalt As String = Mid$(a(x), InStr(1, a(x), "=") + 1).Replace("""", "")
                    If c = "desc" Then
                        desc = strInhalt
                        ' Shrinking by one keeps the array the size of the stored entries.
                        ' Example: "a=1", "desc=x", "b=2" start as slots 0..2, shrink to 0..1, and
                        ' b lands in slot 1.
                        ReDim Preserve Data(0 To UBound(Data) - 1)
                    Else

                        Data(length).Name = c
                        Data(length).Value = strInhalt
                        length = length + 1
                    End If
                Else

                    ' An entry without "=" is stored as both its name and its value.
                    Data(length).Name = a(x)
                    Data(length).Value = a(x)
                    length = length + 1

                End If

            Next

        End If
    End Sub

    Public Shared Function GetPrivateProfileSection(ByVal lpAppName As String, _
           ByRef lpReturnedString As String, ByVal nSize As Integer, _
           ByVal lpFileName As String) As Integer
        ' Returns the number of characters the API copied into the buffer.
        Return GetPrivateProfileSectionLib(lpAppName, lpReturnedString, nSize, lpFileName)
    End Function

    Public Shared Function GetPrivateProfileString(ByVal lpAppName As String, _
              ByVal lpKeyName As String, ByVal lpDefault As String, _
              ByRef lpReturnedString As String, _
              ByVal nSize As Integer, ByVal lpFileName As String) _
              As Integer
        Return GetPrivateProfileStringLib(lpAppName, lpKeyName, lpDefault, lpReturnedString, nSize, lpFileName)
    End Function

    Public Declare Function GetPrivateProfileSectionLib Lib "kernel32" _
        Alias "GetPrivateProfileSectionA" (ByVal lpAppName As String, _
   ByVal lpReturnedString As String, ByVal nSize As Integer, _
   ByVal lpFileName As String) As Integer

    Public Declare Function GetPrivateProfileStringLib Lib "kernel32" _
             Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, _
             ByVal lpKeyName As String, ByVal lpDefault As String, _
             ByVal lpReturnedString As String, _
             ByVal nSize As Integer, ByVal lpFileName As String) _
             As Integer


End Structure
