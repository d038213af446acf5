<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDownloadIncomingMsgToViewer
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
        Me.btnClose = New System.Windows.Forms.Button()
        Me.lblID = New System.Windows.Forms.Label()
        Me.txtID = New System.Windows.Forms.TextBox()
        Me.btnStahnout = New System.Windows.Forms.Button()
        Me.lblState = New System.Windows.Forms.Label()
        Me.txtState = New System.Windows.Forms.TextBox()
        Me.pgMessage = New System.Windows.Forms.PropertyGrid()
        Me.lblDataBox = New System.Windows.Forms.Label()
        Me.cboDataBox = New System.Windows.Forms.ComboBox()
        Me.pgMessageData = New System.Windows.Forms.PropertyGrid()
        Me.dgvFiles = New System.Windows.Forms.DataGridView()
        CType(Me.dgvFiles, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(343, 482)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(88, 23)
        Me.btnClose.TabIndex = 0
        Me.btnClose.Text = "Zavřít"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'lblID
        '
        Me.lblID.AutoSize = True
        Me.lblID.Location = New System.Drawing.Point(12, 45)
        Me.lblID.Name = "lblID"
        Me.lblID.Size = New System.Drawing.Size(22, 13)
        Me.lblID.TabIndex = 1
        Me.lblID.Text = "ID:"
        '
        'txtID
        '
        Me.txtID.Location = New System.Drawing.Point(70, 42)
        Me.txtID.MaxLength = 10
        Me.txtID.Name = "txtID"
        Me.txtID.Size = New System.Drawing.Size(175, 21)
        Me.txtID.TabIndex = 2
        '
        'btnStahnout
        '
        Me.btnStahnout.Location = New System.Drawing.Point(262, 42)
        Me.btnStahnout.Name = "btnStahnout"
        Me.btnStahnout.Size = New System.Drawing.Size(103, 23)
        Me.btnStahnout.TabIndex = 3
        Me.btnStahnout.Text = "Stáhnout"
        Me.btnStahnout.UseVisualStyleBackColor = True
        '
        'lblState
        '
        Me.lblState.AutoSize = True
        Me.lblState.Location = New System.Drawing.Point(12, 75)
        Me.lblState.Name = "lblState"
        Me.lblState.Size = New System.Drawing.Size(33, 13)
        Me.lblState.TabIndex = 4
        Me.lblState.Text = "Stav:"
        '
        'txtState
        '
        Me.txtState.Location = New System.Drawing.Point(70, 72)
        Me.txtState.Name = "txtState"
        Me.txtState.ReadOnly = True
        Me.txtState.Size = New System.Drawing.Size(358, 21)
        Me.txtState.TabIndex = 5
        '
        'pgMessage
        '
        Me.pgMessage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pgMessage.HelpVisible = False
        Me.pgMessage.Location = New System.Drawing.Point(70, 102)
        Me.pgMessage.Name = "pgMessage"
        Me.pgMessage.Size = New System.Drawing.Size(361, 86)
        Me.pgMessage.TabIndex = 6
        Me.pgMessage.ToolbarVisible = False
        '
        'lblDataBox
        '
        Me.lblDataBox.AutoSize = True
        Me.lblDataBox.Location = New System.Drawing.Point(12, 18)
        Me.lblDataBox.Name = "lblDataBox"
        Me.lblDataBox.Size = New System.Drawing.Size(52, 13)
        Me.lblDataBox.TabIndex = 7
        Me.lblDataBox.Text = "DataBox:"
        '
        'cboDataBox
        '
        Me.cboDataBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDataBox.FormattingEnabled = True
        Me.cboDataBox.Location = New System.Drawing.Point(70, 15)
        Me.cboDataBox.Name = "cboDataBox"
        Me.cboDataBox.Size = New System.Drawing.Size(242, 21)
        Me.cboDataBox.TabIndex = 8
        '
        'pgMessageData
        '
        Me.pgMessageData.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pgMessageData.HelpVisible = False
        Me.pgMessageData.Location = New System.Drawing.Point(70, 194)
        Me.pgMessageData.Name = "pgMessageData"
        Me.pgMessageData.Size = New System.Drawing.Size(361, 181)
        Me.pgMessageData.TabIndex = 9
        Me.pgMessageData.ToolbarVisible = False
        '
        'dgvFiles
        '
        Me.dgvFiles.BackgroundColor = System.Drawing.Color.White
        Me.dgvFiles.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgvFiles.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvFiles.Location = New System.Drawing.Point(70, 382)
        Me.dgvFiles.Name = "dgvFiles"
        Me.dgvFiles.RowHeadersVisible = False
        Me.dgvFiles.RowTemplate.ReadOnly = True
        Me.dgvFiles.Size = New System.Drawing.Size(361, 95)
        Me.dgvFiles.TabIndex = 10
        '
        'frmDownloadIncomingMsgToViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(443, 517)
        Me.Controls.Add(Me.dgvFiles)
        Me.Controls.Add(Me.pgMessageData)
        Me.Controls.Add(Me.cboDataBox)
        Me.Controls.Add(Me.lblDataBox)
        Me.Controls.Add(Me.pgMessage)
        Me.Controls.Add(Me.txtState)
        Me.Controls.Add(Me.lblState)
        Me.Controls.Add(Me.btnStahnout)
        Me.Controls.Add(Me.txtID)
        Me.Controls.Add(Me.lblID)
        Me.Controls.Add(Me.btnClose)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDownloadIncomingMsgToViewer"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Stáhnutí DZ bez uložení - prohlížeč"
        CType(Me.dgvFiles, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnClose As Button
    Friend WithEvents lblID As Label
    Friend WithEvents txtID As TextBox
    Friend WithEvents btnStahnout As Button
    Friend WithEvents lblState As Label
    Friend WithEvents txtState As TextBox
    Friend WithEvents pgMessage As PropertyGrid
    Friend WithEvents lblDataBox As Label
    Friend WithEvents cboDataBox As ComboBox
    Friend WithEvents pgMessageData As PropertyGrid
    Friend WithEvents dgvFiles As DataGridView
End Class
