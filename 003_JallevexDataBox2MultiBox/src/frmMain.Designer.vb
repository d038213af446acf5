<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.btnSetup = New System.Windows.Forms.Button()
        Me.downloadOutgoingMessagesGroupBox = New System.Windows.Forms.GroupBox()
        Me.btnDownloadOutgoingMessages = New System.Windows.Forms.Button()
        Me.btnDownloadOutgoingZfo = New System.Windows.Forms.Button()
        Me.separateGroupBox = New System.Windows.Forms.GroupBox()
        Me.commercialMessagesButton = New System.Windows.Forms.Button()
        Me.sendButton = New System.Windows.Forms.Button()
        Me.allButton = New System.Windows.Forms.Button()
        Me.btnReceiveIncomingMessages = New System.Windows.Forms.Button()
        Me.btnDeliveryInfo = New System.Windows.Forms.Button()
        Me.btnDeliveryInfoChanges = New System.Windows.Forms.Button()
        Me.deliveryInfoGroupBox = New System.Windows.Forms.GroupBox()
        Me.btnDeliveryInfoIncoming = New System.Windows.Forms.Button()
        Me.btnCheckIDDatabox = New System.Windows.Forms.Button()
        Me.extendedFunctionsGroupBox = New System.Windows.Forms.GroupBox()
        Me.btnZFO = New System.Windows.Forms.Button()
        Me.ButtonVODZ = New System.Windows.Forms.Button()
        Me.btnDownloadIncomingMsgToViewer = New System.Windows.Forms.Button()
        Me.lblVerzeCaption = New System.Windows.Forms.Label()
        Me.lblVerzeCislo = New System.Windows.Forms.Label()
        Me.filterGroupBox = New System.Windows.Forms.GroupBox()
        Me.lblOdData = New System.Windows.Forms.Label()
        Me.DateTimePickerOdData = New System.Windows.Forms.DateTimePicker()
        Me.downloadOutgoingMessagesGroupBox.SuspendLayout()
        Me.separateGroupBox.SuspendLayout()
        Me.deliveryInfoGroupBox.SuspendLayout()
        Me.extendedFunctionsGroupBox.SuspendLayout()
        Me.filterGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnSetup
        '
        Me.btnSetup.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSetup.Location = New System.Drawing.Point(303, 466)
        Me.btnSetup.Name = "btnSetup"
        Me.btnSetup.Size = New System.Drawing.Size(111, 23)
        Me.btnSetup.TabIndex = 0
        Me.btnSetup.Text = "Nastavení"
        Me.btnSetup.UseVisualStyleBackColor = True
        '
        'downloadOutgoingMessagesGroupBox
        '
        Me.downloadOutgoingMessagesGroupBox.Controls.Add(Me.btnDownloadOutgoingMessages)
        Me.downloadOutgoingMessagesGroupBox.Controls.Add(Me.btnDownloadOutgoingZfo)
        Me.downloadOutgoingMessagesGroupBox.Location = New System.Drawing.Point(12, 206)
        Me.downloadOutgoingMessagesGroupBox.Name = "downloadOutgoingMessagesGroupBox"
        Me.downloadOutgoingMessagesGroupBox.Size = New System.Drawing.Size(402, 49)
        Me.downloadOutgoingMessagesGroupBox.TabIndex = 3
        Me.downloadOutgoingMessagesGroupBox.TabStop = False
        Me.downloadOutgoingMessagesGroupBox.Text = "Stahování odchozích zpráv"
        '
        'btnDownloadOutgoingMessages
        '
        Me.btnDownloadOutgoingMessages.Location = New System.Drawing.Point(6, 18)
        Me.btnDownloadOutgoingMessages.Name = "btnDownloadOutgoingMessages"
        Me.btnDownloadOutgoingMessages.Size = New System.Drawing.Size(126, 23)
        Me.btnDownloadOutgoingMessages.TabIndex = 0
        Me.btnDownloadOutgoingMessages.Text = "Odchozí  zprávy"
        Me.btnDownloadOutgoingMessages.UseVisualStyleBackColor = True
        '
        'btnDownloadOutgoingZfo
        '
        Me.btnDownloadOutgoingZfo.Location = New System.Drawing.Point(139, 18)
        Me.btnDownloadOutgoingZfo.Name = "btnDownloadOutgoingZfo"
        Me.btnDownloadOutgoingZfo.Size = New System.Drawing.Size(125, 23)
        Me.btnDownloadOutgoingZfo.TabIndex = 1
        Me.btnDownloadOutgoingZfo.Text = "Odchozí  ZFO"
        Me.btnDownloadOutgoingZfo.UseVisualStyleBackColor = True
        '
        'separateGroupBox
        '
        Me.separateGroupBox.Controls.Add(Me.commercialMessagesButton)
        Me.separateGroupBox.Controls.Add(Me.sendButton)
        Me.separateGroupBox.Controls.Add(Me.allButton)
        Me.separateGroupBox.Controls.Add(Me.btnReceiveIncomingMessages)
        Me.separateGroupBox.Location = New System.Drawing.Point(12, 12)
        Me.separateGroupBox.Name = "separateGroupBox"
        Me.separateGroupBox.Size = New System.Drawing.Size(402, 73)
        Me.separateGroupBox.TabIndex = 4
        Me.separateGroupBox.TabStop = False
        Me.separateGroupBox.Text = "Jednotlivé operace"
        '
        'commercialMessagesButton
        '
        Me.commercialMessagesButton.Enabled = False
        Me.commercialMessagesButton.Location = New System.Drawing.Point(270, 43)
        Me.commercialMessagesButton.Name = "commercialMessagesButton"
        Me.commercialMessagesButton.Size = New System.Drawing.Size(126, 23)
        Me.commercialMessagesButton.TabIndex = 5
        Me.commercialMessagesButton.Text = "Komerční zprávy"
        Me.commercialMessagesButton.UseVisualStyleBackColor = True
        '
        'sendButton
        '
        Me.sendButton.Location = New System.Drawing.Point(6, 19)
        Me.sendButton.Name = "sendButton"
        Me.sendButton.Size = New System.Drawing.Size(126, 23)
        Me.sendButton.TabIndex = 0
        Me.sendButton.Text = "Odeslání zpráv"
        Me.sendButton.UseVisualStyleBackColor = True
        '
        'allButton
        '
        Me.allButton.Location = New System.Drawing.Point(6, 44)
        Me.allButton.Name = "allButton"
        Me.allButton.Size = New System.Drawing.Size(126, 23)
        Me.allButton.TabIndex = 3
        Me.allButton.Text = "Provést vše"
        Me.allButton.UseVisualStyleBackColor = True
        '
        'btnReceiveIncomingMessages
        '
        Me.btnReceiveIncomingMessages.Location = New System.Drawing.Point(270, 19)
        Me.btnReceiveIncomingMessages.Name = "btnReceiveIncomingMessages"
        Me.btnReceiveIncomingMessages.Size = New System.Drawing.Size(126, 23)
        Me.btnReceiveIncomingMessages.TabIndex = 2
        Me.btnReceiveIncomingMessages.Text = "Stažení zpráv"
        Me.btnReceiveIncomingMessages.UseVisualStyleBackColor = True
        '
        'btnDeliveryInfo
        '
        Me.btnDeliveryInfo.Location = New System.Drawing.Point(6, 20)
        Me.btnDeliveryInfo.Name = "btnDeliveryInfo"
        Me.btnDeliveryInfo.Size = New System.Drawing.Size(257, 23)
        Me.btnDeliveryInfo.TabIndex = 1
        Me.btnDeliveryInfo.Text = "Stažení doručenek odchozí zprávy - celkové"
        Me.btnDeliveryInfo.UseVisualStyleBackColor = True
        '
        'btnDeliveryInfoChanges
        '
        Me.btnDeliveryInfoChanges.Location = New System.Drawing.Point(6, 49)
        Me.btnDeliveryInfoChanges.Name = "btnDeliveryInfoChanges"
        Me.btnDeliveryInfoChanges.Size = New System.Drawing.Size(257, 23)
        Me.btnDeliveryInfoChanges.TabIndex = 5
        Me.btnDeliveryInfoChanges.Text = "Stažení doručenek odchozí zprávy - změny"
        Me.btnDeliveryInfoChanges.UseVisualStyleBackColor = True
        '
        'deliveryInfoGroupBox
        '
        Me.deliveryInfoGroupBox.Controls.Add(Me.btnDeliveryInfoIncoming)
        Me.deliveryInfoGroupBox.Controls.Add(Me.btnDeliveryInfo)
        Me.deliveryInfoGroupBox.Controls.Add(Me.btnDeliveryInfoChanges)
        Me.deliveryInfoGroupBox.Location = New System.Drawing.Point(12, 91)
        Me.deliveryInfoGroupBox.Name = "deliveryInfoGroupBox"
        Me.deliveryInfoGroupBox.Size = New System.Drawing.Size(402, 109)
        Me.deliveryInfoGroupBox.TabIndex = 6
        Me.deliveryInfoGroupBox.TabStop = False
        Me.deliveryInfoGroupBox.Text = "Doručenky"
        '
        'btnDeliveryInfoIncoming
        '
        Me.btnDeliveryInfoIncoming.Location = New System.Drawing.Point(6, 78)
        Me.btnDeliveryInfoIncoming.Name = "btnDeliveryInfoIncoming"
        Me.btnDeliveryInfoIncoming.Size = New System.Drawing.Size(257, 23)
        Me.btnDeliveryInfoIncoming.TabIndex = 1
        Me.btnDeliveryInfoIncoming.Text = "Stažení doručenek příchozí zprávy - celkové"
        Me.btnDeliveryInfoIncoming.UseVisualStyleBackColor = True
        '
        'btnCheckIDDatabox
        '
        Me.btnCheckIDDatabox.Location = New System.Drawing.Point(6, 20)
        Me.btnCheckIDDatabox.Name = "btnCheckIDDatabox"
        Me.btnCheckIDDatabox.Size = New System.Drawing.Size(257, 23)
        Me.btnCheckIDDatabox.TabIndex = 7
        Me.btnCheckIDDatabox.Text = "Dohledání datové schránky"
        Me.btnCheckIDDatabox.UseVisualStyleBackColor = True
        '
        'extendedFunctionsGroupBox
        '
        Me.extendedFunctionsGroupBox.Controls.Add(Me.btnZFO)
        Me.extendedFunctionsGroupBox.Controls.Add(Me.ButtonVODZ)
        Me.extendedFunctionsGroupBox.Controls.Add(Me.btnDownloadIncomingMsgToViewer)
        Me.extendedFunctionsGroupBox.Controls.Add(Me.btnCheckIDDatabox)
        Me.extendedFunctionsGroupBox.Location = New System.Drawing.Point(12, 261)
        Me.extendedFunctionsGroupBox.Name = "extendedFunctionsGroupBox"
        Me.extendedFunctionsGroupBox.Size = New System.Drawing.Size(402, 138)
        Me.extendedFunctionsGroupBox.TabIndex = 8
        Me.extendedFunctionsGroupBox.TabStop = False
        Me.extendedFunctionsGroupBox.Text = "Rozšířené funkce"
        '
        'btnZFO
        '
        Me.btnZFO.Location = New System.Drawing.Point(6, 107)
        Me.btnZFO.Name = "btnZFO"
        Me.btnZFO.Size = New System.Drawing.Size(257, 23)
        Me.btnZFO.TabIndex = 8
        Me.btnZFO.Text = "Stažení ZFO"
        Me.btnZFO.UseVisualStyleBackColor = True
        '
        'ButtonVODZ
        '
        Me.ButtonVODZ.Location = New System.Drawing.Point(6, 78)
        Me.ButtonVODZ.Name = "ButtonVODZ"
        Me.ButtonVODZ.Size = New System.Drawing.Size(257, 23)
        Me.ButtonVODZ.TabIndex = 8
        Me.ButtonVODZ.Text = "Stažení velkoobjemové datové zprávy podle ID"
        Me.ButtonVODZ.UseVisualStyleBackColor = True
        '
        'btnDownloadIncomingMsgToViewer
        '
        Me.btnDownloadIncomingMsgToViewer.Location = New System.Drawing.Point(6, 49)
        Me.btnDownloadIncomingMsgToViewer.Name = "btnDownloadIncomingMsgToViewer"
        Me.btnDownloadIncomingMsgToViewer.Size = New System.Drawing.Size(257, 23)
        Me.btnDownloadIncomingMsgToViewer.TabIndex = 8
        Me.btnDownloadIncomingMsgToViewer.Text = "Stažení datové zprávy podle ID do prohlížeče"
        Me.btnDownloadIncomingMsgToViewer.UseVisualStyleBackColor = True
        '
        'lblVerzeCaption
        '
        Me.lblVerzeCaption.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblVerzeCaption.AutoSize = True
        Me.lblVerzeCaption.Location = New System.Drawing.Point(9, 471)
        Me.lblVerzeCaption.Name = "lblVerzeCaption"
        Me.lblVerzeCaption.Size = New System.Drawing.Size(38, 13)
        Me.lblVerzeCaption.TabIndex = 9
        Me.lblVerzeCaption.Text = "Verze:"
        '
        'lblVerzeCislo
        '
        Me.lblVerzeCislo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblVerzeCislo.AutoSize = True
        Me.lblVerzeCislo.Location = New System.Drawing.Point(53, 471)
        Me.lblVerzeCislo.Name = "lblVerzeCislo"
        Me.lblVerzeCislo.Size = New System.Drawing.Size(19, 13)
        Me.lblVerzeCislo.TabIndex = 10
        Me.lblVerzeCislo.Text = "---"
        '
        'filterGroupBox
        '
        Me.filterGroupBox.Controls.Add(Me.lblOdData)
        Me.filterGroupBox.Controls.Add(Me.DateTimePickerOdData)
        Me.filterGroupBox.Location = New System.Drawing.Point(12, 405)
        Me.filterGroupBox.Name = "filterGroupBox"
        Me.filterGroupBox.Size = New System.Drawing.Size(401, 55)
        Me.filterGroupBox.TabIndex = 11
        Me.filterGroupBox.TabStop = False
        Me.filterGroupBox.Text = "Filtrace"
        '
        'lblOdData
        '
        Me.lblOdData.AutoSize = True
        Me.lblOdData.Location = New System.Drawing.Point(11, 27)
        Me.lblOdData.Name = "lblOdData"
        Me.lblOdData.Size = New System.Drawing.Size(23, 13)
        Me.lblOdData.TabIndex = 9
        Me.lblOdData.Text = "od:"
        '
        'DateTimePickerOdData
        '
        Me.DateTimePickerOdData.Location = New System.Drawing.Point(40, 21)
        Me.DateTimePickerOdData.Name = "DateTimePickerOdData"
        Me.DateTimePickerOdData.Size = New System.Drawing.Size(128, 21)
        Me.DateTimePickerOdData.TabIndex = 0
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(430, 498)
        Me.Controls.Add(Me.btnSetup)
        Me.Controls.Add(Me.filterGroupBox)
        Me.Controls.Add(Me.lblVerzeCislo)
        Me.Controls.Add(Me.lblVerzeCaption)
        Me.Controls.Add(Me.extendedFunctionsGroupBox)
        Me.Controls.Add(Me.deliveryInfoGroupBox)
        Me.Controls.Add(Me.separateGroupBox)
        Me.Controls.Add(Me.downloadOutgoingMessagesGroupBox)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.Text = "Jallevex DS"
        Me.downloadOutgoingMessagesGroupBox.ResumeLayout(False)
        Me.separateGroupBox.ResumeLayout(False)
        Me.deliveryInfoGroupBox.ResumeLayout(False)
        Me.extendedFunctionsGroupBox.ResumeLayout(False)
        Me.filterGroupBox.ResumeLayout(False)
        Me.filterGroupBox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnSetup As System.Windows.Forms.Button
    Private WithEvents downloadOutgoingMessagesGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents btnDownloadOutgoingMessages As System.Windows.Forms.Button
    Private WithEvents btnDownloadOutgoingZfo As System.Windows.Forms.Button
    Private WithEvents separateGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents commercialMessagesButton As System.Windows.Forms.Button
    Private WithEvents sendButton As System.Windows.Forms.Button
    Private WithEvents allButton As System.Windows.Forms.Button
    Private WithEvents btnDeliveryInfo As System.Windows.Forms.Button
    Private WithEvents btnReceiveIncomingMessages As System.Windows.Forms.Button
    Private WithEvents btnDeliveryInfoChanges As System.Windows.Forms.Button
    Friend WithEvents deliveryInfoGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents btnCheckIDDatabox As System.Windows.Forms.Button
    Friend WithEvents extendedFunctionsGroupBox As System.Windows.Forms.GroupBox
    Private WithEvents btnDownloadIncomingMsgToViewer As System.Windows.Forms.Button
    Friend WithEvents lblVerzeCaption As System.Windows.Forms.Label
    Friend WithEvents lblVerzeCislo As System.Windows.Forms.Label
    Private WithEvents btnDeliveryInfoIncoming As System.Windows.Forms.Button
    Friend WithEvents filterGroupBox As GroupBox
    Friend WithEvents lblOdData As Label
    Friend WithEvents DateTimePickerOdData As DateTimePicker
    Private WithEvents ButtonVODZ As Button
    Private WithEvents btnZFO As Button
End Class
