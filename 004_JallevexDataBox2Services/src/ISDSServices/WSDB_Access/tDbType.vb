Namespace ISDSServices.WSDB_Access
''' <summary>
''' This is a distinct type from ISDSAccount.tDbType, and its ordinals diverge from PFO_AUDITOR on.
''' For example, PO is 5 there and 9 here, so convert between the two by name.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"), _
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
    PFO_AUDITOR

    '''<remarks/>
    PFO_ZNALEC

    '''<remarks/>
    PFO_TLUMOCNIK

    '''<remarks/>
    PFO_REQ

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

    '''<remarks/>
    OVM_FO

    '''<remarks/>
    OVM_PFO

    '''<remarks/>
    OVM_PO
End Enum
End Namespace
