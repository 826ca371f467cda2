' Wraps one controller register sampled by data gathering and turns its uploaded hex words into
' scaled numbers. The constructor parses the register text once, keeping the gathering address and
' the register type (Y, X, L or D) that decoding depends on. Assigning RawValues rebuilds the
' inherited value list: each word is widened to 48 bits, the bit field is cut out and
' sign-extended if needed, L words are assembled as floating point, and the factor is applied.
Namespace Vallerix.BrileLin.Driver
Friend Class DataGatheringItem
    Inherits DataBaseItem

    Private mAddress As String
    Private mDGAddress As String 'Calculated Address
    Private mStartBit As Integer
    Private mCountBits As Integer
    Private mSigned As Boolean
    Private mFactor As Double
    Private mAddressType As PmacAddressTypes
    Private mRawValues As New List(Of String)
    Public Sub New(ByRef controller As Controller, name As String, address As String, startbit As Integer, countbits As Integer, signed As Boolean, factor As Double, units As String, sortIndex As Integer)
        MyBase.New(controller, name, units, sortIndex)
        mAddress = address
        mStartBit = startbit
        mCountBits = countbits
        mSigned = signed
        mFactor = factor
        ' Besides building the string, this sets mAddressType, which ProcessRawValues reads, so it
        ' must run here.
        mDGAddress = GetDgAddress(mAddress)
    End Sub

    Public ReadOnly Property DGAddress As String
        Get
            Return mDGAddress
        End Get
    End Property

    Public ReadOnly Property Address As String
        Get
            Return mAddress
        End Get
    End Property

    Public ReadOnly Property StartBit As Integer
        Get
            Return mStartBit
        End Get
    End Property

    Public ReadOnly Property CountBits As Integer
        Get
            Return mCountBits
        End Get
    End Property

    Public ReadOnly Property Signed As Boolean
        Get
            Return mSigned
        End Get
    End Property

    Public Property RawValues As List(Of String)
        Get
            Return mRawValues
        End Get
        Set(values As List(Of String))
            ' Only assigning a new list triggers decoding; changing the list returned by the
            ' getter leaves the values stale.
            mRawValues = values
            ProcessRawValues()
        End Set
    End Property

    Private Sub ProcessRawValues()
        mValues.Clear()
        Dim pmacAddressSize As Integer 'The size of data in bits
        Dim value As Double
        Dim time As String
        Dim binaryString As String
        Dim data As Long
        Dim gas As String
        Dim offset As Integer
        Dim countTimeBits As Integer 'Number of bits for time value
        Dim countGaBits As Integer 'Number of bits for guy atten value
        For Each item As String In mRawValues
            ' A 12-digit hex word fits in 48 bits; the bit string is left-padded to exactly 48
            ' characters, with index 0 holding the top bit.
            binaryString = Convert.ToString(Convert.ToInt64(item, 16), 2)
            If binaryString.Length > 48 Then
                binaryString = Right(binaryString, 48)
            ElseIf binaryString.Length < 48 Then
                binaryString = New String("0"c, 48 - binaryString.Length) & binaryString
            End If

            ' offset is the field's lowest bit counted from the right: Y fields sit in the low 24
            ' bits, X fields in the high 24, D takes the whole word, and L takes the top 32 bits
            ' with a 4-bit extension and a 12-bit exponent below them.
            Select Case mAddressType
                Case PmacAddressTypes.Y
                    offset = mStartBit
                    pmacAddressSize = mCountBits
                Case PmacAddressTypes.X
                    offset = 24 + mStartBit
                    pmacAddressSize = mCountBits
                Case PmacAddressTypes.D
                    offset = 0
                    pmacAddressSize = binaryString.Length
                Case PmacAddressTypes.L
                    offset = 16
                    pmacAddressSize = 32
                    countGaBits = 4
                    countTimeBits = 12
            End Select

            If pmacAddressSize = 0 Then
                pmacAddressSize = 24
            End If

            ' Clamp the field to the word: an X field at start bit 20 with 8 bits asks for bits 44
            ' to 51 and is cut to 4 bits.
            If offset >= binaryString.Length Then offset = binaryString.Length - 1

            If offset + pmacAddressSize > binaryString.Length Then
                pmacAddressSize = binaryString.Length - offset
            End If

            ' Turn the right-counted offset into a string index: a full Y field gives 48-0-24 =
            ' 24, the last 24 characters, and a full X field gives 0.
            offset = binaryString.Length - offset - pmacAddressSize

            ' For L, the exponent is read from indices 36 to 47 and the extension from 32 to 35
            ' before binaryString is cut down.
            If countTimeBits > 0 Then _
                time = binaryString.Substring(36, countTimeBits)

            If countGaBits > 0 Then _
                gas = binaryString.Substring(32, countGaBits)

            binaryString = binaryString.Substring(offset, pmacAddressSize)
            If pmacAddressSize = 1 Then 'Boolean
                data = CLng(binaryString)
            ElseIf pmacAddressSize > 1 And pmacAddressSize <= 24 Then
                If mSigned Then
                    ' Padding with zeros to 32 bits puts the field's top bit in the Int32 sign
                    ' bit, and dividing by 2^(32-width) shifts it back. E.g. 24-bit FFFFFF gives
                    ' -256, and -256 divided by 256 is -1.
                    data = Convert.ToInt32(binaryString & New String("0"c, (32 - pmacAddressSize)), 2) / Convert.ToInt32("1" & New String("0"c, (32 - pmacAddressSize)), 2)
                Else
                    data = Convert.ToInt32(binaryString, 2)
                End If
            Else 'pmacAddressSize > 24
                If mSigned Then
                    data = Convert.ToInt64(binaryString & New String("0"c, (64 - pmacAddressSize)), 2) / Convert.ToInt64("1" & New String("0"c, (64 - pmacAddressSize)), 2)
                Else
                    data = Convert.ToInt64(binaryString, 2)
                End If
            End If

            If mAddressType = PmacAddressTypes.L Then
                Dim gaInv As Integer
                gaInv = Convert.ToInt32(gas, 2)
                Dim timeInv As Integer = Convert.ToInt32(time, 2) - 2047
                ' The mantissa and extension form a 36-bit value scaled by 2^35, which is then
                ' multiplied by 2 to the power of the exponent less 2047.
                value = (16 * data + gaInv) / 34359738368
                value = value * (2 ^ timeInv)
            Else
                value = data
            End If
            value = value * mFactor
            mValues.Add(value)
        Next
    End Sub

    ''' <summary>
    ''' Maps a gathering address back to prefix-and-hex form from its high bits, keeping the low 20
    ''' bits; the result has six hex digits above Brick and four otherwise.
    ''' </summary>
    Private Function GetPmacAddress(dgAddress As String) As String
        Dim pmacAddress As String 'Pmac address. i.e. Y:$02ab12 for 0xFA89ab12
        Dim pmacAddressUInt32 As UInt32
        'Get pmac address
        Dim i As Integer = InStr(dgAddress, "$")
        If i > -1 Then
            pmacAddressUInt32 = Convert.ToInt32(dgAddress.Remove(0, i), 16)
        Else
            pmacAddressUInt32 = dgAddress
        End If

        'Find address type
        Dim addressType As String 'Address type i.e. "Y:$"
        If (pmacAddressUInt32 And System.Convert.ToInt32("FF800000", 16)) > 0 Then
            'Data out of pmac
            addressType = "X:$"
        ElseIf (pmacAddressUInt32 And System.Convert.ToInt32("00800000", 16)) > 0 Then
            'Recall that $00000000 is D:$000000
            'When you are reading registers in PMAC like X:$xx you take a response $DE02400000
            'De is 1101 1110, so DG address is FF860000. Get rid of it after - FF86 0000.
            'If we convert 8 bit to 6 bit we have 1100 0000 => C0.
            addressType = "D:$"
        ElseIf (pmacAddressUInt32 And System.Convert.ToInt32("00C00000", 16)) > 0 Then
            addressType = "L:$"
        Else
            addressType = "Y:$"
        End If
        'Get rid of the first 8 bits of DG address (address type)
        pmacAddressUInt32 = pmacAddressUInt32 And System.Convert.ToInt32("000FFFFF", 16)
        'Calculate pmac address as string
        If _controller.CpuType > CpuTypes.Brick Then
            GetPmacAddress = addressType & Format(pmacAddressUInt32, "X6")
        Else
            GetPmacAddress = addressType & Format(pmacAddressUInt32, "X4")
        End If

    End Function

    ''' <summary>
    ''' Text without Y:, X: or L: counts as D. The number is hex after '$' and decimal otherwise,
    ''' and it is ORed with the type mask: "X:100" gives &amp;H64, then &amp;H800064.
    ''' </summary>
    Private Function GetDgAddress(pmacAddress As String) As String
        Dim dgAddress As Integer
        Dim dgAddressString As String
        Dim addressMask As Integer 'Y:, X: and D: register's address begins with 0x0080 while L: register's address begins with 0x00C0 ($C00000)
        If InStr(pmacAddress, "Y:") > 0 Then
            addressMask = System.Convert.ToInt32("00800000", 16)
            mAddressType = PmacAddressTypes.Y
        ElseIf InStr(pmacAddress, "X:") > 0 Then
            addressMask = System.Convert.ToInt32("00800000", 16)
            mAddressType = PmacAddressTypes.X
        ElseIf InStr(pmacAddress, "L:") > 0 Then
            addressMask = System.Convert.ToInt32("00C00000", 16)
            mAddressType = PmacAddressTypes.L
        Else
            addressMask = System.Convert.ToInt32("00800000", 16)
            mAddressType = PmacAddressTypes.D
        End If
        Dim pos As Integer = InStr(pmacAddress, ":")
        If pos > 0 Then pmacAddress = pmacAddress.Remove(0, pos) 'Remove Y: or D:
        pos = InStr(pmacAddress, "$")
        If pos > 0 Then
            dgAddress = CInt("&H" & pmacAddress.Remove(0, pos)) 'Remove $
        Else
            dgAddress = CInt(pmacAddress) 'Dec value
        End If
        ' Y and X share the mask, so their strings are identical; only mAddressType tells them
        ' apart.
        dgAddress = dgAddress Or addressMask
        dgAddressString = "$" & Format(dgAddress, "X6")
        GetDgAddress = dgAddressString

    End Function
End Class
End Namespace
