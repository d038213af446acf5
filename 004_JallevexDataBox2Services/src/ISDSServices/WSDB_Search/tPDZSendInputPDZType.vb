' This anonymous-type serializable enum has three members, written to XML with their exact casing:
' Normal is 0, Init is 1 and VoDZ is 2.
Namespace ISDSServices.WSDB_Search
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, Namespace:="http://isds.czechpoint.cz/v20")> _
Public Enum tPDZSendInputPDZType

    '''<remarks/>
    Normal

    '''<remarks/>
    Init

    '''<remarks/>
    VoDZ
End Enum
End Namespace
