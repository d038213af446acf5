<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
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
        Me.lblCert = New System.Windows.Forms.Label()
        Me.cboCertType = New System.Windows.Forms.ComboBox()
        Me.txtCertDesc = New System.Windows.Forms.TextBox()
        Me.btnCertSelect = New System.Windows.Forms.Button()
        Me.lblISAccess = New System.Windows.Forms.Label()
        Me.txtISDbPrefix = New System.Windows.Forms.TextBox()
        Me.pnlAccounts = New System.Windows.Forms.Panel()
        Me.dgv = New System.Windows.Forms.DataGridView()
        Me.tsAccounts = New System.Windows.Forms.ToolStrip()
        Me.tsbAdd = New System.Windows.Forms.ToolStripButton()
        Me.tsbEdit = New System.Windows.Forms.ToolStripButton()
        Me.tsbDelete = New System.Windows.Forms.ToolStripButton()
        Me.tsbSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbExport = New System.Windows.Forms.ToolStripButton()
        Me.tsbImport = New System.Windows.Forms.ToolStripButton()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.tc = New System.Windows.Forms.TabControl()
        Me.tpAccounts = New System.Windows.Forms.TabPage()
        Me.tpAdvanced = New System.Windows.Forms.TabPage()
        Me.chckUseProxy = New System.Windows.Forms.CheckBox()
        Me.grpProxy = New System.Windows.Forms.GroupBox()
        Me.txtProxyServer = New System.Windows.Forms.TextBox()
        Me.txtProxyPwd = New System.Windows.Forms.TextBox()
        Me.lblProxyServer = New System.Windows.Forms.Label()
        Me.txtProxyUser = New System.Windows.Forms.TextBox()
        Me.lblProxyUser = New System.Windows.Forms.Label()
        Me.lblProxyPwd = New System.Windows.Forms.Label()
        Me.txtWS = New System.Windows.Forms.TextBox()
        Me.lblWS = New System.Windows.Forms.Label()
        Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUserName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDisabled = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colIsOVM = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colDVR = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colTest = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.pnlAccounts.SuspendLayout()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tsAccounts.SuspendLayout()
        Me.tc.SuspendLayout()
        Me.tpAccounts.SuspendLayout()
        Me.tpAdvanced.SuspendLayout()
        Me.grpProxy.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblCert
        '
        Me.lblCert.AutoSize = True
        Me.lblCert.Location = New System.Drawing.Point(17, 63)
        Me.lblCert.Name = "lblCert"
        Me.lblCert.Size = New System.Drawing.Size(115, 13)
        Me.lblCert.TabIndex = 1
        Me.lblCert.Text = "Přihlášení certifikátem:"
        '
        'cboCertType
        '
        Me.cboCertType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCertType.FormattingEnabled = True
        Me.cboCertType.Items.AddRange(New Object() {"Nepoužívat", "Osobní certifikát", "Systémový certifikát"})
        Me.cboCertType.Location = New System.Drawing.Point(138, 60)
        Me.cboCertType.Name = "cboCertType"
        Me.cboCertType.Size = New System.Drawing.Size(134, 21)
        Me.cboCertType.TabIndex = 2
        '
        'txtCertDesc
        '
        Me.txtCertDesc.Location = New System.Drawing.Point(107, 87)
        Me.txtCertDesc.Name = "txtCertDesc"
        Me.txtCertDesc.ReadOnly = True
        Me.txtCertDesc.Size = New System.Drawing.Size(354, 21)
        Me.txtCertDesc.TabIndex = 3
        '
        'btnCertSelect
        '
        Me.btnCertSelect.Location = New System.Drawing.Point(467, 85)
        Me.btnCertSelect.Name = "btnCertSelect"
        Me.btnCertSelect.Size = New System.Drawing.Size(75, 23)
        Me.btnCertSelect.TabIndex = 4
        Me.btnCertSelect.Text = "Vybrat"
        Me.btnCertSelect.UseVisualStyleBackColor = True
        '
        'lblISAccess
        '
        Me.lblISAccess.AutoSize = True
        Me.lblISAccess.Location = New System.Drawing.Point(17, 130)
        Me.lblISAccess.Name = "lblISAccess"
        Me.lblISAccess.Size = New System.Drawing.Size(65, 13)
        Me.lblISAccess.TabIndex = 5
        Me.lblISAccess.Text = "Přístup k IS:"
        '
        'txtISDbPrefix
        '
        Me.txtISDbPrefix.Location = New System.Drawing.Point(107, 127)
        Me.txtISDbPrefix.MaxLength = 128
        Me.txtISDbPrefix.Name = "txtISDbPrefix"
        Me.txtISDbPrefix.Size = New System.Drawing.Size(218, 21)
        Me.txtISDbPrefix.TabIndex = 7
        '
        'pnlAccounts
        '
        Me.pnlAccounts.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlAccounts.Controls.Add(Me.dgv)
        Me.pnlAccounts.Controls.Add(Me.tsAccounts)
        Me.pnlAccounts.Location = New System.Drawing.Point(6, 6)
        Me.pnlAccounts.Name = "pnlAccounts"
        Me.pnlAccounts.Size = New System.Drawing.Size(607, 372)
        Me.pnlAccounts.TabIndex = 8
        '
        'dgv
        '
        Me.dgv.AllowUserToAddRows = False
        Me.dgv.AllowUserToDeleteRows = False
        Me.dgv.AllowUserToResizeRows = False
        Me.dgv.BackgroundColor = System.Drawing.Color.White
        Me.dgv.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colName, Me.colId, Me.colUserName, Me.colDisabled, Me.colIsOVM, Me.colDVR, Me.colTest})
        Me.dgv.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgv.GridColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.dgv.Location = New System.Drawing.Point(0, 25)
        Me.dgv.MultiSelect = False
        Me.dgv.Name = "dgv"
        Me.dgv.RowHeadersVisible = False
        Me.dgv.RowTemplate.ReadOnly = True
        Me.dgv.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv.Size = New System.Drawing.Size(607, 347)
        Me.dgv.TabIndex = 1
        '
        'tsAccounts
        '
        Me.tsAccounts.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsAccounts.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbAdd, Me.tsbEdit, Me.tsbDelete, Me.tsbSep1, Me.tsbExport, Me.tsbImport})
        Me.tsAccounts.Location = New System.Drawing.Point(0, 0)
        Me.tsAccounts.Name = "tsAccounts"
        Me.tsAccounts.Size = New System.Drawing.Size(607, 25)
        Me.tsAccounts.TabIndex = 0
        Me.tsAccounts.Text = "ToolStrip1"
        '
        'tsbAdd
        '
        Me.tsbAdd.Image = My.Resources.Resources.IMGS_ADD
        Me.tsbAdd.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbAdd.Name = "tsbAdd"
        Me.tsbAdd.Size = New System.Drawing.Size(58, 22)
        Me.tsbAdd.Text = "Přidat"
        '
        'tsbEdit
        '
        Me.tsbEdit.Image = My.Resources.Resources.IMGS_EDIT
        Me.tsbEdit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbEdit.Name = "tsbEdit"
        Me.tsbEdit.Size = New System.Drawing.Size(65, 22)
        Me.tsbEdit.Text = "Změnit"
        '
        'tsbDelete
        '
        Me.tsbDelete.Image = My.Resources.Resources.IMGS_DELETE
        Me.tsbDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbDelete.Name = "tsbDelete"
        Me.tsbDelete.Size = New System.Drawing.Size(76, 22)
        Me.tsbDelete.Text = "Odstranit"
        '
        'tsbSep1
        '
        Me.tsbSep1.Name = "tsbSep1"
        Me.tsbSep1.Size = New System.Drawing.Size(6, 25)
        '
        'tsbExport
        '
        Me.tsbExport.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbExport.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbExport.Name = "tsbExport"
        Me.tsbExport.Size = New System.Drawing.Size(94, 22)
        Me.tsbExport.Text = "Exportovat účty"
        '
        'tsbImport
        '
        Me.tsbImport.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbImport.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbImport.Name = "tsbImport"
        Me.tsbImport.Size = New System.Drawing.Size(96, 22)
        Me.tsbImport.Text = "Importovat účty"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(564, 428)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "Storno"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(483, 428)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 10
        Me.btnOK.Text = "Uložit"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'tc
        '
        Me.tc.Controls.Add(Me.tpAccounts)
        Me.tc.Controls.Add(Me.tpAdvanced)
        Me.tc.Location = New System.Drawing.Point(12, 12)
        Me.tc.Name = "tc"
        Me.tc.SelectedIndex = 0
        Me.tc.Size = New System.Drawing.Size(627, 410)
        Me.tc.TabIndex = 11
        '
        'tpAccounts
        '
        Me.tpAccounts.Controls.Add(Me.pnlAccounts)
        Me.tpAccounts.Location = New System.Drawing.Point(4, 22)
        Me.tpAccounts.Name = "tpAccounts"
        Me.tpAccounts.Padding = New System.Windows.Forms.Padding(3)
        Me.tpAccounts.Size = New System.Drawing.Size(619, 384)
        Me.tpAccounts.TabIndex = 0
        Me.tpAccounts.Text = "Uživatelské účty"
        Me.tpAccounts.UseVisualStyleBackColor = True
        '
        'tpAdvanced
        '
        Me.tpAdvanced.Controls.Add(Me.chckUseProxy)
        Me.tpAdvanced.Controls.Add(Me.grpProxy)
        Me.tpAdvanced.Controls.Add(Me.txtWS)
        Me.tpAdvanced.Controls.Add(Me.lblWS)
        Me.tpAdvanced.Controls.Add(Me.lblCert)
        Me.tpAdvanced.Controls.Add(Me.cboCertType)
        Me.tpAdvanced.Controls.Add(Me.txtCertDesc)
        Me.tpAdvanced.Controls.Add(Me.btnCertSelect)
        Me.tpAdvanced.Controls.Add(Me.txtISDbPrefix)
        Me.tpAdvanced.Controls.Add(Me.lblISAccess)
        Me.tpAdvanced.Location = New System.Drawing.Point(4, 22)
        Me.tpAdvanced.Name = "tpAdvanced"
        Me.tpAdvanced.Padding = New System.Windows.Forms.Padding(3)
        Me.tpAdvanced.Size = New System.Drawing.Size(619, 384)
        Me.tpAdvanced.TabIndex = 1
        Me.tpAdvanced.Text = "Rozšířené"
        Me.tpAdvanced.UseVisualStyleBackColor = True
        '
        'chckUseProxy
        '
        Me.chckUseProxy.AutoSize = True
        Me.chckUseProxy.Location = New System.Drawing.Point(33, 177)
        Me.chckUseProxy.Name = "chckUseProxy"
        Me.chckUseProxy.Size = New System.Drawing.Size(180, 17)
        Me.chckUseProxy.TabIndex = 16
        Me.chckUseProxy.Text = "Použít přístup přes proxy server"
        Me.chckUseProxy.UseVisualStyleBackColor = True
        '
        'grpProxy
        '
        Me.grpProxy.Controls.Add(Me.txtProxyServer)
        Me.grpProxy.Controls.Add(Me.txtProxyPwd)
        Me.grpProxy.Controls.Add(Me.lblProxyServer)
        Me.grpProxy.Controls.Add(Me.txtProxyUser)
        Me.grpProxy.Controls.Add(Me.lblProxyUser)
        Me.grpProxy.Controls.Add(Me.lblProxyPwd)
        Me.grpProxy.Enabled = False
        Me.grpProxy.Location = New System.Drawing.Point(20, 177)
        Me.grpProxy.Name = "grpProxy"
        Me.grpProxy.Size = New System.Drawing.Size(577, 118)
        Me.grpProxy.TabIndex = 16
        Me.grpProxy.TabStop = False
        '
        'txtProxyServer
        '
        Me.txtProxyServer.Location = New System.Drawing.Point(104, 20)
        Me.txtProxyServer.MaxLength = 100
        Me.txtProxyServer.Name = "txtProxyServer"
        Me.txtProxyServer.Size = New System.Drawing.Size(218, 21)
        Me.txtProxyServer.TabIndex = 13
        '
        'txtProxyPwd
        '
        Me.txtProxyPwd.Location = New System.Drawing.Point(104, 83)
        Me.txtProxyPwd.MaxLength = 100
        Me.txtProxyPwd.Name = "txtProxyPwd"
        Me.txtProxyPwd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtProxyPwd.Size = New System.Drawing.Size(218, 21)
        Me.txtProxyPwd.TabIndex = 15
        '
        'lblProxyServer
        '
        Me.lblProxyServer.AutoSize = True
        Me.lblProxyServer.Location = New System.Drawing.Point(14, 23)
        Me.lblProxyServer.Name = "lblProxyServer"
        Me.lblProxyServer.Size = New System.Drawing.Size(43, 13)
        Me.lblProxyServer.TabIndex = 10
        Me.lblProxyServer.Text = "Server:"
        '
        'txtProxyUser
        '
        Me.txtProxyUser.Location = New System.Drawing.Point(104, 56)
        Me.txtProxyUser.MaxLength = 100
        Me.txtProxyUser.Name = "txtProxyUser"
        Me.txtProxyUser.Size = New System.Drawing.Size(218, 21)
        Me.txtProxyUser.TabIndex = 14
        '
        'lblProxyUser
        '
        Me.lblProxyUser.AutoSize = True
        Me.lblProxyUser.Location = New System.Drawing.Point(14, 59)
        Me.lblProxyUser.Name = "lblProxyUser"
        Me.lblProxyUser.Size = New System.Drawing.Size(49, 13)
        Me.lblProxyUser.TabIndex = 11
        Me.lblProxyUser.Text = "Uživatel:"
        '
        'lblProxyPwd
        '
        Me.lblProxyPwd.AutoSize = True
        Me.lblProxyPwd.Location = New System.Drawing.Point(14, 86)
        Me.lblProxyPwd.Name = "lblProxyPwd"
        Me.lblProxyPwd.Size = New System.Drawing.Size(37, 13)
        Me.lblProxyPwd.TabIndex = 12
        Me.lblProxyPwd.Text = "Heslo:"
        '
        'txtWS
        '
        Me.txtWS.Location = New System.Drawing.Point(107, 18)
        Me.txtWS.MaxLength = 150
        Me.txtWS.Name = "txtWS"
        Me.txtWS.Size = New System.Drawing.Size(435, 21)
        Me.txtWS.TabIndex = 9
        '
        'lblWS
        '
        Me.lblWS.AutoSize = True
        Me.lblWS.Location = New System.Drawing.Point(17, 21)
        Me.lblWS.Name = "lblWS"
        Me.lblWS.Size = New System.Drawing.Size(84, 13)
        Me.lblWS.TabIndex = 8
        Me.lblWS.Text = "Webová služba:"
        '
        'colName
        '
        Me.colName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colName.DataPropertyName = "Owner"
        Me.colName.HeaderText = "Jméno"
        Me.colName.Name = "colName"
        '
        'colId
        '
        Me.colId.DataPropertyName = "DataBoxId"
        Me.colId.HeaderText = "Id"
        Me.colId.Name = "colId"
        '
        'colUserName
        '
        Me.colUserName.DataPropertyName = "UserName"
        Me.colUserName.HeaderText = "Uživ. jméno"
        Me.colUserName.Name = "colUserName"
        Me.colUserName.Width = 140
        '
        'colDisabled
        '
        Me.colDisabled.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.colDisabled.DataPropertyName = "Disabled"
        Me.colDisabled.HeaderText = "Zakázán"
        Me.colDisabled.Name = "colDisabled"
        Me.colDisabled.Width = 55
        '
        'colIsOVM
        '
        Me.colIsOVM.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.colIsOVM.DataPropertyName = "IsOVM"
        Me.colIsOVM.HeaderText = "OVM"
        Me.colIsOVM.Name = "colIsOVM"
        Me.colIsOVM.Width = 55
        '
        'colDVR
        '
        Me.colDVR.DataPropertyName = "DoVlastnichRukou"
        Me.colDVR.HeaderText = "DVR"
        Me.colDVR.Name = "colDVR"
        Me.colDVR.Width = 55
        '
        'colTest
        '
        Me.colTest.DataPropertyName = "TestDS"
        Me.colTest.HeaderText = "Test"
        Me.colTest.Name = "colTest"
        Me.colTest.ReadOnly = True
        Me.colTest.Width = 55
        '
        'frmSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(651, 463)
        Me.Controls.Add(Me.tc)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSettings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Nastavení"
        Me.pnlAccounts.ResumeLayout(False)
        Me.pnlAccounts.PerformLayout()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tsAccounts.ResumeLayout(False)
        Me.tsAccounts.PerformLayout()
        Me.tc.ResumeLayout(False)
        Me.tpAccounts.ResumeLayout(False)
        Me.tpAdvanced.ResumeLayout(False)
        Me.tpAdvanced.PerformLayout()
        Me.grpProxy.ResumeLayout(False)
        Me.grpProxy.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblCert As System.Windows.Forms.Label
    Friend WithEvents cboCertType As System.Windows.Forms.ComboBox
    Friend WithEvents txtCertDesc As System.Windows.Forms.TextBox
    Friend WithEvents btnCertSelect As System.Windows.Forms.Button
    Friend WithEvents lblISAccess As System.Windows.Forms.Label
    Friend WithEvents txtISDbPrefix As System.Windows.Forms.TextBox
    Friend WithEvents pnlAccounts As System.Windows.Forms.Panel
    Friend WithEvents tsAccounts As System.Windows.Forms.ToolStrip
    Friend WithEvents dgv As System.Windows.Forms.DataGridView
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents tsbAdd As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbExport As System.Windows.Forms.ToolStripButton
    Friend WithEvents tc As System.Windows.Forms.TabControl
    Friend WithEvents tpAccounts As System.Windows.Forms.TabPage
    Friend WithEvents tpAdvanced As System.Windows.Forms.TabPage
    Friend WithEvents tsbEdit As System.Windows.Forms.ToolStripButton
    Friend WithEvents txtWS As System.Windows.Forms.TextBox
    Friend WithEvents lblWS As System.Windows.Forms.Label
    Friend WithEvents grpProxy As System.Windows.Forms.GroupBox
    Friend WithEvents chckUseProxy As System.Windows.Forms.CheckBox
    Friend WithEvents txtProxyServer As System.Windows.Forms.TextBox
    Friend WithEvents txtProxyPwd As System.Windows.Forms.TextBox
    Friend WithEvents lblProxyServer As System.Windows.Forms.Label
    Friend WithEvents txtProxyUser As System.Windows.Forms.TextBox
    Friend WithEvents lblProxyUser As System.Windows.Forms.Label
    Friend WithEvents lblProxyPwd As System.Windows.Forms.Label
    Friend WithEvents tsbImport As System.Windows.Forms.ToolStripButton
    Friend WithEvents colName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colId As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colUserName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDisabled As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colIsOVM As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colDVR As DataGridViewCheckBoxColumn
    Friend WithEvents colTest As DataGridViewCheckBoxColumn
End Class
