' Describes, as plain data classes, the XML bodies of single- and multi-recipient message requests
' (envelope, recipients, files), byte-payload requests, and replies that pair a payload with a
' shared status object. Each class only stores values: every property reads or writes one private
' field, and the attributes tell XmlSerializer which members become elements, attributes or
' element text, and which may be written as xsi:nil. Request classes nest envelope, recipient and
' file objects. Reply classes reuse tStatus. Optional value-type members have a companion Boolean
' flag ending in Specified, which the serializer reads when writing and sets when reading, so
' callers must keep each value and its flag in step.
Option Strict Off
Option Explicit On

Imports System

Namespace ISDSServices.WSDM_Operations
    
    ''' <summary>
    ''' Request body with one envelope and one file list. The envelope is typed as the empty
    ''' subclass tMessageCreateInputDmEnvelope, so its element gets the children of
    ''' tMessageEnvelopeSub and, because the declared and run-time types match, no xsi:type
    ''' override.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tMessageCreateInput
        
        ''' <summary>
        ''' With Option Strict Off, assigning a plain tMessageEnvelopeSub here compiles as an
        ''' implicit narrowing conversion. It then fails with InvalidCastException at run time, so
        ''' build the subclass instead.
        ''' </summary>
        Private dmEnvelopeField As tMessageCreateInputDmEnvelope
        
        ''' <summary>
        ''' The property has no XmlArray attribute, so a Nothing array leaves out the dmFiles
        ''' wrapper, while an empty array writes an empty wrapper. The getter hands back the stored
        ''' array itself, not a copy, so later changes to its elements show up when the object is
        ''' serialized.
        ''' </summary>
        Private dmFilesField() As tFilesArrayDmFile
        
        '''<remarks/>
        Public Property dmEnvelope() As tMessageCreateInputDmEnvelope
            Get
                Return Me.dmEnvelopeField
            End Get
            Set
                Me.dmEnvelopeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlArrayItemAttribute("dmFile", IsNullable:=false)>  _
        Public Property dmFiles() As tFilesArrayDmFile()
            Get
                Return Me.dmFilesField
            End Get
            Set
                ' Entries that are Nothing produce no dmFile element, because the item attribute
                ' sets IsNullable to False. A two-slot array holding one file therefore serializes
                ' as a single dmFile.
                Me.dmFilesField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tMessageCreateInputDmEnvelope
        Inherits tMessageEnvelopeSub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tMessageEnvelopeSub
        
        ''' <summary>
        ''' Envelope for a single recipient. Every element member here is marked nillable, so a
        ''' member left as Nothing is written as an empty element with xsi:nil rather than dropped.
        ''' The exceptions are dmOVM, whose presence depends on dmOVMSpecified, and dmType, which is
        ''' an attribute.
        ''' </summary>
        Private dmSenderOrgUnitField As String
        
        ''' <summary>
        ''' Typed as xs:integer in the schema but held as a String, which is how XmlSerializer maps
        ''' that unbounded type. Digits of any length therefore fit, and no numeric parsing or range
        ''' check happens in this class.
        ''' </summary>
        Private dmSenderOrgUnitNumField As String
        
        ''' <summary>
        ''' Nillable here but not in tRecipients. Nothing gives an xsi:nil element in this envelope,
        ''' but no element at all in a recipient entry of the multi-recipient request.
        ''' </summary>
        Private dbIDRecipientField As String
        
        Private dmRecipientOrgUnitField As String
        
        Private dmRecipientOrgUnitNumField As String
        
        Private dmToHandsField As String
        
        Private dmAnnotationField As String
        
        Private dmRecipientRefNumberField As String
        
        Private dmSenderRefNumberField As String
        
        Private dmRecipientIdentField As String
        
        Private dmSenderIdentField As String
        
        ''' <summary>
        ''' dmLegalTitleLaw and dmLegalTitleYear carry the xs:integer type as text.
        ''' dmLegalTitleSect, dmLegalTitlePar and dmLegalTitlePoint are plain strings, so letters
        ''' are valid in them as far as this class is concerned.
        ''' </summary>
        Private dmLegalTitleLawField As String
        
        Private dmLegalTitleYearField As String
        
        Private dmLegalTitleSectField As String
        
        Private dmLegalTitleParField As String
        
        Private dmLegalTitlePointField As String
        
        ''' <summary>
        ''' Has no Specified companion, so this flag is always written: true or false when set,
        ''' xsi:nil when Nothing. dmAllowSubstDelivery behaves the same. A reply that omits either
        ''' element reads back as Nothing, the same as nil.
        ''' </summary>
        Private dmPersonalDeliveryField As System.Nullable(Of Boolean)
        
        Private dmAllowSubstDeliveryField As System.Nullable(Of Boolean)
        
        ''' <summary>
        ''' Written only when dmOVMSpecified is True. That flag starts False, so assigning dmOVM =
        ''' True alone sends nothing; set both. With the flag True and dmOVM Nothing, an xsi:nil
        ''' element is written.
        ''' </summary>
        Private dmOVMField As System.Nullable(Of Boolean)
        
        ''' <summary>
        ''' Backing flag for dmOVMSpecified. When reading, the serializer sets it True whenever a
        ''' dmOVM element is present, including a nil one, and leaves it False when the element is
        ''' missing.
        ''' </summary>
        Private dmOVMFieldSpecified As Boolean
        
        ''' <summary>
        ''' A Nothing reference writes an xsi:nil element. An instance writes an element whose text
        ''' is the Boolean and whose attribute is IdLevel.
        ''' </summary>
        Private dmPublishOwnIDField As tMessageEnvelopeSubDmPublishOwnID
        
        ''' <summary>
        ''' Serialized as an attribute of the envelope element. Attributes cannot be nil, so Nothing
        ''' simply leaves the attribute out.
        ''' </summary>
        Private dmTypeField As String
        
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
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmOVM() As System.Nullable(Of Boolean)
            Get
                Return Me.dmOVMField
            End Get
            Set
                Me.dmOVMField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property dmOVMSpecified() As Boolean
            Get
                ' XmlIgnore keeps this flag from becoming its own element. The serializer still
                ' links it to dmOVM through the Specified suffix, so renaming either property
                ' breaks that link silently.
                Return Me.dmOVMFieldSpecified
            End Get
            Set
                Me.dmOVMFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmPublishOwnID() As tMessageEnvelopeSubDmPublishOwnID
            Get
                Return Me.dmPublishOwnIDField
            End Get
            Set
                Me.dmPublishOwnIDField = value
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
    Public Class tMessageEnvelopeSubDmPublishOwnID
        
        ''' <summary>
        ''' Anonymous element type whose text content is a Boolean and which carries an integer
        ''' level as an attribute. For IdLevel "2" and Value True it serializes as
        ''' &lt;dmPublishOwnID IdLevel="2"&gt;true&lt;/dmPublishOwnID&gt;, taking the element name
        ''' from the enclosing property.
        ''' </summary>
        Private idLevelField As String
        
        ''' <summary>
        ''' A non-nullable Boolean, so any instance always writes text, and an object created but
        ''' not filled in sends false. To send nil instead, leave the enclosing dmPublishOwnID as
        ''' Nothing.
        ''' </summary>
        Private valueField As Boolean
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="integer")>  _
        Public Property IdLevel() As String
            Get
                Return Me.idLevelField
            End Get
            Set
                ' Written as an xs:integer attribute held as text. Nothing leaves the attribute
                ' out, so the element then carries only the Boolean text.
                Me.idLevelField = value
            End Set
        End Property
        
        '''<remarks/>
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
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tResignDocOutput
        
        ''' <summary>
        ''' Reply holding a byte payload, an optional date and a status. The payload is nillable
        ''' base64: Nothing writes xsi:nil, and an array becomes its base64 text, so three bytes
        ''' 1,2,3 become AQID.
        ''' </summary>
        Private dmResultDocField() As Byte
        
        ''' <summary>
        ''' A plain Date cannot express absence, so dmValidToSpecified records it. After reading a
        ''' reply without this element, the flag is False and this field holds Date's default value,
        ''' so check the flag first. DataType date writes only the calendar date and drops the time
        ''' of day.
        ''' </summary>
        Private dmValidToField As Date
        
        Private dmValidToFieldSpecified As Boolean
        
        ''' <summary>
        ''' Not marked nillable, so Nothing omits the dmStatus element on writing, and a reply
        ''' without one reads back as Nothing.
        ''' </summary>
        Private dmStatusField As tStatus
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)>  _
        Public Property dmResultDoc() As Byte()
            Get
                Return Me.dmResultDocField
            End Get
            Set
                Me.dmResultDocField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
        Public Property dmValidTo() As Date
            Get
                Return Me.dmValidToField
            End Get
            Set
                Me.dmValidToField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property dmValidToSpecified() As Boolean
            Get
                Return Me.dmValidToFieldSpecified
            End Get
            Set
                ' Must be set True before writing, or the serializer leaves dmValidTo out whatever
                ' date it holds.
                Me.dmValidToFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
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
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tStatus
        
        ''' <summary>
        ''' Status pair used by each of the four classes named ...Output and by tMStatus. Both
        ''' members are plain elements, so a Nothing string omits its element rather than writing
        ''' nil.
        ''' </summary>
        Private dmStatusCodeField As String
        
        ''' <summary>
        ''' The code is held as text, not a number, so compare it as a string. For example, "0" and
        ''' "00" are different values to this class.
        ''' </summary>
        Private dmStatusMessageField As String
        
        '''<remarks/>
        Public Property dmStatusCode() As String
            Get
                Return Me.dmStatusCodeField
            End Get
            Set
                Me.dmStatusCodeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property dmStatusMessage() As String
            Get
                Return Me.dmStatusMessageField
            End Get
            Set
                Me.dmStatusMessageField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tResignDocInput
        
        ''' <summary>
        ''' Request carrying one document as base64 bytes. The element is not nillable, so Nothing
        ''' omits it instead of sending nil.
        ''' </summary>
        Private dmDocField() As Byte
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public Property dmDoc() As Byte()
            Get
                ' Returns the stored array itself, so changing its bytes after assignment changes
                ' what is sent.
                Return Me.dmDocField
            End Get
            Set
                Me.dmDocField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tAuthenticateMessageOutput
        
        ''' <summary>
        ''' Three states reach the caller. A missing element leaves dmAuthResultSpecified False and
        ''' this value Nothing. A nil element sets the flag True, with the value still Nothing. Only
        ''' a true or false element yields a value. Nothing alone therefore does not tell absence
        ''' from nil; the flag does.
        ''' </summary>
        Private dmAuthResultField As System.Nullable(Of Boolean)
        
        ''' <summary>
        ''' When writing, this must be True for dmAuthResult to appear at all. With True and a value
        ''' of Nothing, an xsi:nil element is produced.
        ''' </summary>
        Private dmAuthResultFieldSpecified As Boolean
        
        Private dmStatusField As tStatus
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmAuthResult() As System.Nullable(Of Boolean)
            Get
                Return Me.dmAuthResultField
            End Get
            Set
                Me.dmAuthResultField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property dmAuthResultSpecified() As Boolean
            Get
                Return Me.dmAuthResultFieldSpecified
            End Get
            Set
                Me.dmAuthResultFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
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
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tAuthenticateMessageInput
        
        ''' <summary>
        ''' Request carrying a whole message as base64 bytes. Not nillable, so Nothing drops the
        ''' element.
        ''' </summary>
        Private dmMessageField() As Byte
        
        '''<remarks/>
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
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tMStatus
        
        ''' <summary>
        ''' Item type of tMultipleMessageCreateOutput.dmMultipleStatus, pairing an identifier with
        ''' its own status. dmID is a plain element, so Nothing omits it, and a reply entry without
        ''' one reads back with dmID as Nothing.
        ''' </summary>
        Private dmIDField As String
        
        Private dmStatusField As tStatus
        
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
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tMultipleMessageCreateOutput
        
        ''' <summary>
        ''' Each array item is written as a dmSingleStatus element inside a dmMultipleStatus
        ''' wrapper. Because XmlArray sets IsNullable True, a Nothing array writes a nil wrapper. In
        ''' dmFiles and dmRecipients, by contrast, Nothing omits the wrapper. When reading, the
        ''' array order follows the element order in the reply.
        ''' </summary>
        Private dmMultipleStatusField() As tMStatus
        
        ''' <summary>
        ''' Status of the request as a whole, kept apart from the per-entry statuses in
        ''' dmMultipleStatus.
        ''' </summary>
        Private dmStatusField As tStatus
        
        '''<remarks/>
        <System.Xml.Serialization.XmlArrayAttribute(IsNullable:=true),  _
         System.Xml.Serialization.XmlArrayItemAttribute("dmSingleStatus")>  _
        Public Property dmMultipleStatus() As tMStatus()
            Get
                Return Me.dmMultipleStatusField
            End Get
            Set
                Me.dmMultipleStatusField = value
            End Set
        End Property
        
        '''<remarks/>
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
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tMultipleMessageEnvelopeSub
        
        ''' <summary>
        ''' Envelope shared by all recipients of the multi-recipient request. It has the same
        ''' members as tMessageEnvelopeSub except dbIDRecipient, dmRecipientOrgUnit,
        ''' dmRecipientOrgUnitNum, dmToHands and dmType. The first four live in each tRecipients
        ''' entry and dmType in tMultipleMessageCreateInputDmEnvelope. The two envelope classes are
        ''' not related by inheritance, so a member added to one does not appear in the other.
        ''' </summary>
        Private dmSenderOrgUnitField As String
        
        ''' <summary>
        ''' Held as text with the xs:integer schema type, as in the single-recipient envelope.
        ''' </summary>
        Private dmSenderOrgUnitNumField As String
        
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
        ''' No Specified companion, so this is always written as a value or as xsi:nil. The same
        ''' holds for dmAllowSubstDelivery.
        ''' </summary>
        Private dmPersonalDeliveryField As System.Nullable(Of Boolean)
        
        Private dmAllowSubstDeliveryField As System.Nullable(Of Boolean)
        
        ''' <summary>
        ''' Controlled by dmOVMSpecified as in tMessageEnvelopeSub. The flag starts False, so the
        ''' element is omitted until a caller sets it True.
        ''' </summary>
        Private dmOVMField As System.Nullable(Of Boolean)
        
        Private dmOVMFieldSpecified As Boolean
        
        ''' <summary>
        ''' Its type has the same shape as tMessageEnvelopeSubDmPublishOwnID but is a separate
        ''' class. An instance of one cannot be assigned to the other; copy IdLevel and Value across
        ''' instead.
        ''' </summary>
        Private dmPublishOwnIDField As tMultipleMessageEnvelopeSubDmPublishOwnID
        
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
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmOVM() As System.Nullable(Of Boolean)
            Get
                Return Me.dmOVMField
            End Get
            Set
                Me.dmOVMField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property dmOVMSpecified() As Boolean
            Get
                Return Me.dmOVMFieldSpecified
            End Get
            Set
                Me.dmOVMFieldSpecified = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmPublishOwnID() As tMultipleMessageEnvelopeSubDmPublishOwnID
            Get
                Return Me.dmPublishOwnIDField
            End Get
            Set
                Me.dmPublishOwnIDField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tMultipleMessageEnvelopeSubDmPublishOwnID
        
        ''' <summary>
        ''' Same layout as tMessageEnvelopeSubDmPublishOwnID: an integer level written as an
        ''' attribute, and a Boolean written as element text.
        ''' </summary>
        Private idLevelField As String
        
        ''' <summary>
        ''' Not nullable, so an instance that is created but not filled in sends false as its text.
        ''' </summary>
        Private valueField As Boolean
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="integer")>  _
        Public Property IdLevel() As String
            Get
                Return Me.idLevelField
            End Get
            Set
                Me.idLevelField = value
            End Set
        End Property
        
        '''<remarks/>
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
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tRecipients
        
        ''' <summary>
        ''' One recipient entry of the multi-recipient request. dbIDRecipient has no nillable
        ''' marker, so Nothing drops its element. The other three members are nillable and write
        ''' xsi:nil when Nothing.
        ''' </summary>
        Private dbIDRecipientField As String
        
        Private dmRecipientOrgUnitField As String
        
        ''' <summary>
        ''' An xs:integer held as text, so no numeric check happens here.
        ''' </summary>
        Private dmRecipientOrgUnitNumField As String
        
        Private dmToHandsField As String
        
        '''<remarks/>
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
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tMultipleMessageCreateInput
        
        ''' <summary>
        ''' Request that pairs a recipient list with one shared envelope and one file list. Each
        ''' recipient is written as a dmRecipient element and each file as a dmFile element. Entries
        ''' that are Nothing in either array are skipped, because both item attributes set
        ''' IsNullable False.
        ''' </summary>
        Private dmRecipientsField() As tRecipients
        
        ''' <summary>
        ''' Typed as the anonymous subclass, so the envelope element gets the shared members from
        ''' tMultipleMessageEnvelopeSub plus the dmType attribute declared in that subclass.
        ''' </summary>
        Private dmEnvelopeField As tMultipleMessageCreateInputDmEnvelope
        
        Private dmFilesField() As tFilesArrayDmFile
        
        '''<remarks/>
        <System.Xml.Serialization.XmlArrayItemAttribute("dmRecipient", IsNullable:=false)>  _
        Public Property dmRecipients() As tRecipients()
            Get
                ' A Nothing array omits the dmRecipients wrapper, and an empty array writes an
                ' empty wrapper. Both end up with no recipient entries.
                Return Me.dmRecipientsField
            End Get
            Set
                Me.dmRecipientsField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property dmEnvelope() As tMultipleMessageCreateInputDmEnvelope
            Get
                Return Me.dmEnvelopeField
            End Get
            Set
                Me.dmEnvelopeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlArrayItemAttribute("dmFile", IsNullable:=false)>  _
        Public Property dmFiles() As tFilesArrayDmFile()
            Get
                Return Me.dmFilesField
            End Get
            Set
                Me.dmFilesField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tMultipleMessageCreateInputDmEnvelope
        Inherits tMultipleMessageEnvelopeSub
        
        ''' <summary>
        ''' The only member this subclass adds. It is written as an attribute on the same envelope
        ''' element that carries the base class's child elements.
        ''' </summary>
        Private dmTypeField As String
        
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
    Public Class tFilesArrayDmFile
        Inherits tFile
        
        ''' <summary>
        ''' One file entry: the content element inherited from tFile, plus six attributes on the
        ''' dmFile element. Five of them are strings, and a Nothing string leaves its attribute out.
        ''' </summary>
        Private dmMimeTypeField As String
        
        Private dmFileMetaTypeField As tFilesArrayDmFileDmFileMetaType
        
        Private dmFileGuidField As String
        
        Private dmUpFileGuidField As String
        
        Private dmFileDescrField As String
        
        Private dmFormatField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dmMimeType() As String
            Get
                ' Returns the stored text exactly as assigned, with no check of its format.
                Return Me.dmMimeTypeField
            End Get
            Set
                Me.dmMimeTypeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dmFileMetaType() As tFilesArrayDmFileDmFileMetaType
            Get
                Return Me.dmFileMetaTypeField
            End Get
            Set
                Me.dmFileMetaTypeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dmFileGuid() As String
            Get
                Return Me.dmFileGuidField
            End Get
            Set
                Me.dmFileGuidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dmUpFileGuid() As String
            Get
                Return Me.dmUpFileGuidField
            End Get
            Set
                Me.dmUpFileGuidField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dmFileDescr() As String
            Get
                Return Me.dmFileDescrField
            End Get
            Set
                Me.dmFileDescrField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property dmFormat() As String
            Get
                Return Me.dmFormatField
            End Get
            Set
                Me.dmFormatField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tFile
        
        ''' <summary>
        ''' Holds the file content as one of two choices, picked by run-time type. A Byte array is
        ''' written as base64 in dmEncodedContent, so bytes 1,2,3 give
        ''' &lt;dmEncodedContent&gt;AQID&lt;/dmEncodedContent&gt;. An XmlElement is written as is
        ''' inside dmXMLContent. Any other type, such as a String, matches neither choice and the
        ''' serializer rejects it.
        ''' </summary>
        Private itemField As Object
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("dmEncodedContent", GetType(Byte()), DataType:="base64Binary"),  _
         System.Xml.Serialization.XmlElementAttribute("dmXMLContent", GetType(System.Xml.XmlElement))>  _
        Public Property Item() As Object
            Get
                ' After reading, the element name decides which type Item receives. With Option
                ' Strict Off, assigning Item to a Byte() variable compiles without a cast but
                ' throws InvalidCastException at run time if the content was XML, so test the type
                ' first.
                Return Me.itemField
            End Get
            Set
                Me.itemField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tSignedMessDownOutput
        
        ''' <summary>
        ''' Reply holding signature bytes and a status. dmSignature is not nillable, so Nothing
        ''' omits it, and after reading, Nothing means the element was missing from the reply.
        ''' </summary>
        Private dmSignatureField() As Byte
        
        Private dmStatusField As tStatus
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public Property dmSignature() As Byte()
            Get
                Return Me.dmSignatureField
            End Get
            Set
                Me.dmSignatureField = value
            End Set
        End Property
        
        '''<remarks/>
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
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tHash
        
        ''' <summary>
        ''' Hash element whose text is the base64 digest and whose algorithm name is an attribute.
        ''' For algorithm "SHA-256" and bytes 1,2,3 it serializes as &lt;dmHash
        ''' algorithm="SHA-256"&gt;AQID&lt;/dmHash&gt;. A Nothing algorithm drops the attribute.
        ''' </summary>
        Private algorithmField As String
        
        ''' <summary>
        ''' Digest bytes are stored as given. Nothing in this class computes them or compares them
        ''' with any message content.
        ''' </summary>
        Private valueField() As Byte
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property algorithm() As String
            Get
                Return Me.algorithmField
            End Get
            Set
                Me.algorithmField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlTextAttribute(DataType:="base64Binary")>  _
        Public Property Value() As Byte()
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
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tReturnedMessage
        
        ''' <summary>
        ''' Message record with a nested dmDm element, a hash, optional timestamp bytes, two
        ''' optional times, a status number held as text, an attachment size, and dmType written as
        ''' an attribute.
        ''' </summary>
        Private dmDmField As tReturnedMessageDmDm
        
        ''' <summary>
        ''' Not nillable, so a Nothing hash omits the dmHash element entirely, rather than writing
        ''' an empty one.
        ''' </summary>
        Private dmHashField As tHash
        
        ''' <summary>
        ''' Nillable base64: Nothing writes xsi:nil, and both a nil and a missing element read back
        ''' as Nothing.
        ''' </summary>
        Private dmQTimestampField() As Byte
        
        ''' <summary>
        ''' A Nullable Date on a nillable element. Nothing writes xsi:nil, while a value is written
        ''' as a full xs:dateTime because no DataType restricts it. A nil and an absent element both
        ''' read back as Nothing. dmAcceptanceTime works the same.
        ''' </summary>
        Private dmDeliveryTimeField As System.Nullable(Of Date)
        
        Private dmAcceptanceTimeField As System.Nullable(Of Date)
        
        ''' <summary>
        ''' An xs:integer held as text and not nillable, so Nothing omits it. dmAttachmentSize is
        ''' nillable, so Nothing writes xsi:nil there instead.
        ''' </summary>
        Private dmMessageStatusField As String
        
        Private dmAttachmentSizeField As String
        
        ''' <summary>
        ''' Written as an attribute of the message element, so Nothing leaves the attribute out.
        ''' </summary>
        Private dmTypeField As String
        
        '''<remarks/>
        Public Property dmDm() As tReturnedMessageDmDm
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
    
End Namespace
