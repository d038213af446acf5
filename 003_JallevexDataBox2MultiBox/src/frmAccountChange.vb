' A dialog for adding or editing one data-box account in a shared Config, and Init must run before
' it is shown. In edit mode OK writes the fields back into the same account object that was passed
' to Init. In add mode OK checks the id, then appends a new account, and both modes close with
' DialogResult.OK. The validation button stores the config, looks the id up among enabled running
' accounts and asks for the password expiry. When no account exists yet, it adds a temporary one
' and removes it afterwards.
Imports Jallevex.DataBox2.Services

Public Class frmAccountChange
    ''' <summary>
    ''' Stays Nothing in add mode until a button creates an account, and ButtonValid_Click relies on
    ''' this to decide whether it needs a temporary account.
    ''' </summary>
    Private _acct As ConfigAccount
    Private _config As Config
    Private _isEdit As Boolean

    ''' <summary>
    ''' Every handler reads _config, and the edit branch also reads _acct, so this must be called
    ''' before the form is shown. In add mode acct is not displayed.
    ''' </summary>
    Friend Sub Init(ByVal isEdit As Boolean, ByVal config As Config, ByVal acct As ConfigAccount)
        _isEdit = isEdit
        _config = config
        _acct = acct
        If _isEdit Then
            Me.txtOwner.Text = _acct.Owner
            Me.txtId.ReadOnly = True 'id neni mozno menit
            Me.txtId.Text = _acct.DataBoxId
            Me.txtUser.Text = _acct.UserName
            Me.txtPwd.Text = _acct.Pwd
            Me.chckDisable.Checked = _acct.Disabled
            Me.CheckBoxOVMDorucovani.Checked = _acct.IsOVM
            Me.CheckBoxdoVlastnichRukou.Checked = _acct.DoVlastnichRukou
            Me.chkTest.Checked = _acct.TestDS
            Me.txtVODZ.Text = _acct.VoDZURL
            Me.CheckBoxVODZOut.Checked = _acct.OdesilatVODZ
            Me.CheckBoxVODZIN.Checked = _acct.AutomatickyStahovatVODZ
            ' ToString of the stored Long gives text that Long.Parse in btnOK_Click can read back.
            Me.TextBoxLimit.Text = _acct.LimitProObycejneZpravy.ToString()
        Else
            ' Default so that Long.Parse on OK succeeds when the limit is left untouched; "0"
            ' parses to 0.
            Me.TextBoxLimit.Text = "0"
        End If
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' The id is checked only when adding, because in edit mode txtId is read-only and the id
        ' is never written back.
        If Not _isEdit Then
            Dim databoxId As String = txtId.Text.Trim()
            If databoxId = "" Then
                MsgBox("Id schránky je prázdné.", MsgBoxStyle.Information, Me.Text)
                Return
            End If

            'jen unikatní Id of databox
            For Each o As ConfigAccount In _config.Accounts
                ' The trimmed input is compared exactly and case-sensitively with each stored id,
                ' so " abc " matches "abc" while "ABC" does not.
                If o.DataBoxId = databoxId Then
                    MsgBox("Účet se zadaným ID datové schránky už existuje.", MsgBoxStyle.Information, Me.Text)
                    Return
                End If
            Next

            ' The account is built only after both id checks pass, so a rejected id leaves
            ' _config.Accounts unchanged.
            _acct = New ConfigAccount With {.DataBoxId = txtId.Text.Trim(),
                    .Owner = txtOwner.Text,
                    .UserName = txtUser.Text,
                    .Pwd = txtPwd.Text,
                    .Disabled = chckDisable.Checked,
                    .DoVlastnichRukou = CheckBoxdoVlastnichRukou.Checked,
                    .IsOVM = CheckBoxOVMDorucovani.Checked,
                    .TestDS = chkTest.Checked,
                    .VoDZURL = txtVODZ.Text(),
                    .AutomatickyStahovatVODZ = CheckBoxVODZIN.Checked,
                    .OdesilatVODZ = CheckBoxVODZOut.Checked,
                    .LimitProObycejneZpravy = Long.Parse(TextBoxLimit.Text)
            }
            If Not _config.Accounts.Contains(_acct) Then
                _config.Accounts.Add(_acct)
            End If
        Else
            ' Edits go straight into the account object given to Init, so the caller sees them
            ' through that reference.
            _acct.Owner = txtOwner.Text
            _acct.Disabled = chckDisable.Checked
            _acct.UserName = txtUser.Text
            _acct.Pwd = txtPwd.Text
            _acct.IsOVM = CheckBoxOVMDorucovani.Checked
            _acct.DoVlastnichRukou = CheckBoxdoVlastnichRukou.Checked
            _acct.TestDS = chkTest.Checked
            _acct.VoDZURL = txtVODZ.Text
            _acct.AutomatickyStahovatVODZ = CheckBoxVODZIN.Checked
            _acct.OdesilatVODZ = CheckBoxVODZOut.Checked
            ' Long.Parse throws on empty or non-numeric limit text.
            _acct.LimitProObycejneZpravy = Long.Parse(TextBoxLimit.Text)
        End If

        ' Setting DialogResult before Close lets the caller of ShowDialog tell a confirmed change
        ' from a cancelled one.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

        Me.Close()
    End Sub

    ''' <summary>
    ''' Holding the mouse on the password label shows the password as plain text. The MouseUp
    ''' handler masks it again.
    ''' </summary>
    Private Sub lblPwd_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblPwd.MouseDown
        txtPwd.PasswordChar = String.Empty
    End Sub

    Private Sub lblPwd_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblPwd.MouseUp
        txtPwd.PasswordChar = "*"
    End Sub

    Private Sub ButtonValid_Click(sender As Object, e As EventArgs) Handles ButtonValid.Click
        Dim bAddedForCheck As Boolean = False

        ' Nothing here means add mode before OK. A temporary account is built from the form
        ' because the check below finds the account by id only after the config is stored.
        If _acct Is Nothing Then
            bAddedForCheck = True
            _acct = New ConfigAccount With {.DataBoxId = txtId.Text.Trim(),
                    .Owner = txtOwner.Text,
                    .UserName = txtUser.Text,
                    .Pwd = txtPwd.Text,
                    .Disabled = chckDisable.Checked,
                    .DoVlastnichRukou = CheckBoxdoVlastnichRukou.Checked,
                    .IsOVM = CheckBoxOVMDorucovani.Checked,
                    .TestDS = chkTest.Checked,
                    .VoDZURL = txtVODZ.Text(),
                    .AutomatickyStahovatVODZ = CheckBoxVODZIN.Checked,
                    .OdesilatVODZ = CheckBoxVODZOut.Checked,
                    .LimitProObycejneZpravy = Long.Parse(TextBoxLimit.Text)
            }
            If Not _config.Accounts.Contains(_acct) Then
                _config.Accounts.Add(_acct)
            End If
        End If
        ' Only the credentials are copied from the form before storing, so in edit mode they are
        ' saved even if the dialog is then cancelled; other edited fields wait for OK.
        _acct.UserName = txtUser.Text
        _acct.Pwd = txtPwd.Text

        DataBoxInstance.Config.StoreChanges(DataBoxInstance, _config)

        ' Only enabled accounts are running accounts, so a disabled one is not found and not checked.
        Dim accts = ConfigRunningValues.GetEnabledAcctByDataBoxIds({txtId.Text.Trim()})
        If accts.Count < 1 Then
            System.Windows.Forms.MessageBox.Show("Zakázaný účet nelze ověřit.", "Validace účtu", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
        Else
            ' Only the first account matching the id is used for the check.
            Dim wsConnector = New Connector(accts(0))
            Dim ex As Exception = Nothing
            ' Errors come back through ex rather than being thrown, and expiry is read only when
            ' ex stays Nothing.
            Dim expiry As DateTime = Operations.GetPasswordInfoExpirationDate(wsConnector, ex)
            If Not ex Is Nothing Then
                System.Windows.Forms.MessageBox.Show("Nesprávné přihlašovací údaje. " + ex.Message, "Validace účtu", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            Else
                ' DateTime.MaxValue is taken as a password with no expiry, and any other date is
                ' shown through ToString.
                If expiry = DateTime.MaxValue Then
                    System.Windows.Forms.MessageBox.Show("Platnost hesla neomezena.", "Validace účtu", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                Else
                    System.Windows.Forms.MessageBox.Show("Platnost hesla do " + expiry.ToString(), "Validace účtu", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                End If
            End If
        End If

        ' This runs after every branch above, so the temporary account is removed whether the
        ' check succeeded, failed or was skipped for a disabled account.
        If (bAddedForCheck) Then
            If _config.Accounts.Contains(_acct) Then
                _config.Accounts.Remove(_acct)
            End If
            ' Stored again so that the account added only for this check leaves the database too.
            DataBoxInstance.Config.StoreChanges(DataBoxInstance, _config)
            ' Resetting to Nothing lets a later validation click build a fresh temporary account
            ' from the fields as they are then.
            _acct = Nothing
        End If
    End Sub
End Class
