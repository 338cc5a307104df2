<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLicense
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLicense))
        Me.tbxRegistration = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.tbxSerial = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.tbxLicense = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txbMACaddress = New System.Windows.Forms.TextBox()
        Me.lblOverride = New System.Windows.Forms.Label()
        Me.txbOverrideKey = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'tbxRegistration
        '
        Me.tbxRegistration.Location = New System.Drawing.Point(82, 68)
        Me.tbxRegistration.Name = "tbxRegistration"
        Me.tbxRegistration.ReadOnly = True
        Me.tbxRegistration.Size = New System.Drawing.Size(241, 20)
        Me.tbxRegistration.TabIndex = 23
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(13, 71)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(63, 13)
        Me.Label9.TabIndex = 22
        Me.Label9.Text = "Registration"
        '
        'tbxSerial
        '
        Me.tbxSerial.Location = New System.Drawing.Point(82, 42)
        Me.tbxSerial.Name = "tbxSerial"
        Me.tbxSerial.ReadOnly = True
        Me.tbxSerial.Size = New System.Drawing.Size(241, 20)
        Me.tbxSerial.TabIndex = 21
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(43, 45)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(33, 13)
        Me.Label8.TabIndex = 20
        Me.Label8.Text = "Serial"
        '
        'tbxLicense
        '
        Me.tbxLicense.Location = New System.Drawing.Point(82, 16)
        Me.tbxLicense.Name = "tbxLicense"
        Me.tbxLicense.Size = New System.Drawing.Size(241, 20)
        Me.tbxLicense.TabIndex = 19
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(32, 19)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(44, 13)
        Me.Label7.TabIndex = 18
        Me.Label7.Text = "License"
        '
        'lblInfo
        '
        Me.lblInfo.AutoSize = True
        Me.lblInfo.Location = New System.Drawing.Point(79, 159)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(85, 13)
        Me.lblInfo.TabIndex = 24
        Me.lblInfo.Text = "Expiration Date: "
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(248, 154)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 23)
        Me.btnSave.TabIndex = 25
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(5, 95)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(71, 13)
        Me.Label1.TabIndex = 26
        Me.Label1.Text = "MAC Address"
        '
        'txbMACaddress
        '
        Me.txbMACaddress.Location = New System.Drawing.Point(82, 95)
        Me.txbMACaddress.Name = "txbMACaddress"
        Me.txbMACaddress.ReadOnly = True
        Me.txbMACaddress.Size = New System.Drawing.Size(241, 20)
        Me.txbMACaddress.TabIndex = 27
        '
        'lblOverride
        '
        Me.lblOverride.AutoSize = True
        Me.lblOverride.Location = New System.Drawing.Point(8, 120)
        Me.lblOverride.Name = "lblOverride"
        Me.lblOverride.Size = New System.Drawing.Size(68, 13)
        Me.lblOverride.TabIndex = 28
        Me.lblOverride.Text = "Override Key"
        '
        'txbOverrideKey
        '
        Me.txbOverrideKey.Location = New System.Drawing.Point(82, 122)
        Me.txbOverrideKey.Name = "txbOverrideKey"
        Me.txbOverrideKey.Size = New System.Drawing.Size(241, 20)
        Me.txbOverrideKey.TabIndex = 29
        '
        'frmLicense
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(346, 190)
        Me.Controls.Add(Me.txbOverrideKey)
        Me.Controls.Add(Me.lblOverride)
        Me.Controls.Add(Me.txbMACaddress)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.tbxRegistration)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.tbxSerial)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.tbxLicense)
        Me.Controls.Add(Me.Label7)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmLicense"
        Me.Text = "QuickDOC License Info"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbxRegistration As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents tbxSerial As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents tbxLicense As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txbMACaddress As System.Windows.Forms.TextBox
    Friend WithEvents lblOverride As System.Windows.Forms.Label
    Friend WithEvents txbOverrideKey As System.Windows.Forms.TextBox
End Class
