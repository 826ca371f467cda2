' Turns readings for one source into scaled points in a named plot series. AddRawValue decodes a
' hexadecimal sample from the front of a response string by the source's address type and returns
' the unread rest, so one string can feed item after item. AddValue parses decimal text and
' AddDoubleValue takes a number. Each method adds Offset, multiplies by Factor and places the
' point by index. The source is found by Name in the shared DataBaseSource.DataSources registry
' through Source.
Imports System.Drawing
Imports Vallerix.Diagnostics
Imports Vallerix.BrileLin.Client

Public Class DataGatheringItem
    Inherits DataBaseItem

    Public Sub New()
        ' empty constructor to ensure serialization works.
    End Sub

    Public Sub New(set_name As String, source_name As String, sort_index As Integer, visible As Boolean, hide As Boolean, ByVal color As Color)
        MyBase.New(set_name, source_name, sort_index, visible, hide, color)
    End Sub

    ''' <summary>
    ''' This method is not used anymore. The dkey is constant and only initialized in the Constructor.
    ''' </summary>
    ''' <param name="key">The key of the DataDbaseSource object.</param>
    ''' <remarks>The member _key is private and thus not visible to overriding methods.</remarks>
    Protected Overrides Sub OnChange_Key(key As String)
    End Sub

    ''' <summary>
    ''' X and Y words use the first 6 hex digits, while D, DP and L use the first 12. Any other
    ''' address type consumes nothing and leaves val at 0, so the stored point becomes Offset times
    ''' Factor.
    ''' </summary>
    Public Function AddRawValue(data As String, x As Double, plot_name As String, index As Integer) As String
        Dim index_and_offset As Double
        Dim val As Double
        Dim bstring As String
        Dim dataLong As Long
        Dim dataInteger As Integer
        Dim dataUInteger As UInteger
        Dim bitMask As UInteger

        With Source

            Select Case .PmacAddress.AddressType
                Case PmacAddressTypes.Y, PmacAddressTypes.X
                    bstring = data.Substring(0, 6)
                    dataUInteger = Convert.ToUInt32(bstring, 16)
                    val = dataUInteger
                    With Source.PmacAddress
                        ' A nonzero CountBits selects a bit field. For CountBits 4, StartBit 8 and
                        ' the word &H000A00, the mask &HF becomes &HF00, the masked word &HA00 and
                        ' the shifted result 10.
                        If .CountBits <> 0 Then
                            bitMask = (2 ^ (Source.PmacAddress.CountBits)) - 1
                            bitMask <<= Source.PmacAddress.StartBit
                            dataUInteger = dataUInteger And bitMask
                            dataUInteger >>= Source.PmacAddress.StartBit
                            val = dataUInteger
                        End If
                        ' Signed fields wider than one bit are sign-extended by moving the field
                        ' to the top of a 32-bit Integer and shifting it back arithmetically, so
                        ' the 4-bit field 10 becomes -6.
                        If Source.PmacAddress.CountBits > 1 Then
                            If Source.PmacAddress.Signed Then
                                dataInteger = dataUInteger
                                dataInteger <<= 32 - Source.PmacAddress.CountBits
                                dataInteger >>= 32 - Source.PmacAddress.CountBits
                                val = dataInteger
                            End If
                        End If
                    End With
                    data = data.Remove(0, 6)
                Case PmacAddressTypes.D
                    ' The 12 digits hold a 48-bit value. Appending four zero digits puts its sign
                    ' bit at the top of the Long, and the arithmetic shift by 16 restores the
                    ' value with its sign, so FFFFFFFFFFFF gives -1.
                    bstring = data.Substring(0, 12)
                    bstring &= "0000"
                    dataLong = Convert.ToInt64(bstring, 16)
                    val = dataLong >> 16
                    data = data.Remove(0, 12)
                Case PmacAddressTypes.DP
                    ' Keeps the low four digits of each 6-digit word, with the first word as the
                    ' high half. These are parsed as a 32-bit two's complement number, so a
                    ' leading digit of 8 or more gives a negative value.
                    bstring = data.Substring(2, 4) & data.Substring(8, 4)
                    val = Convert.ToInt32(bstring, 16)
                    data = data.Remove(0, 12)
                Case PmacAddressTypes.L
                    Dim mantisse_high, mantisse_low As Long
                    Dim exponent As Integer
                    ''
                    '' extracting the different parts of the floating point value.
                    ''
                    bstring = data.Substring(0, 8)
                    mantisse_high = Convert.ToInt32(bstring, 16)

                    bstring = data.Substring(8, 1)
                    mantisse_low = Convert.ToInt32(bstring, 16)

                    bstring = data.Substring(9, 3)
                    exponent = Convert.ToInt32(bstring, 16)
                    exponent -= 2047
                    ''
                    '' calculating the floating point value.
                    ''
                    index_and_offset = (mantisse_high * 16) + mantisse_low
                    index_and_offset /= 2 ^ 35
                    index_and_offset *= 2 ^ exponent

                    val = index_and_offset
                    data = data.Remove(0, 12)
            End Select
            ''
            '' offset and factor
            ''
            val = (val + .Offset) * .Factor

            ' A negative index appends, and so does an index at or past the series count. Any
            ' other index inserts before the point now there. x and the value are narrowed to
            ' Single for PointF.
            If index < 0 Then
                Me(plot_name).Add(New PointF(CSng(x), CSng(val)))
            ElseIf index >= Me(plot_name).count Then
                Me(plot_name).Insert(Me(plot_name).count, New PointF(CSng(x), CSng(val)))
            Else
                Me(plot_name).Insert(index, New PointF(CSng(x), CSng(val)))
            End If
            Return data
        End With
    End Function

    ''' <summary>
    ''' Parses the whole string as one decimal number chosen by address type, using the current
    ''' culture, and returns data unchanged. For the remaining types, text containing lowercase nan
    ''' becomes NaN.
    ''' </summary>
    Public Function AddValue(data As String, x As Double, plot_name As String, index As Integer) As String
        Dim val As Double

        With Source

            Select Case .PmacAddress.AddressType
                Case PmacAddressTypes.s32, PmacAddressTypes.s24
                    val = CDbl(Convert.ToInt32(data))

                Case PmacAddressTypes.u32, PmacAddressTypes.u24
                    val = CDbl(Convert.ToUInt32(data))

                Case PmacAddressTypes.f32, PmacAddressTypes.f64
                    val = CDbl(Convert.ToDouble(data))

                Case PmacAddressTypes.ixx
                    If .PmacAddress.Signed Then
                        val = CDbl(Convert.ToInt32(data))
                    Else
                        val = CDbl(Convert.ToUInt32(data))
                    End If

                Case Else
                    If data.Contains("nan") Then
                        val = Double.NaN
                    Else
                        val = CDbl(Convert.ToDouble(data))
                    End If

            End Select

            ''
            '' offset and factor
            ''
            val = (val + .Offset) * .Factor


            If index < 0 Then
                Me(plot_name).Add(New PointF(CSng(x), CSng(val)))
            ElseIf index >= Me(plot_name).count Then
                Me(plot_name).Insert(Me(plot_name).count, New PointF(CSng(x), CSng(val)))
            Else
                Me(plot_name).Insert(index, New PointF(CSng(x), CSng(val)))
            End If
            Return data
        End With
    End Function

    ''' <summary>
    ''' Scales and stores data like the other Add methods but returns the unscaled input.
    ''' </summary>
    Public Function AddDoubleValue(ByVal data As Double, ByVal x As Double, ByVal plot_name As String, index As Integer) As Double
        With Source
            ''
            '' offset and factor
            ''
            Dim val As Double = (data + .Offset) * .Factor


            If index < 0 Then
                Me(plot_name).Add(New PointF(CSng(x), CSng(val)))
            ElseIf index >= Me(plot_name).count Then
                Me(plot_name).Insert(Me(plot_name).count, New PointF(CSng(x), CSng(val)))
            Else
                Me(plot_name).Insert(index, New PointF(CSng(x), CSng(val)))
            End If
            Return data
        End With
    End Function

    ''' <summary>
    ''' The type test is exact, so a subclass of DataGatheringSource is rejected too. The property
    ''' is looked up again on every read, including each Source.PmacAddress use in AddRawValue.
    ''' </summary>
    Public ReadOnly Property Source As DataGatheringSource
        Get
            If DataBaseSource.DataSources.ContainsKey(Name) Then
                If DataBaseSource.DataSources(Name).GetType Is GetType(DataGatheringSource) Then
                    Return CType(DataBaseSource.DataSources(Name), DataGatheringSource)
                Else
                    Throw New Exception("DataGatheringItem '" & Key & _
                                        "' can not be used out of source '" & Name & _
                                        "' because it is not of type DataGatheringSource")
                End If
            Else
                Throw New Exception("DataGatheringItem '" & Key & _
                                    "' can not be used out of source '" & Name & _
                                    "' because it does not exist")
            End If
        End Get
    End Property
End Class
