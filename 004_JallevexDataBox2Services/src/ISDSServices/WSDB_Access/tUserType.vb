' This serializable enum has eight members, written to XML by their own names. Declaration order
' sets the numbers: PRIMARY_USER is 0, RECEIVER is 6 and GUARDIAN is 7.
Namespace ISDSServices.WSDB_Access
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://isds.czechpoint.cz/v20")> _
Public Enum tUserType

    '''<remarks/>
    PRIMARY_USER

    '''<remarks/>
    ENTRUSTED_USER

    '''<remarks/>
    ADMINISTRATOR

    '''<remarks/>
    OFFICIAL

    '''<remarks/>
    OFFICIAL_CERT

    '''<remarks/>
    LIQUIDATOR

    '''<remarks/>
    RECEIVER

    '''<remarks/>
    GUARDIAN
End Enum
End Namespace
