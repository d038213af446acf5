' This XML-serializable enum has twelve members, written to XML under their own names in the
' service namespace. Declaration order sets the integer values: FO is 0 and OVM_REQ is 11.
Namespace ISDSAccount
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://isds.czechpoint.cz/v20")> _
Public Enum tDbType
    
    '''<remarks/>
    FO
    
    '''<remarks/>
    PFO
    
    '''<remarks/>
    PFO_ADVOK
    
    '''<remarks/>
    PFO_DANPOR
    
    '''<remarks/>
    PFO_INSSPR
    
    '''<remarks/>
    PO
    
    '''<remarks/>
    PO_ZAK
    
    '''<remarks/>
    PO_REQ
    
    '''<remarks/>
    OVM
    
    '''<remarks/>
    OVM_NOTAR
    
    '''<remarks/>
    OVM_EXEKUT
    
    '''<remarks/>
    OVM_REQ
End Enum
End Namespace
