' Stand-in for the maker's ThingMagic reader library and the reader device, which can't be had
' here. A reader answers while its serial number or address is in STUB_FTDI_DEVICES (comma-
' separated); its field holds the tags in STUB_READER_TAGS, EPC:RSSI pairs separated by ';'. Both
' settings are read on every call.
Imports RenleTro.FTDI

Namespace RenleTro.RFID.ThingMagic
    Public Enum Antennas As Byte
        Antenna1 = 1
    End Enum
    Public Enum RegionCodes As Byte
        RegionCodeNorthAmerica = 1
    End Enum
    Public Enum ReaderConfigCode As Byte
        TagReadDataMetaDataFlags
        TagReadFields
    End Enum
    Public Enum ProtocolValue As Byte
        Gen2Session
        Gen2Q
        Gen2Target
        Gen2TagEncoding
    End Enum
    Public Enum MetaDataFlags As UShort
        READ_COUNT = 1
    End Enum
    Public Enum ConnectionStatus
        Success
        NoTagFound
        NotConnected
    End Enum

    Public Class ReaderInformation
    End Class

    Public Class MercuryComm
        Private ConnectedDevice As String
        Private Status As ConnectionStatus = ConnectionStatus.NotConnected
        Private ReceiveAntennas As Antennas = Antennas.Antenna1
        Private ReadPowerValue As UShort
        Private WritePowerValue As UShort
        Private ReadOnly ProtocolValues As New Dictionary(Of ProtocolValue, Byte?)
        Private ReadOnly TagBuffer As New List(Of C1G2.RFIDTag)

        Public Sub Connect(ByVal connection As FTDIUSBConnection)
            Connect(connection.SerialNumber)
        End Sub

        Public Sub Connect(ByVal address As String, ByVal baudrate As Integer)
            Connect(address)
        End Sub

        ''' <summary>The device answers at every baud rate.</summary>
        Public Sub Connect(ByVal address As String)
            ConnectedDevice = If(FTDI.FTDI.IsAttached(address), address, Nothing)
        End Sub

        Public Sub Disconnect()
            ConnectedDevice = Nothing
        End Sub

        Public ReadOnly Property IsConnected As Boolean
            Get
                Return ConnectedDevice IsNot Nothing
            End Get
        End Property

        Private ReadOnly Property Answers As Boolean
            Get
                Return IsConnected AndAlso FTDI.FTDI.IsAttached(ConnectedDevice)
            End Get
        End Property

        Public ReadOnly Property HardwareVersion As String
            Get
                Return "1.0"
            End Get
        End Property

        Public ReadOnly Property ReaderInfo As ReaderInformation
            Get
                Return New ReaderInformation()
            End Get
        End Property

        Public ReadOnly Property LastStatus As ConnectionStatus
            Get
                Return Status
            End Get
        End Property

        ''' <summary>The power last sent, in hundredths of dBm, for a test to read back.</summary>
        Public ReadOnly Property ReadPower As UShort
            Get
                Return ReadPowerValue
            End Get
        End Property

        Public ReadOnly Property WritePower As UShort
            Get
                Return WritePowerValue
            End Get
        End Property

        ''' <summary>The value last sent for a protocol parameter, for a test to read back.</summary>
        Public Function ProtocolParameter(ByVal parameter As ProtocolValue) As Byte?
            Return If(ProtocolValues.ContainsKey(parameter), ProtocolValues(parameter), Nothing)
        End Function

        Public Function GetStatus(ByRef code As Byte) As Boolean
            Dim IsAnswering As Boolean = Answers
            Status = If(IsAnswering, ConnectionStatus.Success, ConnectionStatus.NotConnected)
            code = CByte(Status)
            Return IsAnswering
        End Function

        Public Function SetTimeout(ByVal milliseconds As Integer) As Boolean
            Return IsConnected
        End Function

        Public Function SetRegion(ByVal region As RegionCodes) As Boolean
            Return IsConnected
        End Function

        Public Function SetReaderConfiguration(ByVal code As ReaderConfigCode, ByVal value As Byte) As Boolean
            Return IsConnected
        End Function

        Public Function SetProtocolParameter(ByVal parameter As ProtocolValue, ByVal length As Byte, ByVal optionValue As Byte?, ByVal value As Byte?) As Boolean
            If IsConnected Then ProtocolValues(parameter) = value
            Return IsConnected
        End Function

        Public Function SetReadPower(ByVal power As UShort) As Boolean
            If IsConnected Then ReadPowerValue = power
            Return IsConnected
        End Function

        Public Function SetWritePower(ByVal power As UShort) As Boolean
            If IsConnected Then WritePowerValue = power
            Return IsConnected
        End Function

        Public Function SetAntennas(ByVal transmit As Antennas, ByVal receive As Antennas) As Boolean
            If IsConnected Then ReceiveAntennas = receive
            Return IsConnected
        End Function

        Public Function ClearTagBuffer() As Boolean
            TagBuffer.Clear()
            Return IsConnected
        End Function

        ''' <summary>
        ''' One read cycle: lasts timeout milliseconds and adds the tags in the field to the buffer.
        ''' </summary>
        Public Function ReadTagMultiple(ByRef antenna As Byte, ByVal timeout As UShort) As Boolean
            If Not Answers Then
                Status = ConnectionStatus.NotConnected
                Return False
            End If
            System.Threading.Thread.Sleep(timeout)
            For Each Pair As String In (If(Environment.GetEnvironmentVariable("STUB_READER_TAGS"), "")).Split(";"c)
                Dim Parts() As String = Pair.Split(":"c)
                If Parts.Length = 2 Then TagBuffer.Add(New C1G2.RFIDTag(Parts(0).Trim(), CInt(Parts(1)), CInt(ReceiveAntennas)))
            Next
            If TagBuffer.Count = 0 Then
                Status = ConnectionStatus.NoTagFound
                Return False
            End If
            antenna = CByte(ReceiveAntennas)
            Status = ConnectionStatus.Success
            Return True
        End Function

        Public Function GetTagBuffer(ByVal flags As MetaDataFlags, ByVal list As List(Of C1G2.RFIDTag)) As Boolean
            list.AddRange(TagBuffer)
            Return IsConnected
        End Function
    End Class
End Namespace

Namespace RenleTro.RFID.ThingMagic.C1G2
    Public Enum Session As Byte
        S0
    End Enum
    Public Enum Target As Byte
        A
    End Enum

    Public Class RFIDTag
        Public ReadOnly AntennaId As Integer
        Public ReadOnly RSSI As Integer
        Private ReadOnly EPC As String

        Public Sub New(ByVal epc As String, ByVal rssi As Integer, ByVal antennaId As Integer)
            Me.EPC = epc
            Me.RSSI = rssi
            Me.AntennaId = antennaId
        End Sub

        Public Overrides Function ToString() As String
            Return EPC
        End Function
    End Class
End Namespace
