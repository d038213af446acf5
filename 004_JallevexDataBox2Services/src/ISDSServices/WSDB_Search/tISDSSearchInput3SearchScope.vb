Namespace ISDSServices.WSDB_Search
''' <summary>
''' Order differs from tDbType: OVM is 1 here but 12 in tDbType, so map by name. ALL and OVM_MAIN
''' are scopes with no tDbType counterpart.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "4.8.4161.0"), _
 System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, Namespace:="http://isds.czechpoint.cz/v20")> _
Public Enum tISDSSearchInput3SearchScope

    '''<remarks/>
    ALL

    '''<remarks/>
    OVM

    '''<remarks/>
    OVM_MAIN

    '''<remarks/>
    OVM_REQ

    '''<remarks/>
    OVM_NOTAR

    '''<remarks/>
    OVM_EXEKUT

    '''<remarks/>
    OVM_FO

    '''<remarks/>
    OVM_PFO

    '''<remarks/>
    OVM_PO

    '''<remarks/>
    PO

    '''<remarks/>
    PO_ZAK

    '''<remarks/>
    PO_REQ

    '''<remarks/>
    PFO

    '''<remarks/>
    PFO_REQ

    '''<remarks/>
    PFO_ADVOK

    '''<remarks/>
    PFO_INSSPR

    '''<remarks/>
    PFO_DANPOR

    '''<remarks/>
    PFO_AUDITOR

    '''<remarks/>
    PFO_ZNALEC

    '''<remarks/>
    PFO_TLUMOCNIK

    '''<remarks/>
    FO
End Enum
End Namespace
