' Windows Forms front end that builds an RG900Reader from the serial number and license text
' boxes, starts it, and shows its events on the form. The reader's three events may arrive on
' other threads, so each handler re-posts itself to the UI thread with BeginInvoke before touching
' controls. mRdr and InInventory are shared state: the connect button shuts the reader down and
' clears it, and the inventory and power buttons return early while mRdr is Nothing.
Imports RenleTro.RG900M5
Public Class Form1
    Private mRdr As RG900Reader
    Private Sub btnConnect_Click(sender As System.Object, e As System.EventArgs) Handles btnConnect.Click
        ' A click while a reader exists acts as disconnect: it shuts the reader down, drops the
        ' reference and resets both buttons and the inventory flag.
        If mRdr IsNot Nothing Then
            mRdr.Shutdown()
            mRdr = Nothing
            btnConnect.Text = "Connect"
            InInventory = False
            btnInventory.Text = "Start Inventory"
        Else
            mRdr = New RG900Reader(txtReaderSN.Text, txtLicense.Text)
            ' Handlers are attached before Start so that events raised while the reader starts
            ' reach the form.
            AddHandler mRdr.ConnectionStatusChanged, AddressOf mRdr_ConnectionStatusChanged
            AddHandler mRdr.TagsRead, AddressOf mRdr_TagsRead
            AddHandler mRdr.LicenseInvalid, AddressOf mRdr_LicenseInvalid
            mRdr.Start()
        End If
    End Sub
    Private Sub mRdr_LicenseInvalid(Activationkey As String)
        If Me.InvokeRequired Then
            ' BeginInvoke queues this same handler on the UI thread and returns without waiting;
            ' that second pass takes the Else branch.
            Me.BeginInvoke(New RG900Reader.LicenseInvalidDelegate(AddressOf mRdr_LicenseInvalid), Activationkey)
        Else
            txtLicense.Text = Activationkey
        End If
    End Sub
    Private Sub mRdr_TagsRead(TagList As System.Collections.Generic.List(Of RenleTro.RG900M5.RFIDTag))
        If Me.InvokeRequired Then
            Me.BeginInvoke(New RG900Reader.TagsReadDelegate(AddressOf mRdr_TagsRead), TagList)
        Else
            ' Clearing first means the list shows only the latest TagList, one row per tag's
            ' ToString text.
            ListView1.Items.Clear()
            For Each t As RFIDTag In TagList
                ListView1.Items.Add(t.ToString)
            Next
        End If
    End Sub
    Private Sub mRdr_ConnectionStatusChanged(IsConnected As Boolean)
        If Me.InvokeRequired Then
            Me.BeginInvoke(New RG900Reader.ConnectionStatusChangedDelegate(AddressOf mRdr_ConnectionStatusChanged), IsConnected)
        Else
            ' On a disconnect report the button text is left as is; the connect button resets it
            ' itself when the reader is shut down.
            If IsConnected Then
                lblReaderStatus.Text = "Connected"
                btnConnect.Text = "Disconnect"
            Else
                lblReaderStatus.Text = "Disconnected"
            End If
        End If
    End Sub
    Protected Overrides Sub OnLoad(e As System.EventArgs)
        MyBase.OnLoad(e)
        lblReaderStatus.Text = "Disconnected"
    End Sub
    Protected Overrides Sub OnFormClosing(e As System.Windows.Forms.FormClosingEventArgs)
        MyBase.OnFormClosing(e)
        If mRdr IsNot Nothing Then
            mRdr.Shutdown()
        End If
    End Sub
    ''' <summary>
    ''' Decides whether the inventory button stops or starts, and is changed only after the reader
    ''' call returns, so a thrown LicenseException leaves it unchanged.
    ''' </summary>
    Private InInventory As Boolean = False
    Private Sub btnInventory_Click(sender As Object, e As EventArgs) Handles btnInventory.Click
        If mRdr Is Nothing Then Return
        Try
            If InInventory Then
                mRdr.StopInventory()
                btnInventory.Text = "Start Inventory"
                InInventory = False
            Else
                mRdr.StartInventory()
                btnInventory.Text = "Stop Inventory"
                InInventory = True
            End If
        Catch ex As LicenseException
            ' A reader that is not connected refuses; the status shows why instead of the program ending.
            lblReaderStatus.Text = ex.Message
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If mRdr Is Nothing Then Return
        Try
            ' The spinner's value is passed as is, with no range check here.
            mRdr.SetTxPower(nudTxPower.Value)
        Catch ex As LicenseException
            lblReaderStatus.Text = ex.Message
        End Try
    End Sub
End Class
