' This serializable enum has six members, written to XML by name. Declaration order sets the
' numbers, from PRIMARY_USER at 0 to LIQUIDATOR at 5.
Namespace ISDSAccount
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"), _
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
End Enum
End Namespace
