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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtID = New System.Windows.Forms.TextBox()
        Me.btnStahnout = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtState = New System.Windows.Forms.TextBox()
        Me.PropertyGrid1 = New System.Windows.Forms.PropertyGrid()
        Me.lblDataBox = New System.Windows.Forms.Label()
        Me.cboDataBox = New System.Windows.Forms.ComboBox()
        Me.PropertyGrid2 = New System.Windows.Forms.PropertyGrid()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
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
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 45)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(22, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "ID:"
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
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 75)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(33, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Stav:"
        '
        'txtState
        '
        Me.txtState.Location = New System.Drawing.Point(70, 72)
        Me.txtState.Name = "txtState"
        Me.txtState.ReadOnly = True
        Me.txtState.Size = New System.Drawing.Size(358, 21)
        Me.txtState.TabIndex = 5
        '
        'PropertyGrid1
        '
        Me.PropertyGrid1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PropertyGrid1.HelpVisible = False
        Me.PropertyGrid1.Location = New System.Drawing.Point(70, 102)
        Me.PropertyGrid1.Name = "PropertyGrid1"
        Me.PropertyGrid1.Size = New System.Drawing.Size(361, 86)
        Me.PropertyGrid1.TabIndex = 6
        Me.PropertyGrid1.ToolbarVisible = False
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
        'PropertyGrid2
        '
        Me.PropertyGrid2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PropertyGrid2.HelpVisible = False
        Me.PropertyGrid2.Location = New System.Drawing.Point(70, 194)
        Me.PropertyGrid2.Name = "PropertyGrid2"
        Me.PropertyGrid2.Size = New System.Drawing.Size(361, 181)
        Me.PropertyGrid2.TabIndex = 9
        Me.PropertyGrid2.ToolbarVisible = False
        '
        'DataGridView1
        '
        Me.DataGridView1.BackgroundColor = System.Drawing.Color.White
        Me.DataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Location = New System.Drawing.Point(70, 382)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.RowTemplate.ReadOnly = True
        Me.DataGridView1.Size = New System.Drawing.Size(361, 95)
        Me.DataGridView1.TabIndex = 10
        '
        'frmDownloadIncomingMsgToViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(443, 517)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.PropertyGrid2)
        Me.Controls.Add(Me.cboDataBox)
        Me.Controls.Add(Me.lblDataBox)
        Me.Controls.Add(Me.PropertyGrid1)
        Me.Controls.Add(Me.txtState)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnStahnout)
        Me.Controls.Add(Me.txtID)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnClose)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDownloadIncomingMsgToViewer"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Stáhnutí DZ bez uložení - prohlížeč"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnClose As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents txtID As TextBox
    Friend WithEvents btnStahnout As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents txtState As TextBox
    Friend WithEvents PropertyGrid1 As PropertyGrid
    Friend WithEvents lblDataBox As Label
    Friend WithEvents cboDataBox As ComboBox
    Friend WithEvents PropertyGrid2 As PropertyGrid
    Friend WithEvents DataGridView1 As DataGridView
End Class
