<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOutgoingMessages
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOutgoingMessages))
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.chckOverwriteArchive = New System.Windows.Forms.CheckBox()
        Me.btnDownload = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.chckSelection = New System.Windows.Forms.CheckBox()
        Me.dgv = New System.Windows.Forms.DataGridView()
        Me.colId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDelivery = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAcceptance = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRecipient = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDownloaded = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colArchive = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colDownload = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.pnlCondition = New System.Windows.Forms.Panel()
        Me.pnlHdr = New System.Windows.Forms.Panel()
        Me.pctHdr = New System.Windows.Forms.PictureBox()
        Me.lblHdrInfo2 = New System.Windows.Forms.Label()
        Me.lblHdrInfo = New System.Windows.Forms.Label()
        Me.pnlHdrStrip = New System.Windows.Forms.Panel()
        Me.lblEmptyResult = New System.Windows.Forms.Label()
        Me.cboDatabox = New System.Windows.Forms.ComboBox()
        Me.lblDatabox = New System.Windows.Forms.Label()
        Me.chckOnlyAccepted = New System.Windows.Forms.CheckBox()
        Me.chckOnlyNotDownloaded = New System.Windows.Forms.CheckBox()
        Me.lblSearch = New System.Windows.Forms.Label()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.dtToDate = New System.Windows.Forms.DateTimePicker()
        Me.lblTo = New System.Windows.Forms.Label()
        Me.dtFromDate = New System.Windows.Forms.DateTimePicker()
        Me.lblFrom = New System.Windows.Forms.Label()
        Me.CheckBoxStazeno = New System.Windows.Forms.CheckBox()
        Me.BindingSourceZpravy = New System.Windows.Forms.BindingSource(Me.components)
        Me.pnlBottom.SuspendLayout()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlCondition.SuspendLayout()
        Me.pnlHdr.SuspendLayout()
        CType(Me.pctHdr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSourceZpravy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        'pnlBottom
        Me.pnlBottom.Controls.Add(Me.chckOverwriteArchive)
        Me.pnlBottom.Controls.Add(Me.btnDownload)
        Me.pnlBottom.Controls.Add(Me.btnClose)
        Me.pnlBottom.Controls.Add(Me.chckSelection)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 410)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(889, 64)
        Me.pnlBottom.TabIndex = 3
        'chckOverwriteArchive
        Me.chckOverwriteArchive.AutoSize = True
        Me.chckOverwriteArchive.Location = New System.Drawing.Point(7, 6)
        Me.chckOverwriteArchive.Name = "chckOverwriteArchive"
        Me.chckOverwriteArchive.Size = New System.Drawing.Size(125, 17)
        Me.chckOverwriteArchive.TabIndex = 3
        Me.chckOverwriteArchive.Text = "Přepsat archivované"
        Me.chckOverwriteArchive.UseVisualStyleBackColor = True
        'btnDownload
        Me.btnDownload.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDownload.Location = New System.Drawing.Point(721, 28)
        Me.btnDownload.Name = "btnDownload"
        Me.btnDownload.Size = New System.Drawing.Size(75, 23)
        Me.btnDownload.TabIndex = 2
        Me.btnDownload.Text = "Stáhnout"
        Me.btnDownload.UseVisualStyleBackColor = True
        'btnClose
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(802, 28)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 1
        Me.btnClose.Text = "Zavřít"
        Me.btnClose.UseVisualStyleBackColor = True
        'chckSelection
        Me.chckSelection.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chckSelection.AutoSize = True
        Me.chckSelection.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chckSelection.Location = New System.Drawing.Point(766, 6)
        Me.chckSelection.Name = "chckSelection"
        Me.chckSelection.Size = New System.Drawing.Size(120, 17)
        Me.chckSelection.TabIndex = 0
        Me.chckSelection.Text = "vybrat/odebrat vše"
        Me.chckSelection.UseVisualStyleBackColor = True
        'dgv
        Me.dgv.AllowUserToAddRows = False
        Me.dgv.AllowUserToDeleteRows = False
        Me.dgv.AutoGenerateColumns = False
        Me.dgv.BackgroundColor = System.Drawing.Color.White
        Me.dgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colId, Me.colDelivery, Me.colStatus, Me.colAcceptance, Me.colRecipient, Me.colDownloaded, Me.colArchive, Me.colDownload})
        Me.dgv.DataSource = Me.BindingSourceZpravy
        Me.dgv.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv.Location = New System.Drawing.Point(0, 152)
        Me.dgv.MultiSelect = False
        Me.dgv.Name = "dgv"
        Me.dgv.RowHeadersVisible = False
        Me.dgv.Size = New System.Drawing.Size(889, 258)
        Me.dgv.TabIndex = 4
        'colId
        Me.colId.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colId.DataPropertyName = "MsgId"
        Me.colId.HeaderText = "ID"
        Me.colId.Name = "colId"
        Me.colId.ReadOnly = True
        Me.colId.Width = 43
        'colDelivery
        Me.colDelivery.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colDelivery.DataPropertyName = "DeliveryTime"
        Me.colDelivery.HeaderText = "Datum dodání"
        Me.colDelivery.Name = "colDelivery"
        Me.colDelivery.ReadOnly = True
        Me.colDelivery.Width = 90
        'colStatus
        Me.colStatus.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colStatus.DataPropertyName = "StatusDesc"
        Me.colStatus.HeaderText = "Stav zprávy"
        Me.colStatus.Name = "colStatus"
        Me.colStatus.ReadOnly = True
        Me.colStatus.Width = 83
        'colAcceptance
        Me.colAcceptance.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colAcceptance.DataPropertyName = "AcceptanceTime"
        Me.colAcceptance.HeaderText = "Datum doručení"
        Me.colAcceptance.Name = "colAcceptance"
        Me.colAcceptance.ReadOnly = True
        Me.colAcceptance.Width = 98
        'colRecipient
        Me.colRecipient.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colRecipient.DataPropertyName = "ISKlientZaraditJako"
        Me.colRecipient.HeaderText = "Adresát"
        Me.colRecipient.Name = "colRecipient"
        Me.colRecipient.ReadOnly = True
        'colDownloaded
        Me.colDownloaded.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.colDownloaded.DataPropertyName = "HasZfo"
        Me.colDownloaded.HeaderText = "Již staženo"
        Me.colDownloaded.Name = "colDownloaded"
        Me.colDownloaded.ReadOnly = True
        Me.colDownloaded.Width = 59
        'colArchive
        Me.colArchive.DataPropertyName = "Archived"
        Me.colArchive.HeaderText = "Archivováno"
        Me.colArchive.Name = "colArchive"
        Me.colArchive.ReadOnly = True
        Me.colArchive.Width = 70
        'colDownload
        Me.colDownload.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.colDownload.DataPropertyName = "ChckDownload"
        Me.colDownload.HeaderText = "Stáhnout"
        Me.colDownload.Name = "colDownload"
        Me.colDownload.Width = 57
        'pnlCondition
        Me.pnlCondition.Controls.Add(Me.pnlHdr)
        Me.pnlCondition.Controls.Add(Me.lblEmptyResult)
        Me.pnlCondition.Controls.Add(Me.cboDatabox)
        Me.pnlCondition.Controls.Add(Me.lblDatabox)
        Me.pnlCondition.Controls.Add(Me.chckOnlyAccepted)
        Me.pnlCondition.Controls.Add(Me.CheckBoxStazeno)
        Me.pnlCondition.Controls.Add(Me.chckOnlyNotDownloaded)
        Me.pnlCondition.Controls.Add(Me.lblSearch)
        Me.pnlCondition.Controls.Add(Me.btnSearch)
        Me.pnlCondition.Controls.Add(Me.dtToDate)
        Me.pnlCondition.Controls.Add(Me.lblTo)
        Me.pnlCondition.Controls.Add(Me.dtFromDate)
        Me.pnlCondition.Controls.Add(Me.lblFrom)
        Me.pnlCondition.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlCondition.Location = New System.Drawing.Point(0, 0)
        Me.pnlCondition.Name = "pnlCondition"
        Me.pnlCondition.Size = New System.Drawing.Size(889, 152)
        Me.pnlCondition.TabIndex = 13
        'pnlHdr
        Me.pnlHdr.BackColor = System.Drawing.Color.White
        Me.pnlHdr.Controls.Add(Me.pctHdr)
        Me.pnlHdr.Controls.Add(Me.lblHdrInfo2)
        Me.pnlHdr.Controls.Add(Me.lblHdrInfo)
        Me.pnlHdr.Controls.Add(Me.pnlHdrStrip)
        Me.pnlHdr.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHdr.Location = New System.Drawing.Point(0, 0)
        Me.pnlHdr.Name = "pnlHdr"
        Me.pnlHdr.Size = New System.Drawing.Size(889, 75)
        Me.pnlHdr.TabIndex = 11
        'pctHdr
        Me.pctHdr.BackgroundImage = My.Resources.Resources.DS3_48
        Me.pctHdr.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pctHdr.Location = New System.Drawing.Point(7, 11)
        Me.pctHdr.Name = "pctHdr"
        Me.pctHdr.Size = New System.Drawing.Size(50, 38)
        Me.pctHdr.TabIndex = 2
        Me.pctHdr.TabStop = False
        'lblHdrInfo2
        Me.lblHdrInfo2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblHdrInfo2.Location = New System.Drawing.Point(79, 27)
        Me.lblHdrInfo2.Name = "lblHdrInfo2"
        Me.lblHdrInfo2.Size = New System.Drawing.Size(717, 44)
        Me.lblHdrInfo2.TabIndex = 1
        Me.lblHdrInfo2.Text = resources.GetString("lblHdrInfo2.Text")
        'lblHdrInfo
        Me.lblHdrInfo.AutoSize = True
        Me.lblHdrInfo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblHdrInfo.ForeColor = System.Drawing.Color.Navy
        Me.lblHdrInfo.Location = New System.Drawing.Point(66, 9)
        Me.lblHdrInfo.Name = "lblHdrInfo"
        Me.lblHdrInfo.Size = New System.Drawing.Size(253, 14)
        Me.lblHdrInfo.TabIndex = 1
        Me.lblHdrInfo.Text = "Stažení ZFO souborů pro odchozí zprávy"
        'pnlHdrStrip
        Me.pnlHdrStrip.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(223, Byte), Integer), CType(CType(179, Byte), Integer))
        Me.pnlHdrStrip.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlHdrStrip.Location = New System.Drawing.Point(0, 72)
        Me.pnlHdrStrip.Name = "pnlHdrStrip"
        Me.pnlHdrStrip.Size = New System.Drawing.Size(889, 3)
        Me.pnlHdrStrip.TabIndex = 0
        'lblEmptyResult
        Me.lblEmptyResult.AutoSize = True
        Me.lblEmptyResult.ForeColor = System.Drawing.Color.Red
        Me.lblEmptyResult.Location = New System.Drawing.Point(455, 128)
        Me.lblEmptyResult.Name = "lblEmptyResult"
        Me.lblEmptyResult.Size = New System.Drawing.Size(0, 13)
        Me.lblEmptyResult.TabIndex = 10
        'cboDatabox
        Me.cboDatabox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDatabox.FormattingEnabled = True
        Me.cboDatabox.Location = New System.Drawing.Point(91, 98)
        Me.cboDatabox.Name = "cboDatabox"
        Me.cboDatabox.Size = New System.Drawing.Size(121, 21)
        Me.cboDatabox.TabIndex = 9
        'lblDatabox
        Me.lblDatabox.AutoSize = True
        Me.lblDatabox.Location = New System.Drawing.Point(12, 101)
        Me.lblDatabox.Name = "lblDatabox"
        Me.lblDatabox.Size = New System.Drawing.Size(75, 13)
        Me.lblDatabox.TabIndex = 8
        Me.lblDatabox.Text = "Dat.schránka:"
        'chckOnlyAccepted
        Me.chckOnlyAccepted.AutoSize = True
        Me.chckOnlyAccepted.Location = New System.Drawing.Point(319, 100)
        Me.chckOnlyAccepted.Name = "chckOnlyAccepted"
        Me.chckOnlyAccepted.Size = New System.Drawing.Size(91, 17)
        Me.chckOnlyAccepted.TabIndex = 7
        Me.chckOnlyAccepted.Text = "Jen doručené"
        Me.chckOnlyAccepted.UseVisualStyleBackColor = True
        'chckOnlyNotDownloaded
        Me.chckOnlyNotDownloaded.AutoSize = True
        Me.chckOnlyNotDownloaded.Location = New System.Drawing.Point(218, 100)
        Me.chckOnlyNotDownloaded.Name = "chckOnlyNotDownloaded"
        Me.chckOnlyNotDownloaded.Size = New System.Drawing.Size(96, 17)
        Me.chckOnlyNotDownloaded.TabIndex = 6
        Me.chckOnlyNotDownloaded.Text = "Jen nestažené"
        Me.chckOnlyNotDownloaded.UseVisualStyleBackColor = True
        'lblSearch
        Me.lblSearch.AutoSize = True
        Me.lblSearch.Location = New System.Drawing.Point(12, 81)
        Me.lblSearch.Name = "lblSearch"
        Me.lblSearch.Size = New System.Drawing.Size(305, 13)
        Me.lblSearch.TabIndex = 5
        Me.lblSearch.Text = "Dohledání zpráv dle data dodání do schránky (datum odeslání)"
        'btnSearch
        Me.btnSearch.Location = New System.Drawing.Point(354, 123)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(95, 23)
        Me.btnSearch.TabIndex = 4
        Me.btnSearch.Text = "Dohledat zprávy"
        Me.btnSearch.UseVisualStyleBackColor = True
        'dtToDate
        Me.dtToDate.Location = New System.Drawing.Point(211, 124)
        Me.dtToDate.Name = "dtToDate"
        Me.dtToDate.Size = New System.Drawing.Size(137, 21)
        Me.dtToDate.TabIndex = 3
        'lblTo
        Me.lblTo.AutoSize = True
        Me.lblTo.Location = New System.Drawing.Point(183, 127)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(24, 13)
        Me.lblTo.TabIndex = 2
        Me.lblTo.Text = "Do:"
        'dtFromDate
        Me.dtFromDate.Location = New System.Drawing.Point(40, 124)
        Me.dtFromDate.Name = "dtFromDate"
        Me.dtFromDate.Size = New System.Drawing.Size(137, 21)
        Me.dtFromDate.TabIndex = 1
        'lblFrom
        Me.lblFrom.AutoSize = True
        Me.lblFrom.Location = New System.Drawing.Point(12, 127)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(25, 13)
        Me.lblFrom.TabIndex = 0
        Me.lblFrom.Text = "Od:"
        'CheckBoxStazeno
        Me.CheckBoxStazeno.AutoSize = True
        Me.CheckBoxStazeno.Location = New System.Drawing.Point(690, 135)
        Me.CheckBoxStazeno.Name = "CheckBoxStazeno"
        Me.CheckBoxStazeno.Size = New System.Drawing.Size(65, 17)
        Me.CheckBoxStazeno.TabIndex = 6
        Me.CheckBoxStazeno.Text = "Staženo"
        Me.CheckBoxStazeno.ThreeState = True
        Me.CheckBoxStazeno.UseVisualStyleBackColor = True
        'frmOutgoingMessages
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(889, 474)
        Me.Controls.Add(Me.dgv)
        Me.Controls.Add(Me.pnlCondition)
        Me.Controls.Add(Me.pnlBottom)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "frmOutgoingMessages"
        Me.Text = "frmOutgoingMessages"
        Me.pnlBottom.ResumeLayout(False)
        Me.pnlBottom.PerformLayout()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlCondition.ResumeLayout(False)
        Me.pnlCondition.PerformLayout()
        Me.pnlHdr.ResumeLayout(False)
        Me.pnlHdr.PerformLayout()
        CType(Me.pctHdr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSourceZpravy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents pnlBottom As Panel
    Private WithEvents chckOverwriteArchive As CheckBox
    Private WithEvents btnDownload As Button
    Private WithEvents btnClose As Button
    Private WithEvents chckSelection As CheckBox
    Private WithEvents dgv As DataGridView
    Private WithEvents pnlCondition As Panel
    Private WithEvents pnlHdr As Panel
    Private WithEvents pctHdr As PictureBox
    Private WithEvents lblHdrInfo2 As Label
    Private WithEvents lblHdrInfo As Label
    Private WithEvents pnlHdrStrip As Panel
    Private WithEvents lblEmptyResult As Label
    Private WithEvents cboDatabox As ComboBox
    Private WithEvents lblDatabox As Label
    Private WithEvents chckOnlyAccepted As CheckBox
    Private WithEvents chckOnlyNotDownloaded As CheckBox
    Private WithEvents lblSearch As Label
    Private WithEvents btnSearch As Button
    Private WithEvents dtToDate As DateTimePicker
    Private WithEvents lblTo As Label
    Private WithEvents dtFromDate As DateTimePicker
    Private WithEvents lblFrom As Label
    Friend WithEvents colId As DataGridViewTextBoxColumn
    Friend WithEvents colDelivery As DataGridViewTextBoxColumn
    Friend WithEvents colStatus As DataGridViewTextBoxColumn
    Friend WithEvents colAcceptance As DataGridViewTextBoxColumn
    Friend WithEvents colRecipient As DataGridViewTextBoxColumn
    Friend WithEvents colDownloaded As DataGridViewCheckBoxColumn
    Friend WithEvents colArchive As DataGridViewCheckBoxColumn
    Friend WithEvents colDownload As DataGridViewCheckBoxColumn
    Private WithEvents CheckBoxStazeno As CheckBox
    Friend WithEvents BindingSourceZpravy As BindingSource
End Class
