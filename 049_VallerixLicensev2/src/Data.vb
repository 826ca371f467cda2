Imports System.IO
Imports System.Reflection
Imports Vallerix.Diagnostics.Trace


''' <summary>
''' Checks a license file that sits beside a module loaded in the current process, then formats the
''' license as a key string. Isregistered finds the module and reads its ".lic" file into one fixed
''' record. It decodes the user and version text, sets the uncoded flag and calls checkreg. checkreg
''' does nothing until that flag is set. It then rejects a clock set earlier than the last saved
''' use, saves the new use time, and checks three check digits, the expiry date and the installed
''' major.minor version. Each failure is traced with an event id offset from baseId and then thrown.
''' </summary>
<ComClass(Data.ClassId, Data.InterfaceId, Data.EventsId)> _
Public Class Data
    Public Const ClassId As String = "147865C6-8FB0-4d1b-996F-291AE1ECE07E"
    Public Const InterfaceId As String = "1BF3279A-0617-4e47-8AED-27B8C2CE039C"
    Public Const EventsId As String = "7BC7C4D0-7D51-4a7c-BE6F-4642F6C1A9CF"

    ''' <summary>
    ''' FileGet fills these fields in declaration order, so their order and types must match the
    ''' layout of the .lic file.
    ''' </summary>
    Private Structure regInformat
        Dim code As Short
        Dim z1 As Short
        Dim z2 As Short
        Dim z3 As Short
        Dim z4 As Short
        Dim z5 As Short
        Dim z6 As Short
        Dim z7 As Short
        Dim b1 As String
        Dim b2 As String
        Dim b3 As String
        Dim b4 As String
        Dim b5 As String
        Dim b6 As String
        Dim zp1 As Short
        Dim zp2 As Short
        Dim zp3 As Short
        Dim dat As DateTime
        Dim usr As String
        Dim ver As String
        Dim data As String
    End Structure
    Private regdata As regInformat
    ''' <summary>
    ''' This flag is set only after a successful read and decode, and checkreg skips every check
    ''' while it is false.
    ''' </summary>
    Private uncoded As Boolean

    Public Shared source As String = Assembly.GetExecutingAssembly().GetName().Name
    Public Shared version As String = Assembly.GetExecutingAssembly.GetName.Version.ToString()
    ''' <summary>
    ''' &amp;H1388 is 5000, so the traced event ids run from 5001 to 5007: +1 no file, +2 read or
    ''' check error, +3 clock, +4 check digits, +5 expired, +6 version, +7 module not loaded.
    ''' </summary>
    Public Shared baseId As Integer = &H1388


    Public Sub Isregistered(ByVal moduleName As String)
        Dim i As ProcessModule
        Dim loaded As Boolean


        ' After an Exit For, i still holds the matching module, and the license path below is
        ' built from its file name.
        For Each i In Process.GetCurrentProcess.Modules
            If i.ModuleName = moduleName Then
                loaded = True
                Exit For
            End If
        Next

        If Not loaded Then
            Vallerix.Diagnostics.Trace.TraceData(Me.GetType.FullName, Data.version, TraceEventType.Error, baseId + 7, "Module '" & moduleName & "' is not loaded in the current process '" & Process.GetCurrentProcess.MainModule.ModuleName & "'")
            Throw New Exception("Module '" & moduleName & "' is not loaded in the current process '" & Process.GetCurrentProcess.MainModule.ModuleName & "'")
        End If

        ' For example, a module at C:\app\Foo.dll gives C:\app\Foo.lic.
        Dim licFile As String = System.IO.Path.GetDirectoryName(i.FileName) & "\" & System.IO.Path.GetFileNameWithoutExtension(i.FileName) & ".lic"

        If Not File.Exists(licFile) Then
            Vallerix.Diagnostics.Trace.TraceData(Me.GetType.FullName, Data.version, TraceEventType.Error, baseId + 1, "No license file found: " & licFile)
            Throw New Exception("No license file found: " & licFile)
        End If

        Try
            Dim l As Integer
            l = FreeFile()
            FileOpen(l, licFile, OpenMode.Binary)
            FileGet(l, regdata)
            FileClose(l)

            ' Each character code is reduced by the record's code, so with code 3 the character
            ' "D" (68) becomes "A" (65). A result below zero makes Chr throw, and that error is
            ' caught below.
            regdata.usr = uncode(regdata.usr, regdata.code)
            regdata.ver = uncode(regdata.ver, regdata.code)

            uncoded = True


            ' The decoded record is checked at once, and any failure in checkreg also passes
            ' through the Catch below.
            checkreg(moduleName)

        Catch ex As Exception
            ' Every failure in this block reaches the caller as a new Exception that keeps the
            ' message, with an inner "Error checking license" exception.
            Vallerix.Diagnostics.Trace.TraceData(Me.GetType.FullName, Data.version, TraceEventType.Error, baseId + 2, New Exception(ex.Message, New Exception("Error checking license")))
            Throw New Exception(ex.Message, New Exception("Error checking license"))
        End Try

    End Sub
    'Comprueba Licencia
    Public Sub checkreg(ByVal moduleName As String)
        If uncoded Then
            Dim d As DateTime, old As DateTime
            Dim i As ProcessModule
            Dim loaded As Boolean

            For Each i In Process.GetCurrentProcess.Modules
                If i.ModuleName = moduleName Then
                    loaded = True
                    Exit For
                End If
            Next

            If Not loaded Then
                Vallerix.Diagnostics.Trace.TraceData(Me.GetType.FullName, Data.version, TraceEventType.Error, baseId + 7, "Module '" & moduleName & "' is not loaded in the current process '" & Process.GetCurrentProcess.MainModule.ModuleName & "'")
                Throw New Exception("Module '" & moduleName & "' is not loaded in the current process '" & Process.GetCurrentProcess.MainModule.ModuleName & "'")
            End If


            'fecha de ultimo proceso
            d = Now()
            ' Errors in the version and settings lines up to On Error GoTo 0 are skipped instead
            ' of raised.
            On Error Resume Next
            Dim key As String
            Dim Major As Integer
            Dim Minor As Integer

            ' The settings key combines the product name with the file's major.minor, for example
            ' "Foo 2.3", so each version keeps its own last-use time.
            key = i.FileVersionInfo.ProductName
            Major = i.FileVersionInfo.FileMajorPart
            Minor = i.FileVersionInfo.FileMinorPart
            key = key & " " & Major & "." & Minor
            ' When nothing is saved yet, 1/1/2001 is the default, so the first run always passes
            ' the clock check.
            old = DateTime.FromOADate(GetSetting(key, "Print", "PrintKernel", Date.Parse("1/1/2001").ToOADate))
            On Error GoTo 0
            If d < old Then
                Vallerix.Diagnostics.Trace.TraceData(Me.GetType.FullName, Data.version, TraceEventType.Error, baseId + 3, "License error, modified date or time for module " & i.ModuleName)
                Throw New Exception("License error, modified date or time for module " & i.ModuleName)
            End If
            'Save fecha ultimo uso
            SaveSetting(key, "Print", "PrintKernel", d.ToOADate)

            ' comprueba sumas
            If regdata.zp1 <> ((regdata.z1 + regdata.z2 + regdata.z3) + (Asc(regdata.b1) Mod 10)) Mod 10 Or regdata.zp2 <> (((Asc(regdata.b2) Mod 10) + (Asc(regdata.b3) Mod 10) + regdata.z4 + regdata.z5 + regdata.z6) Mod 10) Or regdata.zp3 <> (((Asc(regdata.b4) Mod 10) + (Asc(regdata.b5) Mod 10) + (Asc(regdata.b6) Mod 10) + regdata.z7) Mod 10) Then
                ' The file is rejected if any of the three stored digits differs from its sum
                ' rule. For zp1 the rule is (z1+z2+z3 + Asc(b1) Mod 10) Mod 10. With z1=1, z2=2,
                ' z3=3 and b1="A" (65, so 5), the sum is (6+5) Mod 10 = 1. Or evaluates all three
                ' rules, and an empty b field makes Asc throw.
                Vallerix.Diagnostics.Trace.TraceData(Me.GetType.FullName, Data.version, TraceEventType.Error, baseId + 4, "License file incorrect for module " & i.ModuleName)
                Throw New Exception("License file incorrect for module " & i.ModuleName)
            End If
            'expiration date
            If Now() > regdata.dat Then
                ' The comparison is strict, so the license is still accepted at exactly its expiry
                ' instant.
                Vallerix.Diagnostics.Trace.TraceData(Me.GetType.FullName, Data.version, TraceEventType.Error, baseId + 5, "License file out of date for module " & i.ModuleName)
                Throw New Exception("License file out of date for module " & i.ModuleName & ". You need a new one to continue using this software")
            End If
            'same version ?
            If InStr(1, " " & regdata.ver, " " & Major & "." & Minor) = 0 Then
                Vallerix.Diagnostics.Trace.TraceData(Me.GetType.FullName, Data.version, TraceEventType.Error, baseId + 6, "License file for module " & i.ModuleName & " is not for installed version")
                Throw New Exception("License file for module " & i.ModuleName & " is not for installed version")
            End If
        End If
    End Sub

    ''' <summary>
    ''' s and c are read but never changed, even though they are passed ByRef.
    ''' </summary>
    Private Function uncode(ByRef s As String, ByRef c As Short) As String
        Dim t As String
        Dim i As Integer
        t = ""
        For i = 1 To Len(s)
            t = t & Chr(Asc(Mid(s, i, 1)) - c)
        Next i
        uncode = t
    End Function


    ''' <summary>
    ''' The key is printed as three dash-separated groups of digits and letters, then "/" and the
    ''' three check digits, below the user name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim s, t As String
        s = _
        regdata.z1 & _
        regdata.z2 & _
        regdata.z3 & _
        regdata.b1 & _
        "-" & _
        regdata.b2 & _
        regdata.z4 & _
        regdata.z5 & _
        regdata.z6 & _
        regdata.b3 & _
        "-" & _
        regdata.b4 & _
        regdata.b5 & _
        regdata.b6 & _
        regdata.z7 & _
        "/" & _
        regdata.zp1 & _
        regdata.zp2 & _
        regdata.zp3
        t = regdata.usr & vbCrLf & s
        ' A stored date of OA value zero reads as 12/30/1899, and in that case the "Valid until"
        ' line is left out.
        If regdata.dat <> (#12/30/1899#) Then
            t = t & vbCrLf & "Valid until " & regdata.dat
        End If
        Return t
    End Function
End Class
