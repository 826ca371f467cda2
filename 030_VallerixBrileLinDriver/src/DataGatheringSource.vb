' A data source tied to a controller memory address. It keeps DGAddress, a dollar-prefixed
' hexadecimal address string, in step with PmacAddress by deriving it whenever the address is set
' through the constructor or the property.
Imports Vallerix.Collections
Imports Vallerix.IO
Imports Vallerix.Diagnostics
Imports Vallerix.Command
Imports Vallerix.BrileLin.Client

Public Class DataGatheringSource
    Inherits DataBaseSource

    Private mPmacAddress As MemoryPmacAddress
    Private mDGAddress As String

    Public Sub New()

    End Sub

    Public Sub New(name As String, pmacaddress As MemoryPmacAddress, offset As Double, factor As Double, y_units As String, x_units As String)
        MyBase.New(name, offset, factor, y_units, x_units)
        mPmacAddress = pmacaddress
        SetDgAddress(pmacaddress)
    End Sub

    Public ReadOnly Property DGAddress As String
        Get
            Return mDGAddress
        End Get
    End Property
    Public Property PmacAddress As MemoryPmacAddress
        Get
            Return mPmacAddress
        End Get
        Set(value As MemoryPmacAddress)
            ' Assignment goes through SetDgAddress, which stores the address and recomputes
            ' DGAddress.
            SetDgAddress(value)
        End Set
    End Property

    Private Sub SetDgAddress(pa As MemoryPmacAddress)
        Dim masterAddress As UInteger
        Dim masterMask As Integer
        Select Case pa.AddressType
            Case PmacAddressTypes.Y
                masterMask = &H800000
            Case PmacAddressTypes.X
                masterMask = &H800000
            Case PmacAddressTypes.L
                masterMask = &HC00000
            Case PmacAddressTypes.DP
                masterMask = &H800000
            Case PmacAddressTypes.D
                masterMask = &H800000
            Case Else
                masterMask = &H800000
        End Select

        ' Address types with an enum value above 5 are used unmasked with eight hex digits. Lower
        ' ones get their type's mask ORed in and six digits, so address &H1234 of type Y gives
        ' $801234.
        If pa.AddressType > 5 Then
            masterAddress = pa.Address
            mDGAddress = "$" & Format(masterAddress, "X8")
        Else
            masterAddress = pa.Address Or masterMask
            mDGAddress = "$" & Format(masterAddress, "X6")
        End If
        mPmacAddress = pa
    End Sub
End Class
