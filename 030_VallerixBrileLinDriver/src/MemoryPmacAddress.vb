''' <summary>
''' This structure describes a data entity from a Pmac memory address
''' </summary>
Public Structure MemoryPmacAddress
    Private _address As UInteger
    Private _addresstype As PmacAddressTypes
    ''' <summary>
    ''' StartBit and CountBits select a bit field inside the word at Address; CountBits 24 with
    ''' StartBit 0 means the whole word.
    ''' </summary>
    Private _startbit As Integer
    Private _countbits As Integer
    Private _signed As Boolean
    ''' <summary>
    ''' Only the single-string constructor sets a real name here; the other constructors set "", and
    ''' FromString leaves it Nothing.
    ''' </summary>
    Private _variable As String

    ''' <summary>
    ''' Static "constructor" to convert a String of the format
    ''' "[] "
    ''' to a 	MemoryPmacAddress object. The following conversions are:
    ''' "D:$003408" = create a D type MemoryPmacAdress that points to 003408
    ''' "Y:$00c001, 0, 24" = create a Y type MemoryPmacAddress
    ''' "Y:$C001,0,4,U" = create a Y type MemoryPmacAddress
    ''' "Y:$c001" = create a Y type MemoryPmacAddress
    ''' "Y:$0000c001, 16 = create a Y:$0000C001 bit16 MemoryPmacAddress
    ''' </summary>
    Shared Function FromString(ByVal str As String) As MemoryPmacAddress
        ' Line breaks are removed so that a reply with CR/LF parses the same as single-line text.
        str = str.Replace(vbCr, "")
        str = str.Replace(vbLf, "")

        Dim hexadecimalstring As Boolean = False
        ' Assigning Nothing to a structure gives every field its default, so an address-only
        ' string leaves StartBit and CountBits at 0 and Signed False, unlike the two-argument
        ' constructor, which sets 24 bits.
        Dim ret As MemoryPmacAddress = Nothing

        ' The prefixes are matched anywhere in the string, in this order; text with no recognised
        ' prefix, including a bare number, becomes type D.
        If InStr(str, "Y:") > 0 Then
            ret.AddressType = PmacAddressTypes.Y
        ElseIf InStr(str, "X:") > 0 Then
            ret.AddressType = PmacAddressTypes.X
        ElseIf InStr(str, "L:") > 0 Then
            ret.AddressType = PmacAddressTypes.L
        ElseIf InStr(str, "DP:") > 0 Then
            ret.AddressType = PmacAddressTypes.DP
        Else
            ret.AddressType = PmacAddressTypes.D
        End If

        ' InStr is 1-based, so Remove(0, pos) drops everything through the colon; the same pattern
        ' removes text through "$" and each comma below, and Substring(0, pos - 1) takes the text
        ' before the delimiter.
        Dim pos As Integer = InStr(str, ":")
        If pos > 0 Then
            str = str.Remove(0, pos)
        End If

        pos = InStr(str, "$")
        If pos > 0 Then
            str = str.Remove(0, pos)
            ' Only a "$" marks hex; without it the address is read as decimal, so "Y:100" gives
            ' address 100, not 256.
            hexadecimalstring = True
        End If

        pos = InStr(str, ",")
        If pos > 0 Then
            If hexadecimalstring Then
                ' The "&H" prefix makes CUInt read hex, so "$00c001, 0, 24" gives "00c001", which
                ' is 49153.
                ret.Address = CUInt("&H" + str.Substring(0, pos - 1))
            Else
                ret.Address = CUInt(str.Substring(0, pos - 1))
            End If
            str = str.Remove(0, pos)

            pos = InStr(str, ",")
            If pos > 0 Then
                Dim st2 As String = str.Substring(0, pos - 1)
                str = str.Remove(0, pos)

                pos = InStr(str, ",")
                If pos > 0 Then
                    ' Three fields after the address are start, count and sign, so "Y:$C001,0,4,U"
                    ' gives StartBit 0, CountBits 4, unsigned.
                    ret.StartBit = Integer.Parse(st2)

                    st2 = str.Substring(0, pos - 1)
                    ret.CountBits = Integer.Parse(st2)

                    str = str.Remove(0, pos)
                    ' An "S" anywhere in the rest, in either case, marks the value as signed; "U"
                    ' or any other text means unsigned.
                    pos = InStr(UCase(str), "S")
                    If pos > 0 Then
                        ret.Signed = True
                    Else
                        ret.Signed = False
                    End If

                ElseIf Integer.TryParse(str.TrimStart().Substring(0, 1), pos) Then
                    ' Two numeric fields are start and count: " 0" and " 24" give StartBit 0 and
                    ' CountBits 24, because Integer.Parse accepts the spaces around them, and
                    ' Signed stays False.
                    ret.StartBit = Integer.Parse(st2)
                    ret.CountBits = Integer.Parse(str)

                Else
                    ' If the second field is not a digit, the first field is a count starting at
                    ' bit 0 and the second is the sign, so ",12,S" gives a 12-bit signed field.
                    ret.StartBit = 0
                    ret.CountBits = Integer.Parse(st2)

                    pos = InStr(UCase(str), "S")
                    If pos > 0 Then
                        ret.Signed = True
                    Else
                        ret.Signed = False
                    End If
                End If
            Else
                ' A single field after the address is a bit number: "Y:$0000c001, 16" gives bit 16
                ' with CountBits 1, while 24 is read as the whole 24-bit word.
                ret.StartBit = Integer.Parse(str)
                If ret.StartBit = 24 Then
                    ret.StartBit = 0
                    ret.CountBits = 24
                Else
                    ret.CountBits = 1
                End If
            End If
        ElseIf hexadecimalstring Then
            ' With no comma the rest is the address alone, so "D:$003408" gives 13320.
            ret.Address = CUInt("&H" + str)
        Else
            ret.Address = CUInt(str)
        End If
        Return ret
    End Function


    Sub New(ByVal variable As String)
        _address = 0
        ' A named variable gets type var with all bit fields zero; ToString returns Nothing for it
        ' and ToGatherTypePpmac returns 0.
        _addresstype = PmacAddressTypes.var
        _startbit = 0
        _countbits = 0
        _signed = False
        _variable = variable
    End Sub
    ''' <summary>
    ''' This constructor creates a 24 bit memory specified as (Y* or X*) with $*:$ASSRESS
    ''' </summary>
    ''' <param name="addresstype">Must be X or Y</param>
    ''' <param name="address">Any address within 24 bit range</param>
    Sub New(ByVal addresstype As PmacAddressTypes, _
            ByVal address As UInteger)
        _address = address
        _addresstype = addresstype
        _startbit = 0
        _countbits = 24
        ' The whole 24-bit word from bit 0; X and Y words are unsigned, and every other type is
        ' marked signed.
        If addresstype = PmacAddressTypes.X Or addresstype = PmacAddressTypes.Y Then
            _signed = False
        Else
            _signed = True
        End If
        _variable = ""
    End Sub

    Sub New(ByVal addresstype As PmacAddressTypes, _
            ByVal address As UInteger, _
            ByVal startbit As Integer, _
            ByVal countbits As Integer, _
            ByVal signed As Boolean)
        _address = address
        _addresstype = addresstype
        _startbit = startbit
        _countbits = countbits
        _signed = signed
        _variable = ""

    End Sub

    Public Property Address() As UInteger
        Get
            Return _address
        End Get
        Set(ByVal value As UInteger)
            _address = value
        End Set
    End Property

    Public Property AddressType() As PmacAddressTypes
        Get
            Return _addresstype
        End Get
        Set(ByVal value As PmacAddressTypes)
            _addresstype = value
        End Set
    End Property

    Public Property StartBit() As Integer
        Get
            Return _startbit
        End Get
        Set(ByVal value As Integer)
            _startbit = value
        End Set
    End Property

    Public Property CountBits() As Integer
        Get
            Return _countbits
        End Get
        Set(ByVal value As Integer)
            _countbits = value
        End Set
    End Property

    Public Property Signed() As Boolean
        Get
            Return _signed
        End Get
        Set(ByVal value As Boolean)
            _signed = value
        End Set
    End Property

    Public Property Variable() As String
        Get
            Return _variable
        End Get
        Set(ByVal value As String)
            _variable = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Select Case _addresstype
            Case PmacAddressTypes.Y
                ' X and Y use the same "address, start, count, S/U" layout that FromString reads,
                ' so "Y:$00C001, 0, 24, U" parses back to the same values; "X6" pads to at least
                ' six uppercase hex digits.
                Return "Y:$" + Format(_address, "X6") + ", " & _
                    _startbit & ", " & _countbits & IIf(_signed, ", S", ", U")
            Case PmacAddressTypes.X
                Return "X:$" + Format(_address, "X6") + ", " & _
                    _startbit & ", " & _countbits & IIf(_signed, ", S", ", U")
            Case PmacAddressTypes.L
                Return "L:$" + Format(_address, "X6")
            Case PmacAddressTypes.DP
                Return "DP:$" + Format(_address, "X6")
            Case PmacAddressTypes.D
                Return "D:$" + Format(_address, "X6")
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Maps the address type to an integer gather code: 0 to 5 for the fixed-width types, a packed
    ''' bit-field code for ixx, and 0 for any other type.
    ''' </summary>
    Function ToGatherTypePpmac() As Integer

        Dim iret As Integer

        Select Case _addresstype
            Case PmacAddressTypes.u32
                iret = 0
            Case PmacAddressTypes.s32
                iret = 1
            Case PmacAddressTypes.u24
                iret = 2
            Case PmacAddressTypes.s24
                iret = 3
            Case PmacAddressTypes.f32
                iret = 4
            Case PmacAddressTypes.f64
                iret = 5
            Case PmacAddressTypes.ixx
                ' Puts StartBit from bit 11 up, 32 - CountBits in bits 6 to 10, and 6 or 7
                ' (unsigned or signed) in the low bits; StartBit 8, CountBits 16, signed gives ((8
                ' << 5) Or 16) << 6 Or 7 = 17415.
                iret = _startbit
                iret = iret << 5
                iret = iret Or (32 - _countbits)
                iret = iret << 6
                If _signed Then
                    iret = iret Or 7
                Else
                    iret = iret Or 6
                End If
            Case Else
                iret = 0
        End Select

        Return iret

    End Function

End Structure
