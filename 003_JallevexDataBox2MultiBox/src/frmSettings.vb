' Edits the program's settings and account list in a dialog. On load it takes the object returned
' by DataBoxInstance.Config.GetCopy, fills the controls from it and binds the grid to its Accounts
' list. The certificate picker and the account add, edit, delete and import handlers all change
' that object rather than DataBoxInstance.Config. Only btnOK writes the text fields back and
' passes the object to StoreChanges, while btnCancel closes without doing so.
Imports Jallevex.DataBox2.Services
Imports System.Xml.Linq

Public Class frmSettings
    ''' <summary>
    ''' Working settings object used by every handler; it is assigned in frmSettings_Load, so the
    ''' other handlers rely on Load having run first.
    ''' </summary>
    Private _config As Config
    '---------------------------------------------------
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub
    '---------------------------------------------------
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
    '---------------------------------------------------
    Private Sub frmSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' This must come before the controls are filled, because setting cboCertType.SelectedIndex
        ' below raises cboCertType_SelectedIndexChanged, which dereferences _config.
        _config = DataBoxInstance.Config.GetCopy()

        txtWS.Text = _config.WS
        txtProxyServer.Text = _config.ProxyServer
        txtProxyUser.Text = _config.ProxyUser
        txtProxyPwd.Text = _config.ProxyPwd
        chckUseProxy.Checked = _config.UseProxy
        txtISDbPrefix.Text = _config.ISDbPrefix
        ' CertType is used directly as the combo index, so it has to be within the combo's item
        ' range; when this sets the index to 0, the change handler also clears CertHash.
        cboCertType.SelectedIndex = _config.CertType

        ' With auto-generation off, the grid shows only its own predefined columns, bound to
        ' properties of the accounts in _config.Accounts.
        dgv.AutoGenerateColumns = False
        dgv.DataSource = _config.Accounts
    End Sub
    '---------------------------------------------------
    Private Sub chckUseProxy_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chckUseProxy.CheckedChanged
        grpProxy.Enabled = chckUseProxy.Checked
    End Sub
    '---------------------------------------------------
    Private Sub cboCertType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboCertType.SelectedIndexChanged
        ' Index 0 means no certificate: the select button is disabled and any stored hash is
        ' dropped, while every higher index allows picking one.
        btnCertSelect.Enabled = cboCertType.SelectedIndex > 0
        If (cboCertType.SelectedIndex = 0) Then _config.CertHash = Nothing
    End Sub
    '---------------------------------------------------
    Private Sub btnCertSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCertSelect.Click
        CertificateSelect()
    End Sub
    '---------------------------------------------------
    ''' <summary>
    ''' Lets the user pick a certificate from the current user's personal store (where the running
    ''' values look it up), keeps its hash and shows it in txtCertDesc.
    ''' </summary>
    Private Sub CertificateSelect()
        Dim store As New X509Store(StoreName.My, StoreLocation.CurrentUser)
        Dim lst As New ListBox With {.Dock = DockStyle.Fill, .DisplayMember = "Subject"}
        ' The store is opened read-only and closed once the certificates are copied into the list
        ' box, which keeps the certificate objects for the dialog.
        store.Open(OpenFlags.ReadOnly)
        For Each c As X509Certificate2 In store.Certificates
            lst.Items.Add(c)
        Next
        store.Close()

        Dim dlg As New Form With {.Text = "Výběr certifikátu", .StartPosition = FormStartPosition.CenterParent, .Size = New Size(480, 260)}
        Dim btn As New Button With {.Text = "Vybrat", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
        dlg.Controls.Add(lst)
        dlg.Controls.Add(btn)
        dlg.AcceptButton = btn
        ' Closing the dialog without pressing the button, or pressing it with nothing selected,
        ' leaves CertHash and txtCertDesc unchanged.
        If dlg.ShowDialog(Me) = DialogResult.OK AndAlso lst.SelectedItem IsNot Nothing Then
            Dim cert As X509Certificate2 = lst.SelectedItem
            _config.CertHash = cert.GetCertHashString()
            txtCertDesc.Text = cert.Subject & " (" & cert.Issuer & ", platnost do " & cert.NotAfter.ToShortDateString & ")"
        End If
        dlg.Dispose()
    End Sub
    '---------------------------------------------------
    Private Sub tsbAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbAdd.Click
        ActionAccountAdd()
    End Sub
    '---------------------------------------------------
    Private Sub tsbEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbEdit.Click
        ActionAccountEdit()
    End Sub
    '---------------------------------------------------
    Private Sub tsbDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbDelete.Click
        ActionAccountDelete()
    End Sub
    '---------------------------------------------------
    Private Sub ActionAccountAdd()
        Dim frm As New frmAccountChange

        frm.Init(False, _config, Nothing)
        frm.ShowDialog()
        frm.Dispose()
    End Sub
    '---------------------------------------------------
    Private Sub ActionAccountEdit()
        Dim frm As frmAccountChange

        ' Editing needs exactly one selected row, which matches the rule in dgv_SelectionChanged
        ' that enables tsbEdit.
        If (dgv.SelectedRows.Count <> 1) Then Exit Sub

        frm = New frmAccountChange
        frm.Init(True, _config, dgv.SelectedRows(0).DataBoundItem)
        ' The edit form changes the bound account in place, so on OK the grid only needs a redraw
        ' to show the new values.
        If (frm.ShowDialog() = DialogResult.OK) Then dgv.Refresh()
        frm.Dispose()
    End Sub
    '---------------------------------------------------
    Private Sub ActionAccountDelete()
        If (dgv.SelectedRows.Count < 1) Then Exit Sub
        ' After a Yes, each selected row's bound account is removed from the working list; a No
        ' leaves the list untouched.
        If (MsgBox("Skutečně chcete odstranit vybané účty?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Me.Text) = MsgBoxResult.Yes) Then
            For Each row As DataGridViewRow In dgv.SelectedRows
                _config.Accounts.Remove(row.DataBoundItem)
            Next
        End If
    End Sub
    '---------------------------------------------------
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Only the web service address is trimmed; the other text fields are stored exactly as
        ' typed.
        _config.WS = txtWS.Text.Trim
        _config.CertType = cboCertType.SelectedIndex
        _config.ISDbPrefix = txtISDbPrefix.Text
        _config.UseProxy = chckUseProxy.Checked
        _config.ProxyServer = txtProxyServer.Text
        _config.ProxyUser = txtProxyUser.Text
        _config.ProxyPwd = txtProxyPwd.Text

        ' Up to this point every change lives only in _config, so closing through Cancel instead
        ' discards all edits, including account changes.
        DataBoxInstance.Config.StoreChanges(DataBoxInstance, _config)

        DialogResult = DialogResult.OK
        Me.Close()
    End Sub
    '---------------------------------------------------
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
    '---------------------------------------------------
    Private Sub dgv_CellMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgv.CellMouseDoubleClick
        ' RowIndex is -1 for the column header row, so double-clicking a header does not open the
        ' editor.
        If (e.RowIndex = -1) Then Exit Sub
        ActionAccountEdit()
    End Sub
    '---------------------------------------------------
    Private Sub dgv_SelectionChanged(sender As Object, e As EventArgs) Handles dgv.SelectionChanged
        ' Edit requires a single selected row, while Delete accepts one or more.
        tsbEdit.Enabled = dgv.SelectedRows.Count = 1
        tsbDelete.Enabled = dgv.SelectedRows.Count > 0
    End Sub
    '---------------------------------------------------
    Private Sub tsbExport_Click(sender As Object, e As EventArgs) Handles tsbExport.Click
        Dim frm As New frmAcctExport

        ' The export form receives the working list, so accounts that were added or removed but
        ' not yet saved are exported as they are now.
        frm.Init(_config.Accounts)
        frm.ShowDialog()
        frm.Dispose()
    End Sub
    '---------------------------------------------------
    Private Sub tsbImport_Click(sender As Object, e As EventArgs) Handles tsbImport.Click
        Dim dlg As OpenFileDialog
        Dim fname As String
        Dim xdoc As XDocument = Nothing
        Dim ex As Exception = Nothing

        dlg = New OpenFileDialog
        dlg.Filter = "Exported accounts (*.binacct)|*.binacct"
        If (dlg.ShowDialog <> DialogResult.OK) Then Exit Sub
        fname = dlg.FileName

        Try
            ' Any load or parse failure is kept in ex, and the method reports the failure and
            ' stops before reading any account.
            xdoc = XDocument.Load(fname)
        Catch exx As Exception
            ex = exx
        End Try
        If (ex IsNot Nothing) Then
            MsgBox("Nepodařilo se načíst soubor.", MsgBoxStyle.Exclamation, "Import")
            Exit Sub
        End If

        ' A file without a JallevexDS_1 element under the root is rejected before any account is
        ' read.
        Dim rootnode = xdoc.Root.Element(XName.Get("JallevexDS_1"))
        If (rootnode Is Nothing) Then
            MsgBox("Soubor je neplatný.", MsgBoxStyle.Exclamation, "Import")
            Exit Sub
        End If

        Dim owner, data As String
        Dim bytes() As Byte
        Dim parts() As String
        Dim newacct As ConfigAccount
        Dim newaccts As New List(Of ConfigAccount)

        ' Accounts are read from Acct elements directly under the root element, not from inside
        ' the JallevexDS_1 element.
        For Each node As XElement In xdoc.Root.Nodes
            If (node.Name.LocalName <> "Acct") Then Continue For

            ' A missing attribute, bad data or too few fields make the file invalid.
            Try
                owner = node.Attribute(XName.Get("Owner")).Value
                data = node.Attribute(XName.Get("Data")).Value
                ' Each Data attribute is decoded from Base64, decrypted with Fncs.DataDecrypt,
                ' read as UTF-16 text and split into fields on the character with code 4.
                bytes = Convert.FromBase64String(data)
                bytes = Global.Jallevex.DataBox2.Fncs.DataDecrypt(bytes).ToArray
                data = System.Text.Encoding.Unicode.GetString(bytes)
                parts = Split(data, Chr(4))

                newacct = New ConfigAccount
                newacct.Owner = parts(0)
                newacct.DataBoxId = parts(1)
                newacct.UserName = parts(2)
                newacct.Pwd = parts(3)
                ' For example, decrypted text with four fields separated by Chr(4) gives parts of
                ' length 4, so parts(4) throws; the same applies if the fifth field cannot be
                ' converted to Boolean.
                newacct.Disabled = parts(4)
            Catch exx As Exception
                MsgBox("Soubor je neplatný.", MsgBoxStyle.Exclamation, "Import")
                ' A single bad Acct element rejects the whole file, and none of the accounts
                ' already parsed are imported.
                Exit Sub
            End Try

            newaccts.Add(newacct)
        Next

        ' A file that is valid but has no Acct elements ends here, and frmAcctImport is never
        ' opened.
        If (newaccts.Count < 1) Then
            MsgBox("Neexistuje žádný účet pro import.", MsgBoxStyle.Exclamation, "Import")
            Exit Sub
        End If

        Dim frm As New frmAcctImport

        ' The import form receives the parsed accounts together with the working account list, so
        ' anything it adds is still saved only through btnOK.
        frm.Init(newaccts, _config.Accounts)
        If (frm.ShowDialog() = DialogResult.OK) Then Me.Refresh()
        frm.Dispose()
    End Sub
    '---------------------------------------------------
End Class
