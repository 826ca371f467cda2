' Reads and sets controller state for a coordinate measuring machine through Me.Controller queries
' and assignments, turning raw values into versions, counters, flags and buffer sizes. Many
' members first check Me.SoftwareVersion or Controller.CpuType and fall back to a fixed value when
' the firmware is too old. The buffer properties share the dprGetQueueEnabled and
' dprPutQueueEnabled flags; DPRAMBufferEnabled and Disconnect reset them to -1 so the next buffer
' call initializes again. Connect must run before any query. DownloadFile streams a program file
' in chunks under the device lock and then refreshes the controller context.
#Region "Imports Directives"
Imports System.Collections.Generic
Imports System.IO
Imports System.Globalization
Imports Vallerix.Services
Imports Vallerix.Cmm.Server.Interface
Imports Vallerix.Cmm.Driver.Interface
Imports Vallerix.BrileLin.Driver.Devices
Imports Vallerix.Diagnostics
#End Region
Partial Public Class Cmc
  Inherits Vallerix.Services.Service
#Region "Private Variables"
#End Region
#Region "Controller Context"
#End Region
#Region "Upload File Command"
#End Region

#Region "Software"
  ''' <summary>
  ''' Builds a longer version string from the digits of SoftwareVersion after the second decimal.
  ''' Any exception, such as a counter part too long for Convert.ToInt32, falls back to the standard
  ''' text from GetSoftwareVersionDate.
  ''' </summary>
  Public Function GetSoftwareVersionDateXtd() As String
#Region "Invalid Version"
    ' A version of zero means no version was read, so the date lookup is skipped.
    If Me.SoftwareVersion = 0 Then Return "None"
#End Region
    Dim versionValue As Double = Me.SoftwareVersion
#Region "Standard Version"
    ' Versions up to 30 carry no extra digits, so the standard text is enough.
    If versionValue <= 30 Then Return GetSoftwareVersionDate() 'Standard version
#End Region
    Try
#Region "Variables"
      Dim tmpReturn As String
      Dim sCounter As String = ""
      ' Assigning Nothing to an Integer gives 0, so "[Test:..]" is only added when a counter of
      ' two or more digits was parsed.
      Dim iCounter As Integer = Nothing
      Dim sBuffer As String = ""
      Dim sVersion As String = ""
      Dim bComponent1Is7Cage As Boolean
#End Region
      ' Only two decimals go into the leading "V" part; the rest of the digits are decoded below.
      sVersion = String.Format(Globalization.NumberFormatInfo.InvariantInfo, "V {0:F2}", versionValue)
      'Eg. 31.42171652
      Dim sSystem As String = versionValue.ToString
      ' Drops the first five characters (two integer digits, separator and two decimals). For
      ' 31.42171652 this leaves "171652". A shorter value such as 31.4 yields "00".
      If sSystem.Length > 5 Then sSystem = sSystem.Remove(0, 5) Else sSystem = "00"
#Region "Get Counter Part"
      ' Splits what is left into a two-digit system part and a counter tail: "171652" gives
      ' sSystem "17" and sCounter "1652". With exactly two digits, such as "17" from 31.4217, the
      ' counter stays empty.
      If sSystem.Length > 2 Then
        sCounter = sSystem.Substring(2, sSystem.Length - 2)
        sSystem = sSystem.Remove(2, sSystem.Length - 2)
      End If
#End Region
      ' A counter whose first digit is 7 later appends " Reduced" on the general non-PPMAC path.
      If sCounter.Length >= 1 Then bComponent1Is7Cage = sCounter.Substring(0, 1) = "7"
      If sCounter.Length >= 2 Then iCounter = Convert.ToInt32(sCounter)
      tmpReturn = sVersion
      ' PPMAC controllers also show SoftwareSvn and pad the test counter to three digits instead
      ' of two.
      If Me.Controller.CpuType = BrileLin.Driver.PmacTypes.PPMAC Then
        tmpReturn &= String.Format(Globalization.NumberFormatInfo.InvariantInfo, ".{0} ({1})", sSystem, Me.SoftwareSvn)
        tmpReturn &= String.Format(Globalization.NumberFormatInfo.InvariantInfo, " {0:F4}", Me.SoftwareDate)
        If iCounter > 0 Then tmpReturn &= String.Format(Globalization.NumberFormatInfo.InvariantInfo, " [Test:{0:000}]", iCounter)
      Else
        ' Order matters: the exact 31.4217 case is tested before the broader "second system digit
        ' is 7" rule, which would otherwise turn it into a Reduced build. For 31.42171652,
        ' sCounter has four characters, so this branch fails and the third branch matches on
        ' sSystem "17", giving "V 31.42 <date> Reduced".
        If (versionValue < 31.45 And sSystem.Length = 2 And sCounter.Length = 1 AndAlso sCounter = "7") Then
          tmpReturn &= String.Format(Globalization.NumberFormatInfo.InvariantInfo, ".{0} {1:F4} Reduced", sSystem, Me.SoftwareDate)
        ElseIf versionValue = 31.4217 Then
          tmpReturn &= String.Format(Globalization.NumberFormatInfo.InvariantInfo, ".{0} {1:F4}", sSystem, Me.SoftwareDate)
        ElseIf (versionValue < 31.45 And sSystem.Length = 2 AndAlso sSystem(1) = "7") Then
          tmpReturn &= String.Format(Globalization.NumberFormatInfo.InvariantInfo, " {0:F4} Reduced", Me.SoftwareDate)
        Else
          tmpReturn &= String.Format(Globalization.NumberFormatInfo.InvariantInfo, ".{0}", sSystem)
          ' In this branch iCounter can only be 7 if the counter text was two or more digits whose
          ' value is 7, such as "07".
          If (versionValue < 31.45 And iCounter = 7) Then
            tmpReturn &= String.Format(Globalization.NumberFormatInfo.InvariantInfo, " {0:F4} Reduced", Me.SoftwareDate)
          Else
            tmpReturn &= String.Format(Globalization.NumberFormatInfo.InvariantInfo, " {0:F4}", Me.SoftwareDate)
            If iCounter > 0 Then tmpReturn &= String.Format(Globalization.NumberFormatInfo.InvariantInfo, " [Test:{0:00}]", iCounter)
            If bComponent1Is7Cage Then tmpReturn &= " Reduced"
          End If
        End If
      End If
      ' The application type name always ends the string, e.g. "V 31.42.17 <date> <App>".
      tmpReturn &= " " & System.Enum.GetName(GetType(AppTypes), Me.SoftwareApp)
      Return tmpReturn
    Catch
      Return GetSoftwareVersionDate()
    End Try
  End Function

  ''' <summary>
  ''' Returns the raw counter from the controller, or 0 for firmware before 30.11, where the counter
  ''' is not read.
  ''' </summary>
  Public ReadOnly Property SoftwareRunningCounter() As Double
    Get
      If Me.SoftwareVersion >= 30.11 Then
        Return Me.Controller.SendQuery("P1064")
      Else
        Return 0
      End If
    End Get
  End Property
  ''' <summary>
  ''' The three hour counters below share the same rule: below 30.15 they report 0 without asking
  ''' the controller.
  ''' </summary>
  Public ReadOnly Property ControllerOnTimeHourCounter() As Double
    Get
      If Me.SoftwareVersion >= 30.15 Then
        Return Me.Controller.SendQuery("P1160")
      Else
        Return 0
      End If
    End Get
  End Property
  Public ReadOnly Property AmplifierOnTimeHourCounter() As Double
    Get
      If Me.SoftwareVersion >= 30.15 Then
        Return Me.Controller.SendQuery("P1161")
      Else
        Return 0
      End If
    End Get
  End Property
  Public ReadOnly Property AmplifierServiceTimeHourCounter() As Double
    Get
      If Me.SoftwareVersion >= 30.15 Then
        Return Me.Controller.SendQuery("P1166")
      Else
        Return 0
      End If
    End Get
  End Property
  ''' <summary>
  ''' Samples the running counter twice, 400 ms apart. An unchanged value means the controller
  ''' software is stopped. Below 30.11 there is no counter, so the software is assumed to be
  ''' running.
  ''' </summary>
  Public ReadOnly Property SoftwareRunning() As Boolean
    Get
      If Me.SoftwareVersion >= 30.11 Then
        Dim dv1, dv2 As Double
        dv1 = Me.Controller.SendQuery("P1064")
        ' The delay must be long enough for the counter to advance; the call blocks the caller for
        ' this time.
        Threading.Thread.Sleep(400)
        dv2 = Me.Controller.SendQuery("P1064")
        If dv1 = dv2 Then
          Return False
        Else
          Return True
        End If
      Else
        Return True
      End If
    End Get
  End Property
  ''' <summary>
  ''' Same two-sample check against the servo cycle counter, whose variable depends on the CPU type.
  ''' The 10 ms gap is enough because this counter changes far faster.
  ''' </summary>
  Public ReadOnly Property ServoClockRunning() As Boolean
    Get
      Dim servoCountVar As String = ""
      If Me.Controller.CpuType = Vallerix.BrileLin.Driver.PmacTypes.PPMAC Then
        servoCountVar = "Sys.ServoCount"
      Else
        servoCountVar = "M199"
      End If
      Dim dv1, dv2 As Double
      dv1 = Me.Controller.SendQuery(servoCountVar)
      Threading.Thread.Sleep(10)
      dv2 = Me.Controller.SendQuery(servoCountVar)
      If dv1 = dv2 Then
        Return False
      Else
        Return True
      End If
    End Get
  End Property
  Public ReadOnly Property Multiwire12V() As Boolean
    Get
      If Me.SoftwareVersion >= 30.15 Then
        ' Only an exact value of 1.0 counts as on; any other reading, or firmware before 30.15,
        ' gives False.
        Select Case Me.Controller.SendQuery("M2154")
          Case 1.0
            Return True
          Case Else
            Return False
        End Select
      Else
        Return False
      End If
    End Get
  End Property
  Public ReadOnly Property Multiwire5V() As Boolean
    Get
      If Me.SoftwareVersion >= 30.15 Then
        Select Case Me.Controller.SendQuery("M2155")
          Case 1.0
            Return True
          Case Else
            Return False
        End Select
      Else
        Return False
      End If
    End Get
  End Property
  ''' <summary>
  ''' The getter converts the interrupt-rate code into microseconds. Codes outside 1 to 3 are
  ''' returned as read.
  ''' </summary>
  Public Property CPUCycle() As Short
    Get
      ' SendQueryInt returns an Integer here; it narrows to Short, which throws if the value is
      ' out of range.
      Dim isrRate As Short = Me.Controller.SendQueryInt("M86")
