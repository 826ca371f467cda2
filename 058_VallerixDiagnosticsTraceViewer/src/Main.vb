' A Windows Forms window that listens on a UDP port, shows incoming bytes as ASCII text with
' control characters spelled out, and saves the captured bytes to files. Checking the enable box
' opens a UdpClient and starts two threads. A receiving thread appends each datagram to a shared
' list under a lock. A text thread drains that list, keeps a rolling window of at most bytesMax
' raw bytes, marks up the chunk and hands it to the UI thread through TextRefresh. Unchecking
' stops both threads, closes the socket and enables saving of the kept window.
Imports System.Net.Sockets
Imports System.Threading
Imports System.IO
Imports System.Text

Public Class Main
    Dim udpListener As UdpClient
    Dim remoteEP As System.Net.IPEndPoint
    
    ' Bytes Queue
    Dim bytesReceived As New List(Of Byte)
    ''' <summary>
    ''' Running total of drained bytes, changed only by the text thread; unlike bytes it is never
    ''' trimmed.
    ''' </summary>
    Dim bytesReceivedCounter As Long
    ''' <summary>
    ''' Guards bytesReceived, which the receiving thread fills and the text thread empties.
    ''' </summary>
    Dim bytesReceivedLock As New Object
    ''' <summary>
    ''' Taken from the buffer size box; it caps the raw window and bounds the displayed text.
    ''' </summary>
    Dim bytesMax As Long
    ''' <summary>
    ''' Rolling window of the newest raw bytes; Nothing before the first start and after a save.
    ''' </summary>
    Dim bytes As List(Of Byte)

    ' Bytes Reader Thread
    Dim bytesThread As Thread
    ''' <summary>
    ''' Set by the UI thread and polled by the loop, so a stop is seen within one sleep interval.
    ''' </summary>
    Dim bytesThreadStop As Boolean
    
    ' Text
    Dim txt As String = ""

    ' Text Reader Thread
    Dim txtThread As Thread
    Dim txtThreadStop As Boolean

    Public Const CHAR_ACK As String = Chr(&H6)
    Public Const CHAR_CR As String = Chr(&HD)
    Public Const CHAR_LF As String = Chr(&HA)
    Public Const CHAR_BEL As String = Chr(&H7)
    
    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LabelBytesReceived.Text = ""
        Me.Text = Application.ProductName
    End Sub
    
    Private Sub bytesThreadPolling()
        While (Not bytesThreadStop)
            ' Checking Available first keeps Receive from blocking, so the stop flag is rechecked
            ' about every millisecond.
            If (udpListener.Available > 0) Then
                ' remoteEP is overwritten with each sender's address, and datagram boundaries are
                ' lost once the bytes are appended.
                Dim data() As Byte = udpListener.Receive(remoteEP)
                SyncLock bytesReceivedLock
                    bytesReceived.AddRange(data)
                End SyncLock
            End If
            Thread.Sleep(1)
        End While
    End Sub

    Private Sub textThreadPolling()

        Dim array() As Byte = Nothing
        Dim txt As String
        While (Not txtThreadStop)
            ' Only the copy and clear happen under the lock, so the receiving thread never waits
            ' for text conversion.
            SyncLock bytesReceivedLock
                If (bytesReceived.Count > 0) Then
                    array = bytesReceived.ToArray
                    bytesReceived.Clear()
                End If
            End SyncLock
            If (Not array Is Nothing) Then
                bytesReceivedCounter += array.Length
                bytes.AddRange(array)
                If (bytes.Count > bytesMax) Then
                    ' With bytesMax 100000 and a count of 100250, the oldest 250 bytes are
                    ' dropped.
                    bytes.RemoveRange(0, bytes.Count - bytesMax)
                End If
                
                txt = System.Text.Encoding.ASCII.GetString(array)
                txt = txt.Replace(CHAR_ACK, "<ACK>")
                txt = txt.Replace(CHAR_BEL, "<BEL>")
                ' The pair is replaced before lone LF and CR so that it gives one line break; for
                ' example A, CR, LF, B becomes "A<CR><LF>" followed by a newline and then "B".
                txt = txt.Replace(CHAR_CR + CHAR_LF, "<CRLF>")
                txt = txt.Replace(CHAR_LF, "<LF>")
                txt = txt.Replace(CHAR_CR, "<CR>")
                
                ' add new line to LF and CR
                txt = txt.Replace("<LF>", "<LF>" + CHAR_CR + CHAR_LF)
                txt = txt.Replace("<CR>", "<CR>" + CHAR_CR + CHAR_LF)
                ' "<CRLF>" contains neither "<LF>" nor "<CR>", so the two earlier insertions leave
                ' it alone.
                txt = txt.Replace("<CRLF>", "<CR><LF>" + CHAR_CR + CHAR_LF)
                
                ' A CR/LF pair split across two drained chunks shows as "<CR>" and "<LF>" on
                ' separate lines.
                TextRefresh(bytesReceivedCounter, txt)
                ' Cleared so the next pass does not process the same chunk again when nothing new
                ' has arrived.
                array = Nothing
            End If
            Thread.Sleep(10)
        End While
    End Sub

    Private Delegate Sub TextRefreshDelegate(ByVal c As Long, ByVal t As String)
    Dim _TextRefreshDelegate As TextRefreshDelegate = AddressOf TextRefresh
    Private Sub TextRefresh(ByVal c As Long, ByVal t As String)
        If Me.InvokeRequired Then
            ' BeginInvoke is asynchronous, so the text thread does not wait for the UI thread to
            ' apply the update.
            Me.BeginInvoke(_TextRefreshDelegate, c, t)
        Else
            ' This is the form's txt field, not the text thread's local. Once it exceeds twice
            ' bytesMax characters, only the last bytesMax are kept and the box is reloaded; for
            ' example, 200001 characters shrink to 100000. The length counts the markup, not raw
            ' bytes.
            If txt.Length > 2 * bytesMax Then
                txt = txt.Remove(0, txt.Length - bytesMax)
                tbText.Text = txt
            End If
            txt = txt + t
            tbText.AppendText(t)
            LabelBytesReceived.Text = "Bytes Received: " & c
        End If
        
    End Sub
    
    Private Sub Main_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Unchecking raises CheckedChanged, which stops the threads and closes the socket before
        ' the form closes.
        If (CheckBoxEnabled.Checked) Then
            CheckBoxEnabled.Checked = False
        End If
        If bytes IsNot Nothing Then
            bytes.Clear()
            bytes = Nothing
        End If
    End Sub
    
    ''' <summary>
    ''' Encodes as ASCII and joins two-digit hex values with spaces, so "AB" gives "41 42".
    ''' </summary>
    Private Function ByteToStringHex(ByVal message As String) As String
        Dim data As String = ""
        Dim b As Byte
        Dim array() As Byte = Encoding.ASCII.GetBytes(message)
        For Each b In array
            If data <> "" Then data += " "
            data += b.ToString("X2")
        Next
        Return data
    End Function
    
    ''' <summary>
    ''' Each space-separated token is parsed as hex. Empty tokens leave a zero byte, so "41  42"
    ''' gives A, 0, B. A token that is not hex, or is above FF, makes CByte throw.
    ''' </summary>
    Private Function StringHexToByte(ByVal message As String) As String
        Dim data As String = ""
        Dim array() As String = Split(message, " ")
        If array.Length > 0 Then
            Dim bytes(array.Length - 1) As Byte
            Dim output As Byte
            Dim i As Integer
            For Each s As String In array
                If s <> "" Then
                    output = CByte("&H" & s)
                    bytes(i) = output
                End If
                i += 1
            Next
            data = Encoding.ASCII.GetString(bytes)
        End If
        Return data
    End Function
    
    Private Sub CheckBoxEnabled_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxEnabled.CheckedChanged
        If CheckBoxEnabled.Checked Then
            
            ' init
            If bytes IsNot Nothing Then
                bytes.Clear()
                bytes = Nothing
            End If
            txt = ""
            bytesReceived.Clear()
            
            Dim buffer, port As Integer
            ' Unparsable entries fall back to port 11000 and a buffer of 100000, and the box is
            ' rewritten to show the value used.
            If Not Integer.TryParse(tbPort.Text, port) Then
                port = 11000
                tbPort.Text = port
            End If
            If Not Integer.TryParse(tbBufferSize.Text, buffer) Then
                buffer = 100000
                tbBufferSize.Text = buffer
            End If

            ' port
            udpListener = New UdpClient(port)
            ' Any address with port 0 lets Receive accept datagrams from any sender.
            remoteEP = New System.Net.IPEndPoint(System.Net.IPAddress.Any, 0)
            
            bytes = New List(Of Byte)(buffer)
            bytesReceivedCounter = 0
            bytesMax = buffer
            
            tbText.Text = txt
            ' Called on the UI thread with empty text, so it only resets the label to zero.
            TextRefresh(bytesReceivedCounter, "")
            
            bytesThreadStop = False
            bytesThread = New Thread(AddressOf bytesThreadPolling)
            ' The receiver runs above normal priority so the socket is drained promptly, while
            ' display work runs at the lowest priority.
            bytesThread.Priority = ThreadPriority.AboveNormal
            bytesThread.Name = "BytesThread"
            bytesThread.Start()
            
            txtThreadStop = False
            txtThread = New Thread(AddressOf textThreadPolling)
            txtThread.Priority = ThreadPriority.Lowest
            txtThread.Name = "TextThread"
            txtThread.Start()

            CheckBoxEnabled.Text = "Stop"
            ButtonSave.Enabled = False
            tbPort.Enabled = False
            tbBufferSize.Enabled = False
        Else
            If bytesThread IsNot Nothing Then
                bytesThreadStop = True
                ' Waits up to one second for the loop to see its flag; Abort is used only if the
                ' thread is still running.
                If bytesThread.IsAlive AndAlso Not bytesThread.Join(1000) Then
                    bytesThread.Abort()
                End If
                bytesThread = Nothing
            End If
            
            If txtThread IsNot Nothing Then
                txtThreadStop = True
                If txtThread.IsAlive AndAlso Not txtThread.Join(1000) Then
                    txtThread.Abort()
                End If
                txtThread = Nothing
            End If
            
            ' Closed only after both threads are stopped, so no Receive is still using it.
            If udpListener IsNot Nothing Then
                udpListener.Close()
                udpListener = Nothing
            End If
            
            CheckBoxEnabled.Text = "Start"
            tbPort.Enabled = True
            tbBufferSize.Enabled = True
            
            ' Saving is offered only when the window holds bytes.
            If bytes IsNot Nothing AndAlso bytes.Count > 0 Then
                ButtonSave.Enabled = True
            End If
            
            GC.Collect()
        End If
    End Sub

    Private Sub ButtonSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSave.Click
        ' bytes is Nothing after a save, which is why the button is disabled at that point.
        Dim counter As Long = bytes.Count
        If (counter > 0) Then
            If (MessageBox.Show("Files are saved in path: " & Application.LocalUserAppDataPath & "\trace.bin and " & Application.LocalUserAppDataPath & "\trace.txt", "Information", MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = Windows.Forms.DialogResult.OK) Then
                Try
                    Using binaryWriter As New BinaryWriter(File.Open(Application.LocalUserAppDataPath & "\trace.bin", FileMode.Create))
                        binaryWriter.Write(bytes.ToArray)
                    End Using
                    
                    ' Same conversion as the text thread, but over the whole window at once, so
                    ' CR/LF pairs split between datagrams are joined here.
                    Dim txt As String = System.Text.Encoding.ASCII.GetString(bytes.ToArray)
                    txt = txt.Replace(CHAR_ACK, "<ACK>")
                    txt = txt.Replace(CHAR_BEL, "<BEL>")
                    txt = txt.Replace(CHAR_CR + CHAR_LF, "<CRLF>")
                    txt = txt.Replace(CHAR_LF, "<LF>")
                    txt = txt.Replace(CHAR_CR, "<CR>")
                    
                    ' add new line to LF and CR
                    txt = txt.Replace("<LF>", "<LF>" + CHAR_CR + CHAR_LF)
                    txt = txt.Replace("<CR>", "<CR>" + CHAR_CR + CHAR_LF)
                    txt = txt.Replace("<CRLF>", "<CR><LF>" + CHAR_CR + CHAR_LF)
                    
                    ' Overwrites any earlier trace.txt, because append is False.
                    Using streamWriter As New StreamWriter(Application.LocalUserAppDataPath & "\trace.txt", False, System.Text.Encoding.ASCII)
                        streamWriter.Write(txt)
                    End Using
                    
                    ButtonSave.Enabled = False
                    bytes.Clear()
                    ' Dropping the window prevents a second save until a new capture runs.
                    bytes = Nothing
                    
                Catch ex As Exception
                    MessageBox.Show("An Error occurred while writing the files" & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try
            End If
        Else
            MessageBox.Show("No Bytes received", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ButtonSave.Enabled = False
            bytes.Clear()
            bytes = Nothing
        End If
        
    End Sub
End Class
