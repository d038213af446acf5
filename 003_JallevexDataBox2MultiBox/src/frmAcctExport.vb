' Lists the accounts passed to Init, each with a check box, and writes the checked ones to an XML
' file the user picks. Init must run before the form loads, because Load walks that list to fill
' the list view and tags each row with its account. On OK the path is checked, a new document is
' started in _xml, and each checked row's account goes to AddAcctToExport. That method packs the
' account's fields into one string, passes the bytes through Fncs.DataEncrypt and appends the
' Base64 result as an Acct element.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Xml.Linq

Public Class frmAcctExport

    Dim _accts As BindingList(Of ConfigAccount)
    ''' <summary>
    ''' Rebuilt from scratch on each OK click and then filled by AddAcctToExport, so it must exist
    ''' before that method runs.
    ''' </summary>
    Dim _xml As XDocument

    Friend Sub Init(accts As BindingList(Of ConfigAccount))
        _accts = accts
    End Sub


    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmAcctExport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim itm As ListViewItem
        For Each acct As ConfigAccount In _accts
            itm = New ListViewItem(acct.Owner)
            itm.SubItems.Add(acct.DataBoxId)
            itm.SubItems.Add(acct.UserName)
            ' The row keeps the account object itself, which btnOK_Click hands on for each checked
            ' row.
            itm.Tag = acct
            Me.lvAccounts.Items.Add(itm)
        Next
    End Sub

    Private Sub btnFileName_Click(sender As Object, e As EventArgs) Handles btnFileName.Click
        Dim saveDialog As New SaveFileDialog()

        saveDialog.InitialDirectory = Application.StartupPath
        saveDialog.Filter = "Exported accounts (*.binacct)|*.binacct"

        If saveDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Me.txtFileName.Text = saveDialog.FileName
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If Me.txtFileName.Text.Trim() = "" Then
            MsgBox("Nebyla zadána platná cesta pro export.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Export")
            Exit Sub
        End If
        Dim dirPath As String = Path.GetDirectoryName(Me.txtFileName.Text)
        ' The folder must already exist, since Save creates only the file.
        If Not Directory.Exists(dirPath) Then
            MsgBox("Nebyla zadána platná cesta pro export.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Export")
            Exit Sub
        End If
        Dim itemFound As Boolean
        Me._xml = New XDocument
        ' The empty JallevexDS_1 element comes first, and the Acct elements are added after it as
        ' siblings under the root.
        _xml.Add(New XElement(XName.Get("ExportedAccounts")))
        _xml.Root.Add(New XElement(XName.Get("JallevexDS_1")))
        For Each itm As ListViewItem In Me.lvAccounts.Items
            If itm.Checked Then
                AddAcctToExport(itm.Tag)
                itemFound = True
            End If
        Next
        ' With nothing checked, no file is written and the form stays open.
        If Not itemFound Then
            MsgBox("Nebyl vybrán žádný účet pro export.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Export")
            Exit Sub
        End If
        ' Save replaces any existing file at that path.
        _xml.Save(Me.txtFileName.Text)
        MsgBox("Export proběhl úspěšně.", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, "Export")
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub AddAcctToExport(acct As ConfigAccount)
        ' Five fields are joined by ChrW(4) in a fixed order: owner, ID, user name, password,
        ' Disabled. That order decides each field's position in the packed string.
        Dim s As String = acct.Owner & ChrW(4) &
            acct.DataBoxId & ChrW(4) &
            acct.UserName & ChrW(4) &
            acct.Pwd & ChrW(4) &
            acct.Disabled.ToString
        ' Encoding.Unicode is UTF-16 little-endian with two bytes per character, so a 20-character
        ' string becomes 40 bytes.
        Dim dta As Byte() = Encoding.Unicode.GetBytes(s)
        Dim newLen As Integer
        Dim encrypted As Byte() = Fncs.DataEncrypt(dta, 0, dta.Length, newLen).ToArray
        ' Base64 turns the raw bytes into text an XML attribute can hold.
        Dim encryptedStr As String = Convert.ToBase64String(encrypted)
        Dim acctElement As XElement = New XElement(XName.Get("Acct"))
        ' Owner is also stored readable beside Data, so the file shows whose account each element
        ' holds.
        acctElement.Add(New XAttribute(XName.Get("Owner"), acct.Owner))
        acctElement.Add(New XAttribute(XName.Get("Data"), encryptedStr))
        _xml.Root.Add(acctElement)
    End Sub
End Class
