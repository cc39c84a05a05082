' Defines the data classes that XmlSerializer turns into and reads from the XML of an invoice
' query: a request header, its parties, date and period filters, and a response that carries
' records plus a continuation identifier. Each class keeps one private field per XML element and
' exposes it through a property whose setter stores the value and then raises PropertyChanged.
' Element order in the XML comes from the Order values. Properties typed Object hold an XML choice
' whose element name is picked from the runtime type of the value. Optional enum elements are
' paired with a Boolean Specified flag that must be True before the element is written.
Option Strict On
Option Explicit On

Imports System

Namespace SistemaFacturacionService
    
    ''' <summary>
    ''' Query header written as three child elements in a fixed order: IDVersion, then either
    ''' Destinatario or ObligadoEmision, then IndicadorRepresentante. The XmlType namespace puts
    ''' these elements in the namespace shared with the identifier and date types below. When
    ''' reading, elements in another namespace are not matched to these properties.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/ap"& _ 
        "licaciones/es/aeat/tike/cont/ws/SuministroInformacion.xsd")>  _
    Public Class CabeceraConsultaSf
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Enum-typed, so it is never Nothing. With no Specified flag it is written even when never
        ''' set, and then carries the enum's default value.
        ''' </summary>
        Private iDVersionField As VersionType
        
        ''' <summary>
        ''' Holds a PersonaFisicaJuridicaESType or an ObligadoEmisionConsultaType. The attributes on
        ''' Item map each of those types to its element name.
        ''' </summary>
        Private itemField As Object
        
        ''' <summary>
        ''' Its value reaches the XML only while indicadorRepresentanteFieldSpecified is True.
        ''' </summary>
        Private indicadorRepresentanteField As IndicadorRepresentanteType
        
        ''' <summary>
        ''' Starts as False, so a header built in code leaves out IndicadorRepresentante until the
        ''' caller sets IndicadorRepresentanteSpecified. On reading, the serializer sets it to True
        ''' only when the element is present.
        ''' </summary>
        Private indicadorRepresentanteFieldSpecified As Boolean
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property IDVersion() As VersionType
            Get
                Return Me.iDVersionField
            End Get
            Set
                ' The setter does no comparison, so every assignment raises the event, even one
                ' that repeats the current value.
                Me.iDVersionField = value
                ' The value is stored before notifying, so a handler that reads IDVersion during
                ' the event already sees the new value.
                Me.RaisePropertyChanged("IDVersion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("Destinatario", GetType(PersonaFisicaJuridicaESType), Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute("ObligadoEmision", GetType(ObligadoEmisionConsultaType), Order:=1)>  _
        Public Property Item() As Object
            Get
                Return Me.itemField
            End Get
            Set
                ' Any object is accepted here, but only the two mapped types can be written.
                ' Another type, such as a plain String, makes XmlSerializer throw
                ' InvalidOperationException when the header is serialized.
                Me.itemField = value
                ' Nothing is allowed too; the choice element is then left out of the XML.
                Me.RaisePropertyChanged("Item")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property IndicadorRepresentante() As IndicadorRepresentanteType
            Get
                Return Me.indicadorRepresentanteField
            End Get
            Set
                ' Example: assigning a value here without also setting
                ' IndicadorRepresentanteSpecified to True still leaves the element out of the
                ' request.
                Me.indicadorRepresentanteField = value
                Me.RaisePropertyChanged("IndicadorRepresentante")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property IndicadorRepresentanteSpecified() As Boolean
            Get
                Return Me.indicadorRepresentanteFieldSpecified
            End Get
            Set
                ' XmlIgnore keeps this flag from becoming an element of its own. The serializer
                ' only consults it to decide whether IndicadorRepresentante is emitted.
                Me.indicadorRepresentanteFieldSpecified = value
                Me.RaisePropertyChanged("IndicadorRepresentanteSpecified")
            End Set
        End Property
        
        ''' <summary>
        ''' Visual Basic backs this event with the hidden PropertyChangedEvent field that
        ''' RaisePropertyChanged reads.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Protected, so derived classes can raise notifications for their own properties through
        ''' this same event.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Copies the delegate into a local first, so a handler removed on another thread
            ' between the check and the call cannot leave a Nothing delegate to invoke.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            ' With no subscribers the delegate is Nothing and the notification is skipped.
            If (Not (propertyChanged) Is Nothing) Then
                ' The property name arrives as a literal string, so renaming a property without
                ' updating the string in its setter breaks listeners keyed on that name.
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/ap"& _ 
        "licaciones/es/aeat/tike/cont/ws/SuministroInformacion.xsd")>  _
    Public Class ObligadoEmisionConsultaType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Issuing party written as NombreRazon, then NIF. Both are plain strings with no length or
        ''' format check, and a Nothing value leaves its element out of the XML.
        ''' </summary>
        Private nombreRazonField As String
        
        Private nIFField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property NombreRazon() As String
            Get
                Return Me.nombreRazonField
            End Get
            Set
                Me.nombreRazonField = value
                Me.RaisePropertyChanged("NombreRazon")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property NIF() As String
            Get
                Return Me.nIFField
            End Get
            Set
                Me.nIFField = value
                Me.RaisePropertyChanged("NIF")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Uses the same copy-then-invoke pattern as the header class.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/ap"& _ 
        "licaciones/es/aeat/tike/cont/ws/RespuestaConsultaLR.xsd")>  _
    Public Class RespuestaConsultaTypePeriodoImputacion
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Ejercicio is kept as text, so any assigned string goes into the XML unchanged.
        ''' AnonymousType maps this class to a type declared inline in its parent element rather
        ''' than to a named schema type. It has the same shape as PeriodoImputacionType but is a
        ''' separate class in a different XML namespace, so reusing a period read here in a request
        ''' means copying it field by field.
        ''' </summary>
        Private ejercicioField As String
        
        ''' <summary>
        ''' Enum element with no Specified flag, so it is written even when never set, carrying the
        ''' enum's default value.
        ''' </summary>
        Private periodoField As TipoPeriodoType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Ejercicio() As String
            Get
                Return Me.ejercicioField
            End Get
            Set
                Me.ejercicioField = value
                Me.RaisePropertyChanged("Ejercicio")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property Periodo() As TipoPeriodoType
            Get
                Return Me.periodoField
            End Get
            Set
                Me.periodoField = value
                Me.RaisePropertyChanged("Periodo")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/ap"& _ 
        "licaciones/es/aeat/tike/cont/ws/RespuestaConsultaLR.xsd")>  _
    Public Class RespuestaConsultaFactuSistemaFacturacionType
        Inherits RespuestaConsultaType
        
        ''' <summary>
        ''' Adds its elements after those of RespuestaConsultaType, because XmlSerializer writes
        ''' base-class members before derived ones. The Order values here count from 0 again within
        ''' this class. It declares no event of its own and notifies through the inherited
        ''' RaisePropertyChanged.
        ''' </summary>
        Private registroRespuestaConsultaFactuSistemaFacturacionField() As RegistroRespuestaConsultaRegFacturacionType
        
        ''' <summary>
        ''' Same issuer, series number and issue-date identifier type that IDFacturaExpedidaBCType
        ''' defines below.
        ''' </summary>
        Private clavePaginacionField As IDFacturaExpedidaBCType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("RegistroRespuestaConsultaFactuSistemaFacturacion", Order:=0)>  _
        Public Property RegistroRespuestaConsultaFactuSistemaFacturacion() As RegistroRespuestaConsultaRegFacturacionType()
            Get
                ' XmlElement on an array, rather than XmlArray, writes each record as a repeated
                ' RegistroRespuestaConsultaFactuSistemaFacturacion element directly under the
                ' response, with no wrapper element. When no such elements are read, the property
                ' stays Nothing rather than an empty array, so check it before looping.
                Return Me.registroRespuestaConsultaFactuSistemaFacturacionField
            End Get
            Set
                Me.registroRespuestaConsultaFactuSistemaFacturacionField = value
                ' Only assigning a new array notifies. Replacing an entry inside the returned
                ' array changes the stored array directly and raises no event.
                Me.RaisePropertyChanged("RegistroRespuestaConsultaFactuSistemaFacturacion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property ClavePaginacion() As IDFacturaExpedidaBCType
            Get
                Return Me.clavePaginacionField
            End Get
            Set
                Me.clavePaginacionField = value
                Me.RaisePropertyChanged("ClavePaginacion")
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/ap"& _ 
        "licaciones/es/aeat/tike/cont/ws/SuministroInformacion.xsd")>  _
    Public Class IDFacturaExpedidaBCType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Identifies one invoice by issuer, series number and issue date, written in that order.
        ''' All three are strings, so the date is passed through as typed text with no DateTime
        ''' formatting or validation. The caller must supply the exact text the schema expects.
        ''' </summary>
        Private iDEmisorFacturaField As String
        
        Private numSerieFacturaField As String
        
        Private fechaExpedicionFacturaField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property IDEmisorFactura() As String
            Get
                Return Me.iDEmisorFacturaField
            End Get
            Set
                Me.iDEmisorFacturaField = value
                Me.RaisePropertyChanged("IDEmisorFactura")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property NumSerieFactura() As String
            Get
                Return Me.numSerieFacturaField
            End Get
            Set
                Me.numSerieFacturaField = value
                Me.RaisePropertyChanged("NumSerieFactura")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property FechaExpedicionFactura() As String
            Get
                Return Me.fechaExpedicionFacturaField
            End Get
            Set
                Me.fechaExpedicionFacturaField = value
                Me.RaisePropertyChanged("FechaExpedicionFactura")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/ap"& _ 
        "licaciones/es/aeat/tike/cont/ws/ConsultaLR.xsd")>  _
    Public Class DatosAdicionalesRespuestaType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Optional enum element. Like IndicadorRepresentante, it is emitted only while
        ''' mostrarNombreRazonEmisorFieldSpecified is True.
        ''' </summary>
        Private mostrarNombreRazonEmisorField As MostrarNombreRazonEmisorType
        
        Private mostrarNombreRazonEmisorFieldSpecified As Boolean
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property MostrarNombreRazonEmisor() As MostrarNombreRazonEmisorType
            Get
                Return Me.mostrarNombreRazonEmisorField
            End Get
            Set
                Me.mostrarNombreRazonEmisorField = value
                Me.RaisePropertyChanged("MostrarNombreRazonEmisor")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property MostrarNombreRazonEmisorSpecified() As Boolean
            Get
                Return Me.mostrarNombreRazonEmisorFieldSpecified
            End Get
            Set
                Me.mostrarNombreRazonEmisorFieldSpecified = value
                Me.RaisePropertyChanged("MostrarNombreRazonEmisorSpecified")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/ap"& _ 
        "licaciones/es/aeat/tike/cont/ws/SuministroInformacion.xsd")>  _
    Public Class RangoFechaExpedicionType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Date range written as Desde, then Hasta. Both bounds are strings, so nothing here checks
        ''' that they parse as dates or that Desde is not later than Hasta.
        ''' </summary>
        Private desdeField As String
        
        Private hastaField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Desde() As String
            Get
                Return Me.desdeField
            End Get
            Set
                Me.desdeField = value
                Me.RaisePropertyChanged("Desde")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property Hasta() As String
            Get
                Return Me.hastaField
            End Get
            Set
                Me.hastaField = value
                Me.RaisePropertyChanged("Hasta")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/ap"& _ 
        "licaciones/es/aeat/tike/cont/ws/SuministroInformacion.xsd")>  _
    Public Class FechaExpedicionConsultaType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Choice between a single date and a range. A String is written as FechaExpedicionFactura
        ''' and a RangoFechaExpedicionType as RangoFechaExpedicion. When reading, the element name
        ''' decides which type lands here, so test the runtime type before casting.
        ''' </summary>
        Private itemField As Object
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("FechaExpedicionFactura", GetType(String), Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute("RangoFechaExpedicion", GetType(RangoFechaExpedicionType), Order:=0)>  _
        Public Property Item() As Object
            Get
                Return Me.itemField
            End Get
            Set
                Me.itemField = value
                Me.RaisePropertyChanged("Item")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/ap"& _ 
        "licaciones/es/aeat/tike/cont/ws/SuministroInformacion.xsd")>  _
    Public Class ContraparteConsultaType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Counterparty written as a name, then one identifier element chosen by the type of Item.
        ''' </summary>
        Private nombreRazonField As String
        
        ''' <summary>
        ''' A String is written as NIF and an IDOtroType as IDOtro. Only the runtime type decides
        ''' this, not the content, so any String, whatever its text, becomes NIF.
        ''' </summary>
        Private itemField As Object
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property NombreRazon() As String
            Get
                Return Me.nombreRazonField
            End Get
            Set
                Me.nombreRazonField = value
                Me.RaisePropertyChanged("NombreRazon")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("IDOtro", GetType(IDOtroType), Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute("NIF", GetType(String), Order:=1)>  _
        Public Property Item() As Object
            Get
                Return Me.itemField
            End Get
            Set
                Me.itemField = value
                Me.RaisePropertyChanged("Item")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/ap"& _ 
        "licaciones/es/aeat/tike/cont/ws/SuministroInformacion.xsd")>  _
    Public Class PeriodoImputacionType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Same two-element shape as RespuestaConsultaTypePeriodoImputacion, but declared as a
        ''' named type in the request-side namespace. Ejercicio is a string, and Periodo is an enum
        ''' that is written even when never set.
        ''' </summary>
        Private ejercicioField As String
        
        Private periodoField As TipoPeriodoType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Ejercicio() As String
            Get
                Return Me.ejercicioField
            End Get
            Set
                Me.ejercicioField = value
                Me.RaisePropertyChanged("Ejercicio")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property Periodo() As TipoPeriodoType
            Get
                Return Me.periodoField
            End Get
            Set
                Me.periodoField = value
                Me.RaisePropertyChanged("Periodo")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
End Namespace
