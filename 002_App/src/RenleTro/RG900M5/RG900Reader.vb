' Wraps an App.RfidReader: its license-validity, connection and tag-read callbacks are re-raised
' as this class's own events, and tag records are converted into RFIDTag objects. The constructor
' creates the underlying reader and subscribes the handlers. Start and Shutdown pass straight
' through to that reader. The inventory and power methods check IsConnected first and throw
' LicenseException when it is false. LicenseException carries an activation key through its
' constructors and through serialization.
Imports RenleTro.RFID.ThingMagic
Imports RenleTro

Namespace RenleTro.RG900M5
    Public Class RG900Reader
        Private RfidCloud As App.RfidReader
        Public Delegate Sub ConnectionStatusChangedDelegate(ByVal IsConnected As Boolean)
        Public Delegate Sub TagsReadDelegate(ByVal TagList As List(Of RFIDTag))
        Public Delegate Sub LicenseInvalidDelegate(ByVal Activationkey As String)
        Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate
        Public Event TagsRead As TagsReadDelegate
        Public Event LicenseInvalid As LicenseInvalidDelegate

        Private mLicense As String
        Private mReaderSn As String
        Sub New(ByVal ReaderSN As String, ByVal License As String)
            mLicense = License
            mReaderSn = ReaderSN
            ' The handlers are attached once per instance, so each wrapper only reacts to events
            ' from the reader it created itself.
            RfidCloud = New App.RfidReader(mReaderSn, mLicense)

            AddHandler RfidCloud.ValidityChanged, AddressOf EmitLicenseInvalid
            AddHandler RfidCloud.ConnectionChanged, AddressOf EmitConnected
            AddHandler RfidCloud.StatusChanged, AddressOf IsInventoryingChangedHandler
            AddHandler RfidCloud.TagsRead, AddressOf TagsReadUpdateHandler

        End Sub



        ''' <summary>
        ''' Only a false validity raises LicenseInvalid. A true value is ignored, so subscribers
        ''' learn that validity was lost but never that it was restored.
        ''' </summary>
        Private Sub EmitLicenseInvalid(ByVal IsLicenseValid As Boolean, ByVal ActivationKey As String)
            If Not IsLicenseValid Then
                RaiseEvent LicenseInvalid(ActivationKey)
                Return
            End If
        End Sub
        Private Sub EmitConnected(ByVal IsConnected As Boolean)
            RaiseEvent ConnectionStatusChanged(IsConnected)
        End Sub

        Private Sub IsInventoryingChangedHandler()

        End Sub

        Public Sub Start()
            RfidCloud.Start()
        End Sub

        Public Sub Shutdown()
            RfidCloud.Shutdown(False)
        End Sub

        ''' <summary>
        ''' When the reader is disconnected, the (ActivationKey, message) constructor is used, so
        ''' the exception's ActivationKey holds ReaderVersion rather than a key.
        ''' </summary>
        Public Sub StartInventory()
            If RfidCloud.IsConnected Then
                RfidCloud.BeginTagRead()
            Else
                Throw New LicenseException(RfidCloud.ReaderVersion, "Reader is not connected")
            End If
        End Sub

        ''' <summary>
        ''' Returns the result of AwaitCommandCompletion(0) unchanged.
        ''' </summary>
        Public Function StopInventory() As Boolean
            If RfidCloud.IsConnected Then
                Return RfidCloud.AwaitCommandCompletion(0)
            Else
                Throw New LicenseException(RfidCloud.ReaderVersion, "Reader is not connected")
            End If
        End Function

        ''' <summary>
        ''' The value is written to ReadPower with no range check here, so any limits are left to
        ''' the underlying reader.
        ''' </summary>
        Public Sub SetTxPower(ByVal TxPower_dBm As Double)

            If RfidCloud.IsConnected Then
                RfidCloud.ReadPower = TxPower_dBm
            Else
                Throw New LicenseException(RfidCloud.ReaderVersion, "Reader is not connected")
            End If


        End Sub

        ''' <summary>
        ''' A null list raises nothing, while an empty list still raises TagsRead with an empty
        ''' list. Antenna and RSSI are copied as they are, and TagId is the source tag's ToString
        ''' text.
        ''' </summary>
        Private Sub TagsReadUpdateHandler(ByVal sender As Object, ByVal tagsReadList As List(Of C1G2.RFIDTag))
            If tagsReadList Is Nothing Then Return
            Dim ApexTagList As New List(Of RFIDTag)

            For Each Tag As C1G2.RFIDTag In tagsReadList
                Dim ApexTag As New RFIDTag
                ApexTag.AntennaId = Tag.AntennaId
                ApexTag.RSSI = Tag.RSSI
                ApexTag.TagId = Tag.ToString()
                ApexTagList.Add(ApexTag)
            Next

            RaiseEvent TagsRead(ApexTagList)
        End Sub

    End Class
    ''' <summary>
    ''' ToString gives "TagId, RSSI"; for example, TagId "ABC" with RSSI -60 gives "ABC, -60".
    ''' </summary>
    Public Class RFIDTag
        Public TagId As String
        Public AntennaId As Integer
        Public RSSI As Integer

        Public Overrides Function ToString() As String
            Return String.Format("{0}, {1}", TagId, RSSI.ToString())
        End Function
    End Class


    <Serializable()> _
Public Class LicenseException
    Inherits System.UnauthorizedAccessException

        Private mActivationKey As String

        Public Sub New()
            MyBase.New("Product license is not valid")
        End Sub

        Public Sub New(ByVal ActivationKey As String)
            MyBase.New("Product license is not valid")
            mActivationKey = ActivationKey
        End Sub

        Public Sub New(ByVal ActivationKey As String, ByVal message As String)
            MyBase.New(message)
            mActivationKey = ActivationKey
        End Sub

        ''' <summary>
        ''' This overload leaves ActivationKey as Nothing.
        ''' </summary>
        Public Sub New(ByVal message As String, ByVal inner As System.Exception)
            MyBase.New(message, inner)
        End Sub

        ''' <summary>
        ''' Reads back the ActivationKey entry that GetObjectData writes. The base part is built
        ''' with its parameterless constructor.
        ''' </summary>
        Protected Sub New( _
            ByVal info As System.Runtime.Serialization.SerializationInfo, _
            ByVal context As System.Runtime.Serialization.StreamingContext)

            MyBase.New()
            Me.ActivationKey = info.GetString("ActivationKey")
        End Sub

        Public Property ActivationKey As String
            Get
                Return mActivationKey
            End Get
            Set(ByVal value As String)
                mActivationKey = value
            End Set
        End Property

        ''' <summary>
        ''' A null info throws before anything is written. The base state is written first, then the
        ''' key under the same name the deserializing constructor reads.
        ''' </summary>
        Public Overrides Sub GetObjectData( _
            ByVal info As System.Runtime.Serialization.SerializationInfo, _
            ByVal context As System.Runtime.Serialization.StreamingContext)

            If info Is Nothing Then
                Throw New ArgumentNullException("info")
            End If

            MyBase.GetObjectData(info, context)

            info.AddValue("ActivationKey", mActivationKey, GetType(String))
        End Sub

    End Class
End Namespace
