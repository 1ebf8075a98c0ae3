' Stand-in for the maker's FTDI USB library, which can't be had here: no USB port is opened. The
' attached devices are the serial numbers in the setting STUB_FTDI_DEVICES (comma-separated), read
' on every call; unset or empty, none is attached.
Namespace RenleTro.FTDI
    Public Class FTDI
        Public Enum StatusCode
            OK
        End Enum
        Public Enum Data_Bits
            BITS_8 = 8
        End Enum
        Public Enum Parity
            NOPARITY
        End Enum
        Public Enum Stop_Bits
            STOP_BIT_1
        End Enum

        Public Class DeviceInfo
            Public SerialNumber As String
        End Class

        Friend Shared Function AttachedSerials() As List(Of String)
            Dim Serials As New List(Of String)
            For Each Serial As String In (If(Environment.GetEnvironmentVariable("STUB_FTDI_DEVICES"), "")).Split(","c)
                If Serial.Trim() <> "" Then Serials.Add(Serial.Trim())
            Next
            Return Serials
        End Function

        Friend Shared Function IsAttached(ByVal serial As String) As Boolean
            Return AttachedSerials().Exists(Function(s) String.Compare(s, serial, True) = 0)
        End Function

        Public Shared Function GetNumberOfDevices(ByRef count As UInteger, ByRef status As StatusCode) As Boolean
            count = CUInt(AttachedSerials().Count)
            status = StatusCode.OK
            Return True
        End Function

        Public Shared Function GetDeviceList(ByVal list As List(Of DeviceInfo), ByRef status As StatusCode) As Boolean
            For Each Serial As String In AttachedSerials()
                list.Add(New DeviceInfo With {.SerialNumber = Serial})
            Next
            status = StatusCode.OK
            Return True
        End Function

        Public Shared Function GetDeviceInfo(ByVal index As Integer, ByRef info As DeviceInfo) As Boolean
            Dim Serials = AttachedSerials()
            If index < 0 OrElse index >= Serials.Count Then Return False
            info = New DeviceInfo With {.SerialNumber = Serials(index)}
            Return True
        End Function
    End Class

    Public Class FTDIUSBConnection
        Public ReadOnly SerialNumber As String

        Public Sub New(ByVal serial As String, ByVal baudrate As UInteger, ByVal dataBits As FTDI.Data_Bits, ByVal parity As FTDI.Parity, ByVal stopBits As FTDI.Stop_Bits)
            SerialNumber = serial
        End Sub
    End Class
End Namespace
