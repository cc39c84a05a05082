' Defines the data classes that XmlSerializer maps to and from the XML of an invoicing web
' service's record queries. Each class keeps one private backing field per property, and each
' setter stores the value and then raises PropertyChanged with the property's name, so data-bound
' views follow changes. The types nest along the serialization path.
' RegistroRespuestaConsultaRegFacturacionType pairs an IDFacturaExpedidaType with a
' RespuestaDatosRegistroFacturacionType, presentation data and a status. The data type holds
' DetalleType lines, an optional DesgloseRectificacionType and an Encadenamiento choice. The Order
' values fix the element sequence written and expected, and the closing enums fix the literal
' codes allowed in coded fields.
Namespace SistemaFacturacionService
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat"& _ 
        "/tike/cont/ws/SuministroInformacion.xsd")>  _
    Public Class DesgloseRectificacionType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Amounts are stored as text, and nothing in this class parses, rounds or checks them.
        ''' Whatever string the caller assigns is written verbatim between the element tags, so
        ''' decimal separator and digit count are the caller's responsibility. The same holds for
        ''' CuotaRectificada and CuotaRecargoRectificado.
        ''' </summary>
        Private baseRectificadaField As String
        
        Private cuotaRectificadaField As String
        
        Private cuotaRecargoRectificadoField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property BaseRectificada() As String
            Get
                ' Returns the stored reference as is. A property that was never assigned yields
                ' Nothing, and XmlSerializer then leaves the BaseRectificada element out of the
                ' output.
                Return Me.baseRectificadaField
            End Get
            Set
                ' The field is assigned before the event is raised, so a handler that reads
                ' BaseRectificada back inside PropertyChanged already sees the new value.
                ' Reversing these two lines would hand handlers the stale value.
                Me.baseRectificadaField = value
                ' Raised on every assignment, even when the new value equals the old one, because
                ' the setter does no comparison. The literal name must match the property name
                ' exactly, or bound controls listening for "BaseRectificada" will not refresh.
                Me.RaisePropertyChanged("BaseRectificada")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property CuotaRectificada() As String
            Get
                Return Me.cuotaRectificadaField
            End Get
            Set
                Me.cuotaRectificadaField = value
                Me.RaisePropertyChanged("CuotaRectificada")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property CuotaRecargoRectificado() As String
            Get
                Return Me.cuotaRecargoRectificadoField
            End Get
            Set
                Me.cuotaRecargoRectificadoField = value
                Me.RaisePropertyChanged("CuotaRecargoRectificado")
            End Set
        End Property
        
        ''' <summary>
        ''' Only event in the class. Handlers attached here receive every change made through the
        ''' property setters, but not direct writes to the private fields.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Shared by every setter in the class. Callers pass the property name as a literal string.
        ''' With no handler attached, VB's RaiseEvent does nothing, so setting properties on a
        ''' freshly deserialized object costs only the field write.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' The sender is this instance, so a handler attached to several objects can tell which
            ' one changed.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat"& _ 
        "/tike/cont/ws/SuministroInformacion.xsd")>  _
    Public Class DetalleType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Paired with impuestoFieldSpecified. XmlSerializer writes the Impuesto element only when
        ''' that flag is True, so assigning this field alone does not put it into the XML.
        ''' </summary>
        Private impuestoField As ImpuestoType
        
        ''' <summary>
        ''' Presence flag for Impuesto, following the XmlSerializer "&lt;Name&gt;Specified"
        ''' convention. When reading XML, the serializer sets it to True only if an Impuesto element
        ''' was present. A caller building an object must set ImpuestoSpecified = True alongside
        ''' Impuesto, or the value is silently dropped on write.
        ''' </summary>
        Private impuestoFieldSpecified As Boolean
        
        ''' <summary>
        ''' Has the same presence rule as Impuesto: it is emitted only while
        ''' claveRegimenFieldSpecified is True.
        ''' </summary>
        Private claveRegimenField As IdOperacionesTrascendenciaTributariaType
        
        Private claveRegimenFieldSpecified As Boolean
        
        ''' <summary>
        ''' Holds one of two alternative elements that share position 2. The runtime type of the
        ''' stored value picks the element name. A boxed CalificacionOperacionType is written as
        ''' CalificacionOperacion, and a boxed OperacionExentaType is written as OperacionExenta.
        ''' </summary>
        Private itemField As Object
        
        Private tipoImpositivoField As String
        
        Private baseImponibleOimporteNoSujetoField As String
        
        Private baseImponibleACosteField As String
        
        Private cuotaRepercutidaField As String
        
        Private tipoRecargoEquivalenciaField As String
        
        Private cuotaRecargoEquivalenciaField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Impuesto() As ImpuestoType
            Get
                Return Me.impuestoField
            End Get
            Set
                ' Assigning Impuesto does not touch ImpuestoSpecified. The two properties are
                ' independent, and each raises its own change notification.
                Me.impuestoField = value
                Me.RaisePropertyChanged("Impuesto")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property ImpuestoSpecified() As Boolean
            Get
                ' XmlIgnore on this property keeps it out of the XML itself. The serializer still
                ' consults it by name to decide whether Impuesto is written.
                Return Me.impuestoFieldSpecified
            End Get
            Set
                ' Setting this to False after Impuesto was assigned removes Impuesto from the next
                ' serialization without clearing the stored value.
                Me.impuestoFieldSpecified = value
                Me.RaisePropertyChanged("ImpuestoSpecified")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property ClaveRegimen() As IdOperacionesTrascendenciaTributariaType
            Get
                Return Me.claveRegimenField
            End Get
            Set
                Me.claveRegimenField = value
                Me.RaisePropertyChanged("ClaveRegimen")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property ClaveRegimenSpecified() As Boolean
            Get
                ' Read by XmlSerializer before ClaveRegimen is written. False means the
                ' ClaveRegimen element is omitted entirely.
                Return Me.claveRegimenFieldSpecified
            End Get
            Set
                ' Set to True by the serializer during reading when a ClaveRegimen element
                ' appears, so a round-tripped object keeps the element.
                Me.claveRegimenFieldSpecified = value
                Me.RaisePropertyChanged("ClaveRegimenSpecified")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("CalificacionOperacion", GetType(CalificacionOperacionType), Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute("OperacionExenta", GetType(OperacionExentaType), Order:=2)>  _
        Public Property Item() As Object
            Get
                ' Callers must test the runtime type of the result, because it is Object. For
                ' example, reading <OperacionExenta>E1</OperacionExenta> yields a boxed
                ' OperacionExentaType.E1, while <CalificacionOperacion>S1</CalificacionOperacion>
                ' yields a boxed CalificacionOperacionType.S1.
                Return Me.itemField
            End Get
            Set
                ' Any object is accepted here without checks. Serialization fails if the value is
                ' neither a CalificacionOperacionType nor an OperacionExentaType, because only
                ' those two types are mapped to element names. Nothing leaves the element out.
                Me.itemField = value
                Me.RaisePropertyChanged("Item")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)>  _
        Public Property TipoImpositivo() As String
            Get
                ' The tax rate is kept as text like every numeric field in this class. Comparing
                ' or summing rates means parsing the string first.
                Return Me.tipoImpositivoField
            End Get
            Set
                Me.tipoImpositivoField = value
                Me.RaisePropertyChanged("TipoImpositivo")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=4)>  _
        Public Property BaseImponibleOimporteNoSujeto() As String
            Get
                Return Me.baseImponibleOimporteNoSujetoField
            End Get
            Set
                ' The setter stores the string unchanged. Whether it holds a taxable base or a
                ' non-subject amount is not distinguished by this class, since both share this
                ' single field.
                Me.baseImponibleOimporteNoSujetoField = value
                Me.RaisePropertyChanged("BaseImponibleOimporteNoSujeto")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=5)>  _
        Public Property BaseImponibleACoste() As String
            Get
                Return Me.baseImponibleACosteField
            End Get
            Set
                Me.baseImponibleACosteField = value
                Me.RaisePropertyChanged("BaseImponibleACoste")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=6)>  _
        Public Property CuotaRepercutida() As String
            Get
                ' The value is returned exactly as received or assigned. No cross-check against
                ' TipoImpositivo and BaseImponibleOimporteNoSujeto is done here.
                Return Me.cuotaRepercutidaField
            End Get
            Set
                Me.cuotaRepercutidaField = value
                Me.RaisePropertyChanged("CuotaRepercutida")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=7)>  _
        Public Property TipoRecargoEquivalencia() As String
            Get
                Return Me.tipoRecargoEquivalenciaField
            End Get
            Set
                ' The surcharge rate and CuotaRecargoEquivalencia are independent strings. Setting
                ' one does not set, clear or recompute the other.
                Me.tipoRecargoEquivalenciaField = value
                Me.RaisePropertyChanged("TipoRecargoEquivalencia")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=8)>  _
        Public Property CuotaRecargoEquivalencia() As String
            Get
                Return Me.cuotaRecargoEquivalenciaField
            End Get
            Set
                Me.cuotaRecargoEquivalenciaField = value
                Me.RaisePropertyChanged("CuotaRecargoEquivalencia")
            End Set
        End Property
        
        ''' <summary>
        ''' Each DetalleType instance raises its own events. A listener on the containing
        ''' RespuestaDatosRegistroFacturacionType is not told when a property of one breakdown line
        ''' changes.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Receives the literal names passed by the setters, including "ImpuestoSpecified" and
            ' "ClaveRegimenSpecified", so bindings to the presence flags update too.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicac"& _ 
        "iones/es/aeat/tike/cont/ws/RespuestaConsultaLR.xsd")>  _
    Public Class RespuestaDatosRegistroFacturacionTypeEncadenamiento
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Holds whichever of the two chain elements was present. A boxed PrimerRegistroCadenaType
        ''' means the record has no predecessor, and its only member, S, is written as
        ''' &lt;PrimerRegistro&gt;S&lt;/PrimerRegistro&gt;. An EncadenamientoFacturaAnteriorType
        ''' instance is written as &lt;RegistroAnterior&gt; containing its four child elements.
        ''' </summary>
        Private itemField As Object
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("PrimerRegistro", GetType(PrimerRegistroCadenaType), Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute("RegistroAnterior", GetType(EncadenamientoFacturaAnteriorType), Order:=0)>  _
        Public Property Item() As Object
            Get
                ' Callers must branch on TypeOf Item Is EncadenamientoFacturaAnteriorType before
                ' reading predecessor fields. Otherwise a first-record chain yields an enum value
                ' that cannot be cast to that class.
                Return Me.itemField
            End Get
            Set
                ' No check ties the value to the two mapped types. An unmapped type is only
                ' rejected when the serializer tries to write it.
                Me.itemField = value
                Me.RaisePropertyChanged("Item")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat"& _ 
        "/tike/cont/ws/SuministroInformacion.xsd")>  _
    Public Class EncadenamientoFacturaAnteriorType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' The first three fields repeat the shape and order of IDFacturaExpedidaType. Huella is
        ''' then added at position 3, so the predecessor reference carries its issuer, series number
        ''' and issue date plus that string.
        ''' </summary>
        Private iDEmisorFacturaField As String
        
        Private numSerieFacturaField As String
        
        Private fechaExpedicionFacturaField As String
        
        ''' <summary>
        ''' Stored exactly as received or assigned. This class neither computes nor verifies the
        ''' value.
        ''' </summary>
        Private huellaField As String
        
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
                ' The issue date is kept as a string. Comparisons against other dates need
                ' explicit parsing with the expected format.
                Return Me.fechaExpedicionFacturaField
            End Get
            Set
                Me.fechaExpedicionFacturaField = value
                Me.RaisePropertyChanged("FechaExpedicionFactura")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)>  _
        Public Property Huella() As String
            Get
                Return Me.huellaField
            End Get
            Set
                Me.huellaField = value
                Me.RaisePropertyChanged("Huella")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat"& _ 
        "/tike/cont/ws/RespuestaConsultaLR.xsd")>  _
    Public Class RegistroRespuestaConsultaRegFacturacionType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Identifies the invoice this record describes. The other three fields carry its data,
        ''' presentation details and status, each as a separate object.
        ''' </summary>
        Private iDFacturaField As IDFacturaExpedidaType
        
        Private datosRegistroFacturacionField As RespuestaDatosRegistroFacturacionType
        
        Private datosPresentacionField As DatosPresentacion2Type
        
        Private estadoRegistroField As EstadoRegFactuType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property IDFactura() As IDFacturaExpedidaType
            Get
                Return Me.iDFacturaField
            End Get
            Set
                ' Replacing the IDFactura object raises PropertyChanged here. Editing a property
                ' of the existing IDFacturaExpedidaType raises only that inner object's event, not
                ' this one.
                Me.iDFacturaField = value
                Me.RaisePropertyChanged("IDFactura")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property DatosRegistroFacturacion() As RespuestaDatosRegistroFacturacionType
            Get
                ' Returns the same instance on each call, so changes made through the returned
                ' object are seen by every holder of this record.
                Return Me.datosRegistroFacturacionField
            End Get
            Set
                Me.datosRegistroFacturacionField = value
                Me.RaisePropertyChanged("DatosRegistroFacturacion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property DatosPresentacion() As DatosPresentacion2Type
            Get
                Return Me.datosPresentacionField
            End Get
            Set
                Me.datosPresentacionField = value
                Me.RaisePropertyChanged("DatosPresentacion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)>  _
        Public Property EstadoRegistro() As EstadoRegFactuType
            Get
                ' Returns the nested status object. Its text fields, not an enum, carry the record
                ' state and any error code and description.
                Return Me.estadoRegistroField
            End Get
            Set
                Me.estadoRegistroField = value
                Me.RaisePropertyChanged("EstadoRegistro")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat"& _ 
        "/tike/cont/ws/SuministroInformacion.xsd")>  _
    Public Class IDFacturaExpedidaType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Has the same three identifying fields, in the same order, as the first part of
        ''' EncadenamientoFacturaAnteriorType. Code copying an identifier into a chain reference can
        ''' map them one to one.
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
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat"& _ 
        "/tike/cont/ws/RespuestaConsultaLR.xsd"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(RespuestaConsultaFactuSistemaFacturacionType))>  _
    Public Class RespuestaConsultaType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Of the four fields, only the two enum fields are value types defined here. Cabecera and
        ''' PeriodoImputacion are references that stay Nothing until assigned or read.
        ''' </summary>
        Private cabeceraField As CabeceraConsultaSf
        
        Private periodoImputacionField As RespuestaConsultaTypePeriodoImputacion
        
        ''' <summary>
        ''' Enum-typed and without a Specified companion, so this element is always written. A new,
        ''' unassigned instance holds the first member, S, because an enum field starts at zero and
        ''' S is declared first.
        ''' </summary>
        Private indicadorPaginacionField As IndicadorPaginacionType
        
        ''' <summary>
        ''' Has the same default rule as IndicadorPaginacion. A never-assigned instance serializes
        ''' as ConDatos, the first declared member, not SinDatos.
        ''' </summary>
        Private resultadoConsultaField As ResultadoConsultaType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Cabecera() As CabeceraConsultaSf
            Get
                Return Me.cabeceraField
            End Get
            Set
                Me.cabeceraField = value
                ' Fires only when the Cabecera reference is replaced. Edits inside the existing
                ' header object raise nothing here.
                Me.RaisePropertyChanged("Cabecera")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property PeriodoImputacion() As RespuestaConsultaTypePeriodoImputacion
            Get
                Return Me.periodoImputacionField
            End Get
            Set
                Me.periodoImputacionField = value
                Me.RaisePropertyChanged("PeriodoImputacion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property IndicadorPaginacion() As IndicadorPaginacionType
            Get
                Return Me.indicadorPaginacionField
            End Get
            Set
                Me.indicadorPaginacionField = value
                ' The paging flag is exposed as the S or N enum, so the serializer accepts only
                ' those two texts for this element when reading.
                Me.RaisePropertyChanged("IndicadorPaginacion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)>  _
        Public Property ResultadoConsulta() As ResultadoConsultaType
            Get
                Return Me.resultadoConsultaField
            End Get
            Set
                Me.resultadoConsultaField = value
                ' A SinDatos result does not clear any other property. Callers deciding whether
                ' records follow should read this value rather than infer it from other fields.
                Me.RaisePropertyChanged("ResultadoConsulta")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat"& _ 
        "/tike/cont/ws/RespuestaConsultaLR.xsd")>  _
    Public Class RespuestaDatosRegistroFacturacionType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' The fields follow the element order 0 to 9 declared on the properties. XmlSerializer
        ''' requires every serialized member of a type to carry an Order once any member does, so a
        ''' new member here also needs an Order value.
        ''' </summary>
        Private nombreRazonEmisorField As String
        
        Private tipoFacturaField As String
        
        ''' <summary>
        ''' Present only for rectifying records. A Nothing value omits the ImporteRectificacion
        ''' element on write.
        ''' </summary>
        Private importeRectificacionField As DesgloseRectificacionType
        
        Private descripcionOperacionField As String
        
        ''' <summary>
        ''' Written as a wrapper element Desglose holding one DetalleDesglose element per array
        ''' entry. The items use the SuministroInformacion schema namespace given on the property,
        ''' not this class's own namespace.
        ''' </summary>
        Private desgloseField As DetalleType()
        
        Private cuotaTotalField As String
        
        Private importeTotalField As String
        
        ''' <summary>
        ''' Wrapper whose single Item is either the first-record marker or the previous record's
        ''' reference. It is not an enum, so Nothing here omits Encadenamiento altogether.
        ''' </summary>
        Private encadenamientoField As RespuestaDatosRegistroFacturacionTypeEncadenamiento
        
        ''' <summary>
        ''' The generation timestamp, including its time zone part, is kept as an unparsed string.
        ''' Ordering records by it requires parsing with the exact format used on the wire.
        ''' </summary>
        Private fechaHoraHusoGenRegistroField As String
        
        ''' <summary>
        ''' Kept as received. Nothing in this class recalculates it from the other fields.
        ''' </summary>
        Private huellaField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property NombreRazonEmisor() As String
            Get
                Return Me.nombreRazonEmisorField
            End Get
            Set
                Me.nombreRazonEmisorField = value
                Me.RaisePropertyChanged("NombreRazonEmisor")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property TipoFactura() As String
            Get
                Return Me.tipoFacturaField
            End Get
            Set
                Me.tipoFacturaField = value
                Me.RaisePropertyChanged("TipoFactura")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property ImporteRectificacion() As DesgloseRectificacionType
            Get
                Return Me.importeRectificacionField
            End Get
            Set
                Me.importeRectificacionField = value
                Me.RaisePropertyChanged("ImporteRectificacion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)>  _
        Public Property DescripcionOperacion() As String
            Get
                Return Me.descripcionOperacionField
            End Get
            Set
                Me.descripcionOperacionField = value
                Me.RaisePropertyChanged("DescripcionOperacion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlArrayAttribute(Order:=4),  _
         System.Xml.Serialization.XmlArrayItemAttribute("DetalleDesglose", [Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat/tike/cont/ws/SuministroInformacion.xsd", IsNullable:=false)>  _
        Public Property Desglose() As DetalleType()
            Get
                ' Returns the live array. Replacing an element in it, or editing a DetalleType
                ' inside it, changes this object without raising PropertyChanged here.
                Return Me.desgloseField
            End Get
            Set
                ' Only whole-array replacement notifies listeners. Code that edits entries in
                ' place and needs a refresh should assign a new array, or reassign the same one,
                ' to trigger the event.
                Me.desgloseField = value
                Me.RaisePropertyChanged("Desglose")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=5)>  _
        Public Property CuotaTotal() As String
            Get
                Return Me.cuotaTotalField
            End Get
            Set
                Me.cuotaTotalField = value
                ' The total tax is stored independently of the Desglose lines. Nothing here sums
                ' CuotaRepercutida values or checks this total against them.
                Me.RaisePropertyChanged("CuotaTotal")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=6)>  _
        Public Property ImporteTotal() As String
            Get
                Return Me.importeTotalField
            End Get
            Set
                Me.importeTotalField = value
                Me.RaisePropertyChanged("ImporteTotal")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=7)>  _
        Public Property Encadenamiento() As RespuestaDatosRegistroFacturacionTypeEncadenamiento
            Get
                Return Me.encadenamientoField
            End Get
            Set
                ' Replacing the chain wrapper raises this event. Changing its Item raises only the
                ' wrapper's own event.
                Me.encadenamientoField = value
                Me.RaisePropertyChanged("Encadenamiento")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=8)>  _
        Public Property FechaHoraHusoGenRegistro() As String
            Get
                Return Me.fechaHoraHusoGenRegistroField
            End Get
            Set
                Me.fechaHoraHusoGenRegistroField = value
                Me.RaisePropertyChanged("FechaHoraHusoGenRegistro")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=9)>  _
        Public Property Huella() As String
            Get
                Return Me.huellaField
            End Get
            Set
                Me.huellaField = value
                Me.RaisePropertyChanged("Huella")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat"& _ 
        "/tike/cont/ws/SuministroInformacion.xsd")>  _
    Public Class DatosPresentacion2Type
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Holds the presenter's identifier and a submission timestamp, both as unvalidated text in
        ''' element order 0 then 1.
        ''' </summary>
        Private nIFPresentadorField As String
        
        Private timestampPresentacionField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property NIFPresentador() As String
            Get
                Return Me.nIFPresentadorField
            End Get
            Set
                Me.nIFPresentadorField = value
                Me.RaisePropertyChanged("NIFPresentador")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property TimestampPresentacion() As String
            Get
                Return Me.timestampPresentacionField
            End Get
            Set
                ' The timestamp string is stored without parsing, so an empty or malformed value
                ' is accepted and written back as is.
                Me.timestampPresentacionField = value
                Me.RaisePropertyChanged("TimestampPresentacion")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat"& _ 
        "/tike/cont/ws/RespuestaConsultaLR.xsd")>  _
    Public Class EstadoRegFactuType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' The state, error code and error description are all plain strings. Callers must compare
        ''' the state against literal texts, because no enum restricts its values here.
        ''' </summary>
        Private estadoRegistroField As String
        
        Private codigoErrorRegistroField As String
        
        Private descripcionErrorRegistroField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property EstadoRegistro() As String
            Get
                Return Me.estadoRegistroField
            End Get
            Set
                Me.estadoRegistroField = value
                Me.RaisePropertyChanged("EstadoRegistro")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property CodigoErrorRegistro() As String
            Get
                ' May stay Nothing when the record has no error. Code reading it should test for
                ' Nothing before comparing.
                Return Me.codigoErrorRegistroField
            End Get
            Set
                Me.codigoErrorRegistroField = value
                Me.RaisePropertyChanged("CodigoErrorRegistro")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property DescripcionErrorRegistro() As String
            Get
                Return Me.descripcionErrorRegistroField
            End Get
            Set
                Me.descripcionErrorRegistroField = value
                Me.RaisePropertyChanged("DescripcionErrorRegistro")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat"& _ 
        "/tike/cont/ws/SuministroInformacion.xsd")>  _
    Public Class PersonaFisicaJuridicaESType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' A name and a tax identifier in element order 0 then 1. Neither is checked for format or
        ''' length here.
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
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat"& _ 
        "/tike/cont/ws/SuministroInformacion.xsd")>  _
    Public Class IDOtroType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' The country and identifier-kind fields are typed with classes or enums outside this
        ''' view. Unlike DetalleType's Impuesto, they have no Specified companion, so no presence
        ''' flag decides whether they are written.
        ''' </summary>
        Private codigoPaisField As CountryType2
        
        Private iDTypeField As PersonaFisicaJuridicaIDTypeType
        
        Private iDField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property CodigoPais() As CountryType2
            Get
                Return Me.codigoPaisField
            End Get
            Set
                Me.codigoPaisField = value
                Me.RaisePropertyChanged("CodigoPais")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property IDType() As PersonaFisicaJuridicaIDTypeType
            Get
                Return Me.iDTypeField
            End Get
            Set
                Me.iDTypeField = value
                Me.RaisePropertyChanged("IDType")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property ID() As String
            Get
                ' The identifier's meaning depends on IDType and CodigoPais. This class keeps the
                ' three values independent and never cross-checks them.
                Return Me.iDField
            End Get
            Set
                Me.iDField = value
                Me.RaisePropertyChanged("ID")
            End Set
        End Property
        
        ''' <summary>
        ''' Listeners see changes to CodigoPais, IDType and ID separately. Setting all three raises
        ''' three events, in the order the setters are called.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' The same literal-name rule applies here: renaming CodigoPais, IDType or ID also requires
        ''' updating the matching string in its setter.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat"& _ 
        "/tike/cont/ws/SuministroInformacion.xsd")>  _
    Public Enum VersionType
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("1.0")>  _
        Item10
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat"& _ 
        "/tike/cont/ws/SuministroInformacion.xsd")>  _
    Public Enum IndicadorRepresentanteType
        
        '''<remarks/>
        S
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat"& _ 
        "/tike/cont/ws/ConsultaLR.xsd")>  _
    Public Enum MostrarNombreRazonEmisorType
        
        '''<remarks/>
        S
        
        '''<remarks/>
        N
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat"& _ 
        "/tike/cont/ws/SuministroInformacion.xsd")>  _
    Public Enum CalificacionOperacionType
        
        '''<remarks/>
        S1
        
        '''<remarks/>
        S2
        
        '''<remarks/>
        N1
        
        '''<remarks/>
        N2
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat"& _ 
        "/tike/cont/ws/SuministroInformacion.xsd")>  _
    Public Enum OperacionExentaType
        
        '''<remarks/>
        E1
        
        '''<remarks/>
        E2
        
        '''<remarks/>
        E3
        
        '''<remarks/>
        E4
        
        '''<remarks/>
        E5
        
        '''<remarks/>
        E6
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat"& _ 
        "/tike/cont/ws/SuministroInformacion.xsd")>  _
    Public Enum PrimerRegistroCadenaType
        
        '''<remarks/>
        S
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat"& _ 
        "/tike/cont/ws/RespuestaConsultaLR.xsd")>  _
    Public Enum IndicadorPaginacionType
        
        '''<remarks/>
        S
        
        '''<remarks/>
        N
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9037.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www2.agenciatributaria.gob.es/static_files/common/internet/dep/aplicaciones/es/aeat"& _ 
        "/tike/cont/ws/RespuestaConsultaLR.xsd")>  _
    Public Enum ResultadoConsultaType
        
        '''<remarks/>
        ConDatos
        
        '''<remarks/>
        SinDatos
    End Enum
    
End Namespace
