Imports System
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace WSConsultaCiudadano
    
    ''' <summary>
    ''' Holds one citizen record from the registry lookup service, as read and written by
    ''' XmlSerializer. Every member is a String except Firma and Fotografia, which are byte arrays.
    ''' Nothing here parses, trims or validates a value: each one is kept exactly as it arrived. The
    ''' type itself sits in the registry's XML namespace. Each child element is named after its
    ''' property, because no ElementName is given. Renaming a property therefore renames its
    ''' element. Incoming XML that still uses the old name is then skipped, and the property stays
    ''' Nothing with no error raised. DesignerCategory("code") keeps Visual Studio from opening this
    ''' file in the component designer. DebuggerStepThrough makes the debugger step over these
    ''' accessors.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3062.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.registrocivil.gob.ec")>  _
    Public Class ciudadano
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Each backing field is read and written only through its matching property below. There
        ''' is no constructor, so every field starts as Nothing. A field stays Nothing after
        ''' deserialization when the response leaves out its element. An element that is present but
        ''' empty gives an empty string instead, so callers that treat both as "no value" must check
        ''' for both.
        ''' </summary>
        Private actaField As String
        
        ''' <summary>
        ''' No constructor is declared, so Visual Basic supplies a public parameterless one.
        ''' XmlSerializer needs that constructor to create a ciudadano before it calls any setter.
        ''' Declaring a constructor that takes parameters removes the implicit one unless a
        ''' parameterless constructor is also written, and building a serializer for this type would
        ''' then fail.
        ''' </summary>
        Private actaDefuncionField As String
        
        ''' <summary>
        ''' The class is marked Serializable, so runtime serializers that work on fields store these
        ''' private fields under their own names. Renaming a backing field therefore changes that
        ''' format even though the XML, which follows the property names, stays the same. The
        ''' reverse holds when a property is renamed and its field is not.
        ''' </summary>
        Private actaMatrimonioField As String
        
        ''' <summary>
        ''' anioInscripcionField is text and sits apart from every Fecha field. It is not tied to
        ''' fechaInscripcionNacimientoField or any other date, so the two can disagree, and nothing
        ''' in this class compares them or fills one from the other.
        ''' </summary>
        Private anioInscripcionField As String
        
        Private apellidosField As String
        
        ''' <summary>
        ''' calleField, numeroCasaField and domicilioField are kept separately from the coded
        ''' Domicilio fields. No property joins them, so code that shows a whole address must read
        ''' each part, allow for any part being Nothing, and combine them itself.
        ''' </summary>
        Private calleField As String
        
        ''' <summary>
        ''' Place values come in a text form and a code form held in different fields, such as
        ''' cantonDomicilioField here and codigoCantonDomicilioField further down. Their elements
        ''' are written at Order 6 and Order 16, and a response can fill either one alone. The
        ''' missing one then stays Nothing and is left out if the record is written back.
        ''' </summary>
        Private cantonDomicilioField As String
        
        ''' <summary>
        ''' The Fallecimiento values are spread over the canton, lugar, pais, parroquia and
        ''' provincia Fallecimiento fields, their codigo fields and fechaFallecimientoField. Each is
        ''' filled from its own element, so any subset of them can be present in one record, and
        ''' nothing checks that they belong together.
        ''' </summary>
        Private cantonFallecimientoField As String
        
        Private cantonInscripcionField As String
        
        ''' <summary>
        ''' The Inscripcion place values come in three variants (plain, Defuncion and Genero), each
        ''' in its own field. Assigning CantonInscripcion leaves CantonInscripcionDefuncion and
        ''' CantonInscripcionGenero untouched, and each of the three raises a notification under its
        ''' own name only.
        ''' </summary>
        Private cantonInscripcionDefuncionField As String
        
        ''' <summary>
        ''' The InscripcionGenero family is this field, the matching lugar, pais, parroquia and
        ''' provincia fields, their codigo fields and fechaInscripcionGeneroField. It is a family by
        ''' name only. Nothing checks that a record holding one of these values also holds the rest.
        ''' </summary>
        Private cantonInscripcionGeneroField As String
        
        ''' <summary>
        ''' The Matrimonio values, including actaMatrimonioField, claseMatrimonioField,
        ''' paginaMatrimonioField, tomoMatrimonioField and fechaMatrimonioField, are independent
        ''' strings. Replacing one of them does not reset the others, so code that reuses an
        ''' instance must assign every value it means to clear.
        ''' </summary>
        Private cantonMatrimonioField As String
        
        ''' <summary>
        ''' The birth place values are this field, the lugar, pais, parroquia and provincia
        ''' Nacimiento fields, and their codigo forms. They sit next to fechaNacimientoField and
        ''' fechaInscripcionNacimientoField. None of them is computed from another, so changing one
        ''' leaves the rest as they were.
        ''' </summary>
        Private cantonNacimientoField As String
        
        ''' <summary>
        ''' claseField, claseDefuncionField and claseMatrimonioField follow the same three-way split
        ''' as the acta, pagina and tomo fields: one plain value plus a Defuncion and a Matrimonio
        ''' variant. All twelve are separate strings, and no group of them is kept in step.
        ''' </summary>
        Private claseField As String
        
        Private claseDefuncionField As String
        
        Private claseMatrimonioField As String
        
        Private codigoCantonDomicilioField As String
        
        Private codigoCantonFallecimientoField As String
        
        Private codigoCantonInscripcionField As String
        
        Private codigoCantonInscripcionDefuncionField As String
        
        Private codigoCantonInscripcionGeneroField As String
        
        Private codigoCantonMatrimonioField As String
        
        Private codigoCantonNacimientoField As String
        
        ''' <summary>
        ''' This field's element is written at Order 23, while condicionCeduladoField is written at
        ''' Order 64. The gap of 41 comes purely from name order. Anyone reading the raw XML will
        ''' therefore not find the two elements next to each other.
        ''' </summary>
        Private codigoCondicionCeduladoField As String
        
        Private codigoCondicionDonanteField As String
        
        ''' <summary>
        ''' codigoDomicilioField is filled from its own CodigoDomicilio element at Order 25. It is
        ''' not assembled from the canton, parroquia, provincia or pais Domicilio code fields, and
        ''' setting those leaves it unchanged.
        ''' </summary>
        Private codigoDomicilioField As String
        
        ''' <summary>
        ''' CodigoError and Error are stored like every other value. Nothing in this class looks at
        ''' them, and nothing here clears or blocks the other fields when they are set.
        ''' </summary>
        Private codigoErrorField As String
        
        Private codigoEstadoCivilField As String
        
        Private codigoGeneroField As String
        
        Private codigoGrupoEtnicoField As String
        
        Private codigoInstruccionField As String
        
        ''' <summary>
        ''' codigoLugarDefuncionField and codigoLugarFallecimientoField are separate fields with
        ''' their own elements at Orders 31 and 32. A response may fill either, both or neither, and
        ''' nothing here prefers one over the other.
        ''' </summary>
        Private codigoLugarDefuncionField As String
        
        Private codigoLugarFallecimientoField As String
        
        Private codigoLugarInscripcionField As String
        
        Private codigoLugarInscripcionGeneroField As String
        
        Private codigoLugarMatrimonioField As String
        
        Private codigoLugarNacimientoField As String
        
        Private codigoNacionalidadField As String
        
        Private codigoNacionalidadMadreField As String
        
        Private codigoNacionalidadPadreField As String
        
        Private codigoPaisDomicilioField As String
        
        Private codigoPaisFallecimientoField As String
        
        Private codigoPaisInscripcionField As String
        
        Private codigoPaisInscripcionDefuncionField As String
        
        Private codigoPaisInscripcionGeneroField As String
        
        Private codigoPaisMatrimonioField As String
        
        Private codigoPaisNacimientoField As String
        
        Private codigoParroquiaDomicilioField As String
        
        Private codigoParroquiaFallecimientoField As String
        
        Private codigoParroquiaInscripcionField As String
        
        Private codigoParroquiaInscripcionDefuncionField As String
        
        Private codigoParroquiaInscripcionGeneroField As String
        
        Private codigoParroquiaMatrimonioField As String
        
        Private codigoParroquiaNacimientoField As String
        
        Private codigoProfesionField As String
        
        Private codigoProvinciaDomicilioField As String
        
        Private codigoProvinciaFallecimientoField As String
        
        Private codigoProvinciaInscripcionField As String
        
        Private codigoProvinciaInscripcionDefuncionField As String
        
        Private codigoProvinciaInscripcionGeneroField As String
        
        Private codigoProvinciaMatrimonioField As String
        
        Private codigoProvinciaNacimientoField As String
        
        Private codigoSexoField As String
        
        Private codigoTipoCedulaField As String
        
        Private condicionCeduladoField As String
        
        Private condicionDonanteField As String
        
        Private conyugeField As String
        
        Private domicilioField As String
        
        ''' <summary>
        ''' errorField is written at Order 68 under the element name Error. That name comes from the
        ''' property, not from this field, so renaming the field alone leaves the XML unchanged.
        ''' </summary>
        Private errorField As String
        
        Private estadoCivilField As String
        
        ''' <summary>
        ''' The date fields are Strings, so the service's text is kept unchanged. Any conversion to
        ''' a date happens outside this class. Nothing here rejects a value that is not a date.
        ''' </summary>
        Private fechaActualizacionField As String
        
        Private fechaCedulacionField As String
        
        Private fechaFallecimientoField As String
        
        Private fechaInscripcionDefuncionField As String
        
        Private fechaInscripcionGeneroField As String
        
        Private fechaInscripcionNacimientoField As String
        
        Private fechaMatrimonioField As String
        
        Private fechaNacimientoField As String
        
        ''' <summary>
        ''' The signature image is held as raw bytes. On the wire it is base64 text, which grows the
        ''' size by 4/3: 3 bytes become 4 characters, so a 24,000-byte image travels as 32,000
        ''' characters. No size limit is applied here.
        ''' </summary>
        Private firmaField() As Byte
        
        ''' <summary>
        ''' firmaElectronicaField is a String, kept apart from the firmaField bytes. Setting one
        ''' never changes the other.
        ''' </summary>
        Private firmaElectronicaField As String
        
        ''' <summary>
        ''' The photo bytes follow the same base64 rule as the signature. For example, 45,000 bytes
        ''' travel as 60,000 characters. Nothing checks the image format.
        ''' </summary>
        Private fotografiaField() As Byte
        
        Private generoField As String
        
        Private grupoEtnicoField As String
        
        ''' <summary>
        ''' individualDactilarField is held as plain text like the other identity values. No length
        ''' or character set is checked, so whatever the element contained, including an empty
        ''' string, is what the IndividualDactilar getter returns.
        ''' </summary>
        Private individualDactilarField As String
        
        Private instruccionField As String
        
        Private lugarDefuncionField As String
        
        Private lugarFallecimientoField As String
        
        Private lugarInscripcionField As String
        
        Private lugarInscripcionGeneroField As String
        
        Private lugarMatrimonioField As String
        
        Private lugarNacimientoField As String
        
        ''' <summary>
        ''' The field name nUIField only repeats the property name with its first letter lowered.
        ''' The element name NUI comes from the property, so the casing of this field has no effect
        ''' on the XML.
        ''' </summary>
        Private nUIField As String
        
        Private nacionalidadField As String
        
        Private nacionalidadMadreField As String
        
        Private nacionalidadPadreField As String
        
        Private nombreField As String
        
        Private nombreMadreField As String
        
        Private nombrePadreField As String
        
        Private nombresField As String
        
        Private nuiConyugeField As String
        
        Private nuiMadreField As String
        
        Private nuiPadreField As String
        
        Private numeroCasaField As String
        
        ''' <summary>
        ''' observacionField and observacionInstitucionField are separate free-text values. Neither
        ''' is appended to the other, and no length limit applies, so a long note is kept whole.
        ''' </summary>
        Private observacionField As String
        
        Private observacionInstitucionField As String
        
        ''' <summary>
        ''' paginaField, paginaDefuncionField and paginaMatrimonioField are text, like the tomo
        ''' fields. Because they are String, an empty element reads as an empty string. Typed as
        ''' Integer, they would force XmlSerializer to convert the text, and a single empty element
        ''' would make the whole read fail with InvalidOperationException.
        ''' </summary>
        Private paginaField As String
        
        Private paginaDefuncionField As String
        
        Private paginaMatrimonioField As String
        
        Private paisDomicilioField As String
        
        Private paisFallecimientoField As String
        
        Private paisInscripcionField As String
        
        Private paisInscripcionDefuncionField As String
        
        Private paisInscripcionGeneroField As String
        
        Private paisMatrimonioField As String
        
        Private paisNacimientoField As String
        
        Private parroquiaDomicilioField As String
        
        Private parroquiaFallecimientoField As String
        
        Private parroquiaInscripcionField As String
        
        Private parroquiaInscripcionDefuncionField As String
        
        Private parroquiaInscripcionGeneroField As String
        
        Private parroquiaMatrimonioField As String
        
        Private parroquiaNacimientoField As String
        
        Private profesionField As String
        
        Private provinciaDomicilioField As String
        
        Private provinciaFallecimientoField As String
        
        Private provinciaInscripcionField As String
        
        Private provinciaInscripcionDefuncionField As String
        
        Private provinciaInscripcionGeneroField As String
        
        Private provinciaMatrimonioField As String
        
        Private provinciaNacimientoField As String
        
        Private sexoField As String
        
        Private tipoCedulaField As String
        
        Private tomoField As String
        
        Private tomoDefuncionField As String
        
        Private tomoMatrimonioField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property Acta() As String
            Get
                ' Order 0 makes Acta the first element written. Form Unqualified means this child
                ' element carries no namespace, even though the enclosing type is in the registry
                ' namespace. Changing Form would stop incoming elements from matching.
                Return Me.actaField
            End Get
            Set
                ' The value is stored before the notification is raised. Handlers that read Acta
                ' inside PropertyChanged therefore see the new value.
                Me.actaField = value
                ' The notification is raised on every assignment, even when the new value equals
                ' the old one. Bound controls refresh each time. The string passed must match the
                ' property name exactly, including case. Binding looks properties up by that name,
                ' so a renamed property needs this literal renamed too.
                Me.RaisePropertyChanged("Acta")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property ActaDefuncion() As String
            Get
                ' Order 1 puts ActaDefuncion directly after Acta. Each element fills only its own
                ' field, so a response that carries ActaDefuncion without Acta leaves Acta
                ' returning Nothing while this getter returns the text.
                Return Me.actaDefuncionField
            End Get
            Set
                ' Assigning Nothing is allowed, and the serializer then leaves the ActaDefuncion
                ' element out on write. Assigning an empty string writes an empty element instead.
                ' The two therefore survive a write-and-read round trip as different values, and
                ' callers that compare them must not treat them as equal.
                Me.actaDefuncionField = value
                Me.RaisePropertyChanged("ActaDefuncion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=2)>  _
        Public Property ActaMatrimonio() As String
            Get
                ' Order is zero-based, so a property's position in the output is its Order plus
                ' one. ActaMatrimonio at Order 2 is the third element, and TomoMatrimonio at Order
                ' 134 is the 135th.
                Return Me.actaMatrimonioField
            End Get
            Set
                Me.actaMatrimonioField = value
                ' The literal "ActaMatrimonio" is a plain string to the compiler. A typo in it
                ' builds without warning and only shows up as a bound control that never
                ' refreshes.
                Me.RaisePropertyChanged("ActaMatrimonio")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=3)>  _
        Public Property AnioInscripcion() As String
            Get
                ' AnioInscripcion is text, so years compare character by character, not by value.
                ' For example, "999" sorts after "1985" because the first characters compare as
                ' '9' against '1'. Sorting or range checks on years need a numeric conversion
                ' outside this class.
                Return Me.anioInscripcionField
            End Get
            Set
                Me.anioInscripcionField = value
                Me.RaisePropertyChanged("AnioInscripcion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=4)>  _
        Public Property Apellidos() As String
            Get
                ' Apellidos, Nombres and Nombre are three independent strings. Nothing here builds
                ' one from the others, so a display name must pick or combine them outside this
                ' class, and must allow for any of them being Nothing.
                Return Me.apellidosField
            End Get
            Set
                Me.apellidosField = value
                Me.RaisePropertyChanged("Apellidos")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=5)>  _
        Public Property Calle() As String
            Get
                ' Calle is written at Order 5, ahead of every Canton and Codigo element. Domicilio
                ' follows at Order 67 and NumeroCasa at Order 102, so these three values are never
                ' written side by side in the XML.
                Return Me.calleField
            End Get
            Set
                Me.calleField = value
                Me.RaisePropertyChanged("Calle")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=6)>  _
        Public Property CantonDomicilio() As String
            Get
                ' Each setter raises only its own name. A handler that listens for
                ' "CantonDomicilio" is therefore not told when ProvinciaDomicilio or
                ' ParroquiaDomicilio change, and a view that shows the whole place must handle
                ' each of those names.
                Return Me.cantonDomicilioField
            End Get
            Set
                Me.cantonDomicilioField = value
                Me.RaisePropertyChanged("CantonDomicilio")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=7)>  _
        Public Property CantonFallecimiento() As String
            Get
                Return Me.cantonFallecimientoField
            End Get
            Set
                Me.cantonFallecimientoField = value
                Me.RaisePropertyChanged("CantonFallecimiento")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=8)>  _
        Public Property CantonInscripcion() As String
            Get
                Return Me.cantonInscripcionField
            End Get
            Set
                Me.cantonInscripcionField = value
                Me.RaisePropertyChanged("CantonInscripcion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=9)>  _
        Public Property CantonInscripcionDefuncion() As String
            Get
                ' CantonInscripcionDefuncion (Order 9) and CantonInscripcionGenero (Order 10)
                ' follow CantonInscripcion (Order 8). A name sorts before any longer name that
                ' starts with it, and "Defuncion" sorts ahead of "Genero".
                Return Me.cantonInscripcionDefuncionField
            End Get
            Set
                Me.cantonInscripcionDefuncionField = value
                Me.RaisePropertyChanged("CantonInscripcionDefuncion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=10)>  _
        Public Property CantonInscripcionGenero() As String
            Get
                Return Me.cantonInscripcionGeneroField
            End Get
            Set
                Me.cantonInscripcionGeneroField = value
                Me.RaisePropertyChanged("CantonInscripcionGenero")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=11)>  _
        Public Property CantonMatrimonio() As String
            Get
                Return Me.cantonMatrimonioField
            End Get
            Set
                Me.cantonMatrimonioField = value
                Me.RaisePropertyChanged("CantonMatrimonio")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=12)>  _
        Public Property CantonNacimiento() As String
            Get
                Return Me.cantonNacimientoField
            End Get
            Set
                Me.cantonNacimientoField = value
                Me.RaisePropertyChanged("CantonNacimiento")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=13)>  _
        Public Property Clase() As String
            Get
                ' XmlSerializer reads and writes only properties with a public getter and a public
                ' setter. Making this setter Private, or removing it, drops the Clase element from
                ' both reading and writing with no error raised.
                Return Me.claseField
            End Get
            Set
                Me.claseField = value
                Me.RaisePropertyChanged("Clase")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=14)>  _
        Public Property ClaseDefuncion() As String
            Get
                Return Me.claseDefuncionField
            End Get
            Set
                Me.claseDefuncionField = value
                Me.RaisePropertyChanged("ClaseDefuncion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=15)>  _
        Public Property ClaseMatrimonio() As String
            Get
                Return Me.claseMatrimonioField
            End Get
            Set
                Me.claseMatrimonioField = value
                Me.RaisePropertyChanged("ClaseMatrimonio")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=16)>  _
        Public Property CodigoCantonDomicilio() As String
            Get
                ' Order 16 starts the run of Codigo elements, which ends with CodigoTipoCedula at
                ' Order 63. That gives 63 − 16 + 1 = 48 of the 135 elements. A new Codigo property
                ' sorts into this run, so inserting one means renumbering every Order after it.
                Return Me.codigoCantonDomicilioField
            End Get
            Set
                Me.codigoCantonDomicilioField = value
                Me.RaisePropertyChanged("CodigoCantonDomicilio")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=17)>  _
        Public Property CodigoCantonFallecimiento() As String
            Get
                Return Me.codigoCantonFallecimientoField
            End Get
            Set
                Me.codigoCantonFallecimientoField = value
                Me.RaisePropertyChanged("CodigoCantonFallecimiento")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=18)>  _
        Public Property CodigoCantonInscripcion() As String
            Get
                ' Codes are kept as strings, so leading zeros survive: a code such as "0101" stays
                ' four characters. Converting a code to a number would turn that into 101, which
                ' no longer matches the stored text.
                Return Me.codigoCantonInscripcionField
            End Get
            Set
                Me.codigoCantonInscripcionField = value
                Me.RaisePropertyChanged("CodigoCantonInscripcion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=19)>  _
        Public Property CodigoCantonInscripcionDefuncion() As String
            Get
                Return Me.codigoCantonInscripcionDefuncionField
            End Get
            Set
                Me.codigoCantonInscripcionDefuncionField = value
                Me.RaisePropertyChanged("CodigoCantonInscripcionDefuncion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=20)>  _
        Public Property CodigoCantonInscripcionGenero() As String
            Get
                Return Me.codigoCantonInscripcionGeneroField
            End Get
            Set
                Me.codigoCantonInscripcionGeneroField = value
                Me.RaisePropertyChanged("CodigoCantonInscripcionGenero")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=21)>  _
        Public Property CodigoCantonMatrimonio() As String
            Get
                Return Me.codigoCantonMatrimonioField
            End Get
            Set
                Me.codigoCantonMatrimonioField = value
                Me.RaisePropertyChanged("CodigoCantonMatrimonio")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=22)>  _
        Public Property CodigoCantonNacimiento() As String
            Get
                Return Me.codigoCantonNacimientoField
            End Get
            Set
                Me.codigoCantonNacimientoField = value
                Me.RaisePropertyChanged("CodigoCantonNacimiento")
            End Set
        End Property

        ''' <summary>
        ''' Order 23 places CodigoCondicionCedulado between CodigoCantonNacimiento (22) and
        ''' CodigoCondicionDonante (24). Once any serialized member has an Order, XmlSerializer
        ''' requires one on every serialized member. Dropping this value makes building the
        ''' serializer fail with InvalidOperationException.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=23)>
        Public Property CodigoCondicionCedulado() As String
            Get
                Return Me.codigoCondicionCeduladoField
            End Get
            Set
                Me.codigoCondicionCeduladoField = value
                ' This attribute line ends without the underscore that the neighbouring properties
                ' use. Visual Basic continues a line implicitly after an attribute, so the two
                ' forms compile the same way.
                Me.RaisePropertyChanged("CodigoCondicionCedulado")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=24)>  _
        Public Property CodigoCondicionDonante() As String
            Get
                ' The Codigo properties and their unprefixed counterparts, such as
                ' CondicionDonante, are separate fields. Setting one never updates the other, and
                ' nothing here checks that the two agree.
                Return Me.codigoCondicionDonanteField
            End Get
            Set
                Me.codigoCondicionDonanteField = value
                Me.RaisePropertyChanged("CodigoCondicionDonante")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=25)>  _
        Public Property CodigoDomicilio() As String
            Get
                Return Me.codigoDomicilioField
            End Get
            Set
                Me.codigoDomicilioField = value
                Me.RaisePropertyChanged("CodigoDomicilio")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=26)>  _
        Public Property CodigoError() As String
            Get
                ' CodigoError comes between CodigoDomicilio and CodigoEstadoCivil in the XML, well
                ' ahead of Error at Order 68. Placement follows name order, so the two error
                ' values are never adjacent in the XML.
                Return Me.codigoErrorField
            End Get
            Set
                ' This setter raises "CodigoError" on its own. Code that sets CodigoError and then
                ' Error fires two separate notifications, and a handler on the first one still
                ' sees the previous Error text.
                Me.codigoErrorField = value
                Me.RaisePropertyChanged("CodigoError")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=27)>  _
        Public Property CodigoEstadoCivil() As String
            Get
                Return Me.codigoEstadoCivilField
            End Get
            Set
                Me.codigoEstadoCivilField = value
                Me.RaisePropertyChanged("CodigoEstadoCivil")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=28)>  _
        Public Property CodigoGenero() As String
            Get
                Return Me.codigoGeneroField
            End Get
            Set
                Me.codigoGeneroField = value
                Me.RaisePropertyChanged("CodigoGenero")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=29)>  _
        Public Property CodigoGrupoEtnico() As String
            Get
                Return Me.codigoGrupoEtnicoField
            End Get
            Set
                Me.codigoGrupoEtnicoField = value
                Me.RaisePropertyChanged("CodigoGrupoEtnico")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=30)>  _
        Public Property CodigoInstruccion() As String
            Get
                Return Me.codigoInstruccionField
            End Get
            Set
                Me.codigoInstruccionField = value
                Me.RaisePropertyChanged("CodigoInstruccion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=31)>  _
        Public Property CodigoLugarDefuncion() As String
            Get
                Return Me.codigoLugarDefuncionField
            End Get
            Set
                Me.codigoLugarDefuncionField = value
                Me.RaisePropertyChanged("CodigoLugarDefuncion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=32)>  _
        Public Property CodigoLugarFallecimiento() As String
            Get
                Return Me.codigoLugarFallecimientoField
            End Get
            Set
                Me.codigoLugarFallecimientoField = value
                Me.RaisePropertyChanged("CodigoLugarFallecimiento")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=33)>  _
        Public Property CodigoLugarInscripcion() As String
            Get
                Return Me.codigoLugarInscripcionField
            End Get
            Set
                Me.codigoLugarInscripcionField = value
                Me.RaisePropertyChanged("CodigoLugarInscripcion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=34)>  _
        Public Property CodigoLugarInscripcionGenero() As String
            Get
                Return Me.codigoLugarInscripcionGeneroField
            End Get
            Set
                Me.codigoLugarInscripcionGeneroField = value
                Me.RaisePropertyChanged("CodigoLugarInscripcionGenero")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=35)>  _
        Public Property CodigoLugarMatrimonio() As String
            Get
                Return Me.codigoLugarMatrimonioField
            End Get
            Set
                Me.codigoLugarMatrimonioField = value
                Me.RaisePropertyChanged("CodigoLugarMatrimonio")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=36)>  _
        Public Property CodigoLugarNacimiento() As String
            Get
                Return Me.codigoLugarNacimientoField
            End Get
            Set
                Me.codigoLugarNacimientoField = value
                Me.RaisePropertyChanged("CodigoLugarNacimiento")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=37)>  _
        Public Property CodigoNacionalidad() As String
            Get
                ' CodigoNacionalidad, CodigoNacionalidadMadre and CodigoNacionalidadPadre sit at
                ' Orders 37 to 39. Nacionalidad, NacionalidadMadre and NacionalidadPadre sit at
                ' Orders 92 to 94, after NUI. Each of the six is a separate field and element.
                Return Me.codigoNacionalidadField
            End Get
            Set
                Me.codigoNacionalidadField = value
                Me.RaisePropertyChanged("CodigoNacionalidad")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=38)>  _
        Public Property CodigoNacionalidadMadre() As String
            Get
                Return Me.codigoNacionalidadMadreField
            End Get
            Set
                Me.codigoNacionalidadMadreField = value
                Me.RaisePropertyChanged("CodigoNacionalidadMadre")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=39)>  _
        Public Property CodigoNacionalidadPadre() As String
            Get
                Return Me.codigoNacionalidadPadreField
            End Get
            Set
                Me.codigoNacionalidadPadreField = value
                Me.RaisePropertyChanged("CodigoNacionalidadPadre")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=40)>  _
        Public Property CodigoPaisDomicilio() As String
            Get
                Return Me.codigoPaisDomicilioField
            End Get
            Set
                Me.codigoPaisDomicilioField = value
                Me.RaisePropertyChanged("CodigoPaisDomicilio")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=41)>  _
        Public Property CodigoPaisFallecimiento() As String
            Get
                Return Me.codigoPaisFallecimientoField
            End Get
            Set
                Me.codigoPaisFallecimientoField = value
                Me.RaisePropertyChanged("CodigoPaisFallecimiento")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=42)>  _
        Public Property CodigoPaisInscripcion() As String
            Get
                Return Me.codigoPaisInscripcionField
            End Get
            Set
                Me.codigoPaisInscripcionField = value
                Me.RaisePropertyChanged("CodigoPaisInscripcion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=43)>  _
        Public Property CodigoPaisInscripcionDefuncion() As String
            Get
                Return Me.codigoPaisInscripcionDefuncionField
            End Get
            Set
                Me.codigoPaisInscripcionDefuncionField = value
                Me.RaisePropertyChanged("CodigoPaisInscripcionDefuncion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=44)>  _
        Public Property CodigoPaisInscripcionGenero() As String
            Get
                Return Me.codigoPaisInscripcionGeneroField
            End Get
            Set
                Me.codigoPaisInscripcionGeneroField = value
                Me.RaisePropertyChanged("CodigoPaisInscripcionGenero")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=45)>  _
        Public Property CodigoPaisMatrimonio() As String
            Get
                Return Me.codigoPaisMatrimonioField
            End Get
            Set
                Me.codigoPaisMatrimonioField = value
                Me.RaisePropertyChanged("CodigoPaisMatrimonio")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=46)>  _
        Public Property CodigoPaisNacimiento() As String
            Get
                Return Me.codigoPaisNacimientoField
            End Get
            Set
                Me.codigoPaisNacimientoField = value
                Me.RaisePropertyChanged("CodigoPaisNacimiento")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=47)>  _
        Public Property CodigoParroquiaDomicilio() As String
            Get
                Return Me.codigoParroquiaDomicilioField
            End Get
            Set
                Me.codigoParroquiaDomicilioField = value
                Me.RaisePropertyChanged("CodigoParroquiaDomicilio")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=48)>  _
        Public Property CodigoParroquiaFallecimiento() As String
            Get
                Return Me.codigoParroquiaFallecimientoField
            End Get
            Set
                Me.codigoParroquiaFallecimientoField = value
                Me.RaisePropertyChanged("CodigoParroquiaFallecimiento")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=49)>  _
        Public Property CodigoParroquiaInscripcion() As String
            Get
                Return Me.codigoParroquiaInscripcionField
            End Get
            Set
                Me.codigoParroquiaInscripcionField = value
                Me.RaisePropertyChanged("CodigoParroquiaInscripcion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=50)>  _
        Public Property CodigoParroquiaInscripcionDefuncion() As String
            Get
                Return Me.codigoParroquiaInscripcionDefuncionField
            End Get
            Set
                Me.codigoParroquiaInscripcionDefuncionField = value
                Me.RaisePropertyChanged("CodigoParroquiaInscripcionDefuncion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=51)>  _
        Public Property CodigoParroquiaInscripcionGenero() As String
            Get
                Return Me.codigoParroquiaInscripcionGeneroField
            End Get
            Set
                Me.codigoParroquiaInscripcionGeneroField = value
                Me.RaisePropertyChanged("CodigoParroquiaInscripcionGenero")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=52)>  _
        Public Property CodigoParroquiaMatrimonio() As String
            Get
                Return Me.codigoParroquiaMatrimonioField
            End Get
            Set
                Me.codigoParroquiaMatrimonioField = value
                Me.RaisePropertyChanged("CodigoParroquiaMatrimonio")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=53)>  _
        Public Property CodigoParroquiaNacimiento() As String
            Get
                Return Me.codigoParroquiaNacimientoField
            End Get
            Set
                Me.codigoParroquiaNacimientoField = value
                Me.RaisePropertyChanged("CodigoParroquiaNacimiento")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=54)>  _
        Public Property CodigoProfesion() As String
            Get
                Return Me.codigoProfesionField
            End Get
            Set
                Me.codigoProfesionField = value
                Me.RaisePropertyChanged("CodigoProfesion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=55)>  _
        Public Property CodigoProvinciaDomicilio() As String
            Get
                Return Me.codigoProvinciaDomicilioField
            End Get
            Set
                Me.codigoProvinciaDomicilioField = value
                Me.RaisePropertyChanged("CodigoProvinciaDomicilio")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=56)>  _
        Public Property CodigoProvinciaFallecimiento() As String
            Get
                Return Me.codigoProvinciaFallecimientoField
            End Get
            Set
                Me.codigoProvinciaFallecimientoField = value
                Me.RaisePropertyChanged("CodigoProvinciaFallecimiento")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=57)>  _
        Public Property CodigoProvinciaInscripcion() As String
            Get
                Return Me.codigoProvinciaInscripcionField
            End Get
            Set
                Me.codigoProvinciaInscripcionField = value
                Me.RaisePropertyChanged("CodigoProvinciaInscripcion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=58)>  _
        Public Property CodigoProvinciaInscripcionDefuncion() As String
            Get
                Return Me.codigoProvinciaInscripcionDefuncionField
            End Get
            Set
                Me.codigoProvinciaInscripcionDefuncionField = value
                Me.RaisePropertyChanged("CodigoProvinciaInscripcionDefuncion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=59)>  _
        Public Property CodigoProvinciaInscripcionGenero() As String
            Get
                Return Me.codigoProvinciaInscripcionGeneroField
            End Get
            Set
                Me.codigoProvinciaInscripcionGeneroField = value
                Me.RaisePropertyChanged("CodigoProvinciaInscripcionGenero")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=60)>  _
        Public Property CodigoProvinciaMatrimonio() As String
            Get
                Return Me.codigoProvinciaMatrimonioField
            End Get
            Set
                Me.codigoProvinciaMatrimonioField = value
                Me.RaisePropertyChanged("CodigoProvinciaMatrimonio")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=61)>  _
        Public Property CodigoProvinciaNacimiento() As String
            Get
                Return Me.codigoProvinciaNacimientoField
            End Get
            Set
                Me.codigoProvinciaNacimientoField = value
                ' A handler that reacts here by assigning another property runs that property's
                ' setter, and its notification, before this setter returns. Listeners can
                ' therefore receive one notification nested inside another.
                Me.RaisePropertyChanged("CodigoProvinciaNacimiento")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=62)>  _
        Public Property CodigoSexo() As String
            Get
                Return Me.codigoSexoField
            End Get
            Set
                ' A PropertyChanged handler that assigns CodigoSexo again re-enters this setter.
                ' The notification fires even when the value is unchanged, so such a handler
                ' recurses until the stack overflows. A handler must compare values before it
                ' assigns one.
                Me.codigoSexoField = value
                Me.RaisePropertyChanged("CodigoSexo")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=63)>  _
        Public Property CodigoTipoCedula() As String
            Get
                ' CodigoTipoCedula at Order 63 is the last Codigo element. CondicionCedulado
                ' follows at Order 64 because "Codigo" sorts before "Condicion" at the third
                ' letter, where 'd' comes before 'n'.
                Return Me.codigoTipoCedulaField
            End Get
            Set
                Me.codigoTipoCedulaField = value
                Me.RaisePropertyChanged("CodigoTipoCedula")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=64)>  _
        Public Property CondicionCedulado() As String
            Get
                Return Me.condicionCeduladoField
            End Get
            Set
                Me.condicionCeduladoField = value
                Me.RaisePropertyChanged("CondicionCedulado")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=65)>  _
        Public Property CondicionDonante() As String
            Get
                Return Me.condicionDonanteField
            End Get
            Set
                ' Assigning Nothing here clears the value and still raises the notification, so a
                ' bound control shows it as empty. The next write of the record then leaves the
                ' CondicionDonante element out.
                Me.condicionDonanteField = value
                Me.RaisePropertyChanged("CondicionDonante")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=66)>  _
        Public Property Conyuge() As String
            Get
                ' Conyuge and NuiConyuge are stored independently. Nothing here links or checks
                ' the two values.
                Return Me.conyugeField
            End Get
            Set
                Me.conyugeField = value
                Me.RaisePropertyChanged("Conyuge")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=67)>  _
        Public Property Domicilio() As String
            Get
                ' Domicilio at Order 67 falls between Conyuge and Error. The coded Domicilio parts
                ' sit at Orders 16, 40, 47 and 55 (the Codigo Canton, Pais, Parroquia and
                ' Provincia Domicilio elements), so the raw XML never groups them with this value.
                Return Me.domicilioField
            End Get
            Set
                Me.domicilioField = value
                Me.RaisePropertyChanged("Domicilio")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=68)>  _
        Public Property [Error]() As String
            Get
                ' The brackets around [Error] are needed because Error is a Visual Basic keyword.
                ' The element name and the notification name are both plain "Error".
                Return Me.errorField
            End Get
            Set
                ' Assigning Error does not touch any other field. A record can hold an Error value
                ' together with identity data, and this class does not reject that.
                Me.errorField = value
                ' The class implements only INotifyPropertyChanged, not IDataErrorInfo. Data
                ' binding therefore treats Error as an ordinary value to display, not as a
                ' validation message for the record.
                Me.RaisePropertyChanged("Error")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=69)>  _
        Public Property EstadoCivil() As String
            Get
                Return Me.estadoCivilField
            End Get
            Set
                Me.estadoCivilField = value
                Me.RaisePropertyChanged("EstadoCivil")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=70)>  _
        Public Property FechaActualizacion() As String
            Get
                ' As strings, dates order correctly only when both use a year-first layout with
                ' fixed widths. For example, "10/01/2020" sorts before "9/12/2019" because '1' is
                ' less than '9', even though the first date is the later one.
                Return Me.fechaActualizacionField
            End Get
            Set
                Me.fechaActualizacionField = value
                Me.RaisePropertyChanged("FechaActualizacion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=71)>  _
        Public Property FechaCedulacion() As String
            Get
                ' If this property is retyped to DateTime, XmlSerializer accepts only XML Schema
                ' date-time text such as 2001-04-03T00:00:00. Any other layout, including an empty
                ' element, then fails the whole read instead of affecting just this value.
                Return Me.fechaCedulacionField
            End Get
            Set
                Me.fechaCedulacionField = value
                Me.RaisePropertyChanged("FechaCedulacion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=72)>  _
        Public Property FechaFallecimiento() As String
            Get
                ' DateTime.Parse uses the current culture, so "03/04/2001" can become March 4 or
                ' April 3 depending on machine settings. Callers that convert this text should
                ' state the layout explicitly, for example with DateTime.ParseExact.
                Return Me.fechaFallecimientoField
            End Get
            Set
                Me.fechaFallecimientoField = value
                Me.RaisePropertyChanged("FechaFallecimiento")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=73)>  _
        Public Property FechaInscripcionDefuncion() As String
            Get
                Return Me.fechaInscripcionDefuncionField
            End Get
            Set
                Me.fechaInscripcionDefuncionField = value
                Me.RaisePropertyChanged("FechaInscripcionDefuncion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=74)>  _
        Public Property FechaInscripcionGenero() As String
            Get
                Return Me.fechaInscripcionGeneroField
            End Get
            Set
                Me.fechaInscripcionGeneroField = value
                Me.RaisePropertyChanged("FechaInscripcionGenero")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=75)>  _
        Public Property FechaInscripcionNacimiento() As String
            Get
                Return Me.fechaInscripcionNacimientoField
            End Get
            Set
                Me.fechaInscripcionNacimientoField = value
                Me.RaisePropertyChanged("FechaInscripcionNacimiento")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=76)>  _
        Public Property FechaMatrimonio() As String
            Get
                Return Me.fechaMatrimonioField
            End Get
            Set
                Me.fechaMatrimonioField = value
                Me.RaisePropertyChanged("FechaMatrimonio")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=77)>  _
        Public Property FechaNacimiento() As String
            Get
                Return Me.fechaNacimientoField
            End Get
            Set
                Me.fechaNacimientoField = value
                Me.RaisePropertyChanged("FechaNacimiento")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", Order:=78)>  _
        Public Property Firma() As Byte()
            Get
                ' The getter returns the stored array itself, not a copy. Changing bytes inside it
                ' alters this record but raises no PropertyChanged. Assign a new array through the
                ' setter when bound screens must update.
                Return Me.firmaField
            End Get
            Set
                ' When Firma is Nothing, XmlSerializer leaves the Firma element out on write,
                ' because the member is not marked nullable. An empty array is written as an empty
                ' element instead.
                Me.firmaField = value
                ' Base64 encodes each 3-byte group as 4 characters and pads the last group. For
                ' example, a 10-byte array needs four groups and travels as 16 characters. Element
                ' text that is not valid base64 makes the whole read fail; it does not just leave
                ' Firma empty.
                Me.RaisePropertyChanged("Firma")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=79)>  _
        Public Property FirmaElectronica() As String
            Get
                Return Me.firmaElectronicaField
            End Get
            Set
                ' FirmaElectronica is text, unlike Firma. Both set and notify separately under
                ' their own names.
                Me.firmaElectronicaField = value
                Me.RaisePropertyChanged("FirmaElectronica")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", Order:=80)>  _
        Public Property Fotografia() As Byte()
            Get
                ' Like Firma, this getter returns the stored array itself. In-place changes to the
                ' photo bytes go unnoticed by bindings.
                Return Me.fotografiaField
            End Get
            Set
                ' A new photo array raises "Fotografia" exactly once. No check is made on length
                ' or content, and Nothing is accepted.
                Me.fotografiaField = value
                ' The setter keeps the array it is given. Assigning another record's Fotografia
                ' here therefore makes both records share one array, and a byte changed through
                ' either is seen by both without any notification. The full image also stays in
                ' memory for as long as the record does.
                Me.RaisePropertyChanged("Fotografia")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=81)>  _
        Public Property Genero() As String
            Get
                Return Me.generoField
            End Get
            Set
                Me.generoField = value
                Me.RaisePropertyChanged("Genero")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=82)>  _
        Public Property GrupoEtnico() As String
            Get
                ' Unlike the Firma and Fotografia arrays, a String returned by a getter such as
                ' this one cannot be changed in place. GrupoEtnico can only change through the
                ' setter, which always notifies.
                Return Me.grupoEtnicoField
            End Get
            Set
                Me.grupoEtnicoField = value
                Me.RaisePropertyChanged("GrupoEtnico")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=83)>  _
        Public Property IndividualDactilar() As String
            Get
                Return Me.individualDactilarField
            End Get
            Set
                Me.individualDactilarField = value
                Me.RaisePropertyChanged("IndividualDactilar")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=84)>  _
        Public Property Instruccion() As String
            Get
                Return Me.instruccionField
            End Get
            Set
                Me.instruccionField = value
                Me.RaisePropertyChanged("Instruccion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=85)>  _
        Public Property LugarDefuncion() As String
            Get
                Return Me.lugarDefuncionField
            End Get
            Set
                Me.lugarDefuncionField = value
                Me.RaisePropertyChanged("LugarDefuncion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=86)>  _
        Public Property LugarFallecimiento() As String
            Get
                Return Me.lugarFallecimientoField
            End Get
            Set
                Me.lugarFallecimientoField = value
                Me.RaisePropertyChanged("LugarFallecimiento")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=87)>  _
        Public Property LugarInscripcion() As String
            Get
                Return Me.lugarInscripcionField
            End Get
            Set
                Me.lugarInscripcionField = value
                Me.RaisePropertyChanged("LugarInscripcion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=88)>  _
        Public Property LugarInscripcionGenero() As String
            Get
                Return Me.lugarInscripcionGeneroField
            End Get
            Set
                Me.lugarInscripcionGeneroField = value
                Me.RaisePropertyChanged("LugarInscripcionGenero")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=89)>  _
        Public Property LugarMatrimonio() As String
            Get
                Return Me.lugarMatrimonioField
            End Get
            Set
                Me.lugarMatrimonioField = value
                Me.RaisePropertyChanged("LugarMatrimonio")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=90)>  _
        Public Property LugarNacimiento() As String
            Get
                Return Me.lugarNacimientoField
            End Get
            Set
                Me.lugarNacimientoField = value
                Me.RaisePropertyChanged("LugarNacimiento")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=91)>  _
        Public Property NUI() As String
            Get
                ' NUI has Order 91 and comes before Nacionalidad at Order 92. The sequence follows
                ' ordinal name order, where uppercase U sorts ahead of lowercase a. The Order
                ' numbers, not the position of a property in this file, decide the element
                ' sequence. A new property must take an Order value that puts it where its element
                ' belongs.
                Return Me.nUIField
            End Get
            Set
                ' The notification name "NUI" is all uppercase to match the property. A lowercase
                ' or mixed-case literal would not match a binding to NUI.
                Me.nUIField = value
                Me.RaisePropertyChanged("NUI")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=92)>  _
        Public Property Nacionalidad() As String
            Get
                Return Me.nacionalidadField
            End Get
            Set
                Me.nacionalidadField = value
                Me.RaisePropertyChanged("Nacionalidad")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=93)>  _
        Public Property NacionalidadMadre() As String
            Get
                Return Me.nacionalidadMadreField
            End Get
            Set
                Me.nacionalidadMadreField = value
                Me.RaisePropertyChanged("NacionalidadMadre")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=94)>  _
        Public Property NacionalidadPadre() As String
            Get
                Return Me.nacionalidadPadreField
            End Get
            Set
                Me.nacionalidadPadreField = value
                Me.RaisePropertyChanged("NacionalidadPadre")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=95)>  _
        Public Property Nombre() As String
            Get
                ' ciudadano does not override Equals or GetHashCode. Two records with the same
                ' Nombre and every other value still compare unequal unless they are the same
                ' instance, so spotting a changed record means comparing properties one by one.
                Return Me.nombreField
            End Get
            Set
                Me.nombreField = value
                Me.RaisePropertyChanged("Nombre")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=96)>  _
        Public Property NombreMadre() As String
            Get
                ' NombreMadre, NuiMadre, NacionalidadMadre and CodigoNacionalidadMadre are four
                ' separate strings at Orders 96, 100, 93 and 38. Nothing links them, so a partial
                ' response can supply a name without an identifier, or the reverse.
                Return Me.nombreMadreField
            End Get
            Set
                Me.nombreMadreField = value
                Me.RaisePropertyChanged("NombreMadre")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=97)>  _
        Public Property NombrePadre() As String
            Get
                Return Me.nombrePadreField
            End Get
            Set
                Me.nombrePadreField = value
                Me.RaisePropertyChanged("NombrePadre")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=98)>  _
        Public Property Nombres() As String
            Get
                ' Nombres at Order 98 follows NombrePadre at 97. Ordinal order compares 'P' with
                ' 's' at the seventh character and puts the uppercase letter first, giving the
                ' sequence Nombre, NombreMadre, NombrePadre, Nombres.
                Return Me.nombresField
            End Get
            Set
                Me.nombresField = value
                ' A new PropertyChangedEventArgs is created only when a handler is attached. With
                ' no handlers, as during a read, each setter does just the store and a null test.
                Me.RaisePropertyChanged("Nombres")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=99)>  _
        Public Property NuiConyuge() As String
            Get
                ' NuiConyuge, NuiMadre and NuiPadre are plain strings. No format or length is
                ' enforced here, and an empty or repeated value is stored as given.
                Return Me.nuiConyugeField
            End Get
            Set
                Me.nuiConyugeField = value
                Me.RaisePropertyChanged("NuiConyuge")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=100)>  _
        Public Property NuiMadre() As String
            Get
                Return Me.nuiMadreField
            End Get
            Set
                Me.nuiMadreField = value
                Me.RaisePropertyChanged("NuiMadre")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=101)>  _
        Public Property NuiPadre() As String
            Get
                ' NUI is all capitals, while NuiConyuge, NuiMadre and NuiPadre are mixed case. XML
                ' element names are case-sensitive, so an incoming element spelled with different
                ' casing matches none of these properties and is skipped.
                Return Me.nuiPadreField
            End Get
            Set
                Me.nuiPadreField = value
                Me.RaisePropertyChanged("NuiPadre")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=102)>  _
        Public Property NumeroCasa() As String
            Get
                ' NumeroCasa is a String, so a value such as "12-A" is stored as given. Code that
                ' treats it as a number must handle text that does not convert.
                Return Me.numeroCasaField
            End Get
            Set
                Me.numeroCasaField = value
                Me.RaisePropertyChanged("NumeroCasa")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=103)>  _
        Public Property Observacion() As String
            Get
                Return Me.observacionField
            End Get
            Set
                Me.observacionField = value
                Me.RaisePropertyChanged("Observacion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=104)>  _
        Public Property ObservacionInstitucion() As String
            Get
                ' ciudadano does not override ToString. Logging a record directly writes only its
                ' type name, not ObservacionInstitucion or any other value, so free text has to be
                ' written out property by property.
                Return Me.observacionInstitucionField
            End Get
            Set
                Me.observacionInstitucionField = value
                Me.RaisePropertyChanged("ObservacionInstitucion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=105)>  _
        Public Property Pagina() As String
            Get
                Return Me.paginaField
            End Get
            Set
                Me.paginaField = value
                Me.RaisePropertyChanged("Pagina")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=106)>  _
        Public Property PaginaDefuncion() As String
            Get
                Return Me.paginaDefuncionField
            End Get
            Set
                Me.paginaDefuncionField = value
                Me.RaisePropertyChanged("PaginaDefuncion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=107)>  _
        Public Property PaginaMatrimonio() As String
            Get
                Return Me.paginaMatrimonioField
            End Get
            Set
                Me.paginaMatrimonioField = value
                Me.RaisePropertyChanged("PaginaMatrimonio")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=108)>  _
        Public Property PaisDomicilio() As String
            Get
                Return Me.paisDomicilioField
            End Get
            Set
                Me.paisDomicilioField = value
                Me.RaisePropertyChanged("PaisDomicilio")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=109)>  _
        Public Property PaisFallecimiento() As String
            Get
                Return Me.paisFallecimientoField
            End Get
            Set
                Me.paisFallecimientoField = value
                Me.RaisePropertyChanged("PaisFallecimiento")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=110)>  _
        Public Property PaisInscripcion() As String
            Get
                Return Me.paisInscripcionField
            End Get
            Set
                Me.paisInscripcionField = value
                Me.RaisePropertyChanged("PaisInscripcion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=111)>  _
        Public Property PaisInscripcionDefuncion() As String
            Get
                Return Me.paisInscripcionDefuncionField
            End Get
            Set
                Me.paisInscripcionDefuncionField = value
                Me.RaisePropertyChanged("PaisInscripcionDefuncion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=112)>  _
        Public Property PaisInscripcionGenero() As String
            Get
                Return Me.paisInscripcionGeneroField
            End Get
            Set
                Me.paisInscripcionGeneroField = value
                Me.RaisePropertyChanged("PaisInscripcionGenero")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=113)>  _
        Public Property PaisMatrimonio() As String
            Get
                Return Me.paisMatrimonioField
            End Get
            Set
                Me.paisMatrimonioField = value
                Me.RaisePropertyChanged("PaisMatrimonio")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=114)>  _
        Public Property PaisNacimiento() As String
            Get
                Return Me.paisNacimientoField
            End Get
            Set
                Me.paisNacimientoField = value
                Me.RaisePropertyChanged("PaisNacimiento")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=115)>  _
        Public Property ParroquiaDomicilio() As String
            Get
                Return Me.parroquiaDomicilioField
            End Get
            Set
                Me.parroquiaDomicilioField = value
                Me.RaisePropertyChanged("ParroquiaDomicilio")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=116)>  _
        Public Property ParroquiaFallecimiento() As String
            Get
                Return Me.parroquiaFallecimientoField
            End Get
            Set
                Me.parroquiaFallecimientoField = value
                Me.RaisePropertyChanged("ParroquiaFallecimiento")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=117)>  _
        Public Property ParroquiaInscripcion() As String
            Get
                Return Me.parroquiaInscripcionField
            End Get
            Set
                Me.parroquiaInscripcionField = value
                Me.RaisePropertyChanged("ParroquiaInscripcion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=118)>  _
        Public Property ParroquiaInscripcionDefuncion() As String
            Get
                Return Me.parroquiaInscripcionDefuncionField
            End Get
            Set
                Me.parroquiaInscripcionDefuncionField = value
                Me.RaisePropertyChanged("ParroquiaInscripcionDefuncion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=119)>  _
        Public Property ParroquiaInscripcionGenero() As String
            Get
                Return Me.parroquiaInscripcionGeneroField
            End Get
            Set
                Me.parroquiaInscripcionGeneroField = value
                Me.RaisePropertyChanged("ParroquiaInscripcionGenero")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=120)>  _
        Public Property ParroquiaMatrimonio() As String
            Get
                Return Me.parroquiaMatrimonioField
            End Get
            Set
                Me.parroquiaMatrimonioField = value
                Me.RaisePropertyChanged("ParroquiaMatrimonio")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=121)>  _
        Public Property ParroquiaNacimiento() As String
            Get
                Return Me.parroquiaNacimientoField
            End Get
            Set
                Me.parroquiaNacimientoField = value
                Me.RaisePropertyChanged("ParroquiaNacimiento")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=122)>  _
        Public Property Profesion() As String
            Get
                ' Profesion and CodigoProfesion (Order 54) are independent. A response may send
                ' only one of them; the other then stays Nothing and is left out if this record is
                ' serialized again.
                Return Me.profesionField
            End Get
            Set
                Me.profesionField = value
                Me.RaisePropertyChanged("Profesion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=123)>  _
        Public Property ProvinciaDomicilio() As String
            Get
                Return Me.provinciaDomicilioField
            End Get
            Set
                Me.provinciaDomicilioField = value
                Me.RaisePropertyChanged("ProvinciaDomicilio")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=124)>  _
        Public Property ProvinciaFallecimiento() As String
            Get
                Return Me.provinciaFallecimientoField
            End Get
            Set
                Me.provinciaFallecimientoField = value
                Me.RaisePropertyChanged("ProvinciaFallecimiento")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=125)>  _
        Public Property ProvinciaInscripcion() As String
            Get
                Return Me.provinciaInscripcionField
            End Get
            Set
                Me.provinciaInscripcionField = value
                Me.RaisePropertyChanged("ProvinciaInscripcion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=126)>  _
        Public Property ProvinciaInscripcionDefuncion() As String
            Get
                Return Me.provinciaInscripcionDefuncionField
            End Get
            Set
                Me.provinciaInscripcionDefuncionField = value
                Me.RaisePropertyChanged("ProvinciaInscripcionDefuncion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=127)>  _
        Public Property ProvinciaInscripcionGenero() As String
            Get
                Return Me.provinciaInscripcionGeneroField
            End Get
            Set
                Me.provinciaInscripcionGeneroField = value
                Me.RaisePropertyChanged("ProvinciaInscripcionGenero")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=128)>  _
        Public Property ProvinciaMatrimonio() As String
            Get
                Return Me.provinciaMatrimonioField
            End Get
            Set
                Me.provinciaMatrimonioField = value
                Me.RaisePropertyChanged("ProvinciaMatrimonio")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=129)>  _
        Public Property ProvinciaNacimiento() As String
            Get
                Return Me.provinciaNacimientoField
            End Get
            Set
                Me.provinciaNacimientoField = value
                Me.RaisePropertyChanged("ProvinciaNacimiento")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=130)>  _
        Public Property Sexo() As String
            Get
                ' Sexo and CodigoSexo are independent values, as are Genero and CodigoGenero.
                ' Updating one of a pair leaves the other as it was.
                Return Me.sexoField
            End Get
            Set
                Me.sexoField = value
                Me.RaisePropertyChanged("Sexo")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=131)>  _
        Public Property TipoCedula() As String
            Get
                Return Me.tipoCedulaField
            End Get
            Set
                Me.tipoCedulaField = value
                Me.RaisePropertyChanged("TipoCedula")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=132)>  _
        Public Property Tomo() As String
            Get
                ' Tomo is text, so "12" and "012" are different values. Callers that match on Tomo
                ' must compare values as stored, or normalise both sides the same way.
                Return Me.tomoField
            End Get
            Set
                Me.tomoField = value
                Me.RaisePropertyChanged("Tomo")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=133)>  _
        Public Property TomoDefuncion() As String
            Get
                Return Me.tomoDefuncionField
            End Get
            Set
                Me.tomoDefuncionField = value
                Me.RaisePropertyChanged("TomoDefuncion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=134)>  _
        Public Property TomoMatrimonio() As String
            Get
                ' TomoMatrimonio has Order 134, the highest value, so it is written last. Orders
                ' run from 0 to 134 without gaps, which gives 135 serialized properties in all.
                Return Me.tomoMatrimonioField
            End Get
            Set
                Me.tomoMatrimonioField = value
                Me.RaisePropertyChanged("TomoMatrimonio")
            End Set
        End Property
        
        ''' <summary>
        ''' Visual Basic backs this event with a hidden field named PropertyChangedEvent, which
        ''' RaisePropertyChanged reads directly. Handlers run on whatever thread assigns a property.
        ''' Windows Forms controls bound to this record must therefore be updated by setting
        ''' properties on the UI thread.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Every setter calls this after storing its value. It is Protected, so a derived class can
        ''' raise notifications for its own members. The name passed is forwarded unchanged. No
        ''' check is made that it names a real property, and Nothing or an empty string is passed on
        ''' as given.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' The handler list is copied to a local first. If the last handler is removed on
            ' another thread between the test and the call, the copy is still usable. Reading the
            ' field twice could instead find Nothing and throw NullReferenceException.
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            ' Not applies to the whole Is test, so the call runs only when at least one handler is
            ' attached. During deserialization the new instance has no subscribers yet, so every
            ' setter call skips the event.
            If (Not (propertyChanged) Is Nothing) Then
                ' Handlers run one after another, in subscription order, before the setter
                ' returns. If a handler throws, the exception leaves the setter, but the field
                ' already holds the new value. A fresh service response comes back as a new
                ' ciudadano. Screens bound to an earlier instance keep its values until they are
                ' rebound.
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
End Namespace
