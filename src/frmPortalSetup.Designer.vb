<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPortalSetup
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPortalSetup))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbxUserId = New System.Windows.Forms.TextBox()
        Me.tbxPassword = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tbxLibId = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tbxDaysNotNeeded = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tbxNewDoclineUrl = New System.Windows.Forms.TextBox()
        Me.tbxRoutingPrefix = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.btnFinished = New System.Windows.Forms.Button()
        Me.cbxNumberOnly = New System.Windows.Forms.CheckBox()
        Me.btnLicense = New System.Windows.Forms.Button()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.ddlPatronFilepath = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblPatronCount = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txbLicense = New System.Windows.Forms.TextBox()
        Me.txbRegKey = New System.Windows.Forms.TextBox()
        Me.lblExpiration = New System.Windows.Forms.Label()
        Me.tbxExpirationDate = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txbMacAddress = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txbOverride = New System.Windows.Forms.TextBox()
        Me.tbxDoclineUrl = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.cbxAutoUpdateLend = New System.Windows.Forms.CheckBox()
        Me.cbxBorrowCancel = New System.Windows.Forms.CheckBox()
        Me.cbxImportNewDocReqAsRecieved = New System.Windows.Forms.CheckBox()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(140, 32)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(91, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "DOCLINE User Id"
        '
        'tbxUserId
        '
        Me.tbxUserId.Location = New System.Drawing.Point(241, 25)
        Me.tbxUserId.Name = "tbxUserId"
        Me.tbxUserId.Size = New System.Drawing.Size(548, 20)
        Me.tbxUserId.TabIndex = 1
        '
        'tbxPassword
        '
        Me.tbxPassword.Location = New System.Drawing.Point(241, 51)
        Me.tbxPassword.Name = "tbxPassword"
        Me.tbxPassword.Size = New System.Drawing.Size(548, 20)
        Me.tbxPassword.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(128, 54)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(103, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "DOCLINE Password"
        '
        'tbxLibId
        '
        Me.tbxLibId.Location = New System.Drawing.Point(241, 77)
        Me.tbxLibId.Name = "tbxLibId"
        Me.tbxLibId.Size = New System.Drawing.Size(548, 20)
        Me.tbxLibId.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(147, 80)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(84, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "DOCLINE LIBID"
        '
        'tbxDaysNotNeeded
        '
        Me.tbxDaysNotNeeded.Location = New System.Drawing.Point(241, 103)
        Me.tbxDaysNotNeeded.Name = "tbxDaysNotNeeded"
        Me.tbxDaysNotNeeded.Size = New System.Drawing.Size(548, 20)
        Me.tbxDaysNotNeeded.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(21, 103)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(210, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Default for # of days not needed after Date"
        '
        'tbxNewDoclineUrl
        '
        Me.tbxNewDoclineUrl.Location = New System.Drawing.Point(241, 161)
        Me.tbxNewDoclineUrl.Name = "tbxNewDoclineUrl"
        Me.tbxNewDoclineUrl.Size = New System.Drawing.Size(548, 20)
        Me.tbxNewDoclineUrl.TabIndex = 9
        '
        'tbxRoutingPrefix
        '
        Me.tbxRoutingPrefix.Location = New System.Drawing.Point(241, 257)
        Me.tbxRoutingPrefix.Name = "tbxRoutingPrefix"
        Me.tbxRoutingPrefix.Size = New System.Drawing.Size(548, 20)
        Me.tbxRoutingPrefix.TabIndex = 11
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(121, 260)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(110, 13)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Default Routing Prefix"
        '
        'btnFinished
        '
        Me.btnFinished.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFinished.Location = New System.Drawing.Point(559, 498)
        Me.btnFinished.Name = "btnFinished"
        Me.btnFinished.Size = New System.Drawing.Size(75, 23)
        Me.btnFinished.TabIndex = 18
        Me.btnFinished.Text = "OK"
        Me.btnFinished.UseVisualStyleBackColor = True
        '
        'cbxNumberOnly
        '
        Me.cbxNumberOnly.AutoSize = True
        Me.cbxNumberOnly.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbxNumberOnly.Location = New System.Drawing.Point(27, 278)
        Me.cbxNumberOnly.Name = "cbxNumberOnly"
        Me.cbxNumberOnly.Size = New System.Drawing.Size(208, 17)
        Me.cbxNumberOnly.TabIndex = 19
        Me.cbxNumberOnly.Text = "Send Patron Number Only (No Names)"
        Me.cbxNumberOnly.UseVisualStyleBackColor = True
        '
        'btnLicense
        '
        Me.btnLicense.Location = New System.Drawing.Point(12, 12)
        Me.btnLicense.Name = "btnLicense"
        Me.btnLicense.Size = New System.Drawing.Size(75, 23)
        Me.btnLicense.TabIndex = 20
        Me.btnLicense.Text = "License"
        Me.btnLicense.UseVisualStyleBackColor = True
        Me.btnLicense.Visible = False
        '
        'btnApply
        '
        Me.btnApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnApply.Location = New System.Drawing.Point(640, 498)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(75, 23)
        Me.btnApply.TabIndex = 21
        Me.btnApply.Text = "Apply"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(721, 498)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 22
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'ddlPatronFilepath
        '
        Me.ddlPatronFilepath.FormattingEnabled = True
        Me.ddlPatronFilepath.Location = New System.Drawing.Point(241, 301)
        Me.ddlPatronFilepath.Name = "ddlPatronFilepath"
        Me.ddlPatronFilepath.Size = New System.Drawing.Size(548, 21)
        Me.ddlPatronFilepath.TabIndex = 25
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(153, 309)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(82, 13)
        Me.Label7.TabIndex = 26
        Me.Label7.Text = "Patron File Path"
        '
        'lblPatronCount
        '
        Me.lblPatronCount.AutoSize = True
        Me.lblPatronCount.Location = New System.Drawing.Point(238, 325)
        Me.lblPatronCount.Name = "lblPatronCount"
        Me.lblPatronCount.Size = New System.Drawing.Size(0, 13)
        Me.lblPatronCount.TabIndex = 27
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(147, 359)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(84, 13)
        Me.Label8.TabIndex = 28
        Me.Label8.Text = "License Number"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(147, 379)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(84, 13)
        Me.Label9.TabIndex = 29
        Me.Label9.Text = "Registration Key"
        '
        'txbLicense
        '
        Me.txbLicense.Location = New System.Drawing.Point(241, 352)
        Me.txbLicense.Name = "txbLicense"
        Me.txbLicense.Size = New System.Drawing.Size(548, 20)
        Me.txbLicense.TabIndex = 30
        '
        'txbRegKey
        '
        Me.txbRegKey.Location = New System.Drawing.Point(241, 378)
        Me.txbRegKey.Name = "txbRegKey"
        Me.txbRegKey.ReadOnly = True
        Me.txbRegKey.Size = New System.Drawing.Size(548, 20)
        Me.txbRegKey.TabIndex = 31
        '
        'lblExpiration
        '
        Me.lblExpiration.AutoSize = True
        Me.lblExpiration.Location = New System.Drawing.Point(143, 407)
        Me.lblExpiration.Name = "lblExpiration"
        Me.lblExpiration.Size = New System.Drawing.Size(82, 13)
        Me.lblExpiration.TabIndex = 32
        Me.lblExpiration.Text = "Expiration  Date"
        '
        'tbxExpirationDate
        '
        Me.tbxExpirationDate.Location = New System.Drawing.Point(241, 404)
        Me.tbxExpirationDate.Name = "tbxExpirationDate"
        Me.tbxExpirationDate.ReadOnly = True
        Me.tbxExpirationDate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.tbxExpirationDate.Size = New System.Drawing.Size(548, 20)
        Me.tbxExpirationDate.TabIndex = 33
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(147, 433)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(71, 13)
        Me.Label10.TabIndex = 34
        Me.Label10.Text = "MAC Address"
        '
        'txbMacAddress
        '
        Me.txbMacAddress.Location = New System.Drawing.Point(241, 433)
        Me.txbMacAddress.Name = "txbMacAddress"
        Me.txbMacAddress.ReadOnly = True
        Me.txbMacAddress.Size = New System.Drawing.Size(135, 20)
        Me.txbMacAddress.TabIndex = 35
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(150, 463)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(68, 13)
        Me.Label11.TabIndex = 36
        Me.Label11.Text = "Override Key"
        '
        'txbOverride
        '
        Me.txbOverride.Location = New System.Drawing.Point(241, 463)
        Me.txbOverride.Name = "txbOverride"
        Me.txbOverride.Size = New System.Drawing.Size(537, 20)
        Me.txbOverride.TabIndex = 37
        '
        'tbxDoclineUrl
        '
        Me.tbxDoclineUrl.Location = New System.Drawing.Point(241, 133)
        Me.tbxDoclineUrl.Name = "tbxDoclineUrl"
        Me.tbxDoclineUrl.Size = New System.Drawing.Size(548, 20)
        Me.tbxDoclineUrl.TabIndex = 39
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.RadioButton2)
        Me.GroupBox1.Controls.Add(Me.RadioButton1)
        Me.GroupBox1.Location = New System.Drawing.Point(80, 129)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(158, 85)
        Me.GroupBox1.TabIndex = 40
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "GroupBox1"
        '
        'RadioButton2
        '
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.RadioButton2.Location = New System.Drawing.Point(6, 32)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(142, 17)
        Me.RadioButton2.TabIndex = 1
        Me.RadioButton2.TabStop = True
        Me.RadioButton2.Text = "NEW DOCLINE Address"
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.RadioButton1.Location = New System.Drawing.Point(35, 9)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(113, 17)
        Me.RadioButton1.TabIndex = 0
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "DOCLINE Address"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'cbxAutoUpdateLend
        '
        Me.cbxAutoUpdateLend.AutoSize = True
        Me.cbxAutoUpdateLend.Location = New System.Drawing.Point(244, 208)
        Me.cbxAutoUpdateLend.Name = "cbxAutoUpdateLend"
        Me.cbxAutoUpdateLend.Size = New System.Drawing.Size(118, 17)
        Me.cbxAutoUpdateLend.TabIndex = 2
        Me.cbxAutoUpdateLend.Text = "Auto Update Lends"
        Me.cbxAutoUpdateLend.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbxAutoUpdateLend.UseVisualStyleBackColor = True
        '
        'cbxBorrowCancel
        '
        Me.cbxBorrowCancel.AutoSize = True
        Me.cbxBorrowCancel.Location = New System.Drawing.Point(368, 208)
        Me.cbxBorrowCancel.Name = "cbxBorrowCancel"
        Me.cbxBorrowCancel.Size = New System.Drawing.Size(153, 17)
        Me.cbxBorrowCancel.TabIndex = 41
        Me.cbxBorrowCancel.Text = "Import Borrow Cancel Data"
        Me.cbxBorrowCancel.UseVisualStyleBackColor = True
        '
        'cbxImportNewDocReqAsRecieved
        '
        Me.cbxImportNewDocReqAsRecieved.AutoSize = True
        Me.cbxImportNewDocReqAsRecieved.Location = New System.Drawing.Point(527, 208)
        Me.cbxImportNewDocReqAsRecieved.Name = "cbxImportNewDocReqAsRecieved"
        Me.cbxImportNewDocReqAsRecieved.Size = New System.Drawing.Size(234, 17)
        Me.cbxImportNewDocReqAsRecieved.TabIndex = 42
        Me.cbxImportNewDocReqAsRecieved.Text = "Import New Docline Requests As Received "
        Me.cbxImportNewDocReqAsRecieved.UseVisualStyleBackColor = True
        Me.cbxImportNewDocReqAsRecieved.Visible = False
        '
        'frmPortalSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(801, 534)
        Me.Controls.Add(Me.cbxImportNewDocReqAsRecieved)
        Me.Controls.Add(Me.cbxBorrowCancel)
        Me.Controls.Add(Me.cbxAutoUpdateLend)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.tbxDoclineUrl)
        Me.Controls.Add(Me.txbOverride)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.txbMacAddress)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.tbxExpirationDate)
        Me.Controls.Add(Me.lblExpiration)
        Me.Controls.Add(Me.txbRegKey)
        Me.Controls.Add(Me.txbLicense)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.lblPatronCount)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.ddlPatronFilepath)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.btnLicense)
        Me.Controls.Add(Me.cbxNumberOnly)
        Me.Controls.Add(Me.btnFinished)
        Me.Controls.Add(Me.tbxRoutingPrefix)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.tbxNewDoclineUrl)
        Me.Controls.Add(Me.tbxDaysNotNeeded)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.tbxLibId)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.tbxPassword)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.tbxUserId)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmPortalSetup"
        Me.Text = "QDPortal Setup"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbxUserId As System.Windows.Forms.TextBox
    Friend WithEvents tbxPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tbxLibId As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tbxDaysNotNeeded As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tbxNewDoclineUrl As System.Windows.Forms.TextBox
    Friend WithEvents tbxRoutingPrefix As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnFinished As System.Windows.Forms.Button
    Friend WithEvents cbxNumberOnly As System.Windows.Forms.CheckBox
    Friend WithEvents btnLicense As System.Windows.Forms.Button
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents ddlPatronFilepath As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblPatronCount As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txbLicense As System.Windows.Forms.TextBox
    Friend WithEvents txbRegKey As System.Windows.Forms.TextBox
    Friend WithEvents lblExpiration As System.Windows.Forms.Label
    Friend WithEvents tbxExpirationDate As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txbMacAddress As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txbOverride As System.Windows.Forms.TextBox
    Friend WithEvents tbxDoclineUrl As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents cbxAutoUpdateLend As System.Windows.Forms.CheckBox
    Friend WithEvents cbxBorrowCancel As System.Windows.Forms.CheckBox
    Friend WithEvents cbxImportNewDocReqAsRecieved As System.Windows.Forms.CheckBox
End Class
