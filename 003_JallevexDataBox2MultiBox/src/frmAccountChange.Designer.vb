<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAccountChange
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
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.txtPwd = New System.Windows.Forms.TextBox()
        Me.txtUser = New System.Windows.Forms.TextBox()
        Me.txtId = New System.Windows.Forms.TextBox()
        Me.lblPwd = New System.Windows.Forms.Label()
        Me.lblUser = New System.Windows.Forms.Label()
        Me.lblId = New System.Windows.Forms.Label()
        Me.chckDisable = New System.Windows.Forms.CheckBox()
        Me.txtOwner = New System.Windows.Forms.TextBox()
        Me.lblOwner = New System.Windows.Forms.Label()
        Me.CheckBoxOVMDorucovani = New System.Windows.Forms.CheckBox()
        Me.ButtonValid = New System.Windows.Forms.Button()
        Me.CheckBoxdoVlastnichRukou = New System.Windows.Forms.CheckBox()
        Me.chkTest = New System.Windows.Forms.CheckBox()
        Me.lblVODZ = New System.Windows.Forms.Label()
        Me.txtVODZ = New System.Windows.Forms.TextBox()
        Me.lblLimit = New System.Windows.Forms.Label()
        Me.TextBoxLimit = New System.Windows.Forms.TextBox()
        Me.CheckBoxVODZOut = New System.Windows.Forms.CheckBox()
        Me.CheckBoxVODZIN = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(188, 323)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 12
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(269, 323)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 13
        Me.btnCancel.Text = "Storno"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'txtPwd
        '
        Me.txtPwd.Location = New System.Drawing.Point(141, 123)
        Me.txtPwd.MaxLength = 30
        Me.txtPwd.Name = "txtPwd"
        Me.txtPwd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPwd.Size = New System.Drawing.Size(195, 21)
        Me.txtPwd.TabIndex = 7
        '
        'txtUser
        '
        Me.txtUser.Location = New System.Drawing.Point(141, 96)
        Me.txtUser.MaxLength = 20
        Me.txtUser.Name = "txtUser"
        Me.txtUser.Size = New System.Drawing.Size(195, 21)
        Me.txtUser.TabIndex = 5
        '
        'txtId
        '
        Me.txtId.Location = New System.Drawing.Point(141, 69)
        Me.txtId.MaxLength = 10
        Me.txtId.Name = "txtId"
        Me.txtId.Size = New System.Drawing.Size(195, 21)
        Me.txtId.TabIndex = 3
        '
        'lblPwd
        '
        Me.lblPwd.AutoSize = True
        Me.lblPwd.Location = New System.Drawing.Point(15, 126)
        Me.lblPwd.Name = "lblPwd"
        Me.lblPwd.Size = New System.Drawing.Size(37, 13)
        Me.lblPwd.TabIndex = 6
        Me.lblPwd.Text = "Heslo:"
        '
        'lblUser
        '
        Me.lblUser.AutoSize = True
        Me.lblUser.Location = New System.Drawing.Point(15, 99)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(99, 13)
        Me.lblUser.TabIndex = 4
        Me.lblUser.Text = "Přihlašovací jméno:"
        '
        'lblId
        '
        Me.lblId.AutoSize = True
        Me.lblId.Location = New System.Drawing.Point(15, 72)
        Me.lblId.Name = "lblId"
        Me.lblId.Size = New System.Drawing.Size(106, 13)
        Me.lblId.TabIndex = 2
        Me.lblId.Text = "ID Datové schránky:"
        '
        'chckDisable
        '
        Me.chckDisable.AutoSize = True
        Me.chckDisable.Location = New System.Drawing.Point(12, 221)
        Me.chckDisable.Name = "chckDisable"
        Me.chckDisable.Size = New System.Drawing.Size(88, 17)
        Me.chckDisable.TabIndex = 8
        Me.chckDisable.Text = "Zakázat účet"
        Me.chckDisable.UseVisualStyleBackColor = True
        '
        'txtOwner
        '
        Me.txtOwner.Location = New System.Drawing.Point(141, 22)
        Me.txtOwner.MaxLength = 10
        Me.txtOwner.Name = "txtOwner"
        Me.txtOwner.Size = New System.Drawing.Size(195, 21)
        Me.txtOwner.TabIndex = 1
        '
        'lblOwner
        '
        Me.lblOwner.AutoSize = True
        Me.lblOwner.Location = New System.Drawing.Point(15, 25)
        Me.lblOwner.Name = "lblOwner"
        Me.lblOwner.Size = New System.Drawing.Size(49, 13)
        Me.lblOwner.TabIndex = 0
        Me.lblOwner.Text = "Uživatel:"
        '
        'CheckBoxOVMDorucovani
        '
        Me.CheckBoxOVMDorucovani.AutoSize = True
        Me.CheckBoxOVMDorucovani.Location = New System.Drawing.Point(12, 244)
        Me.CheckBoxOVMDorucovani.Name = "CheckBoxOVMDorucovani"
        Me.CheckBoxOVMDorucovani.Size = New System.Drawing.Size(120, 17)
        Me.CheckBoxOVMDorucovani.TabIndex = 9
        Me.CheckBoxOVMDorucovani.Text = "Orgán Veřejné Moci"
        Me.CheckBoxOVMDorucovani.UseVisualStyleBackColor = True
        '
        'ButtonValid
        '
        Me.ButtonValid.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonValid.Location = New System.Drawing.Point(12, 323)
        Me.ButtonValid.Name = "ButtonValid"
        Me.ButtonValid.Size = New System.Drawing.Size(75, 23)
        Me.ButtonValid.TabIndex = 11
        Me.ButtonValid.Text = "Ověř údaje"
        Me.ButtonValid.UseVisualStyleBackColor = True
        '
        'CheckBoxdoVlastnichRukou
        '
        Me.CheckBoxdoVlastnichRukou.AutoSize = True
        Me.CheckBoxdoVlastnichRukou.Location = New System.Drawing.Point(12, 267)
        Me.CheckBoxdoVlastnichRukou.Name = "CheckBoxdoVlastnichRukou"
        Me.CheckBoxdoVlastnichRukou.Size = New System.Drawing.Size(114, 17)
        Me.CheckBoxdoVlastnichRukou.TabIndex = 10
        Me.CheckBoxdoVlastnichRukou.Text = "Do vlastních rukou"
        Me.CheckBoxdoVlastnichRukou.UseVisualStyleBackColor = True
        '
        'chkTest
        '
        Me.chkTest.AutoSize = True
        Me.chkTest.Location = New System.Drawing.Point(12, 290)
        Me.chkTest.Name = "chkTest"
        Me.chkTest.Size = New System.Drawing.Size(72, 17)
        Me.chkTest.TabIndex = 14
        Me.chkTest.Text = "Testovací"
        Me.chkTest.UseVisualStyleBackColor = True
        '
        'lblVODZ
        '
        Me.lblVODZ.AutoSize = True
        Me.lblVODZ.Location = New System.Drawing.Point(15, 153)
        Me.lblVODZ.Name = "lblVODZ"
        Me.lblVODZ.Size = New System.Drawing.Size(38, 13)
        Me.lblVODZ.TabIndex = 6
        Me.lblVODZ.Text = "VODZ:"
        '
        'txtVODZ
        '
        Me.txtVODZ.Location = New System.Drawing.Point(141, 150)
        Me.txtVODZ.MaxLength = 5000
        Me.txtVODZ.Name = "txtVODZ"
        Me.txtVODZ.Size = New System.Drawing.Size(195, 21)
        Me.txtVODZ.TabIndex = 7
        '
        'lblLimit
        '
        Me.lblLimit.AutoSize = True
        Me.lblLimit.Location = New System.Drawing.Point(15, 180)
        Me.lblLimit.Name = "lblLimit"
        Me.lblLimit.Size = New System.Drawing.Size(120, 13)
        Me.lblLimit.TabIndex = 6
        Me.lblLimit.Text = "Max. velikost obyč. DZ:"
        '
        'TextBoxLimit
        '
        Me.TextBoxLimit.Location = New System.Drawing.Point(141, 177)
        Me.TextBoxLimit.MaxLength = 5000
        Me.TextBoxLimit.Name = "TextBoxLimit"
        Me.TextBoxLimit.Size = New System.Drawing.Size(195, 21)
        Me.TextBoxLimit.TabIndex = 7
        '
        'CheckBoxVODZOut
        '
        Me.CheckBoxVODZOut.AutoSize = True
        Me.CheckBoxVODZOut.Location = New System.Drawing.Point(141, 244)
        Me.CheckBoxVODZOut.Name = "CheckBoxVODZOut"
        Me.CheckBoxVODZOut.Size = New System.Drawing.Size(95, 17)
        Me.CheckBoxVODZOut.TabIndex = 16
        Me.CheckBoxVODZOut.Text = "Odesílat VODZ"
        Me.CheckBoxVODZOut.UseVisualStyleBackColor = True
        '
        'CheckBoxVODZIN
        '
        Me.CheckBoxVODZIN.AutoSize = True
        Me.CheckBoxVODZIN.Location = New System.Drawing.Point(141, 221)
        Me.CheckBoxVODZIN.Name = "CheckBoxVODZIN"
        Me.CheckBoxVODZIN.Size = New System.Drawing.Size(161, 17)
        Me.CheckBoxVODZIN.TabIndex = 15
        Me.CheckBoxVODZIN.Text = "Automaticky stahovat VODZ"
        Me.CheckBoxVODZIN.UseVisualStyleBackColor = True
        '
        'frmAccountChange
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(356, 358)
        Me.Controls.Add(Me.CheckBoxVODZOut)
        Me.Controls.Add(Me.CheckBoxVODZIN)
        Me.Controls.Add(Me.chkTest)
        Me.Controls.Add(Me.ButtonValid)
        Me.Controls.Add(Me.txtOwner)
        Me.Controls.Add(Me.lblOwner)
        Me.Controls.Add(Me.CheckBoxdoVlastnichRukou)
        Me.Controls.Add(Me.CheckBoxOVMDorucovani)
        Me.Controls.Add(Me.chckDisable)
        Me.Controls.Add(Me.TextBoxLimit)
        Me.Controls.Add(Me.txtVODZ)
        Me.Controls.Add(Me.txtPwd)
        Me.Controls.Add(Me.lblLimit)
        Me.Controls.Add(Me.txtUser)
        Me.Controls.Add(Me.lblVODZ)
        Me.Controls.Add(Me.txtId)
        Me.Controls.Add(Me.lblPwd)
        Me.Controls.Add(Me.lblUser)
        Me.Controls.Add(Me.lblId)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAccountChange"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Uživatelský účet"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents txtPwd As System.Windows.Forms.TextBox
    Private WithEvents txtUser As System.Windows.Forms.TextBox
    Private WithEvents txtId As System.Windows.Forms.TextBox
    Private WithEvents lblPwd As Label
    Private WithEvents lblUser As Label
    Private WithEvents lblId As Label
    Friend WithEvents chckDisable As CheckBox
    Private WithEvents txtOwner As TextBox
    Private WithEvents lblOwner As Label
    Friend WithEvents CheckBoxOVMDorucovani As CheckBox
    Friend WithEvents ButtonValid As Button
    Friend WithEvents CheckBoxdoVlastnichRukou As CheckBox
    Friend WithEvents chkTest As CheckBox
    Private WithEvents lblVODZ As Label
    Private WithEvents txtVODZ As TextBox
    Private WithEvents lblLimit As Label
    Private WithEvents TextBoxLimit As TextBox
    Friend WithEvents CheckBoxVODZOut As CheckBox
    Friend WithEvents CheckBoxVODZIN As CheckBox
End Class
