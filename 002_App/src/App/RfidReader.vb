' Runs an RFID reader on its own worker thread. Callers queue start and stop commands, and the
' thread loop connects, handles queued commands, applies pending settings, then waits briefly and
' either reads tags or polls the reader's status. A connection is made by USB serial number, which
' must first appear among the enumerated devices, or by URI. Each attempt tries every rate in a
' fixed baud list until one connects. Callers and the thread share the command queue, StopEvent
' (set while reading is on), CommandAvailable (signalled when a stop is handled) and
' ConfigPending. Results leave through events for tags read, state, connection, validity and
' reader info.
Imports RenleTro.RFID.ThingMagic
Imports RenleTro.RFID.ThingMagic.C1G2
Imports RenleTro.FTDI
Imports RenleTro.Utility
Imports RenleTro.Logger
Imports System.Threading
Imports RenleTro.Threading
Namespace App
Friend NotInheritable Class RfidReader : Inherits ThreadManager
#Region "Private Members"
    ''' <summary>
    ''' Timeout for WaitAny in the thread loop. At 1 ms the loop cycles almost continuously, so when
    ''' nothing is signalled the status poll in the timeout branch runs on nearly every pass.
    ''' </summary>
    Protected WaitTimeoutMs As Integer = 1
    Protected Reader As New MercuryComm()
    Protected ReaderUri As String = ""
    Protected DeviceSerial As String = ""
    Protected AntennaSet As Antennas = RenleTro.RFID.ThingMagic.Antennas.Antenna1
    ''' <summary>
    ''' Starts True so the first pass after connecting sends power, antennas, session, Q and target
    ''' to the reader. ReadPower sets it again and ApplyConfiguration clears it.
    ''' </summary>
    Protected ConfigPending As Boolean = True
    Private LastErrorMessage As String = Nothing
    ''' <summary>
    ''' Built on each successful open. IsConnected and ReaderVersion read from it, so they give
    ''' False and an empty string until a reader has been opened.
    ''' </summary>
    Private ReaderRecord As DeviceRecord
    Private DeviceBaudrate As String
    ''' <summary>
    ''' Default is 20. Any value set through ReadPower lands between MinimumPower and MaximumPower.
    ''' </summary>
    Protected ReadPowerSetting As Double = 20
    Protected QValue As Byte = 4
    Protected TagSession As C1G2.Session = C1G2.Session.S0
    Protected TagTarget As C1G2.Target = C1G2.Target.A
    Protected ResultCode As Byte
    ''' <summary>
    ''' Bounded at 100 entries by the constructor. Callers enqueue, and only the worker thread
    ''' dequeues.
    ''' </summary>
    Protected CommandQueue As BlockingQueue(Of ReaderCommand)
    Protected CurrentState As ReaderState = ReaderState.Stopped
    ''' <summary>
    ''' Manual-reset. A ReadTagStart sets it, and a ReadTagStop or termination clears it. While it
    ''' is set, WaitAny returns index 2 at once on every pass, so the thread reads tags
    ''' continuously.
    ''' </summary>
    Protected StopEvent As System.Threading.ManualResetEvent
    ''' <summary>
    ''' Auto-reset and set only after a ReadTagStop is handled, which lets AwaitCommandCompletion
    ''' wait for that stop.
    ''' </summary>
    Protected CommandAvailable As System.Threading.AutoResetEvent
    Protected Const PollingIntervalMs As Integer = 250
    ''' <summary>
    ''' Tried in this order on each connect attempt, and the first rate at which the reader reports
    ''' connected is kept. So 9600 is checked first and 460800 last.
    ''' </summary>
    Protected BaudRates As New System.Collections.Generic.List(Of Integer)(New Integer() {9600, 115200, 19200, 38400, 57600, 230400, 460800})
#End Region
#Region "Public Constants"
    Public Const MinimumPower As Double = 10
    Public Const MaximumPower As Double = 23
