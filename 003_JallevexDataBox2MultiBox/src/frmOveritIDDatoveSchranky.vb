' Looks up a data box by its ID and shows the owner's details in a property grid. On load, the
' dialog picks the first configured account. A search uses that account to build a connector once
' and then reuses it. The result is either the first owner found or a status or error message.
Imports Jallevex.DataBox2.Services
Imports Jallevex.DataBox2.Services.ISDSServices.WSDB_Search

Public Class frmOveritIDDatoveSchranky
    ''' <summary>
    ''' Created on the first search from _acct and kept for later searches in this dialog.
    ''' </summary>
    Dim _ci As Services.Connector
    Dim _acct As ConfigRunningValues.ConfigRunningAccount

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub frmOveritIDDatoveSchranky_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        _acct = Nothing
        Dim accts As List(Of IConfigAccount) = ConfigRunningValues.GetListOfAccount

        ' With no accounts, the search controls are disabled and _acct stays Nothing.
        If accts.Count < 1 Then
            btnDohledat.Enabled = False
            txtID.Enabled = False
            MsgBox("Neexistuje účet, přes který by bylo možné ověřovat datové schránky.",
                   MsgBoxStyle.Exclamation,
                   "Ověření datových schránek")
        Else
            ' Only the first listed account is ever used for searching.
            _acct = ConfigRunningValues.GetAcctByDataBoxId(accts.Item(0).DataBoxId)
        End If

    End Sub

    Private Sub btnDohledat_Click(sender As Object, e As EventArgs) Handles btnDohledat.Click
        Dim ex As Exception = Nothing
        pgOwner.SelectedObject = Nothing
        ' An empty or whitespace-only ID stops here, before any connector is created.
        If txtID.Text.Trim = "" Then
            txtState.Text = "Nebylo zadáno ID datové schránky."
            Exit Sub
        End If

        If _ci Is Nothing Then _ci = New Services.Connector(_acct)
        Dim owners As List(Of tDbOwnerInfoExt) = Operations.Search_FindDataBox(_ci, txtID.Text, ex)

        ' An error is checked before owners is read.
        If Not ex Is Nothing Then
            txtState.Text = ex.Message
        ElseIf owners.Count < 1 Then
            txtState.Text = "Datová schránka nebyla nalezena."
        Else
            txtState.Text = "OK"
            ' When several owners match, only the first is displayed.
            pgOwner.SelectedObject = owners.Item(0)
        End If

    End Sub

End Class
