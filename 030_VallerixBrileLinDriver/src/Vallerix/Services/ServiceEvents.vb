Imports Vallerix.BrileLin.Driver
Namespace Global.Vallerix.Services
    ''' <summary>
    ''' Adds no data of its own. The settings text goes straight to the base class, so this type
    ''' differs from CommunicationOpenedEventArgs only by its type and by having no CPU type.
    ''' </summary>
    Public Class CommunicationOpeningEventArgs
        Inherits Vallerix.BrileLin.Driver.Communication.SettingsEventArgs

        Public Sub New(ByVal settings As String)
            MyBase.New(settings)
        End Sub

    End Class

    ''' <summary>
    ''' Adds the controller family to the settings text.
    ''' </summary>
    Public Class CommunicationOpenedEventArgs
        Inherits Vallerix.BrileLin.Driver.Communication.SettingsEventArgs
        ''' <summary>
        ''' Set only by the constructor, and no member changes it afterwards.
        ''' </summary>
        Private _cputype As BrileLin.Driver.PmacTypes

        Public Sub New(ByVal settings As String, ByVal cputype As Vallerix.BrileLin.Driver.PmacTypes)
            MyBase.New(settings)
            _cputype = cputype
        End Sub

        ''' <summary>
        ''' Read-only view of the controller family passed at construction, so handlers receive the
        ''' value the raiser supplied.
        ''' </summary>
        Public ReadOnly Property CpuType() As BrileLin.Driver.PmacTypes
            Get
                Return _cputype
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Class to hold the NiosVersion. 
    ''' </summary>
    Public Class NiosVersion
        ''' <summary>
        ''' The four parts are held as Short. For a non-negative version, Parse fills them from
        ''' packed fields of 4, 4 and 8 bits, so its results stay within 0 to 15, 0 to 15 and 0 to
        ''' 255. The setters and the four-part constructor accept any Short.
        ''' </summary>
        Private _major As Short
        Private _minor As Short
        Private _revision As Short
        Private _svn As Short

        ''' <summary>
        ''' Equal when both are Nothing, or when major, minor and revision match. SVN is ignored,
        ''' unlike FpgaVersion.
        ''' </summary>
        Public Shared Operator =(ByVal version1 As NiosVersion, ByVal version2 As NiosVersion) As Boolean
            ' Uses Is Nothing rather than = Nothing because = on two NiosVersion operands would
            ' call this operator again and recurse without end. Two references to one object, or
            ' two distinct objects with equal parts, both compare equal.
            If version1 Is Nothing Then
                If version2 Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            ElseIf version2 Is Nothing Then
                Return False
            End If
            If version1.Major = version2.Major AndAlso version1.Minor = version2.Minor AndAlso version1.Revision = version2.Revision Then
                Return True
            Else
                Return False
            End If
        End Operator

        ''' <summary>
        ''' VB requires = and &lt;&gt; to be overloaded as a pair. This one negates =, so the two
        ''' never disagree, including in the Nothing cases.
        ''' </summary>
        Public Shared Operator <>(ByVal version1 As NiosVersion, ByVal version2 As NiosVersion) As Boolean
            Return Not (version1 = version2)
        End Operator

        ''' <summary>
        ''' Leaves every part at 0, so ToString gives "0.0.00" and Value gives 0.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Stores the parts as given with no range check, so Value and ToString can show parts
        ''' beyond what Parse would produce.
        ''' </summary>
        Public Sub New(ByVal major As Short, ByVal minor As Short, ByVal revision As Short, ByVal svn As Short)
            _major = major
            _minor = minor
            _revision = revision
            _svn = svn
        End Sub

        ''' <summary>
        ''' A version of 0 leaves every part at 0.
        ''' </summary>
        Public Sub New(ByVal version As Double, ByVal svn As Double)
            ' Passes Me as the target, which is never Nothing, so the throw in Parse cannot be
            ' reached from here. A version of 0 simply leaves the defaults.
            Parse(version, svn, Me)
        End Sub

        ''' <summary>
        ''' A version of 0 returns False and sets nothing. For any other version a missing object
        ''' throws, so the object argument is required in practice.
        ''' </summary>
        Public Shared Function Parse(ByVal version As Double, ByVal svn As Double, _
                                     Optional ByRef versionObj As NiosVersion = Nothing) As Boolean
            ' Comparing a Double with Nothing compares it with 0, and Return Nothing in a Boolean
            ' function yields False.
            If version = Nothing Then
                Return Nothing
            Else
                If versionObj Is Nothing Then
                    Throw New Exception("Version object can not be NULL")
                Else
                    ' The version packs major, minor and revision in 4, 4 and 8 bits. Mod 0xFFF
                    ' turns n * 0x1000 into n, because 0x1000 = 0xFFF + 1. For example 4611
                    ' (0x1203) gives major 1, minor 2, revision 3. Math.Round rounds halves to
                    ' even.
                    versionObj._major = CShort((System.Math.Round(version) And &HF000) Mod &HFFF)
                    ' Minor uses the same trick with 0x100 = 0xFF + 1. For 4611 (0x1203), 0x1203
                    ' And 0xF00 is 0x200 = 512, and 512 Mod 255 is 2.
                    versionObj._minor = CShort((System.Math.Round(version) And &HF00) Mod &HFF)
                    ' The low byte needs no modulo: 0x1203 And 0xFF is 3.
                    versionObj._revision = CShort(System.Math.Round(version) And &HFF)
                    ' SVN is a plain number, not packed, so it is only rounded. A value above
                    ' 32767 throws an OverflowException from CShort.
                    versionObj._svn = CShort(System.Math.Round(svn))
                    Return True
                End If

            End If
        End Function

        ''' <summary>
        ''' These properties read and write the fields directly with no validation. Setting a part
        ''' re-packs nothing, since the class never keeps the packed form.
        ''' </summary>
        Public Property Major() As Short
            Get
                Return _major
            End Get
            Set(ByVal value As Short)
                _major = value
            End Set
        End Property

        Public Property Minor() As Short
            Get
                Return _minor
            End Get
            Set(ByVal value As Short)
                _minor = value
            End Set
        End Property

        Public Property Revision() As Short
            Get
                Return _revision
            End Get
            Set(ByVal value As Short)
                _revision = value
            End Set
        End Property

        Public Property [SVN]() As Short
            Get
                Return _svn
            End Get
            Set(ByVal value As Short)
                _svn = value
            End Set
        End Property

        ''' <summary>
        ''' Keeps order only while minor &lt; 10, revision &lt; 100 and SVN &lt; 1000. For example
        ''' 1.2.3 with SVN 45 gives 1.203045.
        ''' </summary>
        Public ReadOnly Property Value() As Double
            Get
                ' Reads the fields directly, so a part set through a property beyond the summary's
                ' ranges overlaps its neighbour: minor 12 adds 1.2, the same as major 1 plus minor
                ' 2.
                Return _major + (0.1 * _minor) + (0.001 * _revision) + (0.000001 * _svn)
            End Get
        End Property

        ''' <summary>
        ''' Revision is padded to two digits and SVN is shown only when positive, as in "1.2.03
        ''' (45)".
        ''' </summary>
        Public Overrides Function ToString() As String
            ' SVN 0 and negative values both take the shorter form. The format "{0:00}" pads only
            ' to a minimum width, so revision 123 prints as "123".
            If _svn > 0 Then
                Return _major & "." & _minor & "." & _
                    String.Format("{0:00}", _revision) & String.Format(" ({0})", _svn)
            Else
                Return _major & "." & _minor & "." & _
                    String.Format("{0:00}", _revision)
            End If
        End Function

    End Class
    ''' <summary>
    ''' Class to hold the FpgaVersion. 
    ''' </summary>
    Public Class FpgaVersion
        ''' <summary>
        ''' Parse fills these from 8, 8 and 16 bit fields, twice the widths that NiosVersion uses.
        ''' </summary>
        Private _major As Short
        Private _minor As Short
        Private _revision As Short
        Private _svn As Short

        ''' <summary>
        ''' Unlike NiosVersion, SVN must match too.
        ''' </summary>
        Public Shared Operator =(ByVal version1 As FpgaVersion, ByVal version2 As FpgaVersion) As Boolean
            ' The Is Nothing checks avoid recursing into this operator, as in NiosVersion.
            If version1 Is Nothing Then
                If version2 Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            ElseIf version2 Is Nothing Then
                Return False
            End If
            If version1.Major = version2.Major AndAlso version1.Minor = version2.Minor AndAlso version1.Revision = version2.Revision AndAlso version1.SVN = version2.SVN Then
                Return True
            Else
                Return False
            End If
        End Operator

        ''' <summary>
        ''' Paired with = as the language requires, and always its exact negation.
        ''' </summary>
        Public Shared Operator <>(ByVal version1 As FpgaVersion, ByVal version2 As FpgaVersion) As Boolean
            Return Not (version1 = version2)
        End Operator

        ''' <summary>
        ''' All parts stay at 0, which ToString renders as "0.0.00 (0)".
        ''' </summary>
        Public Sub New()

        End Sub


        Public Sub New(ByVal major As Short, ByVal minor As Short, ByVal revision As Short, ByVal svn As Short)
            _major = major
            _minor = minor
            _revision = revision
            _svn = svn
        End Sub

        Public Sub New(ByVal version As Double, ByVal svn As Double)
            ' Me is never Nothing, so Parse cannot throw for a missing object here. A version of 0
            ' leaves every part at 0.
            Parse(version, svn, Me)
        End Sub

        Overloads Shared Function Parse(ByVal version As Double, ByVal svn As Double, _
                                        Optional ByRef versionObj As FpgaVersion = Nothing) As Boolean
            ' Same zero test as NiosVersion.Parse: 0 returns False and leaves the target
            ' untouched.
            If version = Nothing Then
                Return Nothing
            Else
                If versionObj Is Nothing Then
                    Throw New Exception("Version object can not be NULL")
                Else
                    ' Major, minor and revision take 8, 8 and 16 bits, so 0x01020003 gives 1, 2,
                    ' 3. The modulo works as in NiosVersion. A revision or SVN above 32767 throws
                    ' from CShort.
                    versionObj._major = CShort((System.Math.Round(version) And &HFF000000) Mod &HFFFFFF)
                    ' For 0x01020003 the mask leaves 0x20000 = 131072, and 131072 Mod 65535 is 2,
                    ' because 0x10000 = 0xFFFF + 1.
                    versionObj._minor = CShort((System.Math.Round(version) And &HFF0000) Mod &HFFFF)
                    ' The low 16 bits hold the revision directly: 0x01020003 And 0xFFFF is 3.
                    versionObj._revision = CShort(System.Math.Round(version) And &HFFFF)
                    versionObj._svn = CShort(System.Math.Round(svn))
                    Return True
                End If
            End If
        End Function

        ''' <summary>
        ''' The setters store any Short without checks, as in NiosVersion.
        ''' </summary>
        Public Property Major() As Short
            Get
                Return _major
            End Get
            Set(ByVal value As Short)
                _major = value
            End Set
        End Property

        Public Property Minor() As Short
            Get
                Return _minor
            End Get
            Set(ByVal value As Short)
                _minor = value
            End Set
        End Property

        Public Property Revision() As Short
            Get
                Return _revision
            End Get
            Set(ByVal value As Short)
                _revision = value
            End Set
        End Property

        Public Property [SVN]() As Short
            Get
                Return _svn
            End Get
            Set(ByVal value As Short)
                _svn = value
            End Set
        End Property

        Public ReadOnly Property Value() As Double
            Get
                ' Uses the same weights as NiosVersion.Value: 1.2.3 with SVN 45 gives 1 + 0.2 +
                ' 0.003 + 0.000045 = 1.203045. A revision of 100 or more adds at least 0.1 and so
                ' overlaps the minor digit.
                Return _major + (0.1 * _minor) + (0.001 * _revision) + (0.000001 * _svn)
            End Get
        End Property

        ''' <summary>
        ''' Always shows SVN, even when it is 0.
        ''' </summary>
        Public Overrides Function ToString() As String
            ' Unlike NiosVersion, the SVN is appended unconditionally: 1.2.3 with SVN 0 gives
            ' "1.2.03 (0)".
            Return _major & "." & _minor & "." & _
                String.Format("{0:00}", _revision) & String.Format(" ({0})", _svn)
        End Function

    End Class

    ''' <summary>
    ''' Read-only snapshot: the constructor sets every value once and nothing changes them
    ''' afterwards. It does not derive from EventArgs.
    ''' </summary>
    Public Class ControllerContextEventArgs
        ''' <summary>
        ''' Holds the controller state gathered by the caller. Each field has a matching read-only
        ''' property, some under a different name.
        ''' </summary>
        Private _advanceduser As Boolean
        Private _usertype As Short
        Private _proboarddetected As Boolean
        Private _avboarddetected As Boolean
        Private _blboarddetected As Boolean
        Private _optboarddetected As Boolean
        Private _typenumber As Services.CmcTypes
        Private _pmacswversion As Double
        Private _pmacswdate As Double
        Private _cputype As BrileLin.Driver.PmacTypes
        Private _pmacswapp As Services.AppTypes

        ''' <summary>
        ''' Takes every value in one call and stores them without validation or conversion, so the
        ''' object is complete as soon as it exists.
        ''' </summary>
        Public Sub New(ByVal advanceduser As Boolean,
                       ByVal usertype As Short,
                       ByVal proboarddetected As Boolean,
                       ByVal avboarddetected As Boolean,
                       ByVal blboarddetected As Boolean,
                       ByVal optboarddetected As Boolean,
                       ByVal typenumber As Services.CmcTypes,
                       ByVal pmacswversion As Double,
                       ByVal pmacswdate As Double,
                       ByVal cputype As BrileLin.Driver.PmacTypes,
                       ByVal pmacswapp As Services.AppTypes)
            _advanceduser = advanceduser
            _usertype = usertype
            _proboarddetected = proboarddetected
            _avboarddetected = avboarddetected
            _blboarddetected = blboarddetected
            _optboarddetected = optboarddetected
            _typenumber = typenumber
            _pmacswversion = pmacswversion
            _pmacswdate = pmacswdate
            _cputype = cputype
            _pmacswapp = pmacswapp

        End Sub

        Public ReadOnly Property AdvancedUser() As Boolean
            Get
                Return _advanceduser
            End Get
        End Property

        ''' <summary>
        ''' Returned as the raw Short passed in. The class neither checks nor interprets it, and it
        ''' is independent of AdvancedUser.
        ''' </summary>
        Public ReadOnly Property UserType() As Short
            Get
                Return _usertype
            End Get

        End Property

        ''' <summary>
        ''' The four board flags are independent, and any combination, including all or none, is
        ''' stored as given.
        ''' </summary>
        Public ReadOnly Property ProBoardDetected() As Boolean
            Get
                Return _proboarddetected
            End Get
        End Property

        Public ReadOnly Property AVBoardDetected() As Boolean
            Get
                Return _avboarddetected
            End Get
        End Property
        Public ReadOnly Property BLBoardDetected() As Boolean
            Get
                Return _blboarddetected
            End Get
        End Property
        Public ReadOnly Property OPTBoardDetected() As Boolean
            Get
                Return _optboarddetected
            End Get
        End Property

        Public ReadOnly Property TypeNumber() As Services.CmcTypes
            Get
                Return _typenumber
            End Get
        End Property

        ''' <summary>
        ''' Exposes the Double stored as pmacswversion unchanged. It is not split into parts the way
        ''' NiosVersion.Parse splits a packed value.
        ''' </summary>
        Public ReadOnly Property SoftwareVersion() As Double
            Get
                Return _pmacswversion
            End Get
        End Property

        ''' <summary>
        ''' A Double kept exactly as passed in, with no conversion to a date type here.
        ''' </summary>
        Public ReadOnly Property SoftwareDate() As Double
            Get
                Return _pmacswdate
            End Get

        End Property
        ''' <summary>
        ''' The same PmacTypes type that CommunicationOpenedEventArgs carries, stored here alongside
        ''' the rest of the controller context.
        ''' </summary>
        Public ReadOnly Property CpuType() As BrileLin.Driver.PmacTypes
            Get
                Return _cputype
            End Get
        End Property

        ''' <summary>
        ''' Returns the pmacswapp value given to the constructor.
        ''' </summary>
        Public ReadOnly Property SoftwareApp() As Services.AppTypes
            Get
                Return _pmacswapp
            End Get
        End Property

    End Class


End Namespace