#End Region
    ''' <summary>
    ''' The baudrate text is only copied onto the device record; connecting still scans BaudRates.
    ''' Both events start unsignalled, so the thread begins in the not-reading state.
    ''' </summary>
    Public Sub New(ByVal serial As String, ByVal baudrate As String)
        Me.DeviceBaudrate = baudrate
        Me.DeviceSerial = serial
        CommandQueue = New BlockingQueue(Of ReaderCommand)(100)
        CommandAvailable = New System.Threading.AutoResetEvent(False)
        StopEvent = New System.Threading.ManualResetEvent(False)
    End Sub
#Region "Events"
    Public Event ValidityChanged As ValidityChangedHandler
    Public Event ConnectionChanged As ConnectionChangedHandler
    Public Event TagsRead As TagsReadHandler
    Public Event StatusChanged As StatusChangedHandler
    Public Event ReadCycleCompleted As ReadCycleHandler
    Public Event ReaderInfoReceived As ReaderInfoHandler
#End Region
#Region "Properties"
    Public ReadOnly Property IsConnected As Boolean
        Get
            ' Status 0 counts as valid; OpenReader uses the same test to decide whether to keep
            ' the connection.
            Return If(ReaderRecord Is Nothing, False, CInt(ReaderRecord.Status) = 0)
        End Get
    End Property
    Public ReadOnly Property ReaderVersion As String
        Get
            Return If(ReaderRecord Is Nothing, "", ReaderRecord.StatusText())

        End Get
    End Property
    ''' <summary>
    ''' Setting a URI clears the serial, and setting SerialNumber clears the URI. OpenReader tries
    ''' the serial first whenever it holds a value.
    ''' </summary>
    Public Property Uri As String
        Get
            Return ReaderUri
        End Get
        Set(ByVal value As String)

            ReaderUri = value
            DeviceSerial = Nothing
        End Set
    End Property
    Public Property SerialNumber As String
        Get
            Return DeviceSerial
        End Get
        Set(ByVal value As String)
            DeviceSerial = value
            ReaderUri = Nothing
        End Set
    End Property

    ''' <summary>
    ''' Reflects the live link rather than the device record, and the thread loop uses it to decide
    ''' whether to reconnect.
    ''' </summary>
    Public ReadOnly Property IsReaderConnected As Boolean
        Get
            If (Reader Is Nothing) OrElse (Not Reader.IsConnected) Then Return False
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Out-of-range values are clamped rather than rejected, so 5 becomes 10 and 30 becomes 23. The
    ''' change is marked pending, and the worker thread sends it before its next wait.
    ''' </summary>
    Public Property ReadPower As Double
        Get
            Return ReadPowerSetting
        End Get
        Set(ByVal value As Double)
            If value < MinimumPower Then value = MinimumPower _
            Else If value > MaximumPower Then value = MaximumPower
            ReadPowerSetting = value
            ConfigPending = True
        End Set
    End Property
    ''' <summary>
    ''' This setter and those of Session, Target and Q do not mark the configuration pending. Their
    ''' values reach the reader at the next ApplyConfiguration, which every ReadTagStart runs.
    ''' </summary>
    Public Property Antennas As Antennas
        Get
            Return AntennaSet
        End Get
        Set(value As Antennas)
            AntennaSet = value
        End Set

    End Property
    Public Property Session As C1G2.Session
        Get
            Return TagSession
        End Get
        Set(value As C1G2.Session)
            TagSession = value
        End Set
    End Property
    Public Property Target As C1G2.Target
        Get
            Return TagTarget
        End Get
        Set(value As C1G2.Target)
            TagTarget = value
        End Set
    End Property
    Public Property Q As Byte
        Get
            Return QValue
        End Get
        Set(value As Byte)
            ' Zero is ignored and the previous Q is kept.
            If value >= 1 AndAlso value <= 255 Then
                QValue = value
            End If
        End Set

    End Property
    Public Overrides ReadOnly Property Name As String
        Get
            Return "RFID Reader"
        End Get
    End Property
