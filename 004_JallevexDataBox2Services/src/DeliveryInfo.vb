' Holds the delivery state of one data-box message as the web service reports it. Two shared
' factories fill it: one copies the status and delivery record from an unsigned answer, the other
' takes the status from a signed answer, parses the delivery record out of the PKCS#7 envelope in
' dmSignature and keeps those raw bytes as Signature. Every property except OperationStatus and
' Signature reads the stored delivery record, which only the factories set, so an instance made
' with the public constructor has no record behind those properties.
Imports System.Security.Cryptography.Pkcs
Imports System.Text
Imports System.Xml.Linq
Imports Jallevex.DataBox2.Services.ISDSServices

#Region "Informace"
'
' objekt obsahující informace o stavu zprávy 
'
Public Class DeliveryInfo

    Private _delivery As WSDM_Info.tDelivery
    Private _opStatus As WSDM_Info.tStatus
    Private _signature As Byte()
    ''' <summary>
    ''' Cached once for the class because an XmlSerializer built with an XmlRootAttribute generates
    ''' a new serialization assembly on each construction.
    ''' </summary>
    Private Shared ReadOnly _dmSerializer As New System.Xml.Serialization.XmlSerializer(GetType(WSDM_Info.tDeliveryDmDm), New System.Xml.Serialization.XmlRootAttribute("dmDm") With {.Namespace = "http://isds.czechpoint.cz/v20"})


    Public Sub New()
    End Sub

    ''' <summary>
    ''' Zkonstruuje nový objekt na základě odpovědi WS
    ''' </summary>
    ''' <param name="response">Odpověď z ws</param>
    Friend Shared Function CreateFromDeliveryMessageOutput(response As WSDM_Info.tDeliveryMessageOutput) As DeliveryInfo
        ' A missing answer yields Nothing rather than an empty object, so callers must check the
        ' result.
        If response Is Nothing Then
            Return Nothing
        End If
        Dim d As New DeliveryInfo()

        d._opStatus = response.dmStatus
        d._delivery = response.dmDelivery

        Return d
    End Function

    ''' <summary>
    ''' Zkonstruuje nový objekt na základě odpovědi WS
    ''' </summary>
    ''' <param name="response">Odpověď z WS</param>
    Friend Shared Function CreateFromSignedMessageOutput(response As WSDM_Info.tSignDelivMessOutput) As DeliveryInfo
        If response Is Nothing Then
            Return Nothing
        End If
        Dim d As New DeliveryInfo()

        d._opStatus = response.dmStatus
        d._delivery = GetDeliveryInfoFromSignature(response.dmSignature)
        d._signature = response.dmSignature

        Return d
    End Function

    ''' <summary>
    ''' Dekóduje informace o dodání z podepsané dodejky
    ''' </summary>
    ''' <param name="encodedDelivery">Podepsaná zpráva dodejky; PKCS#7 bytes</param>
    Private Shared Function GetDeliveryInfoFromSignature(encodedDelivery As Byte()) As WSDM_Info.tDelivery
        'dekódovat tělo deliver info v signature hodnotě odpovědi
        Dim cms As New SignedCms()
        ' Decode parses the CMS structure, and its embedded content is the delivery XML as UTF-8
        ' bytes.
        cms.Decode(encodedDelivery)
        Dim timeText As String
        Dim xmlStr As String = Encoding.UTF8.GetString(cms.ContentInfo.Content)
        Dim ns As XNamespace = "http://isds.czechpoint.cz/v20/delivery"
        Dim d As XDocument = XDocument.Parse(xmlStr)
        Dim info As New WSDM_Info.tDelivery()
        ' The root must have a dmDelivery child in the delivery namespace. The elements read below
        ' with .Value (acceptance time, delivery time, message status, timestamp and events) must
        ' exist or a NullReferenceException is thrown.
        Dim dmDelivery As XElement = d.Root.Element(ns + "dmDelivery")
        ' The envelope dmDm is in the v20 namespace and is read as the service type is.
        Dim nsDm As XNamespace = "http://isds.czechpoint.cz/v20"
        If dmDelivery.Element(nsDm + "dmDm") IsNot Nothing Then
            info.dmDm = CType(_dmSerializer.Deserialize(dmDelivery.Element(nsDm + "dmDm").CreateReader()), WSDM_Info.tDeliveryDmDm)
        End If
        ' An empty time element leaves the field without a value instead of failing in CDate.
        timeText = dmDelivery.Element(ns + "dmAcceptanceTime").Value
        If Not String.IsNullOrEmpty(timeText) Then
            info.dmAcceptanceTime = CDate(timeText)
        End If
        timeText = dmDelivery.Element(ns + "dmDeliveryTime").Value
        If Not String.IsNullOrEmpty(timeText) Then
            info.dmDeliveryTime = CDate(timeText)
        End If
        ' Drops the millisecond part. For example, 10:15:30.750 becomes 10:15:30.000 after
        ' AddMilliseconds(-750).
        If info.dmDeliveryTime.HasValue = True Then
            info.dmDeliveryTime = info.dmDeliveryTime.Value.AddMilliseconds(-1 * info.dmDeliveryTime.Value.Millisecond)
        End If
        If info.dmAcceptanceTime.HasValue = True Then
            info.dmAcceptanceTime = info.dmAcceptanceTime.Value.AddMilliseconds(-1 * info.dmAcceptanceTime.Value.Millisecond)
        End If
        'Optional
        If dmDelivery.Element(ns + "dmHash") IsNot Nothing Then
            ' Value holds the Base64-decoded element text, as the unsigned answer gives it.
            ' The algorithm attribute must be present or this throws.
            info.dmHash = New WSDM_Info.tHash() With {
                .Value = Convert.FromBase64String(dmDelivery.Element(ns + "dmHash").Value),
                .algorithm = dmDelivery.Element(ns + "dmHash").Attribute("algorithm").Value
            }
        End If

        info.dmMessageStatus = dmDelivery.Element(ns + "dmMessageStatus").Value
        ' The same rule applies here: the Base64 text, decoded.
        info.dmQTimestamp = Convert.FromBase64String(dmDelivery.Element(ns + "dmQTimestamp").Value)

        Dim eventList As New List(Of WSDM_Info.tEvent)
        ' Every child of dmEvents counts as one event whatever its name. Each child needs
        ' dmEventTime and dmEventDescr. An empty dmEvents yields an empty array, not Nothing.
        For Each xel As XElement In dmDelivery.Element(ns + "dmEvents").Elements()
            Dim evt As New WSDM_Info.tEvent() With {
                .dmEventTime = CDate(xel.Element(ns + "dmEventTime").Value),
                .dmEventDescr = xel.Element(ns + "dmEventDescr").Value
            }
            eventList.Add(evt)
        Next
        info.dmEvents = New WSDM_Info.tEventsArray() With {
            .dmEvent = eventList.ToArray()
        }
        Return info
    End Function

    ''' <summary>
    ''' Nothing when the signed receipt carried no dmDm element.
    ''' </summary>
    Public ReadOnly Property Dm As WSDM_Info.tDeliveryDmDm
        Get
            Return _delivery.dmDm
        End Get
    End Property

    Public ReadOnly Property HashAlgorithm As String
        Get
            ' HashAlgorithm and HashValue both return Nothing when the record has no hash.
            If _delivery.dmHash IsNot Nothing Then
                Return _delivery.dmHash.algorithm
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property HashValue As Byte()
        Get
            If _delivery.dmHash IsNot Nothing Then
                Return _delivery.dmHash.Value
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property QTimestamp As Byte()
        Get
            Return _delivery.dmQTimestamp
        End Get
    End Property

    Public ReadOnly Property DeliveryTime As Date?
        Get
            If _delivery.dmDeliveryTime.HasValue Then
                ' Truncates milliseconds on every read. For records from
                ' CreateFromDeliveryMessageOutput, this is the only place that happens.
                Return _delivery.dmDeliveryTime.Value.AddMilliseconds(-1 * _delivery.dmDeliveryTime.Value.Millisecond)
            End If
            Return _delivery.dmDeliveryTime
        End Get
    End Property

    Public ReadOnly Property AcceptanceTime As Date?
        Get
            If _delivery.dmAcceptanceTime.HasValue Then
                Return _delivery.dmAcceptanceTime.Value.AddMilliseconds(-1 * _delivery.dmAcceptanceTime.Value.Millisecond)
            End If
            Return _delivery.dmAcceptanceTime
        End Get
    End Property

    Public ReadOnly Property MessageStatus As String
        Get
            Return _delivery.dmMessageStatus
        End Get
    End Property

    Public ReadOnly Property Events As WSDM_Info.tEventsArray
        Get
            Return _delivery.dmEvents
        End Get
    End Property

    Public ReadOnly Property OperationStatus As WSDM_Info.tStatus
        Get
            Return _opStatus
        End Get
    End Property

    ''' <summary>
    ''' Only CreateFromSignedMessageOutput fills this, so it is Nothing for unsigned answers unless
    ''' set internally.
    ''' </summary>
    Public Property Signature As Byte()
        Get
            Return _signature
        End Get
        Friend Set(value As Byte())
            _signature = value
        End Set
    End Property
End Class
#End Region
