Imports System.Reflection
Imports Vallerix.Diagnostics

Public Class Data
    Inherits Vallerix.Cmm.Support.Services.ServiceUI

    ''' <summary>
    ''' Filled field by field by FileGet from the binary license file; after a successful read, usr
    ''' and ver hold their shifted-back text.
    ''' </summary>
    Private regdata As regInformat
    ''' <summary>
    ''' Set only after the license file has been read and shifted, so checkreg returns at once,
    ''' without checking anything, until Isregistered has succeeded once.
    ''' </summary>
    Private uncoded As Boolean

    Public Shared source As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name
    Public Shared version As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version().ToString()
    ''' <summary>
    ''' Base for trace event ids: each error adds its own offset (+1 no file, +2 read or check
    ''' failure, +3 clock, +4 checksum, +5 expiry, +7 module not loaded).
    ''' </summary>
    Public Shared baseId As Integer = 5000

    ''' <summary>
    ''' Hides the three toolbar and menu items inherited from ServiceUI.
    ''' </summary>
    Public Sub New()
        Me.tsb.Visible = False
        Me.tsmi.Visible = False
        Me.tsmiSettings.Visible = False
    End Sub

    ''' <summary>
    ''' Finds the named module in this process, locates its .lic file, reads and shifts it, then
    ''' runs checkreg; every failure is traced and thrown as an Exception.
    ''' </summary>
    Public Sub Isregistered(moduleName As String)
        Dim m As Boolean
        Dim module2 As ProcessModule = Nothing
        For Each module2 In Process.GetCurrentProcess().Modules
            If module2.ModuleName = moduleName Then
                m = True
                Exit For
            End If
        Next

        If (Not m) Then
            Vallerix.Diagnostics.Trace.TraceData(Me.GetType().FullName, Data.version, TraceEventType.Error, (Data.baseId + 7), ("Module '" & moduleName & "' is not loaded in the current process '" & Process.GetCurrentProcess().MainModule.ModuleName & "'"))
            Throw New Exception("Module '" & moduleName & "' is not loaded in the current process '" & Process.GetCurrentProcess().MainModule.ModuleName & "'")
        End If

        ' Search order: beside the module (C:\App\Foo.dll gives C:\App\Foo.lic), then the saved
        ' settings folder, then a folder chosen by the user.
        Dim licfile As String = System.IO.Path.GetDirectoryName(module2.FileName) + "\" + System.IO.Path.GetFileNameWithoutExtension(module2.FileName) + ".lic"
        If Not System.IO.File.Exists(licfile) Then
            licfile = ServiceSettings.Default.LicenseFilePath + "\" + System.IO.Path.GetFileNameWithoutExtension(module2.FileName) + ".lic"
            If Not System.IO.File.Exists(licfile) Then
                Dim licForm As New LicenseFilePathDialog
                licForm.Path = System.IO.Path.GetDirectoryName(module2.FileName)
                ' On Cancel, licfile keeps the settings-folder path that already failed, so the
                ' next Exists check throws.
                Dim result = licForm.ShowDialog()
                If result = DialogResult.OK Then
                    ServiceSettings.Default.LicenseFilePath = licForm.Path
                    licfile = ServiceSettings.Default.LicenseFilePath + "\" + System.IO.Path.GetFileNameWithoutExtension(module2.FileName) + ".lic"
                End If
                If Not System.IO.File.Exists(licfile) Then
                    Vallerix.Diagnostics.Trace.TraceData(Me.GetType().FullName, Data.version, TraceEventType.Error, (Data.baseId + 1), "No license file found: " + licfile)
                    Throw New Exception("No license file found: " + licfile)
                End If
            End If
        End If

        Try
            Dim f = FreeFile()
            FileOpen(f, licfile, OpenMode.Binary)
            ' FileGet fills the structure in field order, so the file must have been written with
            ' exactly this layout.
            FileGet(f, regdata)
            FileClose(f)
            regdata.usr = uncode(regdata.usr, regdata.code)
            regdata.ver = uncode(regdata.ver, regdata.code)
            uncoded = True
            checkreg(moduleName)
        Catch ex As Exception
            Vallerix.Diagnostics.Trace.TraceData(Me.GetType().FullName, Data.version, TraceEventType.Error, (Data.baseId + 2), New Exception(ex.Message, New Exception("Error checking license")))
            Throw New Exception(ex.Message, New Exception("Error checking license"))
        End Try
    End Sub

    Public Sub checkreg(moduleName As String)
        If Not uncoded Then Return

        Dim c As Boolean
        Dim m As ProcessModule = Nothing
        ' Check the ProcessModule is loaded
        For Each m In Process.GetCurrentProcess().Modules
            If m.ModuleName = moduleName Then
                c = True
                Exit For
            End If
        Next
        If (Not c) Then
            Vallerix.Diagnostics.Trace.TraceData(Me.GetType().FullName, Data.version, TraceEventType.Error, (Data.baseId + 7), "Module '" & moduleName & "' is not loaded in the current process '" & Process.GetCurrentProcess().MainModule.ModuleName & "'")
            Throw New Exception("Module '" & moduleName & "' is not loaded in the current process '" & Process.GetCurrentProcess().MainModule.ModuleName & "'")
        End If

        Dim m1 As Date = Now
        ' Registration id built from the stored digits and letters, e.g. z1..z3 = 1,2,3 and b1 =
        ' "A" start it as "123A-"; it names the registry section.
        Dim regid As String = regdata.z1 & regdata.z2 & regdata.z3 & regdata.b1 & "-" & regdata.b2 & regdata.z4 & regdata.z5 & regdata.z6 & regdata.b3 & "-" & regdata.b4 & regdata.b5 & regdata.b6 & regdata.z7 & "/" & regdata.zp1 & regdata.zp2 & regdata.zp3
        Dim regid2 As String
        ' If the module's version info cannot be read, execution carries on with whatever was set,
        ' so regid2 may lack a product name.
        On Error Resume Next
        Dim pname = m.FileVersionInfo.ProductName
        Dim versMajor As Integer = m.FileVersionInfo.FileMajorPart
        Dim versMinor As Integer = m.FileVersionInfo.FileMinorPart
        regid2 = pname & " " & versMajor & "." & versMinor
        ' Reads the time of the last successful check from VB registry settings; when none is
        ' stored, the default is the date parsed here.
        Dim m3 As Date = Date.FromOADate(CDbl(GetSetting(regid2, regid, "dat", CStr(Date.Parse("1/1/2001").ToOADate))))
        ' Assigned before the clock, checksum and expiry checks, so ValidUntil is set even when
        ' one of them throws below.
        _validUntil = regdata.dat.ToOADate
        On Error GoTo 0
        ' A current time earlier than the stored one means the clock went back; otherwise the
        ' stored time moves forward to now, even if a later check fails.
        If CDate(m1) < CDate(m3) Then
            Vallerix.Diagnostics.Trace.TraceData(Me.GetType().FullName, Data.version, TraceEventType.Error, (Data.baseId + 3), "License error, modified date or time for module " & m.ModuleName)
            Throw New Exception("License error, modified date or time for module " & m.ModuleName)
        Else
            SaveSetting(regid2, regid, "dat", CStr(m1.ToOADate))
        End If

        ' Three check digits, each a sum mod 10; a letter counts as its character code mod 10.
        ' Example: z1=1, z2=2, z3=3, b1="A" (65 gives 5) yields (1+2+3+5) mod 10 = 1, so zp1 must
        ' be 1.
        If ((((regdata.zp1 <> (((((regdata.z1 + regdata.z2) + regdata.z3) + (Asc(regdata.b1) Mod 10)) Mod 10))) Or (regdata.zp2 <> ((((((Asc(regdata.b2) Mod 10) + (Asc(regdata.b3) Mod 10)) + regdata.z4) + regdata.z5) + regdata.z6) Mod 10))) Or (regdata.zp3 <> (((((Asc(regdata.b4) Mod 10) + (Asc(regdata.b5) Mod 10)) + (Asc(regdata.b6) Mod 10)) + regdata.z7) Mod 10)))) Then
            Vallerix.Diagnostics.Trace.TraceData(Me.GetType().FullName, Data.version, TraceEventType.Error, (Data.baseId + 4), "License file incorrect for module " & m.ModuleName)
            Throw New Exception("License file incorrect for module " & m.ModuleName)
        End If

        ' Compared against the decoded expiry date; a license is valid through the exact moment
        ' stored in dat.
        If Now > regdata.dat Then
            Vallerix.Diagnostics.Trace.TraceData(Me.GetType().FullName, Data.version, TraceEventType.Error, (Data.baseId + 5), "License file out of date for module " & m.ModuleName)
            Throw New Exception("License file out of date for module " & m.ModuleName & ". You need a new one to continue using this software")
        End If
    End Sub

    ''' <summary>
    ''' Lowers each character code by c, e.g. "Ifmmp" with c = 1 gives "Hello"; an empty string
    ''' gives "", and a code below zero makes Chr throw.
    ''' </summary>
    Private Function uncode(ByRef s As String, ByRef c As Short) As String
        uncode = ""
        Dim y As Integer
        For y = 1 To Len(s)
            uncode = uncode & Chr(Asc(Mid(s, y, 1)) - c)
        Next y
    End Function

    ''' <summary>
    ''' Field order here defines the binary layout read by FileGet, so reordering or retyping fields
    ''' breaks existing license files.
    ''' </summary>
    Private Structure regInformat
        Dim code As Short
        Dim z1 As Short
        Dim z2, z3, z4, z5, z6, z7 As Short
        Dim b1 As String
        Dim b2, b3, b4, b5, b6 As String
        Dim zp1, zp2, zp3 As Short
        Dim dat As Date
        Dim usr As String
        Dim ver As String
        Dim data As String
    End Structure

    ''' <summary>
    ''' Expiry as an OLE Automation date number; stays 0 until checkreg has run past the registry
    ''' read.
    ''' </summary>
    Private _validUntil As Double
    Public ReadOnly Property ValidUntil As Double
        Get
            Return _validUntil
        End Get
    End Property

    ''' <summary>
    ''' User name, registration id and, when an expiry date is set, a long-format date in the
    ''' current culture.
    ''' </summary>
    Public Overrides Function toString() As String
        Dim regid As String = regdata.z1 & regdata.z2 & regdata.z3 & regdata.b1 & "-" & regdata.b2 & regdata.z4 & regdata.z5 & regdata.z6 & regdata.b3 & "-" & regdata.b4 & regdata.b5 & regdata.b6 & regdata.z7 & "/" & regdata.zp1 & regdata.zp2 & regdata.zp3
        toString = regdata.usr + vbNewLine + regid
        If regdata.dat <> Date.FromOADate(0.0) Then
            toString = toString + vbNewLine + "Valid until " + regdata.dat.ToString("D")
        End If
    End Function

    Public Overrides ReadOnly Property Service_Name() As String
        Get
            Return "Registration"
        End Get
    End Property

    Public Overrides ReadOnly Property Service_Priority() As Integer
        Get
            Return 4
        End Get
    End Property

    Public Overrides ReadOnly Property Service_Settings() As System.Configuration.ApplicationSettingsBase
        Get
            Return ServiceSettings.Default
        End Get
    End Property

    Protected Overrides Sub Service_OnUnload()
        MyBase.Service_OnUnload()
    End Sub

End Class