#End Region 'Properties 
#Region "Methods"
    ''' <summary>
    ''' Returns immediately. When the worker thread dequeues the command it applies the
    ''' configuration and sets StopEvent, so reading begins on a later pass.
    ''' </summary>
    Public Sub BeginTagRead()
        CommandQueue.Enqueue(New ReaderCommand(CommandType.ReadTagStart))
    End Sub
    ''' <summary>
    ''' Queues a stop and blocks the caller for up to timeout milliseconds until the worker thread
    ''' confirms it. On timeout it logs a warning and returns False, but the stop stays queued and
    ''' still takes effect later.
    ''' </summary>
    Public Function AwaitCommandCompletion(Optional ByVal timeout As Integer = 1500) As Boolean
        Dim IsCompleted As Boolean = False
        CommandAvailable.Reset()
        QueueStopCommand()
        ' CommandAvailable is auto-reset and set only when a ReadTagStop is processed. A stop
        ' processed with no waiter leaves it set, so it is cleared above before this stop is queued.
        If CommandAvailable.WaitOne(timeout, True) Then
            IsCompleted = True
        Else
            Log(LogLevel.Warning, "Command completion timed out")
        End If
        Return IsCompleted
    End Function
    ''' <summary>
    ''' Enqueues a stop without waiting; CommandAvailable is still set when the stop is handled.
    ''' </summary>
    Public Sub QueueStopCommand()
        CommandQueue.Enqueue(New ReaderCommand(CommandType.ReadTagStop))
    End Sub
    Protected Overrides Sub ThreadMain()
        Dim IsTerminated As Boolean = False
        ' WaitAny reports the lowest signalled index, so termination wins over a queued command,
        ' and a command wins over continued reading.
        Dim WaitHandles() = New WaitHandle() _
        {TerminateEvent,
         CommandQueue.ItemAvailable,
         StopEvent}
        Dim RC As Integer = System.Threading.WaitHandle.WaitTimeout
        Do
            Try
                ' Checked with a zero timeout before anything else, so a terminate request ends
                ' the loop even while disconnected. StopEvent is cleared so reading is off.
                If TerminateEvent.WaitOne(0, True) Then
                    IsTerminated = True
                    StopEvent.Reset()
                    Continue Do
                End If
                ' Every pass without a connected reader retries the connection, with a one-second
                ' sleep on each failure.
                If Not IsReaderConnected Then
                    TryConnect()
                    Continue Do
                End If
                ' All queued commands are handled in order before the wait, so a start followed by
                ' a stop in the same batch leaves reading off.
                While Not CommandQueue.IsEmpty
                    ProcessCommand(CommandQueue.Dequeue())
                End While
                ' Runs on the thread that owns the reader, so settings changed by callers are sent
                ' between reads.
                If ConfigPending Then ApplyConfiguration()
                RC = System.Threading.WaitHandle.WaitAny(WaitHandles, WaitTimeoutMs, True)
                Select Case RC
                    ' Termination and new commands need no action here because the next pass
                    ' handles them at the top of the loop.
                    Case 0, 1
                    Case 2
                        ReadTags()
                    ' With no signal and no reading, the wait times out and the reader's status is
                    ' polled; if that fails the reader is closed and the next pass reconnects
                    ' because IsReaderConnected is then False.
                    Case System.Threading.WaitHandle.WaitTimeout
                        If Not Reader.GetStatus(ResultCode) Then
                            SetState(ReaderState.NotReady)
                            CloseReader()
                        End If

                End Select
            Catch ex As Exception
                ' An exception does not end the loop. The state goes to NotReady and the next pass
                ' carries on, reconnecting if the link was lost.
                SetState(ReaderState.NotReady)
                Log(LogLevel.Error, "Reader thread error: {0}", ex.Message)
            End Try
        Loop Until IsTerminated

        ' Reached only after termination. The reader is disconnected, and listeners get
        ' ConnectionChanged(False) and a NotReady state.
        CloseReader()
        SetState(ReaderState.NotReady)
    End Sub
    ''' <summary>
    ''' Runs only on the worker thread. ReadTag passes its payload as the read timeout, so that
    ''' payload must convert to UShort. TagRead and unlisted types fall through with no action.
    ''' </summary>
    Private Sub ProcessCommand(ByVal command As ReaderCommand)
        Select Case command.Type
            Case CommandType.ReadTagStart
                ApplyConfiguration()
                StopEvent.Set()
                SetState(ReaderState.Reading)
            Case CommandType.ReadTag
                ReadTags(CUShort(command.Payload))
            Case CommandType.ReadTagStop
                ' StopEvent is cleared before CommandAvailable is set, so by the time
                ' AwaitCommandCompletion returns True the thread has already stopped starting new
                ' reads.
                StopEvent.Reset()
                SetState(ReaderState.Stopped)
                CommandAvailable.Set()
            Case CommandType.TagRead
        End Select
    End Sub
    ''' <summary>
    ''' StatusChanged fires only on a real change, so repeated NotReady calls during reconnect
    ''' attempts raise it once.
    ''' </summary>
    Protected Sub SetState(ByVal state As ReaderState)
        If CurrentState <> state Then
            RaiseEvent StatusChanged(Me, state)
        End If
        CurrentState = state
    End Sub
    ''' <summary>
    ''' With a URI set, the device scan is skipped. With only a serial, the device must appear in
    ''' the USB device list; otherwise the thread sleeps one second and returns, and the loop
    ''' retries.
    ''' </summary>
    Private Sub TryConnect() 'Get Serial Number
        Dim ErrMsg$ = Nothing
        SetState(ReaderState.NotReady)
        If String.IsNullOrEmpty(ReaderUri) AndAlso Not FindDevice(DeviceSerial, ErrMsg) Then
            Thread.Sleep(1000)
            Return
        End If
        OpenReader()
    End Sub

    ''' <summary>
    ''' A failed connect sets the state to Stopped and sleeps one second. After a connect, a device
    ''' record is built. A non-zero status raises ValidityChanged(False), signals TerminateEvent so
    ''' the thread loop ends, and disconnects. Otherwise the timeout, region and tag-read fields are
    ''' set in turn. Any failure disconnects, so the next pass reconnects.
    ''' </summary>
    Private Sub OpenReader()
        Dim Res%
        Dim ConnectionStatus As Boolean
        Dim ErrMsg$ = Nothing
        Res = 0

        SetState(ReaderState.NotReady)
        If Not String.IsNullOrEmpty(DeviceSerial) Then ErrMsg = ConnectBySerial(DeviceSerial, Res) Else _
        If Not String.IsNullOrEmpty(ReaderUri) Then ErrMsg = ConnectByUri(ReaderUri, Res) Else _
        ErrMsg = "No reader address specified"
        If Not String.IsNullOrEmpty(ErrMsg) Then
            SetState(ReaderState.Stopped)
            Thread.Sleep(1000)
            Exit Sub
        End If
        ConnectionStatus = True
        If Reader.IsConnected Then
            ReaderRecord = New DeviceRecord(DeviceSerial, Reader.HardwareVersion)
            ReaderRecord.Description = "RFID Reader"
            ReaderRecord.Baudrate = DeviceBaudrate
            If CInt(ReaderRecord.Status) <> 0 Then
                RaiseEvent ValidityChanged(False, ReaderRecord.StatusText())
                Dim TerminateSignalled As Boolean = TerminateEvent.Set()
                ConnectionStatus = False
            Else
                RaiseEvent ValidityChanged(True, "")
                ConnectionStatus = True
            End If

            ' The chain stops at the first failing call. For example, a failing SetRegion skips
            ' both configuration writes and goes to Disconnect.
            If ConnectionStatus Then ConnectionStatus = Reader.SetTimeout(1000)
            If ConnectionStatus Then ConnectionStatus = Reader.SetRegion(RegionCodes.RegionCodeNorthAmerica)
            If ConnectionStatus Then ConnectionStatus = Reader.SetReaderConfiguration(ReaderConfigCode.TagReadDataMetaDataFlags, CByte(1))
            If ConnectionStatus Then ConnectionStatus = Reader.SetReaderConfiguration(ReaderConfigCode.TagReadFields, CByte(1))
            If ConnectionStatus Then
                RaiseEvent ConnectionChanged(True)
                RaiseEvent ReaderInfoReceived(Me, Reader.ReaderInfo)

            ElseIf Reader.IsConnected Then
                Reader.Disconnect()
            End If
        End If


    End Sub
    ''' <summary>
    ''' Drops any existing connection first, then tries each baud rate in turn, leaving baudrateUsed
    ''' unchanged if none connects. Either way it raises ConnectionChanged with the result, then
    ''' returns Nothing on success or an error message.
    ''' </summary>
    Private Function ConnectByUri(ByVal address As String, ByRef baudrateUsed As Integer) As String
        If Reader Is Nothing Then
            Reader = New MercuryComm()
        Else
            Reader.Disconnect()
        End If

        Dim baudrate As Integer
        If Not String.IsNullOrEmpty(address) Then
            For Each baudrate In BaudRates
                Reader.Connect(address, baudrate)
                If Reader.IsConnected Then
                    baudrateUsed = baudrate
                    Exit For
                End If
            Next
        End If
        RaiseEvent ConnectionChanged(Reader.IsConnected)
        If Not Reader.IsConnected Then Return "Reader not found"
        Return Nothing
    End Function
    ''' <summary>
    ''' Works like ConnectByUri, but over a USB serial port opened by serial number with 8 data
    ''' bits, no parity and one stop bit.
    ''' </summary>
    Private Function ConnectBySerial(ByVal serial As String, ByRef baudrateUsed As Integer) As String
        If Reader Is Nothing Then
            Reader = New MercuryComm()
        Else
            Reader.Disconnect()
        End If

        Dim baudrate As Integer
        Dim PortParams As FTDIUSBConnection
        If Not String.IsNullOrEmpty(serial) Then
            For Each baudrate In BaudRates
                PortParams = New FTDIUSBConnection(serial, CUInt(baudrate), FTDI.Data_Bits.BITS_8, FTDI.Parity.NOPARITY, FTDI.Stop_Bits.STOP_BIT_1)
                Reader.Connect(PortParams)
                If Reader.IsConnected Then
                    baudrateUsed = baudrate
                    Exit For
                End If

            Next
        End If
        RaiseEvent ConnectionChanged(Reader.IsConnected)
        If Not Reader.IsConnected Then Return "Reader not found"
        Return Nothing
    End Function
    ''' <summary>
    ''' Raises ConnectionChanged(False) even when no reader was open, and returns 0 in every case.
    ''' </summary>
    Private Function CloseReader() As Integer
        If Reader IsNot Nothing Then
            If Reader.IsConnected Then Reader.Disconnect()
        End If
        RaiseEvent ConnectionChanged(False)
        Return 0

    End Function
    ''' <summary>
    ''' Write power gets the same value as read power, and the same antenna set is passed for both
    ''' arguments. Return values are not checked, so ConfigPending clears regardless of each call's
    ''' result.
    ''' </summary>
    Private Sub ApplyConfiguration()
        ' Power is sent in hundredths, so 20 becomes 2000 and 23 becomes 2300.
        Call Reader.SetReadPower(CUShort(ReadPowerSetting * 100))
        Call Reader.SetWritePower(CUShort(ReadPowerSetting * 100))
        Call Reader.SetAntennas(AntennaSet, AntennaSet)
        Call Reader.SetProtocolParameter(ProtocolValue.Gen2Session, 5, Nothing, New Byte?(CByte(TagSession)))
        Call Reader.SetProtocolParameter(ProtocolValue.Gen2Q, 5, New Byte?(0), New Byte?(QValue))
        Call Reader.SetProtocolParameter(ProtocolValue.Gen2Target, 5, New Byte?(0), New Byte?(CByte(TagTarget)))
        Call Reader.SetProtocolParameter(ProtocolValue.Gen2TagEncoding, 5, Nothing, New Byte?(1))
        ConfigPending = False
    End Sub
    ''' <summary>
    ''' When at least one USB device is enumerated, returns the serial of the device at index 0.
    ''' With zero devices or a failed enumeration it sets errorMessage and returns False. If
    ''' GetDeviceInfo fails, it returns False and leaves errorMessage as it was.
    ''' </summary>
    Private Function SelectFirstDevice(ByRef serial As String, ByRef errorMessage As String) As Boolean
        Dim IsSelected As Boolean = False
        Dim FTDI_Result As FTDI.StatusCode = FTDI.StatusCode.OK
        Dim NumOfDevices As UInt32 = 0
        If FTDI.GetNumberOfDevices(NumOfDevices, FTDI_Result) Then
            If NumOfDevices = 0 Then
                errorMessage = "No devices connected"
                IsSelected = False
            Else
                Dim Device As FTDI.DeviceInfo = Nothing
                If FTDI.GetDeviceInfo(0, Device) Then
                    IsSelected = True
                    serial = Device.SerialNumber
                End If
            End If
        Else
            errorMessage = "Device enumeration failed: " & FTDI_Result.ToString()
            IsSelected = False

        End If
        Return IsSelected

    End Function
    ''' <summary>
    ''' Compares serial against every enumerated device, ignoring case, and returns True if any
    ''' matches. errorMessage is set only for zero devices or a failed enumeration, so a list with
    ''' no match returns False and leaves it unchanged.
    ''' </summary>
    Private Function FindDevice(ByVal serial As String, ByRef errorMessage As String) As Boolean
        Dim IsSerialNumberFound As Boolean = False
        Dim FTDI_Result As FTDI.StatusCode = FTDI.StatusCode.OK
        Dim NumOfDevices As UInt32 = 0
        If FTDI.GetNumberOfDevices(NumOfDevices, FTDI_Result) Then
            If NumOfDevices = 0 Then
                errorMessage = "No devices connected"
                IsSerialNumberFound = False
            Else
                Dim Devices As List(Of FTDI.DeviceInfo) = New List(Of FTDI.DeviceInfo)()
                If FTDI.GetDeviceList(Devices, FTDI.StatusCode.OK) Then
                    For Each Device As FTDI.DeviceInfo In Devices
                        If String.Compare(Device.SerialNumber, serial, True) = 0 Then
                            IsSerialNumberFound = True
                        End If
                    Next

                End If
            End If
        Else
            errorMessage = "Device enumeration failed: " & FTDI_Result.ToString()
            IsSerialNumberFound = False

        End If
        Return IsSerialNumberFound

    End Function
    ''' <summary>
    ''' Clears the reader's tag buffer and runs one multi-tag inventory for timeout milliseconds,
    ''' 500 by default. It fetches the buffered tags with read counts only if that call succeeds and
    ''' Antenna is then positive.
    ''' </summary>
    Private Sub ReadTags(Optional ByVal timeout As UShort = 500)
        Dim Antenna As Byte
        Dim RetVal As Boolean

        Dim TagCollection As List(Of RFIDTag) = New List(Of RFIDTag)()


        RetVal = True
        Try

            RetVal = Reader.ClearTagBuffer()
            RetVal = Reader.ReadTagMultiple(Antenna, timeout)
            If RetVal AndAlso Antenna > 0 Then

                RetVal = Reader.GetTagBuffer(MetaDataFlags.READ_COUNT, TagCollection)
            End If

            ' On failure, the NoTagFound and Success statuses count as normal. Any other status
            ' disconnects the reader, so the thread loop reconnects on its next pass.
            If RetVal Then Exit Try
            If Reader.LastStatus <> ConnectionStatus.NoTagFound _
            AndAlso Reader.LastStatus <> ConnectionStatus.Success Then
                Reader.Disconnect()
                SetState(ReaderState.NotReady)
            End If
        Catch ex As Exception
            Log(LogLevel.Error, "Tag read failed: {0}", ex.Message)
            SetState(ReaderState.NotReady)
        End Try
        ' Raised after every attempt, including failures, so listeners can receive an empty list.
        RaiseEvent TagsRead(Me, TagCollection)
    End Sub
    ''' <summary>
    ''' Opens a throwaway connection to check whether a reader answers at address, then disconnects
    ''' it. Any exception gives False.
    ''' </summary>
    Public Shared Function TryOpenReader(ByVal address As String) As Boolean
        Dim IsOpened As Boolean = True
        Dim mrcm As MercuryComm = New MercuryComm()
        Try
            mrcm.Connect(address)
            IsOpened = mrcm.IsConnected
            mrcm.Disconnect()
            mrcm = Nothing
        Catch ex As Exception
            IsOpened = False

        End Try
        Return IsOpened
    End Function
    Public Shared Function IsPowerInRange(ByVal power As Double) As Boolean
        ' Both ends are inclusive; NaN gives False.
        Return MinimumPower <= power AndAlso power <= MaximumPower
    End Function
#End Region 

#Region "Nested Types"
    ''' <summary>
    ''' A queued request. Only ReadTag uses Payload, where it holds the read timeout.
    ''' </summary>
    Public NotInheritable Class ReaderCommand
        Public [Type] As CommandType
        Public Payload As Object
        Public Sub New(ByVal [Type] As CommandType)
            Me.New([Type], Nothing)
        End Sub
        Public Sub New(ByVal [Type] As CommandType, ByVal Payload As Object)
            Me.Type = [Type]
            Me.Payload = Payload
        End Sub
        ''' <summary>
        ''' For example, a ReadTag with payload 300 shows as "ReadTag : 300", and a command without
        ''' a payload shows its type alone.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim Result As String = Me.Type.ToString()
            If Payload IsNot Nothing Then
                Result = Result & " : " & Payload.ToString()
            End If
            Return Result
        End Function
    End Class
    Public Delegate Sub ValidityChangedHandler(ByVal IsValid As Boolean, ByVal ErrorMsg As String)
    Public Delegate Sub ReaderInfoHandler(ByVal sender As RfidReader, ByVal ReaderInfo As ReaderInformation)
    Public Enum ReaderState As Integer
        Stopped = 0
        Starting = 1
        Ready = 2
        Reading = 3
        Writing = 4
        Rewriting = 5
        Recoding = 6
        Killing = 7
        Busy = 8
        NotReady = 9
        Faulted = 10
    End Enum
    Public Delegate Sub ConnectionChangedHandler(ByVal IsConnected As Boolean)
    Public Delegate Sub TagsReadHandler(ByVal sender As RfidReader, ByVal TagList As List(Of RFIDTag))
    Public Delegate Sub ReadCycleHandler(ByVal sender As RfidReader)
    Public Delegate Sub StatusChangedHandler(ByVal sender As RfidReader, ByVal Status As ReaderState)
    Public Enum CommandType As Integer
        ReadTagStart = 0
        ReadTagStop = 1
        ReadTag = 2
        TagRead = 3
        WriteTagStart = 4
        WriteTagStop = 5
        ReWriteTagStart = 6
        ReWriteTagStop = 7
        RecodeTagStart = 8
        RecodeTagStop = 9
        FinishRecodeStart = 10
        FinishRecodeStop = 11
        KillTagStart = 12
        KillTagStop = 13
        TagWritten = 14
        TagWriteFailed = 15
        TagKilled = 16
        TagKillFailed = 17
        ProcessTimeout = 18
        GetReaderStatus = 19
    End Enum
#End Region

End Class
End Namespace
