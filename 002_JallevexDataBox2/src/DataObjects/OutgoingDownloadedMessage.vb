' Represents one outgoing databox message, built either from stored values or from a
' WSDM_Info.tRecord returned by the ISDS service, together with fields for client matching. Both
' constructors assign Status and then call SetStatus, which turns the numeric state into a short
' Czech label in StatusDesc. The record constructor also keeps the raw record in MessageData and
' sets ISWasKlientFound according to whether a client id was given.
Imports Jallevex.DataBox2.Services.ISDSServices

Namespace DataObjects
    ''' <summary>
    ''' Class for managing downloaded outgoing databox messages
    ''' </summary>
    Public Class OutgoingDownloadedMessage

#Region "Constructor & Initialize"

        ''' <summary>
        ''' Fills the fields from stored values: the recipient name goes to ISKlientZaraditJako,
        ''' while Recipient, RecipientAddress and MessageData stay unset.
        ''' </summary>
        Sub New(msgId As String, acceptanceTime As DateTime?, deliveryTime As DateTime?, msgStatus As Integer, idRecipient As String, recipient As String, hasZfo As Boolean, archive As Boolean)
            Me.MsgId = msgId
            Me.AcceptanceTime = acceptanceTime
            Me.DeliveryTime = deliveryTime
            Status = msgStatus
            RecipientId = idRecipient
            ISKlientZaraditJako = recipient
            Me.HasZfo = hasZfo
            Archived = archive

            SetStatus()
        End Sub

        ''' <summary>
        ''' Parameters named like properties shadow them, so Me. is needed to reach the properties.
        ''' HasZfo, Archived, ChckDownload and ISKlientFoundType keep their defaults.
        ''' </summary>
        Sub New(record As WSDM_Info.tRecord, ISIsMessageIn As Boolean, ISIdKlient As Integer?, ISIdKlientAdr As Integer?, ISKlientZaraditJako As String)
            MsgId = record.dmID
            ' Milliseconds are dropped from both times; for example, 10:15:30.456 becomes
            ' 10:15:30.000 by adding -456 ms.
            If record.dmDeliveryTime.HasValue Then
                DeliveryTime = record.dmDeliveryTime.Value.AddMilliseconds(-1 * record.dmDeliveryTime.Value.Millisecond)
            End If
            If record.dmAcceptanceTime.HasValue Then
                AcceptanceTime = record.dmAcceptanceTime.Value.AddMilliseconds(-1 * record.dmAcceptanceTime.Value.Millisecond)
            End If
            Status = CInt(record.dmMessageStatus)
            RecipientId = record.dbIDRecipient
            Recipient = record.dmRecipient
            RecipientAddress = record.dmRecipientAddress

            Me.ISIdKlient = ISIdKlient
            Me.ISIdKlientAdr = ISIdKlientAdr
            If Me.ISIdKlient.HasValue Then
                ISWasKlientFound = True
            Else
                ISWasKlientFound = False
            End If
            ' An empty or Nothing name leaves ISKlientZaraditJako as Nothing.
            If Not String.IsNullOrEmpty(ISKlientZaraditJako) Then
                Me.ISKlientZaraditJako = ISKlientZaraditJako
            End If
            Me.ISIsMessageIn = ISIsMessageIn
            MessageData = record

            SetStatus()
        End Sub

        ''' <summary>
        ''' Statuses 1 to 10 each get a label, and any other value leaves StatusDesc unchanged,
        ''' which is Nothing for a new object.
        ''' </summary>
        Private Sub SetStatus()
            Select Case Status
                Case 1
                    StatusDesc = "podána"
                Case 2
                    StatusDesc = "+ čas.raz."
                Case 3
                    StatusDesc = "smazána(vir)"
                Case 4
                    StatusDesc = "dodána"
                Case 5
                    StatusDesc = "fikcí"
                Case 6
                    StatusDesc = "přihlášením"
                Case 7
                    StatusDesc = "stažena"
                Case 8
                    StatusDesc = "nedoručitelná"
                Case 9
                    StatusDesc = "smaz.obsah"
                Case 10
                    StatusDesc = "v trezoru"
            End Select
        End Sub

#End Region

#Region "Properties"

        Public Property MsgId As String

        Public Property ISIsMessageIn As Boolean

        ''' <summary>
        ''' Id vhodného klienta pro ISKlientAuto
        ''' </summary>
        Public Property ISIdKlient As Integer?

        ''' <summary>
        ''' Id vhodného klienta adresy pro ISKlientAuto
        ''' </summary>
        Public Property ISIdKlientAdr As Integer?

        Public Property ISKlientZaraditJako As String

        Public Property ISWasKlientFound As Boolean

        ''' <summary>
        ''' Typ vyhledání/nalezení klienta
        ''' </summary>
        Public Property ISKlientFoundType As Byte

        Public Property DeliveryTime As Date?

        Public Property AcceptanceTime As Date?

        Public Property StatusDesc As String

        Public Property Status As Integer

        Public Property RecipientId As String

        Public Property Recipient As String

        Public Property RecipientAddress As String

        Public Property Archived As Boolean

        Public Property HasZfo As Boolean

        ''' <summary>
        ''' Indikátor, zda již byl obsah distribuován
        ''' </summary>
        Public Property ChckDownload As Boolean

        ''' <summary>
        ''' Raw service record, set only by the record constructor and visible only inside the
        ''' assembly.
        ''' </summary>
        Friend Property MessageData As WSDM_Info.tRecord

#End Region

        ''' <summary>
        ''' Typ vyhledání/nalezení klienta (hodnoty jako v IncomingDownloadMessages)
        ''' </summary>
        Public Enum ISKlientFoundTypeEnum As Byte
            ''' <summary>
            ''' The values are not contiguous. ISKlientFoundType is a plain Byte, so these values
            ''' are stored there by conversion.
            ''' </summary>
            UnsupportedIsdsDbType = 1
            OneMatch = 2
            RecipientNotOnISNoDbMatch = 4
            RecipientOnISNoDbMatch = 10
            RecipientNotOnISMatch = 11
            NoSupportedIsdsDbType = 13
        End Enum


    End Class
End Namespace
