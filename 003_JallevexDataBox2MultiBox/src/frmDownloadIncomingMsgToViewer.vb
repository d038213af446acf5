' Downloads one incoming data message by its ID through a chosen account and shows its contents.
' On load, the account list is bound to the combo box, and downloading is disabled when there are
' no accounts. The download click builds a Connector for the selected account and picks the
' large-message or signed-message download by IsVoDZ. It then fills two property grids and a file
' grid, and closes the connector afterwards.
Imports Jallevex.DataBox2.Services
Imports Jallevex.DataBox2.Services.ISDSServices
Imports System.ComponentModel
Public Class frmDownloadIncomingMsgToViewer
    Friend Class DMFiles
        ''' <summary>
        ''' Wrapping the file array in a BindingList lets it serve as the DataSource of dgvFiles.
        ''' </summary>
        Private _files As BindingList(Of WSDM_Operations.tFilesArrayDmFile)
        Friend Sub New(files() As WSDM_Operations.tFilesArrayDmFile)
            _files = New BindingList(Of WSDM_Operations.tFilesArrayDmFile)(files)
        End Sub
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property Files() As BindingList(Of WSDM_Operations.tFilesArrayDmFile)
            Get
                Return _files
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Set by frmMain for the large-message button: the message is then downloaded as a large (VoDZ)
    ''' message through the account's VoDZ address.
    ''' </summary>
    Friend IsVoDZ As Boolean

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub frmDownloadIncomingMsgToViewer_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim lstAccts As List(Of IConfigAccount) = ConfigRunningValues.GetListOfAccount

        cboDataBox.DataSource = lstAccts

        ' DataBoxId becomes the combo's SelectedValue, which the download click passes to
        ' GetAcctByDataBoxId.
        cboDataBox.ValueMember = "DataBoxId"
        cboDataBox.DisplayMember = "Owner"

        ' With an empty list there is no account to look up, so the ID box and download button are
        ' disabled.
        If lstAccts.Count < 1 Then
            btnStahnout.Enabled = False
            txtID.Enabled = False
            MsgBox("Neexistuje účet, přes který by bylo možné stahovat datové zprávy.", MsgBoxStyle.Exclamation, "Stažení datové zprávy")
        End If
    End Sub

    Private Sub btnStahnout_Click(sender As Object, e As EventArgs) Handles btnStahnout.Click
        ' The download calls report failure through this variable instead of throwing, and it is
        ' checked once both paths have run.
        Dim except As Exception = Nothing
        If txtID.Text.Trim = "" Then
            txtState.Text = "Nebylo zadáno ID zprávy."
            Exit Sub
        End If

        ' Clearing earlier results first means a failed download leaves empty views rather than
        ' the previous message.
        pgMessage.SelectedObject = Nothing
        pgMessageData.SelectedObject = Nothing
        dgvFiles.DataSource = Nothing

        Dim acct As ConfigRunningValues.ConfigRunningAccount = ConfigRunningValues.GetAcctByDataBoxId(cboDataBox.SelectedValue)

        Dim connector As Connector
        ' If no connector can be made, the error goes to the status box and nothing is downloaded.
        Try
            connector = New Connector(acct)
        Catch ex As Exception
            txtState.Text = ex.Message
            Exit Sub
        End Try

        Dim downloadedMsg As Services.IncomingMessage
        If IsVoDZ Then
            downloadedMsg = Operations.DownloadVODZ(connector, except, txtID.Text)
        Else
            downloadedMsg = Operations.Operations_SignedMessageDownload(connector, txtID.Text, except)
        End If
        If Not except Is Nothing Then
            txtState.Text = except.Message
            MsgBox(except.Message & vbNewLine & except.StackTrace)
        Else
            txtState.Text = "OK"
            pgMessage.SelectedObject = downloadedMsg.ReturnedMessage
            pgMessageData.SelectedObject = downloadedMsg.ReturnedMessage.dmDm
            dgvFiles.DataSource = New DMFiles(downloadedMsg.ReturnedMessage.dmDm.dmFiles).Files
        End If

        ' The connector is closed whether the download failed or succeeded, and errors while
        ' closing are ignored.
        Try
            connector.Close()
        Catch ex As Exception

        End Try
    End Sub
End Class
