' Shows the accounts from the list passed to Init and merges the checked ones into the caller's
' account list. Init must run before Load, which fills the list view and tags each row with its
' account. On OK, a checked account first takes over the listed settings of any existing account
' with the same DataBoxId and then replaces it. If no ID matches, the checked account is appended.
Imports System.ComponentModel

Public Class frmAcctImport

    Dim _availableAccts As List(Of ConfigAccount)
    ''' <summary>
    ''' This is the caller's list itself, so removals and additions here change it directly.
    ''' </summary>
    Dim _accts As BindingList(Of ConfigAccount)

    Friend Sub Init(lst As List(Of ConfigAccount), ByRef accts As BindingList(Of ConfigAccount))
        Me._availableAccts = lst
        Me._accts = accts
    End Sub


    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub frmAcctImport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim itm As ListViewItem
        For Each acct As ConfigAccount In Me._availableAccts
            itm = New ListViewItem(acct.Owner)
            itm.SubItems.Add(acct.DataBoxId)
            itm.SubItems.Add(acct.UserName)
            itm.Tag = acct
            Me.lvAccounts.Items.Add(itm)
        Next
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim acct As ConfigAccount
        Dim itemFound As Boolean
        For Each itm As ListViewItem In Me.lvAccounts.Items
            If itm.Checked Then
                acct = itm.Tag
                For Each existingAcct As ConfigAccount In Me._accts
                    ' Accounts are matched on DataBoxId alone.
                    If existingAcct.DataBoxId <> acct.DataBoxId Then Continue For
                    ' The file holds only owner, ID, login and Disabled: the replaced account's
                    ' other settings are kept.
                    acct.IsOVM = existingAcct.IsOVM
                    acct.DoVlastnichRukou = existingAcct.DoVlastnichRukou
                    acct.TestDS = existingAcct.TestDS
                    acct.VoDZURL = existingAcct.VoDZURL
                    acct.OdesilatVODZ = existingAcct.OdesilatVODZ
                    acct.AutomatickyStahovatVODZ = existingAcct.AutomatickyStahovatVODZ
                    acct.LimitProObycejneZpravy = existingAcct.LimitProObycejneZpravy
                    ' Remove followed by the Add below moves the replacement to the end: [A, B, C]
                    ' with B re-imported becomes [A, C, B']. Exit For stops at the first match and
                    ' ends the loop over the list that was just changed.
                    Me._accts.Remove(existingAcct)
                    Exit For
                Next
                ' itm.Tag is the same object as acct, so the copied settings go into the list with
                ' it.
                Me._accts.Add(itm.Tag)
                itemFound = True
            End If
        Next

        ' With nothing checked, the list is unchanged and the form stays open.
        If Not itemFound Then
            MsgBox("Nebyl vybrán žádný účet pro import.", MsgBoxStyle.Information, "Import")
            Exit Sub
        End If
        MsgBox("Import proběhl úspěšně.", MsgBoxStyle.Information, "Import")
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class
