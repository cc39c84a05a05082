' Defines the closed value sets that XmlSerializer uses when it reads and writes elements in the
' tax schema namespace, plus one set for the XML signature namespace. Each ItemNN member carries
' an XmlEnum attribute, so it travels as the two-digit text "NN" and not as its member name.
' CountryType2 members have no attribute, so their own names are the XML text; the bracketed ones,
' such as [DO] and [IN], are escaped VB keywords that still serialize as the plain letters.
' Underlying integers are ordinal positions, not the codes: in ImpuestoType, which has no "04",
' Item05 has the value 3. Because no enum sets explicit values, an unassigned non-nullable field
' holds 0 and serializes as the first member, for example "01" here or "02" in
' PersonaFisicaJuridicaIDTypeType. ItemsChoiceType2 is hidden from the schema by IncludeInSchema
' false, and its "##any:" text stands for an element with no fixed name.
Option Strict On
Option Explicit On

Imports System
Imports System.Xml.Serialization

Namespace SistemaFacturacionService
    
    ''' <summary>
    ''' This enum has no members for the codes 12, 13 and 16, so XmlSerializer throws when it reads
    ''' any of them, and an enum value cannot produce them on write. Integer values follow
    ''' declaration order, so they stop matching the codes after Item11. Item01 through Item11 hold
    ''' 0 through 10, Item14 holds 11, Item15 holds 12, and Item20 holds 16. Code that converts with
    ''' CInt or casts from a number must go through the members, not the codes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat/tike/c"& _ 
        "ont/ws/SuministroInformacion.xsd")>  _
    Public Enum IdOperacionesTrascendenciaTributariaType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("01")>  _
        Item01
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("02")>  _
        Item02
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("03")>  _
        Item03
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("04")>  _
        Item04
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("05")>  _
        Item05
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("06")>  _
        Item06
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("07")>  _
        Item07
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("08")>  _
        Item08
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("09")>  _
        Item09
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("10")>  _
        Item10
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("11")>  _
        Item11
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("14")>  _
        Item14
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("15")>  _
        Item15
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("17")>  _
        Item17
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("18")>  _
        Item18
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("19")>  _
        Item19
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("20")>  _
        Item20
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat/tike/c"& _ 
        "ont/ws/SuministroInformacion.xsd")>  _
    Public Enum CountryType2
        
        '''<remarks/>
        AF
        
        '''<remarks/>
        AL
        
        '''<remarks/>
        DE
        
        '''<remarks/>
        AD
        
        '''<remarks/>
        AO
        
        '''<remarks/>
        AI
        
        '''<remarks/>
        AQ
        
        '''<remarks/>
        AG
        
        '''<remarks/>
        SA
        
        '''<remarks/>
        DZ
        
        '''<remarks/>
        AR
        
        '''<remarks/>
        AM
        
        '''<remarks/>
        AW
        
        '''<remarks/>
        AU
        
        '''<remarks/>
        AT
        
        '''<remarks/>
        AZ
        
        '''<remarks/>
        BS
        
        '''<remarks/>
        BH
        
        '''<remarks/>
        BD
        
        '''<remarks/>
        BB
        
        '''<remarks/>
        BE
        
        '''<remarks/>
        BZ
        
        '''<remarks/>
        BJ
        
        '''<remarks/>
        BM
        
        '''<remarks/>
        BY
        
        '''<remarks/>
        BO
        
        '''<remarks/>
        BA
        
        '''<remarks/>
        BW
        
        '''<remarks/>
        BV
        
        '''<remarks/>
        BR
        
        '''<remarks/>
        BN
        
        '''<remarks/>
        BG
        
        '''<remarks/>
        BF
        
        '''<remarks/>
        BI
        
        '''<remarks/>
        BT
        
        '''<remarks/>
        CV
        
        '''<remarks/>
        KY
        
        '''<remarks/>
        KH
        
        '''<remarks/>
        CM
        
        '''<remarks/>
        CA
        
        '''<remarks/>
        CF
        
        '''<remarks/>
        CC
        
        '''<remarks/>
        CO
        
        '''<remarks/>
        KM
        
        '''<remarks/>
        CG
        
        '''<remarks/>
        CD
        
        '''<remarks/>
        CK
        
        '''<remarks/>
        KP
        
        '''<remarks/>
        KR
        
        '''<remarks/>
        CI
        
        '''<remarks/>
        CR
        
        '''<remarks/>
        HR
        
        '''<remarks/>
        CU
        
        '''<remarks/>
        TD
        
        '''<remarks/>
        CZ
        
        '''<remarks/>
        CL
        
        '''<remarks/>
        CN
        
        '''<remarks/>
        CY
        
        '''<remarks/>
        CW
        
        '''<remarks/>
        DK
        
        '''<remarks/>
        DM
        
        '''<remarks/>
        [DO]
        
        '''<remarks/>
        EC
        
        '''<remarks/>
        EG
        
        '''<remarks/>
        AE
        
        '''<remarks/>
        ER
        
        '''<remarks/>
        SK
        
        '''<remarks/>
        SI
        
        '''<remarks/>
        ES
        
        '''<remarks/>
        US
        
        '''<remarks/>
        EE
        
        '''<remarks/>
        ET
        
        '''<remarks/>
        FO
        
        '''<remarks/>
        PH
        
        '''<remarks/>
        FI
        
        '''<remarks/>
        FJ
        
        '''<remarks/>
        FR
        
        '''<remarks/>
        GA
        
        '''<remarks/>
        GM
        
        '''<remarks/>
        GE
        
        '''<remarks/>
        GS
        
        '''<remarks/>
        GH
        
        '''<remarks/>
        GI
        
        '''<remarks/>
        GD
        
        '''<remarks/>
        GR
        
        '''<remarks/>
        GL
        
        '''<remarks/>
        GU
        
        '''<remarks/>
        GT
        
        '''<remarks/>
        GG
        
        '''<remarks/>
        GN
        
        '''<remarks/>
        GQ
        
        '''<remarks/>
        GW
        
        '''<remarks/>
        GY
        
        '''<remarks/>
        HT
        
        '''<remarks/>
        HM
        
        '''<remarks/>
        HN
        
        '''<remarks/>
        HK
        
        '''<remarks/>
        HU
        
        '''<remarks/>
        [IN]
        
        '''<remarks/>
        ID
        
        '''<remarks/>
        IR
        
        '''<remarks/>
        IQ
        
        '''<remarks/>
        IE
        
        '''<remarks/>
        IM
        
        '''<remarks/>
        [IS]
        
        '''<remarks/>
        IL
        
        '''<remarks/>
        IT
        
        '''<remarks/>
        JM
        
        '''<remarks/>
        JP
        
        '''<remarks/>
        JE
        
        '''<remarks/>
        JO
        
        '''<remarks/>
        KZ
        
        '''<remarks/>
        KE
        
        '''<remarks/>
        KG
        
        '''<remarks/>
        KI
        
        '''<remarks/>
        KW
        
        '''<remarks/>
        LA
        
        '''<remarks/>
        LS
        
        '''<remarks/>
        LV
        
        '''<remarks/>
        LB
        
        '''<remarks/>
        LR
        
        '''<remarks/>
        LY
        
        '''<remarks/>
        LI
        
        '''<remarks/>
        LT
        
        '''<remarks/>
        LU
        
        '''<remarks/>
        XG
        
        '''<remarks/>
        MO
        
        '''<remarks/>
        MK
        
        '''<remarks/>
        MG
        
        '''<remarks/>
        MY
        
        '''<remarks/>
        MW
        
        '''<remarks/>
        MV
        
        '''<remarks/>
        ML
        
        '''<remarks/>
        MT
        
        '''<remarks/>
        FK
        
        '''<remarks/>
        MP
        
        '''<remarks/>
        MA
        
        '''<remarks/>
        MH
        
        '''<remarks/>
        MU
        
        '''<remarks/>
        MR
        
        '''<remarks/>
        YT
        
        '''<remarks/>
        UM
        
        '''<remarks/>
        MX
        
        '''<remarks/>
        FM
        
        '''<remarks/>
        MD
        
        '''<remarks/>
        MC
        
        '''<remarks/>
        MN
        
        '''<remarks/>
        [ME]
        
        '''<remarks/>
        MS
        
        '''<remarks/>
        MZ
        
        '''<remarks/>
        MM
        
        '''<remarks/>
        NA
        
        '''<remarks/>
        NR
        
        '''<remarks/>
        CX
        
        '''<remarks/>
        NP
        
        '''<remarks/>
        NI
        
        '''<remarks/>
        NE
        
        '''<remarks/>
        NG
        
        '''<remarks/>
        NU
        
        '''<remarks/>
        NF
        
        '''<remarks/>
        NO
        
        '''<remarks/>
        NC
        
        '''<remarks/>
        NZ
        
        '''<remarks/>
        IO
        
        '''<remarks/>
        OM
        
        '''<remarks/>
        NL
        
        '''<remarks/>
        BQ
        
        '''<remarks/>
        PK
        
        '''<remarks/>
        PW
        
        '''<remarks/>
        PA
        
        '''<remarks/>
        PG
        
        '''<remarks/>
        PY
        
        '''<remarks/>
        PE
        
        '''<remarks/>
        PN
        
        '''<remarks/>
        PF
        
        '''<remarks/>
        PL
        
        '''<remarks/>
        PT
        
        '''<remarks/>
        PR
        
        '''<remarks/>
        QA
        
        '''<remarks/>
        GB
        
        '''<remarks/>
        RW
        
        '''<remarks/>
        RO
        
        '''<remarks/>
        RU
        
        '''<remarks/>
        SB
        
        '''<remarks/>
        SV
        
        '''<remarks/>
        WS
        
        '''<remarks/>
        [AS]
        
        '''<remarks/>
        KN
        
        '''<remarks/>
        SM
        
        '''<remarks/>
        SX
        
        '''<remarks/>
        PM
        
        '''<remarks/>
        VC
        
        '''<remarks/>
        SH
        
        '''<remarks/>
        LC
        
        '''<remarks/>
        ST
        
        '''<remarks/>
        SN
        
        '''<remarks/>
        RS
        
        '''<remarks/>
        SC
        
        '''<remarks/>
        SL
        
        '''<remarks/>
        SG
        
        '''<remarks/>
        SY
        
        '''<remarks/>
        SO
        
        '''<remarks/>
        LK
        
        '''<remarks/>
        SZ
        
        '''<remarks/>
        ZA
        
        '''<remarks/>
        SD
        
        '''<remarks/>
        SS
        
        '''<remarks/>
        SE
        
        '''<remarks/>
        CH
        
        '''<remarks/>
        SR
        
        '''<remarks/>
        TH
        
        '''<remarks/>
        TW
        
        '''<remarks/>
        TZ
        
        '''<remarks/>
        TJ
        
        '''<remarks/>
        PS
        
        '''<remarks/>
        TF
        
        '''<remarks/>
        TL
        
        '''<remarks/>
        TG
        
        '''<remarks/>
        TK
        
        '''<remarks/>
        [TO]
        
        '''<remarks/>
        TT
        
        '''<remarks/>
        TN
        
        '''<remarks/>
        TC
        
        '''<remarks/>
        TM
        
        '''<remarks/>
        TR
        
        '''<remarks/>
        TV
        
        '''<remarks/>
        UA
        
        '''<remarks/>
        UG
        
        '''<remarks/>
        UY
        
        '''<remarks/>
        UZ
        
        '''<remarks/>
        VU
        
        '''<remarks/>
        VA
        
        '''<remarks/>
        VE
        
        '''<remarks/>
        VN
        
        '''<remarks/>
        VG
        
        '''<remarks/>
        VI
        
        '''<remarks/>
        WF
        
        '''<remarks/>
        YE
        
        '''<remarks/>
        DJ
        
        '''<remarks/>
        ZM
        
        '''<remarks/>
        ZW
        
        '''<remarks/>
        QU
        
        '''<remarks/>
        XB
        
        '''<remarks/>
        XU
        
        '''<remarks/>
        XN
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat/tike/c"& _ 
        "ont/ws/SuministroInformacion.xsd")>  _
    Public Enum TipoPeriodoType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("01")>  _
        Item01
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("02")>  _
        Item02
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("03")>  _
        Item03
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("04")>  _
        Item04
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("05")>  _
        Item05
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("06")>  _
        Item06
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("07")>  _
        Item07
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("08")>  _
        Item08
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("09")>  _
        Item09
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("10")>  _
        Item10
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("11")>  _
        Item11
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("12")>  _
        Item12
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat/tike/c"& _ 
        "ont/ws/SuministroInformacion.xsd")>  _
    Public Enum ImpuestoType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("01")>  _
        Item01
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("02")>  _
        Item02
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("03")>  _
        Item03
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("05")>  _
        Item05
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat/tike/c"& _ 
        "ont/ws/SuministroInformacion.xsd")>  _
    Public Enum PersonaFisicaJuridicaIDTypeType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("02")>  _
        Item02
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("03")>  _
        Item03
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("04")>  _
        Item04
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("05")>  _
        Item05
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("06")>  _
        Item06
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("07")>  _
        Item07
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.w3.org/2000/09/xmldsig#", IncludeInSchema:=false)>  _
    Public Enum ItemsChoiceType2
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("##any:")>  _
        Item
        
        '''<remarks/>
        KeyName
        
        '''<remarks/>
        KeyValue
        
        '''<remarks/>
        MgmtData
        
        '''<remarks/>
        PGPData
        
        '''<remarks/>
        RetrievalMethod
        
        '''<remarks/>
        SPKIData
        
        '''<remarks/>
        X509Data
    End Enum
    
End Namespace
