<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtLicense = New System.Windows.Forms.TextBox()
        Me.btnConnect = New System.Windows.Forms.Button()
        Me.txtReaderSN = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.colTag = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.btnInventory = New System.Windows.Forms.Button()
        Me.lblReaderStatus = New System.Windows.Forms.Label()
        Me.nudTxPower = New System.Windows.Forms.NumericUpDown()
        Me.Button1 = New System.Windows.Forms.Button()
        CType(Me.nudTxPower, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtLicense
        '
        Me.txtLicense.Location = New System.Drawing.Point(12, 63)
        Me.txtLicense.Multiline = True
        Me.txtLicense.Name = "txtLicense"
        Me.txtLicense.Size = New System.Drawing.Size(474, 64)
        Me.txtLicense.TabIndex = 0
        '
        'btnConnect
        '
        Me.btnConnect.Location = New System.Drawing.Point(12, 133)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(75, 23)
        Me.btnConnect.TabIndex = 1
        Me.btnConnect.Text = "Connect"
        Me.btnConnect.UseVisualStyleBackColor = True
        '
        'txtReaderSN
        '
        Me.txtReaderSN.Location = New System.Drawing.Point(12, 22)
        Me.txtReaderSN.Name = "txtReaderSN"
        Me.txtReaderSN.Size = New System.Drawing.Size(100, 20)
        Me.txtReaderSN.TabIndex = 2
        Me.txtReaderSN.Text = "RG900-0558"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(114, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Reader Serial Number:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 47)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(85, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Reader License:"
        '
        'ListView1
        '
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colTag})
        Me.ListView1.Location = New System.Drawing.Point(12, 190)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(474, 143)
        Me.ListView1.TabIndex = 5
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'colTag
        '
        Me.colTag.Text = "Tag"
        Me.colTag.Width = 455
        '
        'btnInventory
        '
        Me.btnInventory.Location = New System.Drawing.Point(12, 162)
        Me.btnInventory.Name = "btnInventory"
        Me.btnInventory.Size = New System.Drawing.Size(75, 23)
        Me.btnInventory.TabIndex = 6
        Me.btnInventory.Text = "Start Inventory"
        Me.btnInventory.UseVisualStyleBackColor = True
        '
        'lblReaderStatus
        '
        Me.lblReaderStatus.AutoSize = True
        Me.lblReaderStatus.Location = New System.Drawing.Point(93, 138)
        Me.lblReaderStatus.Name = "lblReaderStatus"
        Me.lblReaderStatus.Size = New System.Drawing.Size(55, 13)
        Me.lblReaderStatus.TabIndex = 7
        Me.lblReaderStatus.Text = "< Status >"
        '
        'nudTxPower
        '
        Me.nudTxPower.DecimalPlaces = 2
        Me.nudTxPower.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nudTxPower.Increment = New Decimal(New Integer() {25, 0, 0, 131072})
        Me.nudTxPower.Location = New System.Drawing.Point(249, 14)
        Me.nudTxPower.Maximum = New Decimal(New Integer() {23, 0, 0, 0})
        Me.nudTxPower.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudTxPower.Name = "nudTxPower"
        Me.nudTxPower.Size = New System.Drawing.Size(85, 31)
        Me.nudTxPower.TabIndex = 8
        Me.nudTxPower.Value = New Decimal(New Integer() {22, 0, 0, 0})
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(340, 20)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(83, 23)
        Me.Button1.TabIndex = 9
        Me.Button1.Text = "Set TxPower"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(498, 345)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.nudTxPower)
        Me.Controls.Add(Me.lblReaderStatus)
        Me.Controls.Add(Me.btnInventory)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtReaderSN)
        Me.Controls.Add(Me.btnConnect)
        Me.Controls.Add(Me.txtLicense)
        Me.Name = "Form1"
        Me.Text = "Form1"
        CType(Me.nudTxPower, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtLicense As System.Windows.Forms.TextBox
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents txtReaderSN As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents btnInventory As System.Windows.Forms.Button
    Friend WithEvents lblReaderStatus As System.Windows.Forms.Label
    Friend WithEvents colTag As System.Windows.Forms.ColumnHeader
    Friend WithEvents nudTxPower As System.Windows.Forms.NumericUpDown
    Friend WithEvents Button1 As System.Windows.Forms.Button

End Class
