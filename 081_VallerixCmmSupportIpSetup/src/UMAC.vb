' Keeps one shared UDP client and one shared TCP client for a Pmac controller and wraps their
' open, close, set-properties and error-text calls. The UDP wrappers open the UDP client on demand
' when none exists. UmacSetComm instead returns -1 until UmacOpen has succeeded. The open
' functions drop the client on a negative result so the next call tries again. The close functions
' clear the field and return -1 when nothing is open.
Imports Vallerix.Pmac
Imports System.Text

Friend Module UMAC
    Public Const UDPPORT As Short = 7060

    Public UmacUDP As Pmac.Client.ClientUdp
    Public UmacTCP As Pmac.Client.Client

    ''' <summary>
    ''' On the first call this returns the Open result. When a client already exists, it returns 0,
    ''' which callers treat as success.
    ''' </summary>
    Public Function UmacOpenUdp() As Integer
        If UmacUDP Is Nothing Then
            UmacUDP = New Pmac.Client.ClientUdp
            Dim r As Integer = UmacUDP.Open(UDPPORT, 5000)
            If r < 0 Then UmacUDP = Nothing
            Return r
        End If
    End Function
    Public Function UmacCloseUDP() As Integer
        Dim ret As Integer
        If Not UmacUDP Is Nothing Then
            ret = UmacUDP.Close()
            UmacUDP = Nothing
            UmacCloseUDP = ret
        Else
            UmacCloseUDP = -1
        End If
    End Function
    Public Function UmacUDPGetComms(ByRef s As String) As Integer
        Dim i As Integer
        Dim ret As Integer
        If UmacUDP Is Nothing Then
            i = UmacOpenUdp()
        End If
        ' i stays 0 when the client already exists, so only a failed on-demand open skips the
        ' library call and returns its negative code.
        If i < 0 Then
            ret = i
        Else
            ret = UmacUDP.GetCommProp(s)

        End If
        UmacUDPGetComms = ret
    End Function
    Public Function UmacUDPSetComm(ByVal ipaddr As String, ByVal subnet As String, ByVal macaddr As String, ByVal port As String) As Integer
        Dim i As Integer
        Dim ret As Integer
        If UmacUDP Is Nothing Then
            i = UmacOpenUdp()
        End If
        If i < 0 Then
            ret = i
        Else
            ' Val reads leading digits: "7060" gives 7060, "12ab" gives 12 and text with no digits
            ' gives 0.
            ret = UmacUDP.SetCommProp(ipaddr, subnet, macaddr, Val(port))
        End If
        UmacUDPSetComm = ret
    End Function


    ''' <summary>
    ''' The UDP client must already be open here. errorName is only written when ret is 0 or more,
    ''' and its bytes are decoded as ASCII.
    ''' </summary>
    Public Function UmacUDPGetErrorName(ByVal errorCode As Integer, ByRef errorName As String) As String
        Dim ret As Integer
        Dim bytes() As Byte = Nothing

        ret = UmacUDP.ErrToString(errorCode, bytes)
        If ret >= 0 Then
            errorName = Encoding.ASCII.GetString(bytes)
        End If
        UmacUDPGetErrorName = ret
    End Function

    Public Function UmacOpen(ByVal ip As String, ByVal port As Integer) As Integer
        If UmacTCP Is Nothing Then
            UmacTCP = New Pmac.Client.Client
            Dim r As Integer = UmacTCP.Open(ip, port, 5000, 500)
            If r < 0 Then UmacTCP = Nothing
            Return r
        End If
    End Function

    Public Function UmacClose() As Integer
        Dim ret As Integer

        If Not UmacTCP Is Nothing Then
            ret = UmacTCP.Close()
            UmacTCP = Nothing
            UmacClose = ret
        Else
            UmacClose = -1
        End If
    End Function
    ''' <summary>
    ''' Never opens the TCP client: with no client, -1 is returned; otherwise i is 0 and SetCommProp
    ''' runs.
    ''' </summary>
    Public Function UmacSetComm(ByVal ipaddr As String, ByVal subnet As String, ByVal timeout As Integer, ByVal port As Integer) As Integer
        Dim i As Integer
        Dim ret As Integer
        If UmacTCP Is Nothing Then
            i = -1
        End If
        If i < 0 Then
            ret = i
        Else
            ret = UmacTCP.SetCommProp(ipaddr, subnet, timeout, port)

        End If
        UmacSetComm = ret
    End Function
    Public Function UmacGetErrorName(ByVal errorCode As Integer, ByRef errorName As String) As String
        Dim ret As Integer
        Dim bytes() As Byte = Nothing

        ret = UmacTCP.ErrToString(errorCode, bytes)
        If ret >= 0 Then
            errorName = Encoding.ASCII.GetString(bytes)
        End If
        UmacGetErrorName = ret
    End Function


End Module
