' This anonymous-type serializable enum has two members written to XML by name: XML is 0 and CSV
' is 1.
Namespace ISDSServices.WSDM_Info
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, Namespace:="http://isds.czechpoint.cz/v20")> _
Public Enum tGetListOfErasedInputDmOutFormat

    '''<remarks/>
    XML

    '''<remarks/>
    CSV
End Enum
End Namespace
