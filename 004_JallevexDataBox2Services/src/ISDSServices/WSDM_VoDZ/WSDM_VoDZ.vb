Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ISDSServices.WSDM_VoDZ
    
    ''' <summary>
    ''' Every type here uses the same XML namespace. XmlSerializer skips elements from any other
    ''' namespace without an error, so a mismatch produces objects whose members are Nothing rather
    ''' than an exception. These classes are tool output, and hand edits are lost when the proxy is
    ''' regenerated.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class UploadAttachment
        
        ''' <summary>
        ''' Nothing here leaves the dmFile element out of the request entirely.
        ''' </summary>
        Private dmFileField As UploadAttachmentDmFile
        
        ''' <summary>
        ''' With no XmlElement attribute, the element is named after this property, so renaming the
        ''' property renames the dmFile element in the request. The same holds for every member in
        ''' these classes that has no explicit element name, so property names must keep their
        ''' current spelling and casing.
        ''' </summary>
        Public Property dmFile() As UploadAttachmentDmFile
            Get
                Return Me.dmFileField
            End Get
            Set
                ' The setter stores the reference as given, with no copy, so changes made
                ' afterwards to the same UploadAttachmentDmFile object, such as filling in
                ' dmEncodedContent, still appear when the request is serialized.
                Me.dmFileField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' One file sent for upload, written as a dmFile element with the content as a base64 child and
    ''' the mime type and description as attributes. On the writing side each of the three is left
    ''' out when Nothing, so an object created without setting anything still serializes, as an
    ''' empty dmFile element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class UploadAttachmentDmFile
        
        ''' <summary>
        ''' Nothing here omits the dmEncodedContent child altogether, while a zero-length array
        ''' writes the element with no text between its tags, so the two produce different requests
        ''' even though neither carries any bytes.
        ''' </summary>
        Private dmEncodedContentField() As Byte
        
        ''' <summary>
        ''' Written as the dmMimeType attribute of the dmFile element with whatever text is
        ''' assigned; nothing in this class ties it to the bytes held in dmEncodedContent.
        ''' </summary>
        Private dmMimeTypeField As String
        
        ''' <summary>
        ''' Attributes carry no order in XML, so the order of dmMimeType and dmFileDescr among these
        ''' fields does not affect the output; only element members, such as dmEncodedContent,
        ''' depend on declaration order.
        ''' </summary>
        Private dmFileDescrField As String
        
        ''' <summary>
        ''' Base64 grows the payload by a third, because every 3 bytes become 4 characters. A 30 MB
        ''' file travels as about 40 MB of text, and the whole array is held in memory while it is
        ''' sent.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public Property dmEncodedContent() As Byte()
            Get
                ' The getter returns the stored array itself, not a copy, so writing into its
                ' bytes after assignment changes what is sent, and a caller that reuses one buffer
                ' for several files must give each file its own array.
                Return Me.dmEncodedContentField
            End Get
            Set
                Me.dmEncodedContentField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Characters such as &amp;, &lt; and quotes in the string are escaped by the XML writer
        ''' during serialization, so the mime type is assigned as plain text; text that is already
        ''' escaped would be escaped a second time.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dmMimeType() As String
            Get
                Return Me.dmMimeTypeField
            End Get
            Set
                Me.dmMimeTypeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dmFileDescr() As String
            Get
                Return Me.dmFileDescrField
            End Get
            Set
                Me.dmFileDescrField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Unlike the anonymous types here, this is a named schema type, so any element declared as
    ''' tHash maps to it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tHash
        
        ''' <summary>
        ''' Written as the algorithm attribute on the same element whose text is the digest. Nothing
        ''' drops the attribute and leaves the digest text on the element with no algorithm named
        ''' beside it.
        ''' </summary>
        Private algorithmField As String
        
        ''' <summary>
        ''' Holds the raw digest bytes. Base64 conversion happens only inside the serializer, in
        ''' both directions, so code that computes a hash assigns the bytes from the hash function
        ''' directly and never encodes them itself.
        ''' </summary>
        Private valueField() As Byte
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property algorithm() As String
            Get
                Return Me.algorithmField
            End Get
            Set
                Me.algorithmField = value
            End Set
        End Property
        
        ''' <summary>
        ''' XmlText puts the base64 digest in the element's own text, with algorithm as an attribute
        ''' beside it. A 32-byte digest becomes 44 characters, ending in one "=" of padding.
        ''' </summary>
        <System.Xml.Serialization.XmlTextAttribute(DataType:="base64Binary")>  _
        Public Property Value() As Byte()
            Get
                ' Digests must be compared element by element: Equals on two arrays compares
                ' references, so a digest decoded from a reply is never Equal to a separately
                ' computed array, even when every byte matches.
                Return Me.valueField
            End Get
            Set
                Me.valueField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' This holds the content of one file, chosen through the type assigned to Item.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tFile
        
        ''' <summary>
        ''' This holds one of two alternatives, so a file carries at most one content element.
        ''' </summary>
        Private itemField As Object
        
        ''' <summary>
        ''' The runtime type of Item chooses the element name. A Byte() array is written as
        ''' dmEncodedContent in base64, and an XmlElement as dmXMLContent. Any other type makes
        ''' serialization throw InvalidOperationException, and Nothing writes neither element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("dmEncodedContent", GetType(Byte()), DataType:="base64Binary"),  _
         System.Xml.Serialization.XmlElementAttribute("dmXMLContent", GetType(System.Xml.XmlElement))>  _
        Public Property Item() As Object
            Get
                ' After a reply is read, the getter returns a Byte() array when dmEncodedContent
                ' was present and an XmlElement when dmXMLContent was present, so callers test
                ' with TypeOf before casting; Nothing means neither element arrived.
                Return Me.itemField
            End Get
            Set
                ' Any Object is accepted here, and the type is checked only when the enclosing
                ' object is serialized, so assigning, for example, a String of base64 text
                ' succeeds now and fails later, far from this setter.
                Me.itemField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' A reply carrying a message identifier and its status. Both members are plain elements with
    ''' no IsNullable attribute, so either stays Nothing when the reply leaves it out; read dmStatus
    ''' before relying on dmID.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tBigMessageOutput
        
        ''' <summary>
        ''' The identifier is kept as text and never parsed here, so its exact characters, including
        ''' any leading zeros, pass through unchanged and are compared as strings.
        ''' </summary>
        Private dmIDField As String
        
        Private dmStatusField As tStatus
        
        Public Property dmID() As String
            Get
                Return Me.dmIDField
            End Get
            Set
                Me.dmIDField = value
            End Set
        End Property
        
        Public Property dmStatus() As tStatus
            Get
                ' Returns Nothing when the reply had no dmStatus element, so reading
                ' dmStatus.dmStatusCode without a check throws NullReferenceException on such a
                ' reply.
                Return Me.dmStatusField
            End Get
            Set
                Me.dmStatusField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Every response type here carries this status. Both members are plain elements omitted when
    ''' Nothing, so a reply without a message leaves dmStatusMessage as Nothing, not "".
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tStatus
        
        ''' <summary>
        ''' Status codes are held and compared as strings, so "1" and "01" count as different codes
        ''' here even though they name the same number; compare with the exact text the reply
        ''' carries.
        ''' </summary>
        Private dmStatusCodeField As String
        
        Private dmStatusMessageField As String
        
        Public Property dmStatusCode() As String
            Get
                Return Me.dmStatusCodeField
            End Get
            Set
                Me.dmStatusCodeField = value
            End Set
        End Property
        
        Public Property dmStatusMessage() As String
            Get
                Return Me.dmStatusMessageField
            End Get
            Set
                Me.dmStatusMessageField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Envelope members are written in declaration order, and that order sets the element sequence
    ''' in the request. Keep it when adding or moving properties.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tBigMessEnvelope
        
        ''' <summary>
        ''' Serialized untouched, a new envelope writes 17 nil elements, one for each of the 16
        ''' string members and one for dmPublishOwnID, since all 17 carry IsNullable. Setting a
        ''' string member to "" instead writes an empty element that is not nil.
        ''' </summary>
        Private dmSenderOrgUnitField As String
        
        ''' <summary>
        ''' Follows dmSenderOrgUnit in the sequence. The sender unit can be given there as free
        ''' text, here as integer text, or in both, because nothing in this class links the two
        ''' values or checks that they agree.
        ''' </summary>
        Private dmSenderOrgUnitNumField As String
        
        ''' <summary>
        ''' No format or length check is made on this side; whatever text is assigned becomes the
        ''' element content, so a mistyped identifier is sent exactly as typed.
        ''' </summary>
        Private dbIDRecipientField As String
        
        Private dmRecipientOrgUnitField As String
        
        ''' <summary>
        ''' Integer text like dmSenderOrgUnitNum, while dmRecipientOrgUnit just above takes any
        ''' text; as with the sender pair, the two recipient unit members are set independently.
        ''' </summary>
        Private dmRecipientOrgUnitNumField As String
        
        Private dmToHandsField As String
        
        ''' <summary>
        ''' Free text written as element content. Markup characters such as &lt; and &amp; are
        ''' escaped by the writer, so the annotation is assigned exactly as it should read, with no
        ''' manual escaping.
        ''' </summary>
        Private dmAnnotationField As String
        
        ''' <summary>
        ''' Sender and recipient members alternate in this stretch of the sequence: recipient
        ''' reference number, sender reference number, recipient ident, sender ident. Keep that
        ''' alternation when moving any of the four, since the element order follows the property
        ''' order.
        ''' </summary>
        Private dmRecipientRefNumberField As String
        
        Private dmSenderRefNumberField As String
        
        Private dmRecipientIdentField As String
        
        Private dmSenderIdentField As String
        
        Private dmLegalTitleLawField As String
        
        Private dmLegalTitleYearField As String
        
        ''' <summary>
        ''' Unlike dmLegalTitleLaw and dmLegalTitleYear, the section, paragraph and point members
        ''' are plain strings with no integer data type, so text such as "3a" is written as given;
        ''' only the first two legal title members are bound to digits.
        ''' </summary>
        Private dmLegalTitleSectField As String
        
        Private dmLegalTitleParField As String
        
        Private dmLegalTitlePointField As String
        
        Private dmPersonalDeliveryField As System.Nullable(Of Boolean)
        
        ''' <summary>
        ''' All three Specified flags start False, so a new envelope sends none of the three
        ''' optional Boolean elements until the caller sets the matching flag.
        ''' </summary>
        Private dmPersonalDeliveryFieldSpecified As Boolean
        
        ''' <summary>
        ''' Setting dmAllowSubstDelivery to False without its flag sends no element, leaving the
        ''' request identical to one where the member was never touched; the value takes effect only
        ''' through the flag kept in the next field.
        ''' </summary>
        Private dmAllowSubstDeliveryField As System.Nullable(Of Boolean)
        
        Private dmAllowSubstDeliveryFieldSpecified As Boolean
        
        Private dmOVMField As System.Nullable(Of Boolean)
        
        Private dmOVMFieldSpecified As Boolean
        
        ''' <summary>
        ''' When set, the referenced object supplies both the IdLevel attribute and the Boolean text
        ''' of the dmPublishOwnID element; the envelope keeps that reference, so edits made to the
        ''' object after assignment are still serialized.
        ''' </summary>
        Private dmPublishOwnIDField As tBigMessEnvelopeDmPublishOwnID
        
        ''' <summary>
        ''' Declared last, yet it never enters the element sequence: as an attribute it is written
        ''' on the envelope's opening tag, before any child element, wherever it sits among the
        ''' fields.
        ''' </summary>
        Private dmTypeField As String
        
        ''' <summary>
        ''' IsNullable makes a Nothing string go out as an xsi:nil element rather than being
        ''' omitted. The same holds for every other envelope member marked IsNullable.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmSenderOrgUnit() As String
            Get
                Return Me.dmSenderOrgUnitField
            End Get
            Set
                Me.dmSenderOrgUnitField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The schema type is integer but the value is held as a String, so no Int32 range limit
        ''' applies on this side. The text must be a plain decimal integer such as "12".
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", IsNullable:=true)>  _
        Public Property dmSenderOrgUnitNum() As String
            Get
                Return Me.dmSenderOrgUnitNumField
            End Get
            Set
                Me.dmSenderOrgUnitNumField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dbIDRecipient() As String
            Get
                Return Me.dbIDRecipientField
            End Get
            Set
                Me.dbIDRecipientField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmRecipientOrgUnit() As String
            Get
                Return Me.dmRecipientOrgUnitField
            End Get
            Set
                Me.dmRecipientOrgUnitField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", IsNullable:=true)>  _
        Public Property dmRecipientOrgUnitNum() As String
            Get
                Return Me.dmRecipientOrgUnitNumField
            End Get
            Set
                Me.dmRecipientOrgUnitNumField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmToHands() As String
            Get
                Return Me.dmToHandsField
            End Get
            Set
                Me.dmToHandsField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmAnnotation() As String
            Get
                Return Me.dmAnnotationField
            End Get
            Set
                Me.dmAnnotationField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmRecipientRefNumber() As String
            Get
                Return Me.dmRecipientRefNumberField
            End Get
            Set
                Me.dmRecipientRefNumberField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmSenderRefNumber() As String
            Get
                Return Me.dmSenderRefNumberField
            End Get
            Set
                Me.dmSenderRefNumberField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmRecipientIdent() As String
            Get
                Return Me.dmRecipientIdentField
            End Get
            Set
                Me.dmRecipientIdentField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmSenderIdent() As String
            Get
                Return Me.dmSenderIdentField
            End Get
            Set
                Me.dmSenderIdentField = value
            End Set
        End Property
        
        ''' <summary>
        ''' This is xs:integer text. An empty string is not a valid integer, so leave the value
        ''' Nothing (sent as nil) rather than "" when there is no value.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", IsNullable:=true)>  _
        Public Property dmLegalTitleLaw() As String
            Get
                Return Me.dmLegalTitleLawField
            End Get
            Set
                Me.dmLegalTitleLawField = value
            End Set
        End Property
        
        ''' <summary>
        ''' This is integer text like dmLegalTitleLaw, with the same rule: digits only, or Nothing
        ''' for nil.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", IsNullable:=true)>  _
        Public Property dmLegalTitleYear() As String
            Get
                Return Me.dmLegalTitleYearField
            End Get
            Set
                Me.dmLegalTitleYearField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmLegalTitleSect() As String
            Get
                Return Me.dmLegalTitleSectField
            End Get
            Set
                Me.dmLegalTitleSectField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmLegalTitlePar() As String
            Get
                Return Me.dmLegalTitleParField
            End Get
            Set
                Me.dmLegalTitleParField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmLegalTitlePoint() As String
            Get
                Return Me.dmLegalTitlePointField
            End Get
            Set
                Me.dmLegalTitlePointField = value
            End Set
        End Property
        
        ''' <summary>
        ''' With IsNullable and the flag set, a Nothing value goes out as an empty element marked
        ''' xsi:nil="true" instead of being dropped. To leave the element out entirely, clear
        ''' dmPersonalDeliverySpecified.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmPersonalDelivery() As System.Nullable(Of Boolean)
            Get
                Return Me.dmPersonalDeliveryField
            End Get
            Set
                ' Assigning a value here never sets dmPersonalDeliverySpecified; the two are
                ' independent, so set both, in either order, before the envelope is serialized, or
                ' the value is left out without any error.
                Me.dmPersonalDeliveryField = value
            End Set
        End Property
        
        ''' <summary>
        ''' XmlSerializer writes dmPersonalDelivery only while this flag is True, so setting the
        ''' value alone leaves the element out of the request. After a reply is read, the flag is
        ''' True exactly when the element was present.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property dmPersonalDeliverySpecified() As Boolean
            Get
                Return Me.dmPersonalDeliveryFieldSpecified
            End Get
            Set
                Me.dmPersonalDeliveryFieldSpecified = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmAllowSubstDelivery() As System.Nullable(Of Boolean)
            Get
                Return Me.dmAllowSubstDeliveryField
            End Get
            Set
                Me.dmAllowSubstDeliveryField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The rule is the same as for dmPersonalDeliverySpecified: dmAllowSubstDelivery is sent
        ''' only while this is True, whatever value it holds.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property dmAllowSubstDeliverySpecified() As Boolean
            Get
                Return Me.dmAllowSubstDeliveryFieldSpecified
            End Get
            Set
                Me.dmAllowSubstDeliveryFieldSpecified = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmOVM() As System.Nullable(Of Boolean)
            Get
                Return Me.dmOVMField
            End Get
            Set
                ' As with the other two Boolean members, this setter leaves dmOVMSpecified as it
                ' was, so code that sets dmOVM must set the flag too.
                Me.dmOVMField = value
            End Set
        End Property
        
        ''' <summary>
        ''' dmOVM is sent only while this is True. False omits the element even when dmOVM holds
        ''' True or False.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property dmOVMSpecified() As Boolean
            Get
                Return Me.dmOVMFieldSpecified
            End Get
            Set
                Me.dmOVMFieldSpecified = value
            End Set
        End Property
        
        ''' <summary>
        ''' A Nothing reference here goes out as a nil element, not as a missing one.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmPublishOwnID() As tBigMessEnvelopeDmPublishOwnID
            Get
                Return Me.dmPublishOwnIDField
            End Get
            Set
                Me.dmPublishOwnIDField = value
            End Set
        End Property
        
        ''' <summary>
        ''' This is written as an attribute on the envelope element rather than as a child. Nothing
        ''' leaves it out.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dmType() As String
            Get
                Return Me.dmTypeField
            End Get
            Set
                Me.dmTypeField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Gives dmPublishOwnID one attribute and Boolean text content, so the element carries IdLevel
    ''' beside the text "true" or "false" and has no child elements.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tBigMessEnvelopeDmPublishOwnID
        
        Private idLevelField As String
        
        ''' <summary>
        ''' Reading also accepts "1" and "0" as the element text, since xs:boolean allows those
        ''' forms and they parse to True and False.
        ''' </summary>
        Private valueField As Boolean
        
        ''' <summary>
        ''' This is an integer attribute held as a string. Nothing leaves the attribute out.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="integer")>  _
        Public Property IdLevel() As String
            Get
                Return Me.idLevelField
            End Get
            Set
                Me.idLevelField = value
            End Set
        End Property
        
        ''' <summary>
        ''' This is written as the element's text, "true" or "false". As a plain Boolean it defaults
        ''' to False and is always written when the parent object exists.
        ''' </summary>
        <System.Xml.Serialization.XmlTextAttribute()>  _
        Public Property Value() As Boolean
            Get
                Return Me.valueField
            End Get
            Set
                Me.valueField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' This is the request body for a large message: one envelope and the set of files.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tBigMessageInput
        
        ''' <summary>
        ''' Written before dmFiles because it is declared first. This member has no IsNullable
        ''' attribute, so a Nothing envelope omits the dmEnvelope element entirely instead of
        ''' sending nil, unlike the members inside the envelope.
        ''' </summary>
        Private dmEnvelopeField As tBigMessEnvelope
        
        ''' <summary>
        ''' Nothing omits the dmFiles wrapper, while an object whose two arrays are both Nothing
        ''' writes an empty dmFiles element, so the two cases differ in the XML though neither
        ''' carries a file.
        ''' </summary>
        Private dmFilesField As tBigMessageInputDmFiles
        
        Public Property dmEnvelope() As tBigMessEnvelope
            Get
                Return Me.dmEnvelopeField
            End Get
            Set
                Me.dmEnvelopeField = value
            End Set
        End Property
        
        Public Property dmFiles() As tBigMessageInputDmFiles
            Get
                Return Me.dmFilesField
            End Get
            Set
                Me.dmFilesField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Inline files and references to uploaded attachments are kept in two separate arrays.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tBigMessageInputDmFiles
        
        ''' <summary>
        ''' Arrays here are fixed in size, so adding a reference means copying into a larger array
        ''' and assigning it back through the property; changing an existing entry in place needs no
        ''' reassignment, since the property keeps the array itself.
        ''' </summary>
        Private dmExtFileField() As tBigMessageInputDmFilesDmExtFile
        
        Private dmFileField() As tBigMessageInputDmFilesDmFile
        
        ''' <summary>
        ''' Each array entry becomes its own dmExtFile sibling with no wrapper element. Nothing or
        ''' an empty array writes none.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("dmExtFile")>  _
        Public Property dmExtFile() As tBigMessageInputDmFilesDmExtFile()
            Get
                Return Me.dmExtFileField
            End Get
            Set
                Me.dmExtFileField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Members are written in declaration order, so every dmExtFile precedes every dmFile in
        ''' the output. Reading fills each array separately, so any interleaving of the two kinds in
        ''' a reply is lost. Keep this property order when editing, because the element sequence
        ''' follows it.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("dmFile")>  _
        Public Property dmFile() As tBigMessageInputDmFilesDmFile()
            Get
                Return Me.dmFileField
            End Get
            Set
                Me.dmFileField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' This refers to an attachment by dmAttID instead of carrying its bytes. All members are
    ''' attributes, so the dmExtFile element itself has no content.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tBigMessageInputDmFilesDmExtFile
        
        ''' <summary>
        ''' Carried as an attribute with the same name that inline dmFile entries use, so both kinds
        ''' of entry state their metadata type the same way; the text is written exactly as
        ''' assigned.
        ''' </summary>
        Private dmFileMetaTypeField As String
        
        ''' <summary>
        ''' UploadAttachmentResponse returns a dmAttID string as well, so a value read from that
        ''' reply can be assigned here with no conversion; here it is an attribute, there a child
        ''' element.
        ''' </summary>
        Private dmAttIDField As String
        
        ''' <summary>
        ''' UploadAttachmentResponseDmAttHash1 holds its hash in Value and its algorithm in
        ''' AttHashAlg, both Strings, so they can be copied into dmAttHash1 and dmAttHash1Alg
        ''' unchanged; the reply's element text and attribute become two attributes here.
        ''' </summary>
        Private dmAttHash1Field As String
        
        Private dmAttHash1AlgField As String
        
        ''' <summary>
        ''' The second hash and its algorithm follow the same pattern as the first pair and map from
        ''' UploadAttachmentResponseDmAttHash2 in the same way; each of the four hash attributes is
        ''' set on its own.
        ''' </summary>
        Private dmAttHash2Field As String
        
        Private dmAttHash2AlgField As String
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dmFileMetaType() As String
            Get
                Return Me.dmFileMetaTypeField
            End Get
            Set
                Me.dmFileMetaTypeField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Nothing omits this attribute, as it does for every XmlAttribute member in these classes.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dmAttID() As String
            Get
                Return Me.dmAttIDField
            End Get
            Set
                Me.dmAttIDField = value
            End Set
        End Property
        
        ''' <summary>
        ''' This is a plain string attribute, so the hash text is sent exactly as given. Unlike
        ''' tHash.Value, it gets no base64 conversion on this side.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dmAttHash1() As String
            Get
                Return Me.dmAttHash1Field
            End Get
            Set
                Me.dmAttHash1Field = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dmAttHash1Alg() As String
            Get
                Return Me.dmAttHash1AlgField
            End Get
            Set
                Me.dmAttHash1AlgField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dmAttHash2() As String
            Get
                Return Me.dmAttHash2Field
            End Get
            Set
                Me.dmAttHash2Field = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dmAttHash2Alg() As String
            Get
                Return Me.dmAttHash2AlgField
            End Get
            Set
                Me.dmAttHash2AlgField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' An inline file: the content is a child element and the metadata is carried in attributes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tBigMessageInputDmFilesDmFile
        
        ''' <summary>
        ''' Unlike tFile, the content here can only be bytes: this entry has no alternative element
        ''' for XML content, so XML content has to be supplied as its bytes.
        ''' </summary>
        Private dmEncodedContentField() As Byte
        
        Private dmFileMetaTypeField As String
        
        Private dmFileDescrField As String
        
        Private dmMimeTypeField As String
        
        ''' <summary>
        ''' This uses the same base64 encoding and size growth as UploadAttachmentDmFile. Assign the
        ''' raw bytes here, not a string that is already encoded.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public Property dmEncodedContent() As Byte()
            Get
                Return Me.dmEncodedContentField
            End Get
            Set
                Me.dmEncodedContentField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dmFileMetaType() As String
            Get
                Return Me.dmFileMetaTypeField
            End Get
            Set
                Me.dmFileMetaTypeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dmFileDescr() As String
            Get
                Return Me.dmFileDescrField
            End Get
            Set
                Me.dmFileDescrField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dmMimeType() As String
            Get
                Return Me.dmMimeTypeField
            End Get
            Set
                Me.dmMimeTypeField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' This is the upload reply. dmStatus comes back beside the attachment identifier and both
    ''' hashes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class UploadAttachmentResponse
        
        ''' <summary>
        ''' Plain text, and Nothing when the reply has no dmAttID element, so check dmStatus and
        ''' test for Nothing before passing the identifier on to a dmExtFile entry.
        ''' </summary>
        Private dmAttIDField As String
        
        ''' <summary>
        ''' Unlike the plain string hashes of tBigMessageInputDmFilesDmExtFile, each reply hash is
        ''' an element whose text is the hash and whose AttHashAlg attribute names its algorithm.
        ''' </summary>
        Private dmAttHash1Field As UploadAttachmentResponseDmAttHash1
        
        ''' <summary>
        ''' A separate class from the one for dmAttHash1 despite the identical shape, so an object
        ''' of one type cannot be assigned where the other is expected; copy AttHashAlg and Value
        ''' across instead.
        ''' </summary>
        Private dmAttHash2Field As UploadAttachmentResponseDmAttHash2
        
        Private dmStatusField As tStatus
        
        Public Property dmAttID() As String
            Get
                Return Me.dmAttIDField
            End Get
            Set
                Me.dmAttIDField = value
            End Set
        End Property
        
        Public Property dmAttHash1() As UploadAttachmentResponseDmAttHash1
            Get
                Return Me.dmAttHash1Field
            End Get
            Set
                Me.dmAttHash1Field = value
            End Set
        End Property
        
        Public Property dmAttHash2() As UploadAttachmentResponseDmAttHash2
            Get
                Return Me.dmAttHash2Field
            End Get
            Set
                Me.dmAttHash2Field = value
            End Set
        End Property
        
        Public Property dmStatus() As tStatus
            Get
                Return Me.dmStatusField
            End Get
            Set
                Me.dmStatusField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' This request names the message by dmID and the attachment within it by attNum.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class DownloadAttachment
        
        ''' <summary>
        ''' Plain element with no IsNullable attribute, so Nothing leaves dmID out of the request
        ''' rather than sending nil. It is written before attNum because it is declared first.
        ''' </summary>
        Private dmIDField As String
        
        Private attNumField As String
        
        Public Property dmID() As String
            Get
                Return Me.dmIDField
            End Get
            Set
                Me.dmIDField = value
            End Set
        End Property
        
        ''' <summary>
        ''' attNum is xs:integer text, so attachment number 1 is passed as "1". This element is not
        ''' nullable, so Nothing omits it instead of sending nil.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer")>  _
        Public Property attNum() As String
            Get
                Return Me.attNumField
            End Get
            Set
                Me.attNumField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Reply to DownloadAttachment holding one file and the status. A Nothing dmFile after reading
    ''' means the reply had no dmFile element, in which case dmStatus is the only member that can
    ''' hold anything.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class DownloadAttachmentResponse
        
        Private dmFileField As DownloadAttachmentResponseDmFile
        
        Private dmStatusField As tStatus
        
        Public Property dmFile() As DownloadAttachmentResponseDmFile
            Get
                Return Me.dmFileField
            End Get
            Set
                Me.dmFileField = value
            End Set
        End Property
        
        Public Property dmStatus() As tStatus
            Get
                Return Me.dmStatusField
            End Get
            Set
                Me.dmStatusField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Carries the same four members as tBigMessageInputDmFilesDmFile in a different field order.
    ''' Since the three metadata members are attributes, that order does not change the XML, but the
    ''' two classes are unrelated, so moving a downloaded file into a new message is a
    ''' member-by-member copy.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class DownloadAttachmentResponseDmFile
        
        Private dmEncodedContentField() As Byte
        
        Private dmFileMetaTypeField As String
        
        Private dmMimeTypeField As String
        
        Private dmFileDescrField As String
        
        ''' <summary>
        ''' This is filled by decoding base64 text from the reply. A 30 MB file arrives as about 40
        ''' MB of text before decoding.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public Property dmEncodedContent() As Byte()
            Get
                Return Me.dmEncodedContentField
            End Get
            Set
                Me.dmEncodedContentField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dmFileMetaType() As String
            Get
                Return Me.dmFileMetaTypeField
            End Get
            Set
                Me.dmFileMetaTypeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dmMimeType() As String
            Get
                Return Me.dmMimeTypeField
            End Get
            Set
                Me.dmMimeTypeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dmFileDescr() As String
            Get
                Return Me.dmFileDescrField
            End Get
            Set
                Me.dmFileDescrField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' The whole message is held as one byte array and sent as base64, with the same one-third
    ''' growth as file content.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class AuthenticateBigMessage
        
        ''' <summary>
        ''' Nothing omits the dmMessage element and a zero-length array writes an empty one. The raw
        ''' bytes are assigned and the serializer produces the base64 text, so bytes that are
        ''' already base64 text would be encoded twice.
        ''' </summary>
        Private dmMessageField() As Byte
        
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public Property dmMessage() As Byte()
            Get
                Return Me.dmMessageField
            End Get
            Set
                Me.dmMessageField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Reply to AuthenticateBigMessage. Taken together, dmAuthResultSpecified and dmAuthResult give
    ''' three outcomes for the result: absent, nil, or a Boolean, and the status element arrives
    ''' beside them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class AuthenticateBigMessageResponse
        
        ''' <summary>
        ''' The value is paired with dmAuthResultSpecified, because Nothing alone cannot tell an
        ''' absent element from a nil one.
        ''' </summary>
        Private dmAuthResultField As System.Nullable(Of Boolean)
        
        Private dmAuthResultFieldSpecified As Boolean
        
        Private dmStatusField As tStatus
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmAuthResult() As System.Nullable(Of Boolean)
            Get
                Return Me.dmAuthResultField
            End Get
            Set
                Me.dmAuthResultField = value
            End Set
        End Property
        
        ''' <summary>
        ''' On a reply, False here means the element was absent. True with dmAuthResult Nothing
        ''' means it arrived as nil. Check this flag before treating dmAuthResult as an answer.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property dmAuthResultSpecified() As Boolean
            Get
                Return Me.dmAuthResultFieldSpecified
            End Get
            Set
                Me.dmAuthResultFieldSpecified = value
            End Set
        End Property
        
        Public Property dmStatus() As tStatus
            Get
                Return Me.dmStatusField
            End Get
            Set
                Me.dmStatusField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Reply with two plain elements, the signature and the status, written in that order when
    ''' serialized.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class SignedBigMessageDownloadResponse
        
        ''' <summary>
        ''' This holds the signature bytes decoded from base64. It stays Nothing when the reply has
        ''' no dmSignature element.
        ''' </summary>
        Private dmSignatureField() As Byte
        
        Private dmStatusField As tStatus
        
        ''' <summary>
        ''' No IsNullable here, so unlike dmQTimestamp in
        ''' BigMessageDownloadResponseDmReturnedMessage a Nothing array is omitted on writing rather
        ''' than sent as nil.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public Property dmSignature() As Byte()
            Get
                Return Me.dmSignatureField
            End Get
            Set
                Me.dmSignatureField = value
            End Set
        End Property
        
        Public Property dmStatus() As tStatus
            Get
                Return Me.dmStatusField
            End Get
            Set
                Me.dmStatusField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Same shape as SignedBigMessageDownloadResponse, but a distinct class with no shared base, so
    ''' code handling both replies must treat them separately or copy dmSignature and dmStatus
    ''' across.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class SignedSentBigMessageDownloadResponse
        
        ''' <summary>
        ''' The signature bytes are decoded the same way as in SignedBigMessageDownloadResponse, and
        ''' stay Nothing when the element is absent.
        ''' </summary>
        Private dmSignatureField() As Byte
        
        Private dmStatusField As tStatus
        
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public Property dmSignature() As Byte()
            Get
                Return Me.dmSignatureField
            End Get
            Set
                Me.dmSignatureField = value
            End Set
        End Property
        
        Public Property dmStatus() As tStatus
            Get
                Return Me.dmStatusField
            End Get
            Set
                Me.dmStatusField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Reply to BigMessageDownload: the returned message, which may be Nothing, and the status,
    ''' written in that order.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class BigMessageDownloadResponse
        
        Private dmReturnedMessageField As BigMessageDownloadResponseDmReturnedMessage
        
        Private dmStatusField As tStatus
        
        ''' <summary>
        ''' A nil element and a missing element both yield Nothing here, so test for Nothing before
        ''' use.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmReturnedMessage() As BigMessageDownloadResponseDmReturnedMessage
            Get
                Return Me.dmReturnedMessageField
            End Get
            Set
                Me.dmReturnedMessageField = value
            End Set
        End Property
        
        Public Property dmStatus() As tStatus
            Get
                Return Me.dmStatusField
            End Get
            Set
                Me.dmStatusField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class BigMessageDownload
        
        ''' <summary>
        ''' Request naming one message by dmID. The element has no IsNullable attribute, so a
        ''' Nothing dmID writes the request element with no children instead of a nil dmID.
        ''' </summary>
        Private dmIDField As String
        
        '''<remarks/>
        Public Property dmID() As String
            Get
                Return Me.dmIDField
            End Get
            Set
                Me.dmIDField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class SignedBigMessageDownload
        
        ''' <summary>
        ''' Same single dmID member and same Nothing rule as BigMessageDownload, held in a separate
        ''' class.
        ''' </summary>
        Private dmIDField As String
        
        '''<remarks/>
        Public Property dmID() As String
            Get
                Return Me.dmIDField
            End Get
            Set
                Me.dmIDField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class SignedSentBigMessageDownload
        
        ''' <summary>
        ''' A third request of this one-member shape; dmID follows the same rules as in
        ''' BigMessageDownload and SignedBigMessageDownload.
        ''' </summary>
        Private dmIDField As String
        
        '''<remarks/>
        Public Property dmID() As String
            Get
                Return Me.dmIDField
            End Get
            Set
                Me.dmIDField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class UploadAttachmentResponseDmAttHash1
        
        ''' <summary>
        ''' The algorithm name is kept as free text, not an enumeration, so any name the reply
        ''' carries is accepted and must be compared as a string.
        ''' </summary>
        Private AttHashAlgField As String
        
        ''' <summary>
        ''' The hash stays as the reply's text, not decoded bytes: XmlText here has no base64Binary
        ''' data type, unlike tHash.Value, so comparing it with a computed digest needs that digest
        ''' in the same text form first.
        ''' </summary>
        Private valueField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property AttHashAlg() As String
            Get
                Return Me.AttHashAlgField
            End Get
            Set
                Me.AttHashAlgField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlTextAttribute()>  _
        Public Property Value() As String
            Get
                Return Me.valueField
            End Get
            Set
                Me.valueField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class UploadAttachmentResponseDmAttHash2
        
        ''' <summary>
        ''' Identical in shape to UploadAttachmentResponseDmAttHash1, with the algorithm as free
        ''' text and the hash kept as undecoded element text.
        ''' </summary>
        Private AttHashAlgField As String
        
        Private valueField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property AttHashAlg() As String
            Get
                Return Me.AttHashAlgField
            End Get
            Set
                Me.AttHashAlgField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlTextAttribute()>  _
        Public Property Value() As String
            Get
                Return Me.valueField
            End Get
            Set
                Me.valueField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' attsNum is the number of attachments, fetched one by one with DownloadAttachment (attNum 0
    ''' to attsNum - 1).
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class BigMessageDownloadResponseDmReturnedMessage
        
        ''' <summary>
        ''' Plain element with no IsNullable attribute: Nothing is omitted on writing, and a reply
        ''' without dmDm leaves this Nothing while the other members of the returned message are
        ''' still filled.
        ''' </summary>
        Private dmDmField As BigMessageDownloadResponseDmReturnedMessageDmDm
        
        ''' <summary>
        ''' Uses the named tHash type, so the digest arrives as decoded bytes in dmHash.Value and
        ''' the algorithm in dmHash.algorithm, unlike the undecoded hash text of the upload reply.
        ''' </summary>
        Private dmHashField As tHash
        
        ''' <summary>
        ''' Base64 bytes marked IsNullable: written as nil when Nothing, and on reading both a nil
        ''' element and a missing one leave Nothing, so the two cases cannot be told apart here.
        ''' </summary>
        Private dmQTimestampField() As Byte
        
        ''' <summary>
        ''' Parsed from the element text as an xs:dateTime into a Date. There is no Specified flag,
        ''' so HasValue is False both when the element is nil and when it is missing.
        ''' </summary>
        Private dmDeliveryTimeField As System.Nullable(Of Date)
        
        ''' <summary>
        ''' Handled like dmDeliveryTime; the two are independent, so either can have a value while
        ''' the other is Nothing.
        ''' </summary>
        Private dmAcceptanceTimeField As System.Nullable(Of Date)
        
        ''' <summary>
        ''' Integer text without IsNullable, so Nothing omits it on writing; it stays a String after
        ''' reading, so numeric comparisons need a conversion such as Integer.TryParse first.
        ''' </summary>
        Private dmMessageStatusField As String
        
        ''' <summary>
        ''' Integer text that may arrive as nil. Kept as a String, so a size above the Int32 range,
        ''' such as "3000000000", is held intact and needs Long rather than Integer when converted.
        ''' </summary>
        Private dmAttachmentSizeField As String
        
        ''' <summary>
        ''' Nothing when the reply omits attsNum, and Integer.Parse(Nothing) throws
        ''' ArgumentNullException, so check for Nothing before converting the count.
        ''' </summary>
        Private attsNumField As String
        
        ''' <summary>
        ''' An attribute on the dmReturnedMessage element, separate from tBigMessEnvelope.dmType
        ''' though both are strings; it is written on the opening tag regardless of its place among
        ''' the fields.
        ''' </summary>
        Private dmTypeField As String
        
        '''<remarks/>
        Public Property dmDm() As BigMessageDownloadResponseDmReturnedMessageDmDm
            Get
                Return Me.dmDmField
            End Get
            Set
                Me.dmDmField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property dmHash() As tHash
            Get
                Return Me.dmHashField
            End Get
            Set
                Me.dmHashField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)>  _
        Public Property dmQTimestamp() As Byte()
            Get
                Return Me.dmQTimestampField
            End Get
            Set
                Me.dmQTimestampField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmDeliveryTime() As System.Nullable(Of Date)
            Get
                Return Me.dmDeliveryTimeField
            End Get
            Set
                Me.dmDeliveryTimeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmAcceptanceTime() As System.Nullable(Of Date)
            Get
                Return Me.dmAcceptanceTimeField
            End Get
            Set
                Me.dmAcceptanceTimeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer")>  _
        Public Property dmMessageStatus() As String
            Get
                Return Me.dmMessageStatusField
            End Get
            Set
                Me.dmMessageStatusField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", IsNullable:=true)>  _
        Public Property dmAttachmentSize() As String
            Get
                Return Me.dmAttachmentSizeField
            End Get
            Set
                Me.dmAttachmentSizeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer")>  _
        Public Property attsNum() As String
            Get
                Return Me.attsNumField
            End Get
            Set
                Me.attsNumField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dmType() As String
            Get
                Return Me.dmTypeField
            End Get
            Set
                Me.dmTypeField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class BigMessageDownloadResponseDmReturnedMessageDmDm
        
        ''' <summary>
        ''' The only string member of this class without IsNullable, so a Nothing dmID is omitted on
        ''' writing rather than sent as nil, while every other string member here becomes a nil
        ''' element.
        ''' </summary>
        Private dmIDField As String
        
        ''' <summary>
        ''' Sender identifier as nullable text; a nil element and a missing one both read back as
        ''' Nothing.
        ''' </summary>
        Private dbIDSenderField As String
        
        Private dmSenderField As String
        
        Private dmSenderAddressField As String
        
        ''' <summary>
        ''' A plain Integer with no Specified flag: it is always written, and a reply that omits it
        ''' leaves 0, so 0 cannot be told apart from absent. Element text outside the Int32 range,
        ''' such as "3000000000", makes deserialization throw, whereas the integer members held as
        ''' strings keep such text.
        ''' </summary>
        Private dmSenderTypeField As Integer
        
        Private dmRecipientField As String
        
        Private dmRecipientAddressField As String
        
        ''' <summary>
        ''' The only member of this class with a Specified flag. On reading, the flag turns True
        ''' whenever the element is present, nil or not, so it separates an absent element from a
        ''' nil one.
        ''' </summary>
        Private dmAmbiguousRecipientField As System.Nullable(Of Boolean)
        
        ''' <summary>
        ''' Starts False, so an object built in code omits dmAmbiguousRecipient on writing until
        ''' this flag is set, whatever the value holds.
        ''' </summary>
        Private dmAmbiguousRecipientFieldSpecified As Boolean
        
        ''' <summary>
        ''' From here to dmAllowSubstDelivery the members repeat those of tBigMessEnvelope in the
        ''' same order with the same attributes, but the classes are unrelated, so moving data
        ''' between them is a member-by-member copy.
        ''' </summary>
        Private dmSenderOrgUnitField As String
        
        Private dmSenderOrgUnitNumField As String
        
        Private dbIDRecipientField As String
        
        Private dmRecipientOrgUnitField As String
        
        Private dmRecipientOrgUnitNumField As String
        
        Private dmToHandsField As String
        
        Private dmAnnotationField As String
        
        Private dmRecipientRefNumberField As String
        
        Private dmSenderRefNumberField As String
        
        Private dmRecipientIdentField As String
        
        Private dmSenderIdentField As String
        
        Private dmLegalTitleLawField As String
        
        Private dmLegalTitleYearField As String
        
        Private dmLegalTitleSectField As String
        
        Private dmLegalTitleParField As String
        
        Private dmLegalTitlePointField As String
        
        ''' <summary>
        ''' Unlike tBigMessEnvelope.dmPersonalDelivery there is no Specified flag here, so the
        ''' element is always written, as nil when Nothing, and the envelope's flag has nothing to
        ''' map to when copying.
        ''' </summary>
        Private dmPersonalDeliveryField As System.Nullable(Of Boolean)
        
        ''' <summary>
        ''' Same handling as dmPersonalDelivery in this class: always written, nil when Nothing, and
        ''' HasValue is False both for a nil element and for a missing one.
        ''' </summary>
        Private dmAllowSubstDeliveryField As System.Nullable(Of Boolean)
        
        '''<remarks/>
        Public Property dmID() As String
            Get
                Return Me.dmIDField
            End Get
            Set
                Me.dmIDField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dbIDSender() As String
            Get
                Return Me.dbIDSenderField
            End Get
            Set
                Me.dbIDSenderField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmSender() As String
            Get
                Return Me.dmSenderField
            End Get
            Set
                Me.dmSenderField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmSenderAddress() As String
            Get
                Return Me.dmSenderAddressField
            End Get
            Set
                Me.dmSenderAddressField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property dmSenderType() As Integer
            Get
                Return Me.dmSenderTypeField
            End Get
            Set
                Me.dmSenderTypeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmRecipient() As String
            Get
                Return Me.dmRecipientField
            End Get
            Set
                Me.dmRecipientField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmRecipientAddress() As String
            Get
                Return Me.dmRecipientAddressField
            End Get
            Set
                Me.dmRecipientAddressField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmAmbiguousRecipient() As System.Nullable(Of Boolean)
            Get
                Return Me.dmAmbiguousRecipientField
            End Get
            Set
                Me.dmAmbiguousRecipientField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property dmAmbiguousRecipientSpecified() As Boolean
            Get
                Return Me.dmAmbiguousRecipientFieldSpecified
            End Get
            Set
                Me.dmAmbiguousRecipientFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmSenderOrgUnit() As String
            Get
                Return Me.dmSenderOrgUnitField
            End Get
            Set
                Me.dmSenderOrgUnitField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", IsNullable:=true)>  _
        Public Property dmSenderOrgUnitNum() As String
            Get
                Return Me.dmSenderOrgUnitNumField
            End Get
            Set
                Me.dmSenderOrgUnitNumField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dbIDRecipient() As String
            Get
                Return Me.dbIDRecipientField
            End Get
            Set
                Me.dbIDRecipientField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmRecipientOrgUnit() As String
            Get
                Return Me.dmRecipientOrgUnitField
            End Get
            Set
                Me.dmRecipientOrgUnitField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", IsNullable:=true)>  _
        Public Property dmRecipientOrgUnitNum() As String
            Get
                Return Me.dmRecipientOrgUnitNumField
            End Get
            Set
                Me.dmRecipientOrgUnitNumField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmToHands() As String
            Get
                Return Me.dmToHandsField
            End Get
            Set
                Me.dmToHandsField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmAnnotation() As String
            Get
                Return Me.dmAnnotationField
            End Get
            Set
                Me.dmAnnotationField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmRecipientRefNumber() As String
            Get
                Return Me.dmRecipientRefNumberField
            End Get
            Set
                Me.dmRecipientRefNumberField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmSenderRefNumber() As String
            Get
                Return Me.dmSenderRefNumberField
            End Get
            Set
                Me.dmSenderRefNumberField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmRecipientIdent() As String
            Get
                Return Me.dmRecipientIdentField
            End Get
            Set
                Me.dmRecipientIdentField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmSenderIdent() As String
            Get
                Return Me.dmSenderIdentField
            End Get
            Set
                Me.dmSenderIdentField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", IsNullable:=true)>  _
        Public Property dmLegalTitleLaw() As String
            Get
                Return Me.dmLegalTitleLawField
            End Get
            Set
                Me.dmLegalTitleLawField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", IsNullable:=true)>  _
        Public Property dmLegalTitleYear() As String
            Get
                Return Me.dmLegalTitleYearField
            End Get
            Set
                Me.dmLegalTitleYearField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmLegalTitleSect() As String
            Get
                Return Me.dmLegalTitleSectField
            End Get
            Set
                Me.dmLegalTitleSectField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmLegalTitlePar() As String
            Get
                Return Me.dmLegalTitleParField
            End Get
            Set
                Me.dmLegalTitleParField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmLegalTitlePoint() As String
            Get
                Return Me.dmLegalTitlePointField
            End Get
            Set
                Me.dmLegalTitlePointField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmPersonalDelivery() As System.Nullable(Of Boolean)
            Get
                Return Me.dmPersonalDeliveryField
            End Get
            Set
                Me.dmPersonalDeliveryField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmAllowSubstDelivery() As System.Nullable(Of Boolean)
            Get
                Return Me.dmAllowSubstDeliveryField
            End Get
            Set
                Me.dmAllowSubstDeliveryField = value
            End Set
        End Property
    End Class
    
End Namespace
