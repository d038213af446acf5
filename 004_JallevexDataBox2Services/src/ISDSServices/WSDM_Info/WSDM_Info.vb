Option Strict Off
Option Explicit On

Imports System

Namespace ISDSServices.WSDM_Info
    
    ''' <summary>
    ''' This copy belongs to this client only. WSDM_Operations has its own, and each proxy must reach
    ''' only the types of its own namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tIDMessInput
        
        ''' <summary>
        ''' Has no XmlElement attribute, so a Nothing value leaves the dmID element out of the
        ''' request entirely, while an empty string writes an empty &lt;dmID/&gt; element.
        ''' </summary>
        Private dmIDField As String
        
        '''<remarks/>
        Public Property dmID() As String
            Get
                Return Me.dmIDField
            End Get
            Set
                ' The value is stored as given, and nothing here checks its format or length
                ' before it is sent.
                Me.dmIDField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Own copy for this client: two classes with the XML type name tStatus in one mapping make
    ''' XmlSerializer throw.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tStatus
        
        ''' <summary>
        ''' Kept as plain text with no DataType, so a code is written and read character for
        ''' character. A value such as 0000 keeps its leading zeros instead of being turned into a
        ''' number.
        ''' </summary>
        Private dmStatusCodeField As String
        
        ''' <summary>
        ''' Nothing omits the element when written. On read, a missing element leaves Nothing, while
        ''' an empty element gives an empty string.
        ''' </summary>
        Private dmStatusMessageField As String
        
        '''<remarks/>
        Public Property dmStatusCode() As String
            Get
                Return Me.dmStatusCodeField
            End Get
            Set
                ' Setting Nothing here makes the next serialization drop the dmStatusCode element,
                ' since no IsNullable is declared.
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
    Public Class tHash
        
        ''' <summary>
        ''' Serialized as an XML attribute on the element that holds this object, next to the base64
        ''' text from Value. Nothing leaves the attribute out.
        ''' </summary>
        Private algorithmField As String
        
        ''' <summary>
        ''' XmlText puts the bytes as base64 text directly inside the element, with no child
        ''' element. For example, the three bytes 1, 2 and 3 are written as AQID, so a dmHash reads
        ''' like &lt;dmHash algorithm=...&gt;AQID&lt;/dmHash&gt;.
        ''' </summary>
        Private valueField() As Byte
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property algorithm() As String
            Get
                ' Returns Nothing when the element read had no algorithm attribute.
                Return Me.algorithmField
            End Get
            Set
                ' An empty string is written as an empty attribute value, which differs from
                ' Nothing, where the attribute is missing.
                Me.algorithmField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlTextAttribute(DataType:="base64Binary")>  _
        Public Property Value() As Byte()
            Get
                ' Returns the stored array itself, so changing its bytes after reading alters what
                ' this object would serialize next.
                Return Me.valueField
            End Get
            Set
                ' Keeps a reference to the caller's array rather than a copy. The base64 text is
                ' produced only when the object is serialized, from whatever the array holds then.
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
    Public Class tListOfSentInput
        
        ''' <summary>
        ''' With IsNullable, Nothing is written as an element marked xsi:nil="true" instead of being
        ''' left out. A set value is written as xs:dateTime, and the Date's Kind decides whether a
        ''' Z, a numeric offset or no zone is appended.
        ''' </summary>
        Private dmFromTimeField As System.Nullable(Of Date)
        
        ''' <summary>
        ''' Same rules as dmFromTime. Nothing in this class checks that dmToTime is later than
        ''' dmFromTime, so a reversed pair goes out as given.
        ''' </summary>
        Private dmToTimeField As System.Nullable(Of Date)
        
        ''' <summary>
        ''' An xs:integer held as a String, so "25" is written as
        ''' &lt;dmOffset&gt;25&lt;/dmOffset&gt;, and this class applies no numeric check or range
        ''' limit. Without IsNullable, Nothing omits the element.
        ''' </summary>
        Private dmOffsetField As String
        
        ''' <summary>
        ''' Follows the same rules as dmOffset. The two are independent, and either may be left
        ''' Nothing to drop its element from the request.
        ''' </summary>
        Private dmLimitField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmFromTime() As System.Nullable(Of Date)
            Get
                ' Returns Nothing when the value is unset, not Date.MinValue, so HasValue must be
                ' checked before reading Value.
                Return Me.dmFromTimeField
            End Get
            Set
                ' Assigning a plain Date wraps it in a Nullable. Assigning Nothing clears it, and
                ' the next serialization writes nil.
                Me.dmFromTimeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmToTime() As System.Nullable(Of Date)
            Get
                Return Me.dmToTimeField
            End Get
            Set
                Me.dmToTimeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer")>  _
        Public Property dmOffset() As String
            Get
                Return Me.dmOffsetField
            End Get
            Set
                ' The string is stored without trimming or validation.
                Me.dmOffsetField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer")>  _
        Public Property dmLimit() As String
            Get
                Return Me.dmLimitField
            End Get
            Set
                Me.dmLimitField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tListOfFReceivedInput
        
        ''' <summary>
        ''' The time pair behaves as in tListOfSentInput: Nothing becomes an xsi:nil element rather
        ''' than a missing one.
        ''' </summary>
        Private dmFromTimeField As System.Nullable(Of Date)
        
        Private dmToTimeField As System.Nullable(Of Date)
        
        ''' <summary>
        ''' Unlike dmOffset and dmLimit, this integer text also has IsNullable, so Nothing is sent
        ''' as a nil element, not dropped. An unset unit number still produces
        ''' &lt;dmRecipientOrgUnitNum xsi:nil="true"/&gt;.
        ''' </summary>
        Private dmRecipientOrgUnitNumField As String
        
        ''' <summary>
        ''' A plain string with no DataType or IsNullable. It is written verbatim, and Nothing
        ''' leaves the element out. No list of allowed values is enforced in this class.
        ''' </summary>
        Private dmStatusFilterField As String
        
        ''' <summary>
        ''' Offset and limit repeat the tListOfSentInput rules: integer text, passed through
        ''' unchecked, and omitted when Nothing.
        ''' </summary>
        Private dmOffsetField As String
        
        Private dmLimitField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmFromTime() As System.Nullable(Of Date)
            Get
                Return Me.dmFromTimeField
            End Get
            Set
                Me.dmFromTimeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmToTime() As System.Nullable(Of Date)
            Get
                Return Me.dmToTimeField
            End Get
            Set
                Me.dmToTimeField = value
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
        Public Property dmStatusFilter() As String
            Get
                Return Me.dmStatusFilterField
            End Get
            Set
                Me.dmStatusFilterField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer")>  _
        Public Property dmOffset() As String
            Get
                Return Me.dmOffsetField
            End Get
            Set
                Me.dmOffsetField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer")>  _
        Public Property dmLimit() As String
            Get
                Return Me.dmLimitField
            End Get
            Set
                Me.dmLimitField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tListOfMessOutput
        
        ''' <summary>
        ''' A present but empty &lt;dmRecords/&gt; element still produces a tRecordsArray instance.
        ''' Only a missing element leaves this field Nothing.
        ''' </summary>
        Private dmRecordsField As tRecordsArray
        
        ''' <summary>
        ''' The status is read independently of the records, so a reply may fill either one, both or
        ''' neither. Code that iterates records should not assume dmStatus is set, or the reverse.
        ''' </summary>
        Private dmStatusField As tStatus
        
        '''<remarks/>
        Public Property dmRecords() As tRecordsArray
            Get
                ' Returns the wrapper, not the array; the records themselves are in its dmRecord
                ' property.
                Return Me.dmRecordsField
            End Get
            Set
                Me.dmRecordsField = value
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
    
    ''' <summary>
    ''' Wrapper element dmRecords; each record is one dmRecord element inside it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tRecordsArray
        
        ''' <summary>
        ''' Items are read into this array in the order their dmRecord elements appear in the reply.
        ''' A Nothing array writes no dmRecord children at all.
        ''' </summary>
        Private dmRecordField() As tRecord
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("dmRecord")>  _
        Public Property dmRecord() As tRecord()
            Get
                ' Hands out the internal array, so changes to its elements alter this object.
                Return Me.dmRecordField
            End Get
            Set
                Me.dmRecordField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' dmVODZ is a plain Boolean, so it is always written and reads False when absent.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tRecord
        
        ''' <summary>
        ''' dmID and dmMessageStatus are the only String members of tRecord without IsNullable, so
        ''' they alone are omitted when Nothing. Every other String member here is written as an
        ''' xsi:nil element.
        ''' </summary>
        Private dmIDField As String
        
        ''' <summary>
        ''' A nullable string: a nil element in the reply and a missing element both read as
        ''' Nothing, so the two cases cannot be told apart after deserialization.
        ''' </summary>
        Private dbIDSenderField As String
        
        ''' <summary>
        ''' The sender and recipient names, addresses and org units that follow are all free text
        ''' with IsNullable, so each unset one produces its own nil element in the XML.
        ''' </summary>
        Private dmSenderField As String
        
        Private dmSenderAddressField As String
        
        Private dmRecipientField As String
        
        Private dmRecipientAddressField As String
        
        Private dmSenderOrgUnitField As String
        
        ''' <summary>
        ''' Integer text with IsNullable, kept as a String, so no parsing or range check happens
        ''' here, and Nothing becomes nil.
        ''' </summary>
        Private dmSenderOrgUnitNumField As String
        
        Private dbIDRecipientField As String
        
        Private dmRecipientOrgUnitField As String
        
        ''' <summary>
        ''' Same handling as dmSenderOrgUnitNum, on the recipient side.
        ''' </summary>
        Private dmRecipientOrgUnitNumField As String
        
        Private dmToHandsField As String
        
        Private dmAnnotationField As String
        
        ''' <summary>
        ''' The two reference numbers and the two ident fields are independent strings with the same
        ''' nil rules, and none is derived from another.
        ''' </summary>
        Private dmRecipientRefNumberField As String
        
        Private dmSenderRefNumberField As String
        
        Private dmRecipientIdentField As String
        
        Private dmSenderIdentField As String
        
        ''' <summary>
        ''' dmLegalTitleLaw and dmLegalTitleYear carry DataType integer, while Sect, Par and Point
        ''' below are plain strings. All five are nullable and stored as text, so only the XML type
        ''' declared for them differs.
        ''' </summary>
        Private dmLegalTitleLawField As String
        
        Private dmLegalTitleYearField As String
        
        Private dmLegalTitleSectField As String
        
        Private dmLegalTitleParField As String
        
        Private dmLegalTitlePointField As String
        
        ''' <summary>
        ''' A Nullable Boolean with IsNullable has three states: True and False are written as true
        ''' and false, and Nothing as an xsi:nil element.
        ''' </summary>
        Private dmPersonalDeliveryField As System.Nullable(Of Boolean)
        
        ''' <summary>
        ''' Same three-state handling as dmPersonalDelivery.
        ''' </summary>
        Private dmAllowSubstDeliveryField As System.Nullable(Of Boolean)
        
        ''' <summary>
        ''' The only integer-typed member of tRecord without IsNullable. Nothing drops the element,
        ''' and a value read stays text, with no check against any set of known status numbers.
        ''' </summary>
        Private dmMessageStatusField As String
        
        ''' <summary>
        ''' Both times use Nullable Date with IsNullable, so an unset time is written as nil and
        ''' read back as Nothing rather than as Date.MinValue.
        ''' </summary>
        Private dmDeliveryTimeField As System.Nullable(Of Date)
        
        Private dmAcceptanceTimeField As System.Nullable(Of Date)
        
        ''' <summary>
        ''' Unlike dmPersonalDelivery, there is no Nothing state, so an explicit false in the reply
        ''' and an omitted element leave the same value.
        ''' </summary>
        Private dmVODZField As Boolean
        
        '''<remarks/>
        Public Property dmID() As String
            Get
                ' A record read without a dmID element leaves this Nothing, so code keying records
                ' by ID needs to handle that.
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
                ' Assigning Nothing restores the third state, written as nil, which is not the
                ' same as assigning False.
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
        Public Property dmVODZ() As Boolean
            Get
                Return Me.dmVODZField
            End Get
            Set
                Me.dmVODZField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tGetStateChangesInput
        
        ''' <summary>
        ''' The only members of this request are the two nullable times, written under the same nil
        ''' rules as the list inputs. There is no offset or limit member.
        ''' </summary>
        Private dmFromTimeField As System.Nullable(Of Date)
        
        Private dmToTimeField As System.Nullable(Of Date)
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmFromTime() As System.Nullable(Of Date)
            Get
                Return Me.dmFromTimeField
            End Get
            Set
                Me.dmFromTimeField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmToTime() As System.Nullable(Of Date)
            Get
                Return Me.dmToTimeField
            End Get
            Set
                Me.dmToTimeField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tGetStateChangesOutput
        
        ''' <summary>
        ''' Holds a tStateChangesArray, not a tRecordsArray, so state-change replies never carry the
        ''' full tRecord fields.
        ''' </summary>
        Private dmRecordsField As tStateChangesArray
        
        ''' <summary>
        ''' Uses the same tStatus class as the other outputs, so code that checks dmStatus can be
        ''' reused across every output that declares it.
        ''' </summary>
        Private dmStatusField As tStatus
        
        '''<remarks/>
        Public Property dmRecords() As tStateChangesArray
            Get
                ' Returns the wrapper; the entries are in dmRecords.dmRecord.
                Return Me.dmRecordsField
            End Get
            Set
                Me.dmRecordsField = value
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
    Public Class tStateChangesArray
        
        ''' <summary>
        ''' Uses the same element name dmRecord as tRecordsArray, but XmlSerializer picks the item
        ''' class from the declared property type, so here each dmRecord becomes a
        ''' tStateChangesRecord.
        ''' </summary>
        Private dmRecordField() As tStateChangesRecord
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("dmRecord")>  _
        Public Property dmRecord() As tStateChangesRecord()
            Get
                Return Me.dmRecordField
            End Get
            Set
                Me.dmRecordField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tStateChangesRecord
        
        ''' <summary>
        ''' Both members lack IsNullable, so a Nothing value leaves its element out. A state-change
        ''' entry can therefore serialize to as little as an empty &lt;dmRecord/&gt;.
        ''' </summary>
        Private dmIDField As String
        
        ''' <summary>
        ''' Integer text, as in tRecord.dmMessageStatus, and the value is kept unparsed.
        ''' </summary>
        Private dmMessageStatusField As String
        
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
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer")>  _
        Public Property dmMessageStatus() As String
            Get
                Return Me.dmMessageStatusField
            End Get
            Set
                Me.dmMessageStatusField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tDeliveryMessageOutput
        
        ''' <summary>
        ''' Every member of tDelivery is a reference or Nullable type, so a delivery read from an
        ''' empty element has all fields Nothing.
        ''' </summary>
        Private dmDeliveryField As tDelivery
        
        ''' <summary>
        ''' Sits beside dmDelivery rather than inside it, so a status can be present when the
        ''' delivery is not.
        ''' </summary>
        Private dmStatusField As tStatus
        
        '''<remarks/>
        Public Property dmDelivery() As tDelivery
            Get
                ' Nothing when the reply had no dmDelivery element, even if dmStatus is filled.
                Return Me.dmDeliveryField
            End Get
            Set
                Me.dmDeliveryField = value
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
    Public Class tSignDelivMessOutput
        
        ''' <summary>
        ''' Base64 binary without IsNullable. Nothing omits the element, a zero-length array writes
        ''' an empty one, and four bytes encode to eight characters ending in == padding.
        ''' </summary>
        Private dmSignatureField() As Byte
        
        Private dmStatusField As tStatus
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public Property dmSignature() As Byte()
            Get
                ' Returns the decoded bytes themselves, not a copy, so changes by the caller show
                ' up in later serialization of this object.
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
    Public Class tMarkMessOutput
        
        ''' <summary>
        ''' This is the only member, so a reply of this type reports status and carries no other
        ''' data.
        ''' </summary>
        Private dmStatusField As tStatus
        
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
    Public Class tDelivery
        
        ''' <summary>
        ''' tDeliveryDmDm declares no members, so an instance writes an empty &lt;dmDm/&gt; element.
        ''' On read, any child elements of dmDm are skipped rather than kept.
        ''' </summary>
        Private dmDmField As tDeliveryDmDm
        
        ''' <summary>
        ''' Holds the hash element whose algorithm attribute and base64 text are mapped by tHash.
        ''' </summary>
        Private dmHashField As tHash
        
        ''' <summary>
        ''' Unlike dmSignature in tSignDelivMessOutput, this byte array has IsNullable, so Nothing
        ''' is written as an xsi:nil element instead of being left out.
        ''' </summary>
        Private dmQTimestampField() As Byte
        
        ''' <summary>
        ''' Same nullable Date handling as the matching times in tRecord.
        ''' </summary>
        Private dmDeliveryTimeField As System.Nullable(Of Date)
        
        Private dmAcceptanceTimeField As System.Nullable(Of Date)
        
        ''' <summary>
        ''' Integer text without IsNullable, omitted when Nothing.
        ''' </summary>
        Private dmMessageStatusField As String
        
        ''' <summary>
        ''' Wraps the event list, a dmEvents element containing repeated dmEvent elements, which
        ''' tEventsArray maps.
        ''' </summary>
        Private dmEventsField As tEventsArray
        
        '''<remarks/>
        Public Property dmDm() As tDeliveryDmDm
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
                ' Nothing when the reply had no dmHash element, and the algorithm and bytes are
                ' then unavailable.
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
                ' Nothing here means either a nil element or no element in the reply, and the two
                ' are not distinguished.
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
        Public Property dmEvents() As tEventsArray
            Get
                Return Me.dmEventsField
            End Get
            Set
                Me.dmEventsField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tDeliveryDmDm
        
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tEventsArray
        
        ''' <summary>
        ''' A flattened list, so events are read in document order. A Nothing array writes an empty
        ''' &lt;dmEvents/&gt; when the wrapper object exists.
        ''' </summary>
        Private dmEventField() As tEvent
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("dmEvent")>  _
        Public Property dmEvent() As tEvent()
            Get
                ' Returns the internal array; its length is the number of dmEvent elements read,
                ' when any were present.
                Return Me.dmEventField
            End Get
            Set
                Me.dmEventField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tEvent
        
        ''' <summary>
        ''' Nullable with IsNullable, so an event without a time reads as Nothing and an unset time
        ''' is written as nil.
        ''' </summary>
        Private dmEventTimeField As System.Nullable(Of Date)
        
        ''' <summary>
        ''' Without IsNullable, so Nothing leaves the element out, and the description is kept as
        ''' free text.
        ''' </summary>
        Private dmEventDescrField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public Property dmEventTime() As System.Nullable(Of Date)
            Get
                Return Me.dmEventTimeField
            End Get
            Set
                Me.dmEventTimeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property dmEventDescr() As String
            Get
                Return Me.dmEventDescrField
            End Get
            Set
                Me.dmEventDescrField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tMessageVerifyOutput
        
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tMessEnvelDownOutput
        
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tGetAuthorInput
        
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tGetAuthorOutput
        
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tEraseMessageIntput
        
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tEraseMessageOutput
        
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tGetListOfErasedInput
        
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tGetListOfErasedOutput
        
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tPickUpAsyncInput
        
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tPickUpAsyncOutput
        
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tListForNotifInput
        
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class tListForNotifOutput
        
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class GetMessageAuthor2Response
        
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class RegisterForNotifications
        
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://isds.czechpoint.cz/v20")>  _
    Public Class RegisterForNotificationsResponse
        
    End Class
    
End Namespace