#Region "Control Isr Rate"
#Region "Values"
      'isr_rate = 1 40us
      'isr_rate = 2 60us
      'isr_rate = 3 80us
#End Region
#End Region
      Select Case isrRate
        Case 1 : isrRate = 40
        Case 2 : isrRate = 60
        Case 3 : isrRate = 80
      End Select
      Return isrRate
    End Get
    Set(ByVal value As Short)
      ' Only 40 or 60 are accepted; any other value, including 80, is silently ignored. The setter
      ' writes a different variable from the one the getter reads and then warm-restarts the
      ' controller.
      If value = 40 Or value = 60 Then
        Me.Controller.SendAssignment("P310", value)
        Me.RestartWarm()
      End If
    End Set
  End Property
  Public Property CPUFlex() As Boolean
    Get
      Dim fcon As Double = Me.Controller.SendQuery("P795")
      ' CompareTo(1) is an exact match, so only a stored value of exactly 1 means enabled.
      If fcon.CompareTo(1) = 0 Then
        Return True
      Else
        Return False
      End If
    End Get
    Set(ByVal value As Boolean)
      If value Then
        Me.Controller.SendAssignment("P795", 1)
      Else
        Me.Controller.SendAssignment("P795", 0)
      End If
    End Set
  End Property
#End Region
#Region "Probe Point Buffer"

