' Stand-in for the maker's licence record of a device, which can't be had here. It holds no licence
' data and has no way to check one, so it always refuses: Status is never 0. StatusText() is the
' activation key a user would send to the maker, made from the serial number and hardware version.
Namespace RenleTro.Utility
    Public Class DeviceRecord
        Public Const NotActivated As Integer = 1
        Public Description As String
        Public Baudrate As String
        Private ReadOnly SerialNumber As String
        Private ReadOnly HardwareVersion As String

        Public Sub New(ByVal serial As String, ByVal hardwareVersion As String)
            SerialNumber = serial
            Me.HardwareVersion = hardwareVersion
        End Sub

        Public ReadOnly Property Status As Integer
            Get
                Return NotActivated
            End Get
        End Property

        Public Function StatusText() As String
            Return String.Format("{0}-{1}", If(SerialNumber, "").ToUpperInvariant(), HardwareVersion)
        End Function
    End Class
End Namespace
