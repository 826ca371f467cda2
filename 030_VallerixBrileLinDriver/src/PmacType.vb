' Parses and formats controller identity strings. PmacVersion reads a version into major, minor
' and a letter revision. PmacType reads a comma-separated type reply into a PmacTypes value and a
' clock multiplier. Each Parse can just check a string or also fill an object passed by reference,
' and the string constructors use it that way.
Imports System

Public Class PmacVersion
    Private _major As Int16
    Private _minor As Int16
    Private _revision As String

    Public Sub New()

    End Sub

    Public Sub New(ByVal major As Int16, ByVal minor As Int16, ByVal revision As String)
        Me.New()
        _major = major
        _minor = minor
        _revision = revision
    End Sub

    Public Sub New(ByVal version As String)
        Me.New()
        PmacVersion.Parse(version, Me)
    End Sub

    ''' <summary>
    ''' Uses states: digits go to major until punctuation, then digits go to minor, then letters go
    ''' to revision, after which only letters may follow. Other characters throw. Nothing returns
    ''' False and an empty string returns True with nothing set. Digits append to existing values,
    ''' so parsing into a filled object extends them.
    ''' </summary>
    Public Shared Function Parse(ByVal version As String, Optional ByRef versionObj As PmacVersion = Nothing) As Boolean
        If version Is Nothing Then Return False

        Dim state As Int16 = 0
        For Each c As Char In version.ToCharArray
            Select Case state
                Case 0
                    If Char.IsDigit(c) Then
                        If Not versionObj Is Nothing Then
                            With versionObj
                                ' Example "10.3a": major goes 0, "01" = 1, "10" = 10; the dot
                                ' moves to state 1; minor becomes 3; "a" becomes the revision. Too
                                ' many digits overflow Int16 and throw.
                                ._major = ._major & CStr(c)
                            End With
                        End If
                    ElseIf Char.IsPunctuation(c) Then
                        ' Any punctuation character separates the fields, and a second one throws
                        ' in state 1.
                        state = 1
                    Else
                        Throw New Exception("Version not in the right format n.nx")
                    End If
                Case 1
                    If Char.IsDigit(c) Then
                        If Not versionObj Is Nothing Then
                            With versionObj
                                ._minor = ._minor & CStr(c)
                            End With
                        End If
                    ElseIf Char.IsLetter(c) Then
                        If Not versionObj Is Nothing Then
                            With versionObj
                                ._revision = ._revision & CStr(c)
                            End With
                        End If
                        state = 2
                    Else
                        Throw New Exception("Version not in the right format n.nx")
                    End If
                Case 2
                    If Char.IsLetter(c) Then
                        If Not versionObj Is Nothing Then
                            With versionObj
                                ._revision = ._revision & CStr(c)
                            End With
                        End If
                    Else
                        Throw New Exception("Version not in the right format n.nx")
                    End If
            End Select
        Next

        Return True
    End Function

    Public Property Major() As Int16
        Get
            Return _major
        End Get
        Set(ByVal value As Int16)
            _major = value
        End Set
    End Property

    Public Property Minor() As Int16
        Get
            Return _minor
        End Get
        Set(ByVal value As Int16)
            _minor = value
        End Set
    End Property

    Public Property Revision() As String
        Get
            Return _revision
        End Get
        Set(ByVal value As String)
            _revision = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        ' "10.3a" prints back unchanged, but leading zeros such as in "01.3" are lost.
        Return CStr(_major) & "." & CStr(_minor) & _revision
    End Function

End Class

Public Class PmacType
    Private mType As PmacTypes = PmacTypes.Unknown
    Private mClk As Int16

    Public Sub New()
    End Sub

    Public Sub New(ByVal type As PmacTypes, ByVal clk As Int16)
        Me.New()
        Me.mType = type
        Me.mClk = clk
    End Sub

    Public Sub New(ByVal type As String)
        Me.New()
        PmacType.Parse(type, Me)
    End Sub

    ''' <summary>
    ''' Strips line breaks, spaces, tabs and character code 6, upper-cases the text and splits it on
    ''' commas. Classic PMAC types take the clock from a CLK field and Turbo types from the second
    ''' field; others keep 0. Split yields at least one field, so non-Nothing input returns True,
    ''' and an unknown name gives Unknown.
    ''' </summary>
    Public Shared Function Parse(ByVal type As String, Optional ByRef obj As PmacType = Nothing) As Boolean
        If type Is Nothing Then Return False
        Dim line As String
        type = Replace(type, vbCr, "")
        type = Replace(type, vbLf, "")
        type = Replace(type, " ", "")
        type = Replace(type, vbTab, "")
        type = Replace(type, ChrW(6), "")
        type = UCase(type)

        Dim fields() As String = type.Split(","c)
        Dim e As PmacTypes
        Dim clk As Int16

        If fields.Length > 0 Then
            Select Case fields(0)
                Case "PMAC1" : e = PmacTypes.PMAC1
                Case "PMAC2" : e = PmacTypes.PMAC2
                Case "PMACUL" : e = PmacTypes.PMACUL
                Case "TURBO1" : e = PmacTypes.TURBO1
                Case "TURBO2" : e = PmacTypes.TURBO2
                Case "TURBOU" : e = PmacTypes.TURBOU
                Case "POWERPMACUMAC" : e = PmacTypes.PPMAC
                Case Else : e = PmacTypes.Unknown
            End Select

            Select Case e
                Case PmacTypes.PMAC1, PmacTypes.PMAC2, PmacTypes.PMACUL
                    For Each line In fields
                        If InStr(line, "CLK") > 0 Then
                            line = line.Replace("CLK", "")
                            ' Example: "CLKX2" becomes "X2", then "2", and Val gives 2.
                            clk = Val(line.Replace("X", ""))
                        End If
                    Next
                Case PmacTypes.TURBO1, PmacTypes.TURBO2, PmacTypes.TURBOU
                    ' Needs a second field. Example: "TURBO2, X1" becomes "TURBO2,X1" and gives
                    ' clock 1.
                    clk = Val(fields(1).Replace("X", ""))
            End Select

            If Not obj Is Nothing Then
                obj.mType = e
                obj.mClk = clk
            End If

            Return True
        End If
        Return False
    End Function

    Public Property Type() As PmacTypes
        Get
            Return mType
        End Get
        Set(ByVal value As PmacTypes)
            mType = value
        End Set
    End Property

    Public Property ClockMultiplier() As Int16
        Get
            Return mClk
        End Get
        Set(ByVal value As Int16)
            mClk = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Dim s As String
        Select Case mType
            Case PmacTypes.PMAC1 : s = "PMAC1"
            Case PmacTypes.PMAC2 : s = "PMAC2"
            Case PmacTypes.PMACUL : s = "PMACUL"
            Case PmacTypes.TURBO1 : s = "TURBO1"
            Case PmacTypes.TURBO2 : s = "TURBO2"
            Case PmacTypes.TURBOU : s = "TURBOU"
            Case PmacTypes.PPMAC : s = "PPMAC"
            Case Else : s = "UNKNOWN"
        End Select
        ' Example: TURBO2 with clock 1 prints "TURBO2, X1". PPMAC prints "PPMAC", which Parse
        ' reads back as Unknown.
        Return s & ", X" & CStr(Me.mClk)
    End Function

End Class