#Region "Move Memory"
  ''' <summary>
  ''' True when at least one probe point is waiting. With the DPRAM get queue active on firmware
  ''' 30.03 or later, only the written-item count is used. Otherwise the state from M951 is added,
  ''' but only when P180, P181 and P182 are all nonzero.
  ''' </summary>
  Private ReadOnly Property ProbePointReady() As Boolean
    Get
      Dim iPPC As Integer
      Dim iState As Integer

      If Me.SoftwareVersion >= 30.03 And dprGetQueueEnabled.Equals(1) Then
        iPPC = Me.Controller.SendQueryInt("P492")
      Else
        ' The multi-variable query returns results in the order the names are given; the indexes
        ' below depend on that order.
        Dim result() As Integer = Me.Controller.SendQueryInt("P492", "M951", "P180", "P181", "P182")
        If Not result(2) = 0 And Not result(3) = 0 And Not result(4) = 0 Then
          iState = result(1)
        Else
          iState = 0
        End If
        iPPC = result(0)
      End If

      If iPPC + iState > 0 Then
        Return True 'At least one point in the buffer
      Else
        Return False 'No points to read
      End If
    End Get
  End Property

  ''' <summary>
  ''' The lock is a plain 0/1 controller flag written with a raw Send command, not SendAssignment.
  ''' Only a value of exactly 1 reads as locked.
  ''' </summary>
  Public Property MovesBufferLocked() As Boolean
    Get
      Dim varLock As Double
      varLock = Me.Controller.SendQuery("P144")
      If varLock = 1 Then Return True Else Return False
    End Get
    Set(ByVal value As Boolean)
      If value Then ' locked
        Me.Controller.Send("P144=1")
      Else
        Me.Controller.Send("P144=0")
      End If
    End Set
  End Property
  ''' <summary>
  ''' Total moves pending: the DPRAM queue count plus, when the put queue is active, the free words
  ''' converted into moves.
  ''' </summary>
  Public ReadOnly Property MovesBufferCount() As Short
    Get
      Dim iQueueCount As Integer
      Dim iSoftwareCount As Integer
      ' Runs before mpb_MP_Size and dprPutQueueEnabled are read below.
      Call Me.InitializationMoveBuffer()

      If Me.dprPutQueueEnabled.Equals(1) Then

        'M2586 N: Total number of new words available for PCU (W)

        Dim result() As Integer = Me.Controller.SendQueryInt("P132", "M2586")
        'Dual port ram while putting
        iQueueCount = result(0)

        'MP_Size Every new available move in M2586
        If Not mpb_MP_Size = 0 Then
          ' Divides words by words per move; "/" yields a Double that is rounded when stored in
          ' the Integer. For example, 24 words at 8 words per move gives 3 moves. A zero size is
          ' guarded above so the division cannot overflow.
          iSoftwareCount = result(1) / mpb_MP_Size
        Else
          iSoftwareCount = 0
        End If

      Else
        'Dual port ram while reading
        iQueueCount = Me.Controller.SendQueryInt("P132")
        ' Without the put queue, only the controller queue count is reported.
        iSoftwareCount = 0
      End If

      ' The sum narrows to Short on return, so a total above 32767 would throw.
      Return iQueueCount + iSoftwareCount
    End Get
  End Property
  Public ReadOnly Property MovesBufferSize() As Short
    Get
      ' The software part is never filled in this property, so the size equals the controller
      ' queue size.
      Dim iSoftwareSize As Integer 'Move point coordinates in the software buffer
      Dim iQueueSize As Integer 'Dual port ram
      iSoftwareSize = 0
      Call Me.InitializationMoveBuffer()

      'Move buffer size
      iQueueSize = Me.Controller.SendQueryInt("P229")
      Return iQueueSize + iSoftwareSize
    End Get
  End Property
#End Region
  ''' <summary>
  ''' Initializes the probe-point buffer settings only when the queue flag still holds -1, the value
  ''' set by DisconnectAnd DPRAMBufferEnabled.
  ''' </summary>
  Public ReadOnly Property ProbePointsBufferCount() As Short
    Get
      If Me.dprGetQueueEnabled.Equals(-1) Then Me.InitializationProbePointBuffer()
      Dim iSoftwareCount As Integer
      Dim iQueueCount As Integer


      If Me.dprGetQueueEnabled.Equals(1) Then
        'Dual port ram while getting
        'EXPORT pp_Buffer_items_wpr=P492    :items written by motion prg points written
        iQueueCount = Me.Controller.SendQueryInt("P492")
        iSoftwareCount = 0
      Else
        ' Here M951 is counted as extra points, but only when P180, P181 and P182 are all nonzero,
        ' the same guard ProbePointReady uses. The Double results are rounded into Integers.
        Dim result() As Double = Me.Controller.SendQuery("M951", "P492", "P180", "P181", "P182")
        'EXPORT pp_Buffer_size_ppf=M951     : pp buffer size free
        'EXPORT pp_Buffer_items_wpr=P492    :items written by motion prg points written
        iQueueCount = result(1)

        If Not result(2) = 0 And Not result(3) = 0 And Not result(4) = 0 Then
          iSoftwareCount = result(0)
        Else
          iSoftwareCount = 0
        End If
      End If

      Return iSoftwareCount + iQueueCount
    End Get
  End Property
  Public ReadOnly Property ProbePointsBufferSize() As Short
    Get
      ' Unlike the count property, this always reinitializes before computing.
      Call Me.InitializationProbePointBuffer()
      Dim iRamSize As Integer
      Dim iQueueSize As Integer
      ' The buffer length divided by the point size gives the number of points in RAM. A zero
      ' point size would make the Double result infinite and the Integer conversion would throw an
      ' OverflowException.
      iRamSize = Me.ppb_Length / Me.ppb_PP_Size
      If Me.dprGetQueueEnabled.Equals(1) Then
        ' Adds the DPRAM queue capacity, minus one slot. For example, ppb_Length 800 and
        ' ppb_PP_Size 8 give 100 RAM points plus 4000/8 - 1 = 499 queue points, 599 in total.
        iQueueSize = (4000 / Me.ppb_PP_Size) - 1
      Else
        iQueueSize = 0
      End If
      Return iRamSize + iQueueSize
    End Get
  End Property

#End Region
  Public ReadOnly Property IsServoPowerOn() As Boolean
    Get
      Dim iValue As Double
      ' The flag's meaning is inverted between CPU families. On TURBO1 and later enum values a
      ' reading of 0 means power on; on older CPUs a reading of 1 means power on.
      If Me.Controller.CpuType >= Vallerix.BrileLin.Driver.PmacTypes.TURBO1 Then
        iValue = Me.Controller.SendQuery("M1042")
        If iValue = 0 Then
          Return True
        Else
          Return False
        End If
      Else
        iValue = Me.Controller.SendQuery("M975")
        If iValue = 1 Then
          Return True
        Else
          Return False
        End If
      End If
    End Get
  End Property
#Region "Version Dependent"
  Public Property AdvancedUser() As Boolean
    Get
      ' When a context update is forced, the flag is re-read from the controller; older CPUs
      ' always read as False. A difference only sets ctx_changed; the cached ctx_advanceduser is
      ' not updated here. Without a forced update the cached value is returned with no query.
      If ctx_updateforced Then
        Dim ivalue As Boolean
        If (Me.Controller.CpuType >= Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
          If Me.Controller.SendQuery("P22") = 1 Then
            ivalue = True
          Else
            ivalue = False
          End If
        End If
        If ivalue.Equals(ctx_advanceduser) = False Then ctx_changed = True
        Return ivalue
      Else
        Return ctx_advanceduser
      End If
    End Get
    Set(ByVal value As Boolean)
      ' The controller is written only on TURBO1 and later, but the cached value and the event are
      ' updated on every CPU type.
      If (Me.Controller.CpuType >= Vallerix.BrileLin.Driver.PmacTypes.TURBO1) Then
        If value Then
          Me.Controller.Send("P22=1")
        Else
          Me.Controller.Send("P22=0")
        End If
      End If
      ' ControllerContextChanged is raised only on a real change, so setting the same value twice
      ' raises it once.
      If (value.Equals(ctx_advanceduser) = False) Then
        ctx_advanceduser = value
        RaiseEvent ControllerContextChanged(Me, New ControllerContextEventArgs(CBool(ctx_advanceduser),
                                                                               ctx_usertype,
                                                                               ctx_proboarddetected,
                                                                               ctx_avboarddetected,
                                                                               ctx_blboarddetected,
                                                                               ctx_optboarddetected,
                                                                               ctx_typenumber,
                                                                               ctx_pmacSwVersion,
                                                                               ctx_pmacSwDate,
                                                                               Me.Controller.CpuType,
                                                                               ctx_pmacSwApp))
      End If
    End Set
  End Property
  Public ReadOnly Property IsWPCFamily() As Boolean
    Get
      If ctx_updateforced Then
        Dim ivalue As Boolean
        ' AndAlso skips the controller query on older CPUs, which leaves ivalue False. Any
        ' positive reading means the WPC family.
        If (Me.Controller.CpuType >= Vallerix.BrileLin.Driver.PmacTypes.TURBO1) AndAlso (Me.Controller.SendQuery("P500") > 0) Then
          ivalue = True
        End If
        If ivalue.Equals(ctx_wpcFamily) = False Then ctx_changed = True
        Return ivalue
      Else
        Return ctx_wpcFamily
      End If
    End Get
  End Property
#End Region

#Region "Cmc Functions"

  ''' <summary>
  ''' Returns the result of opening the device. For non-serial devices, _gecActive records whether
  ''' CAAStatus reports 0.
  ''' </summary>
  Public Function Connect() As Boolean
    Try
      Connect = Me.Controller.Communication.Device.Open
      If Me.Controller.Communication.Device.Type <> BrileLin.Driver.Communication.DeviceTypes.SerialPort Then
        _gecActive = (Me.Controller.Communication.Device.CAAStatus() = 0)
      End If
    Catch exGec As BrileLin.Driver.Communication.Exception
      ' Communication exceptions reach the caller as the driver's own type so they can be told
      ' apart from other failures.
      Throw exGec
    Catch ex As System.Exception ' Methoden
      ' Other failures are traced and then wrapped in a new Exception that keeps only the message.
      Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 1, ex)
      Throw New Exception(ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Checks each link of the chain for Nothing so it can be called before Connect or after a failed
  ''' setup without throwing.
  ''' </summary>
  Public Function IsConnected() As Boolean
    If Me.Controller Is Nothing Then Return False
    If Me.Controller.Communication Is Nothing Then Return False
    If Me.Controller.Communication.Device Is Nothing Then Return False
    Return Me.Controller.Communication.Device.IsOpen
  End Function
  ''' <summary>
  ''' Port mode 2 means the DPRAM buffer is on; any other mode reads as off.
  ''' </summary>
  Public Property DPRAMBufferEnabled() As Boolean
    Get
      Dim iPORT_MODE As Integer
      iPORT_MODE = Me.Controller.SendQueryInt("P314")
      If iPORT_MODE = 2 Then Return True Else Return False
    End Get
    Set(ByVal value As Boolean)
      If value Then
        Me.Controller.SendAssignment("P314", "2")
      Else
        Me.Controller.SendAssignment("P314", "0")
      End If
      ' After the port mode is changed, M949 is set and both queue flags are reset to -1. This
      ' forces the buffer properties to initialize again with the new mode.
      Me.Controller.SendAssignment("M949", "71")
      Me.dprGetQueueEnabled = -1
      Me.dprPutQueueEnabled = -1
    End Set
  End Property
  ''' <summary>
  ''' Below firmware 30.25 the getter always returns False and the setter does nothing.
  ''' </summary>
  Public Property HTCommunicationViaEthernetEnabled() As Boolean
    Get
      If Me.SoftwareVersion >= 30.25 Then
        Dim value As Double
        value = Me.Controller.SendQuery("P1012")
        If value = 1 Then Return True Else Return False
      Else : Return False
      End If
    End Get
    Set(ByVal value As Boolean)
      If Me.SoftwareVersion >= 30.25 Then
        If value Then
          Me.Controller.SendAssignment("P1012", "1")
        Else
          Me.Controller.SendAssignment("P1012", "0")
        End If
      End If
    End Set
  End Property
  ''' <summary>
  ''' Runs the download using DownloadFilePath and stores any exception in DownloadFileException
  ''' instead of throwing. The field is cleared first, so after a successful run it holds Nothing.
  ''' The Boolean result of the stream overload is not passed on.
  ''' </summary>
  Public Sub DownloadFile()
    Try
      Me.DownloadFileException = Nothing
      Me.DownloadFile(Me.DownloadFilePath)
    Catch ex As System.Exception
      Me.DownloadFileException = ex
    End Try
  End Sub
  ''' <summary>
  ''' Download file to Cmc
  ''' </summary>
  ''' <param name="path"></param>
  Public Sub DownloadFile(ByVal path As String)
    ' Closing the reader in Finally also closes the underlying file stream, even when the download
    ' throws.
    Dim sr As New StreamReader(path)
    Try
      Me.DownloadFile(sr.BaseStream)
    Finally
      sr.Close()
    End Try
  End Sub
  ''' <summary>
  ''' Sends a controller program file in chunks no larger than the device write buffer where
  ''' possible. It returns False on a read error, a rejected chunk or cancellation.
  ''' </summary>
  Public Function DownloadFile(ByVal st As Stream) As Boolean
    ' The device lock is held for the whole transfer, so other communication on the same device
    ' waits until the file has been sent.
    SyncLock Me.Controller.Communication.Device.SyncLockObject
      DownloadFile = True
      Dim position As Long
      Dim line_mstr_value As String
      Dim lineRead As String
      Dim Chr12Pos As Integer
      Dim lineNumber As Long
      Dim lastLineNumberCounters, endOfFile As Long
      Dim downloadString As String
      Dim str2Process As String
      Dim writeBuffer As Boolean
      ' Despite its name, this is the device WriteBufferSize and is used as the chunk limit.
      Dim readBuffer As Integer = Me.Controller.Communication.Device.WriteBufferSize
      'Create the stream reader based on the selected stream
      Dim sr As New StreamReader(st)
      'Get the length of the base stream
      endOfFile = sr.BaseStream.Length
      ' Start line of the current chunk, used to report the line range when a send fails.
      lastLineNumberCounters = 1
      'Reset the stream to the 0 position (starting position)
      sr.BaseStream.Position = 0
      While Not sr.EndOfStream
        ' Cancellation is polled once per line; the flag is cleared after the loop.
        If Me.DownloadFileCancel Then Exit While
        Try
          lineRead = sr.ReadLine()
          position = sr.BaseStream.Position
          lineNumber += 1
        Catch ex As System.Exception
          Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Warning, baseId + 3, ex)
          MsgBox(ex.ToString, MsgBoxStyle.Exclamation, source)
          DownloadFile = False
          Exit While
        End Try

        ' Appended rather than assigned because a line that did not fit the previous chunk is
        ' still held here.
        line_mstr_value &= lineRead
        ' removing the ;
        Chr12Pos = InStr(line_mstr_value, ";")
        ' Everything from the first ";" or "//" is treated as a comment and dropped, so
        ' comment-only lines add nothing.
        If Chr12Pos > 0 Then line_mstr_value = Left(line_mstr_value, Chr12Pos - 1)
        '  removing the "//"
        Chr12Pos = InStr(line_mstr_value, "//")
        If Chr12Pos > 0 Then line_mstr_value = Left(line_mstr_value, Chr12Pos - 1)
        If line_mstr_value <> "" Then
          ' removing the LF character "chr$(10)"
          line_mstr_value = Replace(line_mstr_value, Chr(10), "")
          ' Line feeds, tabs and carriage returns are stripped and a single CR is appended, so
          ' each command ends with exactly one CR.
          line_mstr_value = Replace(line_mstr_value, Chr(9), "")
          'remove the return character
          line_mstr_value = Replace(line_mstr_value, Chr(13), "")
          ' adding the return character
          line_mstr_value = line_mstr_value & Chr(13)
          ' decision
          If downloadString <> "" Then
            ' If the line would make the chunk reach the limit, it stays in line_mstr_value and
            ' the chunk is flushed first. For example, with a limit of 100, a 90-character chunk
            ' and a 15-character line, the 90 characters are sent and the new chunk starts with
            ' the 15-character line. A first line longer than the limit is still added on its own.
            If downloadString.Length + line_mstr_value.Length >= readBuffer Then
              writeBuffer = True
            Else
              '  adding line
              downloadString = downloadString & line_mstr_value
              line_mstr_value = ""
            End If
          Else
            '  adding line
            downloadString = downloadString & line_mstr_value
            line_mstr_value = ""
          End If
        End If
        '  down loading
        If writeBuffer Or sr.EndOfStream Then
          If downloadString <> "" Then
            ' SendBuffer reports the controller reply in str2Process, which is shown together with
            ' the line range on failure.
            If Not Me.Controller.Communication.Device.SendBuffer(downloadString, str2Process) Then
              Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Warning, baseId + 4, "Error downloading file" & ControlChars.CrLf & "Between Lines (" & lastLineNumberCounters & "-" & lineNumber & ") return value: " & str2Process)
              MsgBox("Error downloading file" & ControlChars.CrLf & "Between Lines (" & lastLineNumberCounters & "-" & lineNumber & ") return value: " & str2Process, MsgBoxStyle.Exclamation, source)
              DownloadFile = False
              Exit While
            End If
            downloadString = ""
          End If
          ' The line held back by the limit check starts the next chunk.
          downloadString = downloadString & line_mstr_value
          line_mstr_value = ""
          ' At end of stream the carried-over line is sent at once, so nothing is left unsent.
          If sr.EndOfStream Then
            If downloadString <> "" Then
              If Not Me.Controller.Communication.Device.SendBuffer(downloadString, str2Process) Then
                Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Warning, baseId + 6, "Error downloading file" & ControlChars.CrLf & "Line (" & lineNumber & ") return value: " & str2Process)
                MsgBox("Error downloading file" & ControlChars.CrLf & "Line (" & lineNumber & ") return value: " & str2Process, MsgBoxStyle.Exclamation, source)
                DownloadFile = False
                Exit While
              End If
              downloadString = ""
            End If
          End If
          writeBuffer = False
          ' The next chunk's reported range starts at the line after the last one read.
          lastLineNumberCounters = (lineNumber + 1)
        End If
        ' StreamReader reads ahead, so the base stream position shows how far it has buffered and
        ' the percentage advances in steps, not line by line.
        Me.DownloadFileProcent = (position * 100) / endOfFile
      End While
      'Reset download status information
      If Me.DownloadFileCancel Then DownloadFile = False
      ' Reset so the next download does not start out cancelled.
      Me.DownloadFileCancel = False
    End SyncLock
    'Refresh the board information
    Me.RefreshControllerContext(True)
  End Function
  ''' <summary>
  ''' Cached options and modes are cleared only when a connection was open. The GEC flag, buffer
  ''' start addresses and queue flags are reset in every case, so the next connection initializes
  ''' the buffers again.
  ''' </summary>
  Public Sub Disconnect()
    If Me.IsConnected Then
      'Reset all ppr settings memory
      _options = Nothing
      _modes = Nothing
      'End of resetting ppr settings memory
      Me.Controller.Communication.Device.Close()
    End If
    _gecActive = False
    ppb_Start_Address = Nothing
    mpb_Start_Address = Nothing
    dprGetQueueEnabled = -1
    dprPutQueueEnabled = -1
  End Sub
  ''' <summary>
  ''' Returns the numeric mode value followed by a display name, e.g. "&lt;n&gt; CNC"; values not
  ''' listed give "&lt;n&gt; Unknown". modeNumber is ByRef but is not changed.
  ''' </summary>
  Public Function GetModeName(ByRef modeNumber As CmcModes) As String
    Dim tmp As String
    Select Case modeNumber
      Case CmcModes.Emergency : tmp = "Emergency"
      Case CmcModes.Joystick : tmp = "Joystick"
      Case CmcModes.CNC : tmp = "CNC"
      Case CmcModes.Home : tmp = "Home"
      Case CmcModes.Stepping : tmp = "Step"
      Case CmcModes.Milling : tmp = "Mill"
      Case CmcModes.Manual : tmp = "Manual"
      Case CmcModes.UserStop : tmp = "User Stop"
      Case CmcModes.Dummy : tmp = "Dummy"
      Case CmcModes.Scan : tmp = "Scan"
      Case CmcModes.CalibrationProbe : tmp = "Calibration Probe"
      Case CmcModes.HomeProbe : tmp = "Home Probe"
      Case CmcModes.ScanRotary : tmp = "Scan Rotary"
      Case CmcModes.ResetPHS : tmp = "Reset PHS"
      Case CmcModes.CNCPHS : tmp = "CNC PHS"
      Case CmcModes.HomePHS : tmp = "Home PHS"
      Case CmcModes.JoystickPHS : tmp = "Joystick PHS"
      Case CmcModes.CNCM12 : tmp = "CNC M12"
      Case CmcModes.HomeM12 : tmp = "Home M12"
      Case CmcModes.HomeM11 : tmp = "Home M11"
      Case CmcModes.CNCM11 : tmp = "CNC M11"
      Case CmcModes.RotaryBrakeOpen : tmp = "Rotary Break Open"
      Case CmcModes.RotaryBrakeClose : tmp = "Rotary Break Close"
      Case CmcModes.CNCOptical : tmp = "CNC Optical"
      Case CmcModes.CNCImage : tmp = "CNC Video"
      Case CmcModes.JoystickOptical : tmp = "Joystick Optical"
      Case CmcModes.HomeOptical : tmp = "Home Optical"
      Case CmcModes.CalibrationMatrix : tmp = "Calibration Matrix"
      Case CmcModes.ActivateHwLimits : tmp = "Activate HW Limits"
      Case Else : tmp = "Unknown"
    End Select
    Return CInt(modeNumber) & " " & tmp
  End Function
  ''' <summary>
  ''' Picks an error-name list by CPU type, then application, then firmware version, and uses the
  ''' error number directly as the list index. Zero, negative values and numbers at or past the list
  ''' count give "Unknown": error 5 needs a list with at least 6 entries.
  ''' </summary>
  Public Function GetErrorName(ByRef errorNumber As CmcErrors) As String
    'This value starts with 1 but the array has a value starting at 0. so we need take care seeing that 0 = No error.
    Dim tmp As String
    tmp = ""
    If CInt(errorNumber) > 0 Then
      If Me.Controller.CpuType = BrileLin.Driver.PmacTypes.PPMAC Then
        If Me.SoftwareApp = AppTypes.FISCHER Then
          If ServiceSettings.Default.ErrorNames_r6_fischer.Count > CInt(errorNumber) Then tmp = ServiceSettings.Default.ErrorNames_r6_fischer.Item(CInt(errorNumber))
        ElseIf Me.SoftwareApp = AppTypes.Marvin Then
          If ServiceSettings.Default.ErrorNames_r6_marvin.Count > CInt(errorNumber) Then tmp = ServiceSettings.Default.ErrorNames_r6_marvin.Item(CInt(errorNumber))
        ElseIf Me.SoftwareApp = AppTypes.CT Then
          If ServiceSettings.Default.ErrorNames_r6_ct.Count > CInt(errorNumber) Then tmp = ServiceSettings.Default.ErrorNames_r6_ct.Item(CInt(errorNumber))
        Else
          If ServiceSettings.Default.ErrorNames_r6.Count > CInt(errorNumber) Then tmp = ServiceSettings.Default.ErrorNames_r6.Item(CInt(errorNumber))
        End If
      Else
        If Me.SoftwareApp = AppTypes.CT Then
          If ServiceSettings.Default.ErrorNamesWpc2040_CT.Count > CInt(errorNumber) Then tmp = ServiceSettings.Default.ErrorNamesWpc2040_CT.Item(CInt(errorNumber))
        Else
          If Me.SoftwareVersion >= 30.0 Then
            If ServiceSettings.Default.ErrorNamesWpc2040.Count > CInt(errorNumber) Then tmp = ServiceSettings.Default.ErrorNamesWpc2040.Item(CInt(errorNumber))
          Else
            If ServiceSettings.Default.ErrorNamesWpc2030.Count > CInt(errorNumber) Then tmp = ServiceSettings.Default.ErrorNamesWpc2030.Item(CInt(errorNumber))
          End If
        End If
      End If
    End If
    If tmp = "" Then tmp = "Unknown"
    Return tmp
  End Function
