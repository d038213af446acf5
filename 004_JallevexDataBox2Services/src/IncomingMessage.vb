Imports System.Security.Cryptography.Pkcs
Imports System.Text
Imports System.Xml.Linq
Imports System.Xml.Serialization
Imports Jallevex.DataBox2.Services.ISDSServices

'
' přijatá zpráva: obálka s přílohami a podepsaná zpráva (ZFO)
'
Public Class IncomingMessage

    Public Sub New()
    End Sub

    Public Property ReturnedMessage As WSDM_Operations.tReturnedMessage

    ''' <summary>
    ''' The signed message (PKCS#7 bytes) as the service returned it.
    ''' </summary>
    Public Property Signature As Byte()

    ''' <summary>
    ''' Dekóduje zprávu z podepsané zprávy (ZFO)
    ''' </summary>
    ''' <param name="signature">Podepsaná zpráva; PKCS#7 bytes</param>
    ''' <returns>Nothing when no signature came back.</returns>
    Public Shared Function GetIncomingMessageFromSignature(signature As Byte(), status As WSDM_Operations.tStatus) As IncomingMessage
        If signature Is Nothing Then
            Return Nothing
        End If
        ' The signed content is UTF-8 XML: any root holding dmReturnedMessage (with @dmType) in the
        ' message namespace. Its dmDm is the envelope with dmFiles in the v20 namespace, read as
        ' the service types are; dmHash (@algorithm), dmQTimestamp, dmDeliveryTime,
        ' dmAcceptanceTime, dmMessageStatus and dmAttachmentSize are in the message namespace.
        Dim cms As New SignedCms()
        cms.Decode(signature)
        Dim ns As XNamespace = "http://isds.czechpoint.cz/v20/message"
        Dim nsDm As XNamespace = "http://isds.czechpoint.cz/v20"
        Dim d As XDocument = XDocument.Parse(Encoding.UTF8.GetString(cms.ContentInfo.Content))
        Dim rm As XElement = d.Root.Element(ns + "dmReturnedMessage")
        Dim ser As New XmlSerializer(GetType(WSDM_Operations.tReturnedMessageDmDm), New XmlRootAttribute("dmDm") With {.Namespace = nsDm.NamespaceName})
        Dim msg As New WSDM_Operations.tReturnedMessage()
        msg.dmDm = CType(ser.Deserialize(New IO.StringReader(rm.Element(nsDm + "dmDm").ToString())), WSDM_Operations.tReturnedMessageDmDm)
        Dim h As XElement = rm.Element(ns + "dmHash")
        If h IsNot Nothing Then
            msg.dmHash = New WSDM_Operations.tHash() With {
                .Value = Convert.FromBase64String(h.Value),
                .algorithm = CStr(h.Attribute("algorithm"))
            }
        End If
        If Not String.IsNullOrEmpty(CStr(rm.Element(ns + "dmQTimestamp"))) Then
            msg.dmQTimestamp = Convert.FromBase64String(rm.Element(ns + "dmQTimestamp").Value)
        End If
        msg.dmDeliveryTime = ReadTime(rm.Element(ns + "dmDeliveryTime"))
        msg.dmAcceptanceTime = ReadTime(rm.Element(ns + "dmAcceptanceTime"))
        msg.dmMessageStatus = CStr(rm.Element(ns + "dmMessageStatus"))
        msg.dmAttachmentSize = CStr(rm.Element(ns + "dmAttachmentSize"))
        msg.dmType = CStr(rm.Attribute("dmType"))

        Return New IncomingMessage() With {.ReturnedMessage = msg, .Signature = signature}
    End Function

    ''' <summary>
    ''' A missing or empty (nil) time gives Nothing.
    ''' </summary>
    Private Shared Function ReadTime(el As XElement) As Date?
        If el Is Nothing OrElse String.IsNullOrEmpty(el.Value) Then
            Return Nothing
        End If
        Return CDate(el.Value)
    End Function
End Class
