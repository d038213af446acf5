Namespace Forms
    ''' <summary>
    ''' Downloads the signed message (ZFO) of one message of the chosen account by its ID and saves it
    ''' as a .zfo file. A received message comes through SignedMessageDownload, a sent one through
    ''' SignedSentMessageDownload, and a large (VoDZ) received message through SignedBigMessageDownload.
    ''' </summary>
    Public Class frmZFOVODZ

        Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End Sub

        Private Sub frmZFOVODZ_Load(sender As Object, e As EventArgs) Handles Me.Load
            Dim lstAccts As List(Of IConfigAccount) = ConfigRunningValues.GetListOfAccount

            cboDataBox.DataSource = lstAccts
            cboDataBox.ValueMember = "DataBoxId"
            cboDataBox.DisplayMember = "Owner"

            If lstAccts.Count < 1 Then
                btnStahnout.Enabled = False
                txtID.Enabled = False
                MsgBox("Neexistuje účet, přes který by bylo možné stahovat datové zprávy.", MsgBoxStyle.Exclamation, "Stažení ZFO")
            End If
        End Sub

        Private Sub btnStahnout_Click(sender As Object, e As EventArgs) Handles btnStahnout.Click
            If txtID.Text.Trim = "" Then
                txtState.Text = "Nebylo zadáno ID zprávy."
                Exit Sub
            End If

            Dim dlg As New SaveFileDialog
            dlg.Filter = "Podepsané datové zprávy (*.zfo)|*.zfo"
            dlg.FileName = txtID.Text.Trim & ".zfo"
            If dlg.ShowDialog() = DialogResult.OK Then SaveZfo(dlg.FileName)
        End Sub

        ''' <summary>
        ''' Downloads the ZFO of the message in txtID and writes it to fileName; the outcome is shown
        ''' in txtState. Nothing is written when the download fails.
        ''' </summary>
        Friend Sub SaveZfo(fileName As String)
            Dim except As Exception = Nothing
            Dim zfo As Byte() = Nothing
            Dim msgId As String = txtID.Text.Trim

            Dim connector As Services.Connector
            Try
                connector = New Services.Connector(ConfigRunningValues.GetAcctByDataBoxId(cboDataBox.SelectedValue))
            Catch ex As Exception
                txtState.Text = ex.Message
                Exit Sub
            End Try

            If chckVoDZ.Checked Then
                Dim big = Services.Operations.VoDZ_SignedBigMessageDownload(connector, except, msgId)
                If except Is Nothing Then zfo = big.dmSignature
            Else
                Dim msg = Services.Operations.Operations_SignedMessageDownload(connector, msgId, except)
                If except Is Nothing Then
                    zfo = msg.Signature
                Else
                    ' Not a received message of this box: its sent messages are tried next.
                    except = Nothing
                    zfo = Services.Operations.Operations_SignedSentMessageDownload(connector, msgId, except)
                End If
            End If

            If except IsNot Nothing Then
                txtState.Text = except.Message
            ElseIf zfo Is Nothing Then
                txtState.Text = "ISDS nevrátil podepsanou zprávu."
            Else
                IO.File.WriteAllBytes(fileName, zfo)
                txtState.Text = "ZFO uloženo do " & fileName
            End If

            Try
                connector.Close()
            Catch ex As Exception

            End Try
        End Sub
    End Class
End Namespace