#Region "Support Network Version"
  ''' <summary>
  ''' Appends the affected axes to the error name. Bits 1, 2, 4, 8 and 32 map to X, Y, Z, R and V,
  ''' so bits 5 give "(&lt;X name&gt;,&lt;Z name&gt;)". Bit 16 maps to no axis; if only it is set,
  ''' the result is "()".
  ''' </summary>
  Public Function GetErrorName(ByRef errorNumber As CmcErrors, ByVal errorAxesBits As Integer) As String
    Dim ret As String = Nothing
    If Not errorNumber = CmcErrors.LimitsExceeded Then
      Try
        If Not errorAxesBits = 0 Then
          If (errorAxesBits And 1) = 1 Then
            If ret Is Nothing Then ret = Me.Motors(CmcMotors.X).Name Else ret &= "," & Me.Motors(CmcMotors.X).Name
          End If
          If (errorAxesBits And 2) = 2 Then
            If ret Is Nothing Then ret = Me.Motors(CmcMotors.Y).Name Else ret &= "," & Me.Motors(CmcMotors.Y).Name
          End If
          If (errorAxesBits And 4) = 4 Then
            If ret Is Nothing Then ret = Me.Motors(CmcMotors.Z).Name Else ret &= "," & Me.Motors(CmcMotors.Z).Name
          End If
          If (errorAxesBits And 8) = 8 Then
            If ret Is Nothing Then ret = Me.Motors(CmcMotors.R).Name Else ret &= "," & Me.Motors(CmcMotors.R).Name
          End If
          If (errorAxesBits And 32) = 32 Then
            If ret Is Nothing Then ret = Me.Motors(CmcMotors.V).Name Else ret &= "," & Me.Motors(CmcMotors.V).Name
          End If
          ret = "(" & ret & ")"
        End If
      Catch
        ' If a motor name cannot be read, the bits are shown in binary instead, padded to four
        ' digits: 5 becomes "[0101]".
        ret = "[" & Convert.ToString(errorAxesBits, 2).PadLeft(4, "0"c) & "]"
      End Try
    Else
      ' For LimitsExceeded the bits are shown as a decimal number, e.g. "[5]", with no axis names.
      ret = String.Format("[{0:d}]", errorAxesBits)
    End If
    ' ret stays Nothing only when no bits were given for an error other than LimitsExceeded; then
    ' only the plain name is returned.
    If Not ret Is Nothing Then
      ret = GetErrorName(errorNumber) & " " & ret
    Else
      ret = GetErrorName(errorNumber)
    End If
    Return ret
  End Function
#End Region
#End Region
End Class
