' Stands in for the ISDS web services: the data the stand-in keeps in its state file (XmlSerializer).

<XmlRoot("IsdsState")>
Public Class IsdsState
    Public Property NextMessageId As Long = 100000001
    Public Property NextAttachmentId As Long = 1
    <XmlArrayItem("Box")> Public Property Boxes As New List(Of Box)
    <XmlArrayItem("User")> Public Property Users As New List(Of User)
    <XmlArrayItem("Message")> Public Property Messages As New List(Of Message)
    <XmlArrayItem("Attachment")> Public Property Attachments As New List(Of Attachment)
End Class

''' <summary>A data box. dbType is a name of WSDB_Search.tDbType (FO, PO, OVM, ...).</summary>
Public Class Box
    <XmlAttribute> Public Property dbID As String
    <XmlAttribute> Public Property dbType As String
    Public Property firmName As String
    Public Property pnFirstName As String
    Public Property pnLastName As String
    Public Property ic As String
    Public Property biDate As Date?
    Public Property adCity As String
    Public Property adStreet As String
    Public Property adNumberInStreet As String
    Public Property adNumberInMunicipality As String
    Public Property adZipCode As String
    Public Property adState As String

    ''' <summary>The owner's address as messages show it, e.g. "Lipová 12, 60200 Brno".</summary>
    Public Function Address() As String
        Return adStreet & " " & If(adNumberInStreet, adNumberInMunicipality) & ", " & adZipCode & " " & adCity
    End Function

    ''' <summary>The owner's name as messages show it.</summary>
    Public Function Name() As String
        If Not String.IsNullOrEmpty(firmName) Then Return firmName
        Return (pnFirstName & " " & pnLastName).Trim()
    End Function
End Class

''' <summary>A login to one box. PasswordExpires empty: the password never expires.</summary>
Public Class User
    <XmlAttribute> Public Property UserName As String
    <XmlAttribute> Public Property Password As String
    <XmlAttribute> Public Property dbID As String
    Public Property PasswordExpires As Date?
End Class

''' <summary>A message: its envelope with files (the proxy type), state, times, events and state changes.</summary>
Public Class Message
    Public Property Dm As WSDM_Operations.tReturnedMessageDmDm
    <XmlAttribute> Public Property dmType As String = "V"
    <XmlAttribute> Public Property VoDZ As Boolean
    Public Property MessageStatus As Integer
    Public Property DeliveryTime As Date?
    Public Property AcceptanceTime As Date?
    Public Property HashAlgorithm As String
    Public Property HashValue As Byte()
    Public Property QTimestamp As Byte()
    Public Property AttachmentSize As Integer
    <XmlArrayItem("Event")> Public Property Events As New List(Of MessageEvent)
    <XmlArrayItem("Change")> Public Property StateChanges As New List(Of StateChange)
End Class

Public Class MessageEvent
    <XmlAttribute> Public Property Time As Date
    <XmlAttribute> Public Property Descr As String
End Class

Public Class StateChange
    <XmlAttribute> Public Property Time As Date
    <XmlAttribute> Public Property Status As Integer
End Class

''' <summary>A VoDZ attachment uploaded by a box, before CreateBigMessage refers to it.</summary>
Public Class Attachment
    <XmlAttribute> Public Property dmAttID As String
    <XmlAttribute> Public Property dbID As String
    <XmlAttribute> Public Property dmFileDescr As String
    <XmlAttribute> Public Property dmMimeType As String
    Public Property Content As Byte()
End Class
