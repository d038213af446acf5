' This anonymous-type serializable enum has five members serialized by name. Declaration order
' sets DZ 0, ALL 1, PDZ 2, NONE 3 and DISABLED 4.
Namespace ISDSServices.WSDB_Search
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, Namespace:="http://isds.czechpoint.cz/v20")> _
Public Enum tdbResultDbSendOptions

    '''<remarks/>
    DZ

    '''<remarks/>
    ALL

    '''<remarks/>
    PDZ

    '''<remarks/>
    NONE

    '''<remarks/>
    DISABLED
End Enum
End Namespace
