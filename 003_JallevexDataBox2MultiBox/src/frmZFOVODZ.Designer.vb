Namespace Forms
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class frmZFOVODZ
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
            Me.lblDataBox = New System.Windows.Forms.Label()
            Me.cboDataBox = New System.Windows.Forms.ComboBox()
            Me.lblID = New System.Windows.Forms.Label()
            Me.txtID = New System.Windows.Forms.TextBox()
            Me.chckVoDZ = New System.Windows.Forms.CheckBox()
            Me.btnStahnout = New System.Windows.Forms.Button()
            Me.lblState = New System.Windows.Forms.Label()
            Me.txtState = New System.Windows.Forms.TextBox()
            Me.SuspendLayout()
            '
            'btnClose
            '
            Me.btnClose.Location = New System.Drawing.Point(340, 128)
            Me.btnClose.Name = "btnClose"
            Me.btnClose.Size = New System.Drawing.Size(88, 23)
            Me.btnClose.TabIndex = 7
            Me.btnClose.Text = "Zavřít"
            Me.btnClose.UseVisualStyleBackColor = True
            '
            'lblDataBox
            '
            Me.lblDataBox.AutoSize = True
            Me.lblDataBox.Location = New System.Drawing.Point(12, 18)
            Me.lblDataBox.Name = "lblDataBox"
            Me.lblDataBox.Size = New System.Drawing.Size(52, 13)
            Me.lblDataBox.TabIndex = 0
            Me.lblDataBox.Text = "DataBox:"
            '
            'cboDataBox
            '
            Me.cboDataBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cboDataBox.FormattingEnabled = True
            Me.cboDataBox.Location = New System.Drawing.Point(70, 15)
            Me.cboDataBox.Name = "cboDataBox"
            Me.cboDataBox.Size = New System.Drawing.Size(242, 21)
            Me.cboDataBox.TabIndex = 1
            '
            'lblID
            '
            Me.lblID.AutoSize = True
            Me.lblID.Location = New System.Drawing.Point(12, 45)
            Me.lblID.Name = "lblID"
            Me.lblID.Size = New System.Drawing.Size(22, 13)
            Me.lblID.TabIndex = 2
            Me.lblID.Text = "ID:"
            '
            'txtID
            '
            Me.txtID.Location = New System.Drawing.Point(70, 42)
            Me.txtID.MaxLength = 20
            Me.txtID.Name = "txtID"
            Me.txtID.Size = New System.Drawing.Size(175, 21)
            Me.txtID.TabIndex = 3
            '
            'chckVoDZ
            '
            Me.chckVoDZ.AutoSize = True
            Me.chckVoDZ.Location = New System.Drawing.Point(70, 70)
            Me.chckVoDZ.Name = "chckVoDZ"
            Me.chckVoDZ.Size = New System.Drawing.Size(190, 17)
            Me.chckVoDZ.TabIndex = 4
            Me.chckVoDZ.Text = "Velkoobjemová datová zpráva"
            Me.chckVoDZ.UseVisualStyleBackColor = True
            '
            'btnStahnout
            '
            Me.btnStahnout.Location = New System.Drawing.Point(262, 42)
            Me.btnStahnout.Name = "btnStahnout"
            Me.btnStahnout.Size = New System.Drawing.Size(103, 23)
            Me.btnStahnout.TabIndex = 5
            Me.btnStahnout.Text = "Stáhnout ZFO"
            Me.btnStahnout.UseVisualStyleBackColor = True
            '
            'lblState
            '
            Me.lblState.AutoSize = True
            Me.lblState.Location = New System.Drawing.Point(12, 99)
            Me.lblState.Name = "lblState"
            Me.lblState.Size = New System.Drawing.Size(33, 13)
            Me.lblState.TabIndex = 6
            Me.lblState.Text = "Stav:"
            '
            'txtState
            '
            Me.txtState.Location = New System.Drawing.Point(70, 96)
            Me.txtState.Name = "txtState"
            Me.txtState.ReadOnly = True
            Me.txtState.Size = New System.Drawing.Size(358, 21)
            Me.txtState.TabIndex = 8
            '
            'frmZFOVODZ
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(440, 163)
            Me.Controls.Add(Me.txtState)
            Me.Controls.Add(Me.lblState)
            Me.Controls.Add(Me.btnStahnout)
            Me.Controls.Add(Me.chckVoDZ)
            Me.Controls.Add(Me.txtID)
            Me.Controls.Add(Me.lblID)
            Me.Controls.Add(Me.cboDataBox)
            Me.Controls.Add(Me.lblDataBox)
            Me.Controls.Add(Me.btnClose)
            Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "frmZFOVODZ"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Stažení ZFO datové zprávy"
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub

        Friend WithEvents btnClose As System.Windows.Forms.Button
        Friend WithEvents lblDataBox As System.Windows.Forms.Label
        Friend WithEvents cboDataBox As System.Windows.Forms.ComboBox
        Friend WithEvents lblID As System.Windows.Forms.Label
        Friend WithEvents txtID As System.Windows.Forms.TextBox
        Friend WithEvents chckVoDZ As System.Windows.Forms.CheckBox
        Friend WithEvents btnStahnout As System.Windows.Forms.Button
        Friend WithEvents lblState As System.Windows.Forms.Label
        Friend WithEvents txtState As System.Windows.Forms.TextBox
    End Class
End Namespace
