' This anonymous-type serializable enum has two members written to XML by name: SENT is 0 and
' RECEIVED is 1.
Namespace ISDSServices.WSDM_Info
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, Namespace:="http://isds.czechpoint.cz/v20")> _
Public Enum tGetListOfErasedInputDmMessageType

    '''<remarks/>
    SENT

    '''<remarks/>
    RECEIVED
End Enum
End Namespace
