Imports System.Reflection
Imports RenleTro.RFID.ThingMagic

''' <summary>
''' The jobs of RG900Reader and its worker App.RfidReader, run against the stand-ins in stubs/. All
''' in one class, so that they run one at a time: the stand-in settings are process-wide.
''' </summary>
Public Class ReaderJobsTests
    Private Const Serial As String = "RG900-0558"
    Private Const Tags As String = "E2003411B802011383257015:-58;E2003411B802011383257016:-61"

    ''' <summary>
    ''' GetField gives Nothing for an unknown name, so a renamed private field makes GetValue throw
    ''' NullReferenceException here rather than fail to compile.
    ''' </summary>
    Private Shared Function Field(ByVal owner As Object, ByVal name As String) As Object
        Return owner.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(owner)
    End Function

    ''' <summary>
    ''' An RG900Reader whose worker's reader is connected before Start, so that the worker starts
    ''' behind the licence check, as with a licensed reader.
    ''' </summary>
    Private Shared Function ConnectedReader(ByRef worker As App.RfidReader, ByRef device As MercuryComm) As RG900Reader
        Environment.SetEnvironmentVariable("STUB_FTDI_DEVICES", Serial)
        Dim Rdr As New RG900Reader(Serial, "")
        ' RfidCloud and Reader are private field names read by reflection and must match the
        ' fields of RG900Reader and App.RfidReader.
        worker = CType(Field(Rdr, "RfidCloud"), App.RfidReader)
        device = CType(Field(worker, "Reader"), MercuryComm)
        device.Connect(Serial)
        Return Rdr
    End Function

    ''' <summary>
    ''' Polls every 20 ms for up to 5 seconds, then asserts the condition once more, so a timeout
    ''' fails the test instead of passing silently.
    ''' </summary>
    Private Shared Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim Until As Date = Date.Now.AddSeconds(5)
        While Not condition() AndAlso Date.Now < Until
            Thread.Sleep(20)
        End While
        Assert.True(condition())
    End Sub

    <Fact>
    Public Sub ProgramOpensDisconnectedAndConnectWithTheDefaultSerialShowsTheActivationKey()
        Environment.SetEnvironmentVariable("STUB_FTDI_DEVICES", Serial)
        ' The form is created on the test's own thread, so its messages are handled only while the
        ' loop below calls DoEvents; the call after the loop handles what was posted during the
        ' last sleep.
        Using Form As New RG900_Test_App.Form1()
            Form.Show()
            Assert.Equal("Disconnected", Form.lblReaderStatus.Text)
            Form.btnConnect.PerformClick()
            Dim Until As Date = Date.Now.AddSeconds(5)
            ' The key comes before the worker ends and reports the reader closed.
            While (Form.txtLicense.Text = "" OrElse Form.lblReaderStatus.Text <> "Disconnected") AndAlso Date.Now < Until
                System.Windows.Forms.Application.DoEvents()
                Thread.Sleep(20)
            End While
            System.Windows.Forms.Application.DoEvents()
            Assert.NotEmpty(Form.txtLicense.Text)
            Assert.Equal("Disconnect", Form.btnConnect.Text)
            Assert.Equal("Disconnected", Form.lblReaderStatus.Text)
            ' Not connected, Start Inventory and Set TxPower are refused and the program carries on.
            Form.btnInventory.PerformClick()
            Assert.Equal("Reader is not connected", Form.lblReaderStatus.Text)
            ' Cleared so the next assert proves that Button1 wrote the message itself and that it
            ' is not left over from the inventory click.
            Form.lblReaderStatus.Text = ""
            Form.Button1.PerformClick()
            Assert.Equal("Reader is not connected", Form.lblReaderStatus.Text)
            Form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ConnectIsRefusedByTheLicenceCheckAndReportsTheActivationKey()
        Environment.SetEnvironmentVariable("STUB_FTDI_DEVICES", "OTHER-1," & Serial)
        Dim Events As New System.Collections.Concurrent.ConcurrentQueue(Of String)
        Dim Rdr As New RG900Reader(Serial.ToLower(), "licence")
        AddHandler Rdr.ConnectionStatusChanged, Sub(c) Events.Enqueue("Connected " & c)
        AddHandler Rdr.LicenseInvalid, Sub(k) Events.Enqueue("Key " & k)
        Rdr.Start()
        ' The three events are expected in this order: connected, activation key, then
        ' disconnected. The Length > 4 check means the key after "Key " is not empty.
        WaitFor(Function() Events.Count = 3)
        Dim Seen = Events.ToArray()
        Assert.Equal("Connected True", Seen(0))
        Assert.StartsWith("Key ", Seen(1))
        Assert.True(Seen(1).Length > 4)
        Assert.Equal("Connected False", Seen(2))
        ' The worker has ended and the reader is not connected: inventory is refused with the key.
        Dim Refusal = Assert.Throws(Of LicenseException)(Sub() Rdr.StartInventory())
        ' Substring(4) strips the "Key " prefix, so the exception must carry the same key the
        ' LicenseInvalid event reported.
        Assert.Equal(Seen(1).Substring(4), Refusal.ActivationKey)
        ' Configured through its Uri instead, the worker connects by that address.
        Environment.SetEnvironmentVariable("STUB_FTDI_DEVICES", "OTHER-1,tmr:///dev/ttyUSB0")
        Dim Worker As New App.RfidReader(Serial, "") With {.Uri = "tmr:///dev/ttyUSB0"}
        Dim UriEvents As New System.Collections.Concurrent.ConcurrentQueue(Of String)
        AddHandler Worker.ConnectionChanged, Sub(c) UriEvents.Enqueue("Connected " & c)
        Worker.Start()
        WaitFor(Function() UriEvents.Count = 2)
        Assert.Equal({"Connected True", "Connected False"}, UriEvents)
    End Sub

    <Fact>
    Public Sub SerialNotAttachedNeverConnectsAndShutdownEndsTheWorker()
        ' Only another device is attached, so Serial never matches; the 1.5 s sleep gives the
        ' worker time to try, and no event may arrive during it.
        Environment.SetEnvironmentVariable("STUB_FTDI_DEVICES", "OTHER-1")
        Dim Events As New System.Collections.Concurrent.ConcurrentQueue(Of String)
        Dim Rdr As New RG900Reader(Serial, "")
        AddHandler Rdr.ConnectionStatusChanged, Sub(c) Events.Enqueue("Connected " & c)
        AddHandler Rdr.LicenseInvalid, Sub(k) Events.Enqueue("Key " & k)
        Rdr.Start()
        Thread.Sleep(1500)
        Assert.Empty(Events)
        ' The worker reports the reader closed as it ends.
        Rdr.Shutdown()
        WaitFor(Function() Events.Contains("Connected False"))
        ' After Shutdown, exactly one event is expected: the closing report.
        Assert.Equal({"Connected False"}, Events)
    End Sub

    <Fact>
    Public Sub InventoryReadsTheTagsInTheFieldUntilStopped()
        Environment.SetEnvironmentVariable("STUB_READER_TAGS", Tags)
        Dim Worker As App.RfidReader = Nothing
        Dim Device As MercuryComm = Nothing
        Dim Rdr = ConnectedReader(Worker, Device)
        Dim Batches As New System.Collections.Concurrent.ConcurrentQueue(Of List(Of RFIDTag))
        AddHandler Rdr.TagsRead, Sub(list) Batches.Enqueue(list)
        Rdr.Start()
        Worker.Q = 7
        Worker.BeginTagRead()
        ' At least two batches show that reading goes on across read cycles, not just once.
        WaitFor(Function() Batches.Count >= 2)
        Assert.Equal(New Byte?(7), Device.ProtocolParameter(ProtocolValue.Gen2Q))
        Assert.Equal({"E2003411B802011383257015, -58", "E2003411B802011383257016, -61"},
                     Batches.First().Select(Function(t) t.ToString()))
        ' After this returns True, no new batch may arrive in the next 800 ms, which is how the
        ' test checks that reading has stopped.
        Assert.True(Worker.AwaitCommandCompletion())
        Dim Count As Integer = Batches.Count
        Thread.Sleep(800)
        Assert.Equal(Count, Batches.Count)
        Rdr.Shutdown()
    End Sub

    <Fact>
    Public Sub TxPowerReachesTheReaderInHundredthsClamped()
        Dim Worker As App.RfidReader = Nothing
        Dim Device As MercuryComm = Nothing
        Dim Rdr = ConnectedReader(Worker, Device)
        Rdr.Start()
        ' Both powers come from this one property, in hundredths of dBm: 22.25 gives 2225.
        Worker.ReadPower = 22.25
        WaitFor(Function() Device.ReadPower = 2225 AndAlso Device.WritePower = 2225)
        ' 30 is expected to reach the reader as 2300, that is, held at 23.00 dBm.
        Worker.ReadPower = 30
        WaitFor(Function() Device.ReadPower = 2300 AndAlso Device.WritePower = 2300)
        Rdr.Shutdown()
    End Sub

    <Fact>
    Public Sub ReaderLostWhileConnectedIsClosed()
        Dim Worker As App.RfidReader = Nothing
        Dim Device As MercuryComm = Nothing
        Dim Rdr = ConnectedReader(Worker, Device)
        Dim Lost As Boolean = False
        AddHandler Rdr.ConnectionStatusChanged, Sub(c) If Not c Then Lost = True
        Rdr.Start()
        ' 300 ms with the device still attached must bring no disconnect report.
        Thread.Sleep(300)
        Assert.False(Lost)
        Environment.SetEnvironmentVariable("STUB_FTDI_DEVICES", "")
        WaitFor(Function() Lost)
        Assert.False(Device.IsConnected)
        Rdr.Shutdown()
    End Sub

    <Fact>
    Public Sub NotConnectedCommandsThrowLicenseException()
        ' Start is never called, so the reader is never connected and every command is expected to
        ' throw.
        Dim Rdr As New RG900Reader(Serial, "")
        Assert.Throws(Of LicenseException)(Sub() Rdr.StartInventory())
        Assert.Throws(Of LicenseException)(Function() Rdr.StopInventory())
        Assert.Throws(Of LicenseException)(Sub() Rdr.SetTxPower(20))
    End Sub

    <Fact>
    Public Sub LicenseExceptionKeepsItsActivationKeyThroughSerialization()
        ' A BinaryFormatter round trip: ActivationKey must survive, so LicenseException has to
        ' serialize its key along with the message.
        Dim Formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        Using Stream As New System.IO.MemoryStream()
            Formatter.Serialize(Stream, New LicenseException("KEY-1", "Reader is not connected"))
            Stream.Position = 0
            Assert.Equal("KEY-1", CType(Formatter.Deserialize(Stream), LicenseException).ActivationKey)
        End Using
    End Sub
End Class
