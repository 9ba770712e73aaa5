Imports System.Data.Objects
Imports System.Data.EntityClient
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.Data.Metadata.Edm
Imports System.Data.Objects.DataClasses

Partial Public Class parlamentoEntities
    Inherits System.Data.Entity.Core.Objects.ObjectContext

    ''' <summary>
    ''' Each field stays Nothing until its property is first read. After that the same ObjectSet
    ''' is reused for the life of this context.
    ''' </summary>
    Private _AMORTIZACIONESPRESTAMOS As ObjectSet(Of AMORTIZACIONESPRESTAMOS)
    ''' <summary>
    ''' The type argument here and the string literal in the matching getter must name the same
    ''' entity set and type. A mismatch between them still compiles and fails only when that getter
    ''' first runs.
    ''' </summary>
    Private _ASCENDIENTES As ObjectSet(Of ASCENDIENTES)
    ''' <summary>
    ''' This field holds a query root, not rows. No database data is kept in it; once a query on the
    ''' set is enumerated, the row data lives in the context's state manager.
    ''' </summary>
    Private _ASCENDIENTESHISTORICOIRPF As ObjectSet(Of ASCENDIENTESHISTORICOIRPF)
    ''' <summary>
    ''' Because the field is Private, code outside the class reaches it only through the read-only
    ''' property below. Callers therefore cannot swap in a set bound to another context.
    ''' </summary>
    Private _ASISTENCIAS As ObjectSet(Of ASISTENCIAS)
    Private _ASISTENCIASSESIONES As ObjectSet(Of ASISTENCIASSESIONES)
    Private _AUTORIZACIONESGRUPOS As ObjectSet(Of AUTORIZACIONESGRUPOS)
    Private _AUTORIZACIONESUSUARIOS As ObjectSet(Of AUTORIZACIONESUSUARIOS)
    Private _BANCOS As ObjectSet(Of BANCOS)
    Private _BLOQUEOS As ObjectSet(Of BLOQUEOS)
    Private _CODIGOSPOSTALES As ObjectSet(Of CODIGOSPOSTALES)
    Private _COMARCAS As ObjectSet(Of COMARCAS)
    Private _CONCEPTOSGENERALES As ObjectSet(Of CONCEPTOSGENERALES)
    Private _CONCEPTOSPUESTOSDETRABAJO As ObjectSet(Of CONCEPTOSPUESTOSDETRABAJO)
    Private _CONCEPTOSTIPOSPUESTOSTRABAJO As ObjectSet(Of CONCEPTOSTIPOSPUESTOSTRABAJO)
    Private _CONEXIONES As ObjectSet(Of CONEXIONES)
    Private _CONEXIONESBD As ObjectSet(Of CONEXIONESBD)
    Private _CONTRATOS As ObjectSet(Of CONTRATOS)
    Private _CORREOS As ObjectSet(Of CORREOS)
    Private _CUENTASCORREO As ObjectSet(Of CUENTASCORREO)
    Private _CUENTASCOTIZACIONPATRONAL As ObjectSet(Of CUENTASCOTIZACIONPATRONAL)
    Private _DECLARACIONESDEVENGOS As ObjectSet(Of DECLARACIONESDEVENGOS)
    Private _DEDUCCIONESRETENCIONESJUDICI As ObjectSet(Of DEDUCCIONESRETENCIONESJUDICI)
    Private _DESGLOSETRIYCOMPLANTIGUEDAD As ObjectSet(Of DESGLOSETRIYCOMPLANTIGUEDAD)
    Private _DEVENGOS As ObjectSet(Of DEVENGOS)
    Private _DIASCOMPENSACION As ObjectSet(Of DIASCOMPENSACION)
    Private _DIFERENCIAPAGODELEGADO As ObjectSet(Of DIFERENCIAPAGODELEGADO)
    Private _DIFERENCIATRIENIOS As ObjectSet(Of DIFERENCIATRIENIOS)
    ''' <summary>
    ''' Like its neighbours, this field's set is bound to this context instance. After the context
    ''' is disposed, enumerating a query built from it throws ObjectDisposedException.
    ''' </summary>
    Private _DIPUTADOS As ObjectSet(Of DIPUTADOS)
    Private _ENFERMEDADES As ObjectSet(Of ENFERMEDADES)
    Private _ENUMERACIONES As ObjectSet(Of ENUMERACIONES)
    Private _EXCEPCIONESHORARIOS As ObjectSet(Of EXCEPCIONESHORARIOS)
    Private _EXPEDIENTESPERSONAS As ObjectSet(Of EXPEDIENTESPERSONAS)
    Private _FICHEROS As ObjectSet(Of FICHEROS)
    Private _FICHEROSCONFIGURACION As ObjectSet(Of FICHEROSCONFIGURACION)
    Private _FIESTAS As ObjectSet(Of FIESTAS)
    Private _GRUPOBD As ObjectSet(Of GRUPOBD)
    Private _GRUPOSENUMERACIONES As ObjectSet(Of GRUPOSENUMERACIONES)
    Private _GRUPOSMENUS As ObjectSet(Of GRUPOSMENUS)
    Private _GRUPOSUSUARIOS As ObjectSet(Of GRUPOSUSUARIOS)
    Private _HIJOS As ObjectSet(Of HIJOS)
    Private _HIJOSHISTORICOIRPF As ObjectSet(Of HIJOSHISTORICOIRPF)
    Private _HISTORICOIRPF As ObjectSet(Of HISTORICOIRPF)
    Private _HORARIOS As ObjectSet(Of HORARIOS)
    Private _HORARIOSPERSONAS As ObjectSet(Of HORARIOSPERSONAS)
    Private _HORASEXTRAS As ObjectSet(Of HORASEXTRAS)
    Private _HORASMES As ObjectSet(Of HORASMES)
    Private _HUELGAS As ObjectSet(Of HUELGAS)
    Private _INCIDENCIAS As ObjectSet(Of INCIDENCIAS)
    Private _INCIDENCIASCONTROLHORARIO As ObjectSet(Of INCIDENCIASCONTROLHORARIO)
    Private _LEGISLATURAS As ObjectSet(Of LEGISLATURAS)
    Private _LOGS As ObjectSet(Of LOGS)
    Private _MATERNIDADES As ObjectSet(Of MATERNIDADES)
    Private _MENUS As ObjectSet(Of MENUS)
    Private _MUNICIPIOS As ObjectSet(Of MUNICIPIOS)
    Private _NOMINAS As ObjectSet(Of NOMINAS)
    Private _NOMINATRABAJADORCABECERA As ObjectSet(Of NOMINATRABAJADORCABECERA)
    Private _NOMINATRABAJADORLINEA As ObjectSet(Of NOMINATRABAJADORLINEA)
    Private _NOMINATRABAJADORLINEADESGLOSE As ObjectSet(Of NOMINATRABAJADORLINEADESGLOSE)
    Private _NOMINATRABAJADORPAGOESPECIE As ObjectSet(Of NOMINATRABAJADORPAGOESPECIE)
    Private _OTRASRETRIBUCIONES As ObjectSet(Of OTRASRETRIBUCIONES)
    Private _PARTIDOSPOLITICOS As ObjectSet(Of PARTIDOSPOLITICOS)
    Private _PERCEPTORES As ObjectSet(Of PERCEPTORES)
    Private _PERIODOSSILTRA As ObjectSet(Of PERIODOSSILTRA)
    Private _PERMISOS As ObjectSet(Of PERMISOS)
    Private _PERMISOSSINRETRIBUCION As ObjectSet(Of PERMISOSSINRETRIBUCION)
    Private _PERSONAS As ObjectSet(Of PERSONAS)
    Private _PERSONASLEGISLATURAS As ObjectSet(Of PERSONASLEGISLATURAS)
    Private _PICADAS As ObjectSet(Of PICADAS)
    Private _PLANTILLAS As ObjectSet(Of PLANTILLAS)
    Private _PRESTAMOS As ObjectSet(Of PRESTAMOS)
    Private _PROCESOS As ObjectSet(Of PROCESOS)
    Private _PRODUCTIVIDAD As ObjectSet(Of PRODUCTIVIDAD)
    Private _PROVINCIAS As ObjectSet(Of PROVINCIAS)
    Private _PUESTOSTRABAJO As ObjectSet(Of PUESTOSTRABAJO)
    Private _REDUCCIONDEJORNADA As ObjectSet(Of REDUCCIONDEJORNADA)
    Private _RELOJES As ObjectSet(Of RELOJES)
    Private _RETENCIONJUDICIAL As ObjectSet(Of RETENCIONJUDICIAL)
    Private _SESIONES As ObjectSet(Of SESIONES)
    Private _SITUACIONACTUALIRPF As ObjectSet(Of SITUACIONACTUALIRPF)
    Private _TARIFACOTIZACION As ObjectSet(Of TARIFACOTIZACION)
    Private _TARJETAS As ObjectSet(Of TARJETAS)
    Private _TIPOSOCUPACIONES As ObjectSet(Of TIPOSOCUPACIONES)
    Private _TIPOSPUESTOSTRABAJO As ObjectSet(Of TIPOSPUESTOSTRABAJO)
    Private _TIPOSSESIONES As ObjectSet(Of TIPOSSESIONES)
    Private _TIPOSTRAMOS As ObjectSet(Of TIPOSTRAMOS)
    Private _TRABAJADORTIEMPOPARCIAL As ObjectSet(Of TRABAJADORTIEMPOPARCIAL)
    Private _TRAMOSSILTRA As ObjectSet(Of TRAMOSSILTRA)
    Private _TURNOSTEMPORALES As ObjectSet(Of TURNOSTEMPORALES)
    Private _USUARIOS As ObjectSet(Of USUARIOS)
    Private _VALORESNOMINA As ObjectSet(Of VALORESNOMINA)
    Private _VEHICULOS As ObjectSet(Of VEHICULOS)

    ''' <summary>
    ''' Reads the connection string entry named parlamentoEntities from the application
    ''' configuration file, so that entry must exist there.
    ''' </summary>
    Public Sub New()
        ' The second argument is the default container name. It lets every entity set and
        ' function import below be named without a container prefix.
        MyBase.New("name=parlamentoEntities", "parlamentoEntities")
        ' Lazy loading makes a navigation property query the database the first time it is
        ' read. Reading one after the context is disposed fails. Looping over many entities
        ' and touching a relation on each can send one query per entity.
        Me.ContextOptions.LazyLoadingEnabled = True

    End Sub

    ''' <summary>
    ''' This must be an entity connection string that carries the model metadata and the
    ''' provider. A plain database connection string is not enough.
    ''' </summary>
    Public Sub New(ByVal connectionString As String)
        ' The base constructor parses this string, so a Nothing or malformed value throws here,
        ' before any set is touched. The string may itself take the form name=Entry to look up a
        ' configuration entry.
        MyBase.New(connectionString, "parlamentoEntities")
        ' Each constructor sets this option on its own. A constructor added to this class needs
        ' the same line, or its contexts keep the base default and navigation properties stay
        ' unloaded until loaded explicitly.
        Me.ContextOptions.LazyLoadingEnabled = True

    End Sub

    ''' <summary>
    ''' Uses a connection that the caller built. Its metadata must contain the
    ''' parlamentoEntities container, or the sets and function imports below cannot be resolved.
    ''' </summary>
    Public Sub New(ByVal connection As EntityConnection)
        ' The context does not take ownership of this connection. Disposing the context leaves the
        ' connection for the caller to dispose.
        MyBase.New(connection, "parlamentoEntities")
        ' With a caller-owned connection, lazy loads also run on that connection, so it must not
        ' have been disposed by the time a navigation property is first read.
        Me.ContextOptions.LazyLoadingEnabled = True

    End Sub

    ''' <summary>
    ''' Every set property below follows one rule. The string passed to CreateObjectSet must
    ''' match an entity set name in the container exactly, and a mismatch surfaces as an
    ''' exception on first access, not at build time.
    ''' </summary>
    Public ReadOnly Property AMORTIZACIONESPRESTAMOS() As ObjectSet(Of AMORTIZACIONESPRESTAMOS)
        Get
            ' The check and the assignment are not locked. Like the context itself, use this
            ' from one thread at a time. Queries built on the returned set run only when
            ' enumerated.
            If _AMORTIZACIONESPRESTAMOS Is Nothing Then _AMORTIZACIONESPRESTAMOS = Me.CreateObjectSet(Of AMORTIZACIONESPRESTAMOS)("AMORTIZACIONESPRESTAMOS")
            ' The cached instance is returned, so two reads of AMORTIZACIONESPRESTAMOS on one
            ' context yield the same object, and a MergeOption set on it carries over to later
            ' queries built from it.
            Return _AMORTIZACIONESPRESTAMOS
        End Get
    End Property
    Public ReadOnly Property ASCENDIENTES() As ObjectSet(Of ASCENDIENTES)
        Get
            ' Entities read through this set are tracked with the default AppendOnly merge option.
            ' Querying a row again returns the instance already in memory and does not overwrite
            ' unsaved edits to it.
            If _ASCENDIENTES Is Nothing Then _ASCENDIENTES = Me.CreateObjectSet(Of ASCENDIENTES)("ASCENDIENTES")
            Return _ASCENDIENTES
        End Get
    End Property
    Public ReadOnly Property ASCENDIENTESHISTORICOIRPF() As ObjectSet(Of ASCENDIENTESHISTORICOIRPF)
        Get
            ' Entities added through AddToASCENDIENTESHISTORICOIRPF but not yet saved are not
            ' returned by queries on this set, because the query runs against the database. They
            ' can be found in the context's ObjectStateManager instead.
            If _ASCENDIENTESHISTORICOIRPF Is Nothing Then _ASCENDIENTESHISTORICOIRPF = Me.CreateObjectSet(Of ASCENDIENTESHISTORICOIRPF)("ASCENDIENTESHISTORICOIRPF")
            Return _ASCENDIENTESHISTORICOIRPF
        End Get
    End Property
    Public ReadOnly Property ASISTENCIAS() As ObjectSet(Of ASISTENCIAS)
        Get
            ' A LINQ query over this set is translated into one SQL statement when enumerated.
            ' Operators the provider cannot translate throw NotSupportedException at that point,
            ' not when the query is written.
            If _ASISTENCIAS Is Nothing Then _ASISTENCIAS = Me.CreateObjectSet(Of ASISTENCIAS)("ASISTENCIAS")
            Return _ASISTENCIAS
        End Get
    End Property
    Public ReadOnly Property ASISTENCIASSESIONES() As ObjectSet(Of ASISTENCIASSESIONES)
        Get
            ' Each enumeration of a query built on this set runs the SQL again. Calling ToList
            ' once and reusing the list avoids a second round trip.
            If _ASISTENCIASSESIONES Is Nothing Then _ASISTENCIASSESIONES = Me.CreateObjectSet(Of ASISTENCIASSESIONES)("ASISTENCIASSESIONES")
            Return _ASISTENCIASSESIONES
        End Get
    End Property
    Public ReadOnly Property AUTORIZACIONESGRUPOS() As ObjectSet(Of AUTORIZACIONESGRUPOS)
        Get
            ' First on an empty result throws InvalidOperationException, while FirstOrDefault
            ' returns Nothing. The set itself does not choose between them.
            If _AUTORIZACIONESGRUPOS Is Nothing Then _AUTORIZACIONESGRUPOS = Me.CreateObjectSet(Of AUTORIZACIONESGRUPOS)("AUTORIZACIONESGRUPOS")
            Return _AUTORIZACIONESGRUPOS
        End Get
    End Property
    Public ReadOnly Property AUTORIZACIONESUSUARIOS() As ObjectSet(Of AUTORIZACIONESUSUARIOS)
        Get
            ' Single throws when the filter matches more than one row as well as when it matches
            ' none. It therefore fits lookups by a unique key.
            If _AUTORIZACIONESUSUARIOS Is Nothing Then _AUTORIZACIONESUSUARIOS = Me.CreateObjectSet(Of AUTORIZACIONESUSUARIOS)("AUTORIZACIONESUSUARIOS")
            Return _AUTORIZACIONESUSUARIOS
        End Get
    End Property
    Public ReadOnly Property BANCOS() As ObjectSet(Of BANCOS)
        Get
            ' ObjectSet also offers AddObject, Attach and DeleteObject, so callers can change
            ' state through this property instead of the AddTo method further down. Both paths
            ' reach the same entity set.
            If _BANCOS Is Nothing Then _BANCOS = Me.CreateObjectSet(Of BANCOS)("BANCOS")
            Return _BANCOS
        End Get
    End Property
    Public ReadOnly Property BLOQUEOS() As ObjectSet(Of BLOQUEOS)
        Get
            ' DeleteObject on this set marks a tracked entity Deleted, and the row is removed at
            ' SaveChanges. An entity not tracked by this context makes DeleteObject throw.
            If _BLOQUEOS Is Nothing Then _BLOQUEOS = Me.CreateObjectSet(Of BLOQUEOS)("BLOQUEOS")
            Return _BLOQUEOS
        End Get
    End Property
    Public ReadOnly Property CODIGOSPOSTALES() As ObjectSet(Of CODIGOSPOSTALES)
        Get
            ' Attach brings an entity that already exists in the database into this context as
            ' Unchanged, without a query. Its key must be set, and a second tracked entity with
            ' the same key makes Attach throw.
            If _CODIGOSPOSTALES Is Nothing Then _CODIGOSPOSTALES = Me.CreateObjectSet(Of CODIGOSPOSTALES)("CODIGOSPOSTALES")
            Return _CODIGOSPOSTALES
        End Get
    End Property
    Public ReadOnly Property COMARCAS() As ObjectSet(Of COMARCAS)
        Get
            ' Include with a navigation property name loads related entities in the same query.
            ' This avoids the one-query-per-entity pattern that lazy loading produces inside
            ' loops.
            If _COMARCAS Is Nothing Then _COMARCAS = Me.CreateObjectSet(Of COMARCAS)("COMARCAS")
            Return _COMARCAS
        End Get
    End Property
    Public ReadOnly Property CONCEPTOSGENERALES() As ObjectSet(Of CONCEPTOSGENERALES)
        Get
            ' Execute(MergeOption.NoTracking) on this set returns entities the context does not
            ' track, so SaveChanges does not see changes made to them.
            If _CONCEPTOSGENERALES Is Nothing Then _CONCEPTOSGENERALES = Me.CreateObjectSet(Of CONCEPTOSGENERALES)("CONCEPTOSGENERALES")
            Return _CONCEPTOSGENERALES
        End Get
    End Property
    Public ReadOnly Property CONCEPTOSPUESTOSDETRABAJO() As ObjectSet(Of CONCEPTOSPUESTOSDETRABAJO)
        Get
            ' Count and Any run a query at once and return a number or a flag, without loading
            ' entities into the context.
            If _CONCEPTOSPUESTOSDETRABAJO Is Nothing Then _CONCEPTOSPUESTOSDETRABAJO = Me.CreateObjectSet(Of CONCEPTOSPUESTOSDETRABAJO)("CONCEPTOSPUESTOSDETRABAJO")
            Return _CONCEPTOSPUESTOSDETRABAJO
        End Get
    End Property
    Public ReadOnly Property CONCEPTOSTIPOSPUESTOSTRABAJO() As ObjectSet(Of CONCEPTOSTIPOSPUESTOSTRABAJO)
        Get
            ' Where clauses compare values in the database, so string comparison follows the
            ' database collation rather than .NET rules. The same predicate over an in-memory list
            ' can give a different result.
            If _CONCEPTOSTIPOSPUESTOSTRABAJO Is Nothing Then _CONCEPTOSTIPOSPUESTOSTRABAJO = Me.CreateObjectSet(Of CONCEPTOSTIPOSPUESTOSTRABAJO)("CONCEPTOSTIPOSPUESTOSTRABAJO")
            Return _CONCEPTOSTIPOSPUESTOSTRABAJO
        End Get
    End Property
    Public ReadOnly Property CONEXIONES() As ObjectSet(Of CONEXIONES)
        Get
            ' The set is cached per context, so a short-lived context per unit of work gets a
            ' fresh set and fresh tracked entities. A long-lived context keeps accumulating
            ' tracked entities from every query run on it.
            If _CONEXIONES Is Nothing Then _CONEXIONES = Me.CreateObjectSet(Of CONEXIONES)("CONEXIONES")
            Return _CONEXIONES
        End Get
    End Property
    Public ReadOnly Property CONEXIONESBD() As ObjectSet(Of CONEXIONESBD)
        Get
            ' If the literal of another set were passed here, the code would still compile, but
            ' this call would fail because that set's element type differs from the type argument.
            If _CONEXIONESBD Is Nothing Then _CONEXIONESBD = Me.CreateObjectSet(Of CONEXIONESBD)("CONEXIONESBD")
            Return _CONEXIONESBD
        End Get
    End Property
    Public ReadOnly Property CONTRATOS() As ObjectSet(Of CONTRATOS)
        Get
            ' AsEnumerable on this set moves later operators into memory, so a filter written
            ' after it loads every row of the set first.
            If _CONTRATOS Is Nothing Then _CONTRATOS = Me.CreateObjectSet(Of CONTRATOS)("CONTRATOS")
            Return _CONTRATOS
        End Get
    End Property
    Public ReadOnly Property CORREOS() As ObjectSet(Of CORREOS)
        Get
            ' Paging with Skip needs an OrderBy before it in LINQ to Entities; Skip on an
            ' unordered query throws NotSupportedException.
            If _CORREOS Is Nothing Then _CORREOS = Me.CreateObjectSet(Of CORREOS)("CORREOS")
            Return _CORREOS
        End Get
    End Property
    Public ReadOnly Property CUENTASCORREO() As ObjectSet(Of CUENTASCORREO)
        Get
            If _CUENTASCORREO Is Nothing Then _CUENTASCORREO = Me.CreateObjectSet(Of CUENTASCORREO)("CUENTASCORREO")
            Return _CUENTASCORREO
        End Get
    End Property
    Public ReadOnly Property CUENTASCOTIZACIONPATRONAL() As ObjectSet(Of CUENTASCOTIZACIONPATRONAL)
        Get
            If _CUENTASCOTIZACIONPATRONAL Is Nothing Then _CUENTASCOTIZACIONPATRONAL = Me.CreateObjectSet(Of CUENTASCOTIZACIONPATRONAL)("CUENTASCOTIZACIONPATRONAL")
            Return _CUENTASCOTIZACIONPATRONAL
        End Get
    End Property
    Public ReadOnly Property DECLARACIONESDEVENGOS() As ObjectSet(Of DECLARACIONESDEVENGOS)
        Get
            If _DECLARACIONESDEVENGOS Is Nothing Then _DECLARACIONESDEVENGOS = Me.CreateObjectSet(Of DECLARACIONESDEVENGOS)("DECLARACIONESDEVENGOS")
            Return _DECLARACIONESDEVENGOS
        End Get
    End Property
    Public ReadOnly Property DEDUCCIONESRETENCIONESJUDICI() As ObjectSet(Of DEDUCCIONESRETENCIONESJUDICI)
        Get
            If _DEDUCCIONESRETENCIONESJUDICI Is Nothing Then _DEDUCCIONESRETENCIONESJUDICI = Me.CreateObjectSet(Of DEDUCCIONESRETENCIONESJUDICI)("DEDUCCIONESRETENCIONESJUDICI")
            Return _DEDUCCIONESRETENCIONESJUDICI
        End Get
    End Property
    Public ReadOnly Property DESGLOSETRIYCOMPLANTIGUEDAD() As ObjectSet(Of DESGLOSETRIYCOMPLANTIGUEDAD)
        Get
            If _DESGLOSETRIYCOMPLANTIGUEDAD Is Nothing Then _DESGLOSETRIYCOMPLANTIGUEDAD = Me.CreateObjectSet(Of DESGLOSETRIYCOMPLANTIGUEDAD)("DESGLOSETRIYCOMPLANTIGUEDAD")
            Return _DESGLOSETRIYCOMPLANTIGUEDAD
        End Get
    End Property
    Public ReadOnly Property DEVENGOS() As ObjectSet(Of DEVENGOS)
        Get
            If _DEVENGOS Is Nothing Then _DEVENGOS = Me.CreateObjectSet(Of DEVENGOS)("DEVENGOS")
            Return _DEVENGOS
        End Get
    End Property
    Public ReadOnly Property DIASCOMPENSACION() As ObjectSet(Of DIASCOMPENSACION)
        Get
            If _DIASCOMPENSACION Is Nothing Then _DIASCOMPENSACION = Me.CreateObjectSet(Of DIASCOMPENSACION)("DIASCOMPENSACION")
            Return _DIASCOMPENSACION
        End Get
    End Property
    Public ReadOnly Property DIFERENCIAPAGODELEGADO() As ObjectSet(Of DIFERENCIAPAGODELEGADO)
        Get
            If _DIFERENCIAPAGODELEGADO Is Nothing Then _DIFERENCIAPAGODELEGADO = Me.CreateObjectSet(Of DIFERENCIAPAGODELEGADO)("DIFERENCIAPAGODELEGADO")
            Return _DIFERENCIAPAGODELEGADO
        End Get
    End Property
    Public ReadOnly Property DIFERENCIATRIENIOS() As ObjectSet(Of DIFERENCIATRIENIOS)
        Get
            If _DIFERENCIATRIENIOS Is Nothing Then _DIFERENCIATRIENIOS = Me.CreateObjectSet(Of DIFERENCIATRIENIOS)("DIFERENCIATRIENIOS")
            Return _DIFERENCIATRIENIOS
        End Get
    End Property
    Public ReadOnly Property DIPUTADOS() As ObjectSet(Of DIPUTADOS)
        Get
            If _DIPUTADOS Is Nothing Then _DIPUTADOS = Me.CreateObjectSet(Of DIPUTADOS)("DIPUTADOS")
            Return _DIPUTADOS
        End Get
    End Property
    Public ReadOnly Property ENFERMEDADES() As ObjectSet(Of ENFERMEDADES)
        Get
            If _ENFERMEDADES Is Nothing Then _ENFERMEDADES = Me.CreateObjectSet(Of ENFERMEDADES)("ENFERMEDADES")
            Return _ENFERMEDADES
        End Get
    End Property
    Public ReadOnly Property ENUMERACIONES() As ObjectSet(Of ENUMERACIONES)
        Get
            If _ENUMERACIONES Is Nothing Then _ENUMERACIONES = Me.CreateObjectSet(Of ENUMERACIONES)("ENUMERACIONES")
            Return _ENUMERACIONES
        End Get
    End Property
    Public ReadOnly Property EXCEPCIONESHORARIOS() As ObjectSet(Of EXCEPCIONESHORARIOS)
        Get
            If _EXCEPCIONESHORARIOS Is Nothing Then _EXCEPCIONESHORARIOS = Me.CreateObjectSet(Of EXCEPCIONESHORARIOS)("EXCEPCIONESHORARIOS")
            Return _EXCEPCIONESHORARIOS
        End Get
    End Property
    Public ReadOnly Property EXPEDIENTESPERSONAS() As ObjectSet(Of EXPEDIENTESPERSONAS)
        Get
            If _EXPEDIENTESPERSONAS Is Nothing Then _EXPEDIENTESPERSONAS = Me.CreateObjectSet(Of EXPEDIENTESPERSONAS)("EXPEDIENTESPERSONAS")
            Return _EXPEDIENTESPERSONAS
        End Get
    End Property
    Public ReadOnly Property FICHEROS() As ObjectSet(Of FICHEROS)
        Get
            ' Entities materialised from this set in one context cannot be added to or attached in
            ' another while this context still tracks them. Detach them first, or query them again
            ' in the other context.
            If _FICHEROS Is Nothing Then _FICHEROS = Me.CreateObjectSet(Of FICHEROS)("FICHEROS")
            Return _FICHEROS
        End Get
    End Property
    Public ReadOnly Property FICHEROSCONFIGURACION() As ObjectSet(Of FICHEROSCONFIGURACION)
        Get
            If _FICHEROSCONFIGURACION Is Nothing Then _FICHEROSCONFIGURACION = Me.CreateObjectSet(Of FICHEROSCONFIGURACION)("FICHEROSCONFIGURACION")
            Return _FICHEROSCONFIGURACION
        End Get
    End Property
    Public ReadOnly Property FIESTAS() As ObjectSet(Of FIESTAS)
        Get
            If _FIESTAS Is Nothing Then _FIESTAS = Me.CreateObjectSet(Of FIESTAS)("FIESTAS")
            Return _FIESTAS
        End Get
    End Property
    Public ReadOnly Property GRUPOBD() As ObjectSet(Of GRUPOBD)
        Get
            If _GRUPOBD Is Nothing Then _GRUPOBD = Me.CreateObjectSet(Of GRUPOBD)("GRUPOBD")
            Return _GRUPOBD
        End Get
    End Property
    Public ReadOnly Property GRUPOSENUMERACIONES() As ObjectSet(Of GRUPOSENUMERACIONES)
        Get
            If _GRUPOSENUMERACIONES Is Nothing Then _GRUPOSENUMERACIONES = Me.CreateObjectSet(Of GRUPOSENUMERACIONES)("GRUPOSENUMERACIONES")
            Return _GRUPOSENUMERACIONES
        End Get
    End Property
    Public ReadOnly Property GRUPOSMENUS() As ObjectSet(Of GRUPOSMENUS)
        Get
            If _GRUPOSMENUS Is Nothing Then _GRUPOSMENUS = Me.CreateObjectSet(Of GRUPOSMENUS)("GRUPOSMENUS")
            Return _GRUPOSMENUS
        End Get
    End Property
    Public ReadOnly Property GRUPOSUSUARIOS() As ObjectSet(Of GRUPOSUSUARIOS)
        Get
            ' Detach removes an entity from tracking without deleting anything. SaveChanges then
            ' ignores later changes to that entity.
            If _GRUPOSUSUARIOS Is Nothing Then _GRUPOSUSUARIOS = Me.CreateObjectSet(Of GRUPOSUSUARIOS)("GRUPOSUSUARIOS")
            Return _GRUPOSUSUARIOS
        End Get
    End Property
    Public ReadOnly Property HIJOS() As ObjectSet(Of HIJOS)
        Get
            If _HIJOS Is Nothing Then _HIJOS = Me.CreateObjectSet(Of HIJOS)("HIJOS")
            Return _HIJOS
        End Get
    End Property
    Public ReadOnly Property HIJOSHISTORICOIRPF() As ObjectSet(Of HIJOSHISTORICOIRPF)
        Get
            If _HIJOSHISTORICOIRPF Is Nothing Then _HIJOSHISTORICOIRPF = Me.CreateObjectSet(Of HIJOSHISTORICOIRPF)("HIJOSHISTORICOIRPF")
            Return _HIJOSHISTORICOIRPF
        End Get
    End Property
    Public ReadOnly Property HISTORICOIRPF() As ObjectSet(Of HISTORICOIRPF)
        Get
            If _HISTORICOIRPF Is Nothing Then _HISTORICOIRPF = Me.CreateObjectSet(Of HISTORICOIRPF)("HISTORICOIRPF")
            Return _HISTORICOIRPF
        End Get
    End Property
    Public ReadOnly Property HORARIOS() As ObjectSet(Of HORARIOS)
        Get
            If _HORARIOS Is Nothing Then _HORARIOS = Me.CreateObjectSet(Of HORARIOS)("HORARIOS")
            Return _HORARIOS
        End Get
    End Property
    Public ReadOnly Property HORARIOSPERSONAS() As ObjectSet(Of HORARIOSPERSONAS)
        Get
            If _HORARIOSPERSONAS Is Nothing Then _HORARIOSPERSONAS = Me.CreateObjectSet(Of HORARIOSPERSONAS)("HORARIOSPERSONAS")
            Return _HORARIOSPERSONAS
        End Get
    End Property
    Public ReadOnly Property HORASEXTRAS() As ObjectSet(Of HORASEXTRAS)
        Get
            If _HORASEXTRAS Is Nothing Then _HORASEXTRAS = Me.CreateObjectSet(Of HORASEXTRAS)("HORASEXTRAS")
            Return _HORASEXTRAS
        End Get
    End Property
    Public ReadOnly Property HORASMES() As ObjectSet(Of HORASMES)
        Get
            ' Contains over a local list is translated into an IN list in SQL, so a very long list
            ' produces a very long statement.
            If _HORASMES Is Nothing Then _HORASMES = Me.CreateObjectSet(Of HORASMES)("HORASMES")
            Return _HORASMES
        End Get
    End Property
    Public ReadOnly Property HUELGAS() As ObjectSet(Of HUELGAS)
        Get
            If _HUELGAS Is Nothing Then _HUELGAS = Me.CreateObjectSet(Of HUELGAS)("HUELGAS")
            Return _HUELGAS
        End Get
    End Property
    Public ReadOnly Property INCIDENCIAS() As ObjectSet(Of INCIDENCIAS)
        Get
            If _INCIDENCIAS Is Nothing Then _INCIDENCIAS = Me.CreateObjectSet(Of INCIDENCIAS)("INCIDENCIAS")
            Return _INCIDENCIAS
        End Get
    End Property
    Public ReadOnly Property INCIDENCIASCONTROLHORARIO() As ObjectSet(Of INCIDENCIASCONTROLHORARIO)
        Get
            If _INCIDENCIASCONTROLHORARIO Is Nothing Then _INCIDENCIASCONTROLHORARIO = Me.CreateObjectSet(Of INCIDENCIASCONTROLHORARIO)("INCIDENCIASCONTROLHORARIO")
            Return _INCIDENCIASCONTROLHORARIO
        End Get
    End Property
    Public ReadOnly Property LEGISLATURAS() As ObjectSet(Of LEGISLATURAS)
        Get
            If _LEGISLATURAS Is Nothing Then _LEGISLATURAS = Me.CreateObjectSet(Of LEGISLATURAS)("LEGISLATURAS")
            Return _LEGISLATURAS
        End Get
    End Property
    Public ReadOnly Property LOGS() As ObjectSet(Of LOGS)
        Get
            ' With tracking on, every materialised entity stays in the context until the context
            ' is disposed. Bulk reads through this property therefore grow memory with the row
            ' count.
            If _LOGS Is Nothing Then _LOGS = Me.CreateObjectSet(Of LOGS)("LOGS")
            Return _LOGS
        End Get
    End Property
    Public ReadOnly Property MATERNIDADES() As ObjectSet(Of MATERNIDADES)
        Get
            If _MATERNIDADES Is Nothing Then _MATERNIDADES = Me.CreateObjectSet(Of MATERNIDADES)("MATERNIDADES")
            Return _MATERNIDADES
        End Get
    End Property
    Public ReadOnly Property MENUS() As ObjectSet(Of MENUS)
        Get
            If _MENUS Is Nothing Then _MENUS = Me.CreateObjectSet(Of MENUS)("MENUS")
            Return _MENUS
        End Get
    End Property
    Public ReadOnly Property MUNICIPIOS() As ObjectSet(Of MUNICIPIOS)
        Get
            If _MUNICIPIOS Is Nothing Then _MUNICIPIOS = Me.CreateObjectSet(Of MUNICIPIOS)("MUNICIPIOS")
            Return _MUNICIPIOS
        End Get
    End Property
    Public ReadOnly Property NOMINAS() As ObjectSet(Of NOMINAS)
        Get
            ' Refresh(RefreshMode.StoreWins, entity) rereads rows of this set after they were
            ' changed outside this context's change tracking.
            If _NOMINAS Is Nothing Then _NOMINAS = Me.CreateObjectSet(Of NOMINAS)("NOMINAS")
            Return _NOMINAS
        End Get
    End Property
    Public ReadOnly Property NOMINATRABAJADORCABECERA() As ObjectSet(Of NOMINATRABAJADORCABECERA)
        Get
            If _NOMINATRABAJADORCABECERA Is Nothing Then _NOMINATRABAJADORCABECERA = Me.CreateObjectSet(Of NOMINATRABAJADORCABECERA)("NOMINATRABAJADORCABECERA")
            Return _NOMINATRABAJADORCABECERA
        End Get
    End Property
    Public ReadOnly Property NOMINATRABAJADORLINEA() As ObjectSet(Of NOMINATRABAJADORLINEA)
        Get
            If _NOMINATRABAJADORLINEA Is Nothing Then _NOMINATRABAJADORLINEA = Me.CreateObjectSet(Of NOMINATRABAJADORLINEA)("NOMINATRABAJADORLINEA")
            Return _NOMINATRABAJADORLINEA
        End Get
    End Property
    Public ReadOnly Property NOMINATRABAJADORLINEADESGLOSE() As ObjectSet(Of NOMINATRABAJADORLINEADESGLOSE)
        Get
            If _NOMINATRABAJADORLINEADESGLOSE Is Nothing Then _NOMINATRABAJADORLINEADESGLOSE = Me.CreateObjectSet(Of NOMINATRABAJADORLINEADESGLOSE)("NOMINATRABAJADORLINEADESGLOSE")
            Return _NOMINATRABAJADORLINEADESGLOSE
        End Get
    End Property
    Public ReadOnly Property NOMINATRABAJADORPAGOESPECIE() As ObjectSet(Of NOMINATRABAJADORPAGOESPECIE)
        Get
            If _NOMINATRABAJADORPAGOESPECIE Is Nothing Then _NOMINATRABAJADORPAGOESPECIE = Me.CreateObjectSet(Of NOMINATRABAJADORPAGOESPECIE)("NOMINATRABAJADORPAGOESPECIE")
            Return _NOMINATRABAJADORPAGOESPECIE
        End Get
    End Property
    Public ReadOnly Property OTRASRETRIBUCIONES() As ObjectSet(Of OTRASRETRIBUCIONES)
        Get
            If _OTRASRETRIBUCIONES Is Nothing Then _OTRASRETRIBUCIONES = Me.CreateObjectSet(Of OTRASRETRIBUCIONES)("OTRASRETRIBUCIONES")
            Return _OTRASRETRIBUCIONES
        End Get
    End Property
    Public ReadOnly Property PARTIDOSPOLITICOS() As ObjectSet(Of PARTIDOSPOLITICOS)
        Get
            If _PARTIDOSPOLITICOS Is Nothing Then _PARTIDOSPOLITICOS = Me.CreateObjectSet(Of PARTIDOSPOLITICOS)("PARTIDOSPOLITICOS")
            Return _PARTIDOSPOLITICOS
        End Get
    End Property
    Public ReadOnly Property PERCEPTORES() As ObjectSet(Of PERCEPTORES)
        Get
            If _PERCEPTORES Is Nothing Then _PERCEPTORES = Me.CreateObjectSet(Of PERCEPTORES)("PERCEPTORES")
            Return _PERCEPTORES
        End Get
    End Property
    Public ReadOnly Property PERIODOSSILTRA() As ObjectSet(Of PERIODOSSILTRA)
        Get
            If _PERIODOSSILTRA Is Nothing Then _PERIODOSSILTRA = Me.CreateObjectSet(Of PERIODOSSILTRA)("PERIODOSSILTRA")
            Return _PERIODOSSILTRA
        End Get
    End Property
    Public ReadOnly Property PERMISOS() As ObjectSet(Of PERMISOS)
        Get
            If _PERMISOS Is Nothing Then _PERMISOS = Me.CreateObjectSet(Of PERMISOS)("PERMISOS")
            Return _PERMISOS
        End Get
    End Property
    Public ReadOnly Property PERMISOSSINRETRIBUCION() As ObjectSet(Of PERMISOSSINRETRIBUCION)
        Get
            If _PERMISOSSINRETRIBUCION Is Nothing Then _PERMISOSSINRETRIBUCION = Me.CreateObjectSet(Of PERMISOSSINRETRIBUCION)("PERMISOSSINRETRIBUCION")
            Return _PERMISOSSINRETRIBUCION
        End Get
    End Property
    Public ReadOnly Property PERSONAS() As ObjectSet(Of PERSONAS)
        Get
            ' A query that projects into an anonymous type returns values the context does not
            ' track, so editing them has no effect on SaveChanges.
            If _PERSONAS Is Nothing Then _PERSONAS = Me.CreateObjectSet(Of PERSONAS)("PERSONAS")
            Return _PERSONAS
        End Get
    End Property
    Public ReadOnly Property PERSONASLEGISLATURAS() As ObjectSet(Of PERSONASLEGISLATURAS)
        Get
            If _PERSONASLEGISLATURAS Is Nothing Then _PERSONASLEGISLATURAS = Me.CreateObjectSet(Of PERSONASLEGISLATURAS)("PERSONASLEGISLATURAS")
            Return _PERSONASLEGISLATURAS
        End Get
    End Property
    Public ReadOnly Property PICADAS() As ObjectSet(Of PICADAS)
        Get
            If _PICADAS Is Nothing Then _PICADAS = Me.CreateObjectSet(Of PICADAS)("PICADAS")
            Return _PICADAS
        End Get
    End Property
    Public ReadOnly Property PLANTILLAS() As ObjectSet(Of PLANTILLAS)
        Get
            If _PLANTILLAS Is Nothing Then _PLANTILLAS = Me.CreateObjectSet(Of PLANTILLAS)("PLANTILLAS")
            Return _PLANTILLAS
        End Get
    End Property
    Public ReadOnly Property PRESTAMOS() As ObjectSet(Of PRESTAMOS)
        Get
            If _PRESTAMOS Is Nothing Then _PRESTAMOS = Me.CreateObjectSet(Of PRESTAMOS)("PRESTAMOS")
            Return _PRESTAMOS
        End Get
    End Property
    Public ReadOnly Property PROCESOS() As ObjectSet(Of PROCESOS)
        Get
            If _PROCESOS Is Nothing Then _PROCESOS = Me.CreateObjectSet(Of PROCESOS)("PROCESOS")
            Return _PROCESOS
        End Get
    End Property
    Public ReadOnly Property PRODUCTIVIDAD() As ObjectSet(Of PRODUCTIVIDAD)
        Get
            If _PRODUCTIVIDAD Is Nothing Then _PRODUCTIVIDAD = Me.CreateObjectSet(Of PRODUCTIVIDAD)("PRODUCTIVIDAD")
            Return _PRODUCTIVIDAD
        End Get
    End Property
    Public ReadOnly Property PROVINCIAS() As ObjectSet(Of PROVINCIAS)
        Get
            If _PROVINCIAS Is Nothing Then _PROVINCIAS = Me.CreateObjectSet(Of PROVINCIAS)("PROVINCIAS")
            Return _PROVINCIAS
        End Get
    End Property
    Public ReadOnly Property PUESTOSTRABAJO() As ObjectSet(Of PUESTOSTRABAJO)
        Get
            If _PUESTOSTRABAJO Is Nothing Then _PUESTOSTRABAJO = Me.CreateObjectSet(Of PUESTOSTRABAJO)("PUESTOSTRABAJO")
            Return _PUESTOSTRABAJO
        End Get
    End Property
    Public ReadOnly Property REDUCCIONDEJORNADA() As ObjectSet(Of REDUCCIONDEJORNADA)
        Get
            If _REDUCCIONDEJORNADA Is Nothing Then _REDUCCIONDEJORNADA = Me.CreateObjectSet(Of REDUCCIONDEJORNADA)("REDUCCIONDEJORNADA")
            Return _REDUCCIONDEJORNADA
        End Get
    End Property
    Public ReadOnly Property RELOJES() As ObjectSet(Of RELOJES)
        Get
            If _RELOJES Is Nothing Then _RELOJES = Me.CreateObjectSet(Of RELOJES)("RELOJES")
            Return _RELOJES
        End Get
    End Property
    Public ReadOnly Property RETENCIONJUDICIAL() As ObjectSet(Of RETENCIONJUDICIAL)
        Get
            If _RETENCIONJUDICIAL Is Nothing Then _RETENCIONJUDICIAL = Me.CreateObjectSet(Of RETENCIONJUDICIAL)("RETENCIONJUDICIAL")
            Return _RETENCIONJUDICIAL
        End Get
    End Property
    Public ReadOnly Property SESIONES() As ObjectSet(Of SESIONES)
        Get
            If _SESIONES Is Nothing Then _SESIONES = Me.CreateObjectSet(Of SESIONES)("SESIONES")
            Return _SESIONES
        End Get
    End Property
    Public ReadOnly Property SITUACIONACTUALIRPF() As ObjectSet(Of SITUACIONACTUALIRPF)
        Get
            If _SITUACIONACTUALIRPF Is Nothing Then _SITUACIONACTUALIRPF = Me.CreateObjectSet(Of SITUACIONACTUALIRPF)("SITUACIONACTUALIRPF")
            Return _SITUACIONACTUALIRPF
        End Get
    End Property
    Public ReadOnly Property TARIFACOTIZACION() As ObjectSet(Of TARIFACOTIZACION)
        Get
            If _TARIFACOTIZACION Is Nothing Then _TARIFACOTIZACION = Me.CreateObjectSet(Of TARIFACOTIZACION)("TARIFACOTIZACION")
            Return _TARIFACOTIZACION
        End Get
    End Property
    Public ReadOnly Property TARJETAS() As ObjectSet(Of TARJETAS)
        Get
            If _TARJETAS Is Nothing Then _TARJETAS = Me.CreateObjectSet(Of TARJETAS)("TARJETAS")
            Return _TARJETAS
        End Get
    End Property
    Public ReadOnly Property TIPOSOCUPACIONES() As ObjectSet(Of TIPOSOCUPACIONES)
        Get
            If _TIPOSOCUPACIONES Is Nothing Then _TIPOSOCUPACIONES = Me.CreateObjectSet(Of TIPOSOCUPACIONES)("TIPOSOCUPACIONES")
            Return _TIPOSOCUPACIONES
        End Get
    End Property
    Public ReadOnly Property TIPOSPUESTOSTRABAJO() As ObjectSet(Of TIPOSPUESTOSTRABAJO)
        Get
            If _TIPOSPUESTOSTRABAJO Is Nothing Then _TIPOSPUESTOSTRABAJO = Me.CreateObjectSet(Of TIPOSPUESTOSTRABAJO)("TIPOSPUESTOSTRABAJO")
            Return _TIPOSPUESTOSTRABAJO
        End Get
    End Property
    Public ReadOnly Property TIPOSSESIONES() As ObjectSet(Of TIPOSSESIONES)
        Get
            If _TIPOSSESIONES Is Nothing Then _TIPOSSESIONES = Me.CreateObjectSet(Of TIPOSSESIONES)("TIPOSSESIONES")
            Return _TIPOSSESIONES
        End Get
    End Property
    Public ReadOnly Property TIPOSTRAMOS() As ObjectSet(Of TIPOSTRAMOS)
        Get
            If _TIPOSTRAMOS Is Nothing Then _TIPOSTRAMOS = Me.CreateObjectSet(Of TIPOSTRAMOS)("TIPOSTRAMOS")
            Return _TIPOSTRAMOS
        End Get
    End Property
    Public ReadOnly Property TRABAJADORTIEMPOPARCIAL() As ObjectSet(Of TRABAJADORTIEMPOPARCIAL)
        Get
            If _TRABAJADORTIEMPOPARCIAL Is Nothing Then _TRABAJADORTIEMPOPARCIAL = Me.CreateObjectSet(Of TRABAJADORTIEMPOPARCIAL)("TRABAJADORTIEMPOPARCIAL")
            Return _TRABAJADORTIEMPOPARCIAL
        End Get
    End Property
    Public ReadOnly Property TRAMOSSILTRA() As ObjectSet(Of TRAMOSSILTRA)
        Get
            If _TRAMOSSILTRA Is Nothing Then _TRAMOSSILTRA = Me.CreateObjectSet(Of TRAMOSSILTRA)("TRAMOSSILTRA")
            Return _TRAMOSSILTRA
        End Get
    End Property
    Public ReadOnly Property TURNOSTEMPORALES() As ObjectSet(Of TURNOSTEMPORALES)
        Get
            If _TURNOSTEMPORALES Is Nothing Then _TURNOSTEMPORALES = Me.CreateObjectSet(Of TURNOSTEMPORALES)("TURNOSTEMPORALES")
            Return _TURNOSTEMPORALES
        End Get
    End Property
    Public ReadOnly Property USUARIOS() As ObjectSet(Of USUARIOS)
        Get
            If _USUARIOS Is Nothing Then _USUARIOS = Me.CreateObjectSet(Of USUARIOS)("USUARIOS")
            Return _USUARIOS
        End Get
    End Property
    Public ReadOnly Property VALORESNOMINA() As ObjectSet(Of VALORESNOMINA)
        Get
            If _VALORESNOMINA Is Nothing Then _VALORESNOMINA = Me.CreateObjectSet(Of VALORESNOMINA)("VALORESNOMINA")
            Return _VALORESNOMINA
        End Get
    End Property
    Public ReadOnly Property VEHICULOS() As ObjectSet(Of VEHICULOS)
        Get
            ' Like each getter above, this one has no side effect beyond filling its field on
            ' first use, so the properties can be read in any order.
            If _VEHICULOS Is Nothing Then _VEHICULOS = Me.CreateObjectSet(Of VEHICULOS)("VEHICULOS")
            Return _VEHICULOS
        End Get
    End Property

    ''' <summary>
    ''' Every AddTo method below follows one rule. The entity is marked Added in this context
    ''' only, and nothing reaches the database until SaveChanges.
    ''' </summary>
    Public Sub AddToAMORTIZACIONESPRESTAMOS(ByVal aMORTIZACIONESPRESTAMOS As AMORTIZACIONESPRESTAMOS)
        ' A Nothing argument throws, and so does an entity already tracked by another context.
        ' Related entities reachable through navigation properties are added along with it.
        ' The set name string must match the model, as for the properties above.
        AddObject("AMORTIZACIONESPRESTAMOS", aMORTIZACIONESPRESTAMOS)
    End Sub
    ''' <summary>
    ''' Does the same as calling AddObject on the set returned by the ASCENDIENTES property; both
    ''' name the same entity set.
    ''' </summary>
    Public Sub AddToASCENDIENTES(ByVal aSCENDIENTES As ASCENDIENTES)
        ' The new entity gets a temporary EntityKey until SaveChanges. Key values generated by the
        ' database are not visible on it before then.
        AddObject("ASCENDIENTES", aSCENDIENTES)
    End Sub
    Public Sub AddToASCENDIENTESHISTORICOIRPF(ByVal aSCENDIENTESHISTORICOIRPF As ASCENDIENTESHISTORICOIRPF)
        ' AddObject does not detect an entity whose key equals a row already in the database. Any
        ' clash with the table's key appears only when SaveChanges sends the insert.
        AddObject("ASCENDIENTESHISTORICOIRPF", aSCENDIENTESHISTORICOIRPF)
    End Sub
    Public Sub AddToASISTENCIAS(ByVal aSISTENCIAS As ASISTENCIAS)
        ' To undo the add before saving, call DeleteObject on the Added entity. This detaches it
        ' from the context instead of scheduling a delete.
        AddObject("ASISTENCIAS", aSISTENCIAS)
    End Sub
    Public Sub AddToASISTENCIASSESIONES(ByVal aSISTENCIASSESIONES As ASISTENCIASSESIONES)
        ' SaveChanges writes all pending adds together. If one insert fails, the default
        ' SaveChanges rolls back the others sent in the same call.
        AddObject("ASISTENCIASSESIONES", aSISTENCIASSESIONES)
    End Sub
    Public Sub AddToAUTORIZACIONESGRUPOS(ByVal aUTORIZACIONESGRUPOS As AUTORIZACIONESGRUPOS)
        AddObject("AUTORIZACIONESGRUPOS", aUTORIZACIONESGRUPOS)
    End Sub
    Public Sub AddToAUTORIZACIONESUSUARIOS(ByVal aUTORIZACIONESUSUARIOS As AUTORIZACIONESUSUARIOS)
        AddObject("AUTORIZACIONESUSUARIOS", aUTORIZACIONESUSUARIOS)
    End Sub
    Public Sub AddToBANCOS(ByVal bANCOS As BANCOS)
        ' Scalar properties left unset keep their CLR defaults, such as 0 for numbers. SaveChanges
        ' sends those defaults unless the model marks the column as store-generated.
        AddObject("BANCOS", bANCOS)
    End Sub
    Public Sub AddToBLOQUEOS(ByVal bLOQUEOS As BLOQUEOS)
        AddObject("BLOQUEOS", bLOQUEOS)
    End Sub
    Public Sub AddToCODIGOSPOSTALES(ByVal cODIGOSPOSTALES As CODIGOSPOSTALES)
        AddObject("CODIGOSPOSTALES", cODIGOSPOSTALES)
    End Sub
    Public Sub AddToCOMARCAS(ByVal cOMARCAS As COMARCAS)
        AddObject("COMARCAS", cOMARCAS)
    End Sub
    Public Sub AddToCONCEPTOSGENERALES(ByVal cONCEPTOSGENERALES As CONCEPTOSGENERALES)
        AddObject("CONCEPTOSGENERALES", cONCEPTOSGENERALES)
    End Sub
    Public Sub AddToCONCEPTOSPUESTOSDETRABAJO(ByVal cONCEPTOSPUESTOSDETRABAJO As CONCEPTOSPUESTOSDETRABAJO)
        AddObject("CONCEPTOSPUESTOSDETRABAJO", cONCEPTOSPUESTOSDETRABAJO)
    End Sub
    Public Sub AddToCONCEPTOSTIPOSPUESTOSTRABAJO(ByVal cONCEPTOSTIPOSPUESTOSTRABAJO As CONCEPTOSTIPOSPUESTOSTRABAJO)
        AddObject("CONCEPTOSTIPOSPUESTOSTRABAJO", cONCEPTOSTIPOSPUESTOSTRABAJO)
    End Sub
    Public Sub AddToCONEXIONES(ByVal cONEXIONES As CONEXIONES)
        AddObject("CONEXIONES", cONEXIONES)
    End Sub
    Public Sub AddToCONEXIONESBD(ByVal cONEXIONESBD As CONEXIONESBD)
        AddObject("CONEXIONESBD", cONEXIONESBD)
    End Sub
    Public Sub AddToCONTRATOS(ByVal cONTRATOS As CONTRATOS)
        ' Related entities that this context already tracks keep their current state when linked
        ' to the new entity. Untracked ones reachable from it become Added.
        AddObject("CONTRATOS", cONTRATOS)
    End Sub
    Public Sub AddToCORREOS(ByVal cORREOS As CORREOS)
        AddObject("CORREOS", cORREOS)
    End Sub
    Public Sub AddToCUENTASCORREO(ByVal cUENTASCORREO As CUENTASCORREO)
        AddObject("CUENTASCORREO", cUENTASCORREO)
    End Sub
    Public Sub AddToCUENTASCOTIZACIONPATRONAL(ByVal cUENTASCOTIZACIONPATRONAL As CUENTASCOTIZACIONPATRONAL)
        AddObject("CUENTASCOTIZACIONPATRONAL", cUENTASCOTIZACIONPATRONAL)
    End Sub
    Public Sub AddToDECLARACIONESDEVENGOS(ByVal dECLARACIONESDEVENGOS As DECLARACIONESDEVENGOS)
        AddObject("DECLARACIONESDEVENGOS", dECLARACIONESDEVENGOS)
    End Sub
    Public Sub AddToDEDUCCIONESRETENCIONESJUDICI(ByVal dEDUCCIONESRETENCIONESJUDICI As DEDUCCIONESRETENCIONESJUDICI)
        AddObject("DEDUCCIONESRETENCIONESJUDICI", dEDUCCIONESRETENCIONESJUDICI)
    End Sub
    Public Sub AddToDESGLOSETRIYCOMPLANTIGUEDAD(ByVal dESGLOSETRIYCOMPLANTIGUEDAD As DESGLOSETRIYCOMPLANTIGUEDAD)
        AddObject("DESGLOSETRIYCOMPLANTIGUEDAD", dESGLOSETRIYCOMPLANTIGUEDAD)
    End Sub
    Public Sub AddToDEVENGOS(ByVal dEVENGOS As DEVENGOS)
        AddObject("DEVENGOS", dEVENGOS)
    End Sub
    Public Sub AddToDIASCOMPENSACION(ByVal dIASCOMPENSACION As DIASCOMPENSACION)
        AddObject("DIASCOMPENSACION", dIASCOMPENSACION)
    End Sub
    Public Sub AddToDIFERENCIAPAGODELEGADO(ByVal dIFERENCIAPAGODELEGADO As DIFERENCIAPAGODELEGADO)
        AddObject("DIFERENCIAPAGODELEGADO", dIFERENCIAPAGODELEGADO)
    End Sub
    Public Sub AddToDIFERENCIATRIENIOS(ByVal dIFERENCIATRIENIOS As DIFERENCIATRIENIOS)
        AddObject("DIFERENCIATRIENIOS", dIFERENCIATRIENIOS)
    End Sub
    Public Sub AddToDIPUTADOS(ByVal dIPUTADOS As DIPUTADOS)
        ' The link to existing rows comes from foreign key values on the new entity or a reference
        ' set through a navigation property. AddObject itself sets neither.
        AddObject("DIPUTADOS", dIPUTADOS)
    End Sub
    Public Sub AddToENFERMEDADES(ByVal eNFERMEDADES As ENFERMEDADES)
        AddObject("ENFERMEDADES", eNFERMEDADES)
    End Sub
    Public Sub AddToENUMERACIONES(ByVal eNUMERACIONES As ENUMERACIONES)
        AddObject("ENUMERACIONES", eNUMERACIONES)
    End Sub
    Public Sub AddToEXCEPCIONESHORARIOS(ByVal eXCEPCIONESHORARIOS As EXCEPCIONESHORARIOS)
        AddObject("EXCEPCIONESHORARIOS", eXCEPCIONESHORARIOS)
    End Sub
    Public Sub AddToEXPEDIENTESPERSONAS(ByVal eXPEDIENTESPERSONAS As EXPEDIENTESPERSONAS)
        AddObject("EXPEDIENTESPERSONAS", eXPEDIENTESPERSONAS)
    End Sub
    Public Sub AddToFICHEROS(ByVal fICHEROS As FICHEROS)
        AddObject("FICHEROS", fICHEROS)
    End Sub
    Public Sub AddToFICHEROSCONFIGURACION(ByVal fICHEROSCONFIGURACION As FICHEROSCONFIGURACION)
        AddObject("FICHEROSCONFIGURACION", fICHEROSCONFIGURACION)
    End Sub
    Public Sub AddToFIESTAS(ByVal fIESTAS As FIESTAS)
        AddObject("FIESTAS", fIESTAS)
    End Sub
    Public Sub AddToGRUPOBD(ByVal gRUPOBD As GRUPOBD)
        AddObject("GRUPOBD", gRUPOBD)
    End Sub
    Public Sub AddToGRUPOSENUMERACIONES(ByVal gRUPOSENUMERACIONES As GRUPOSENUMERACIONES)
        AddObject("GRUPOSENUMERACIONES", gRUPOSENUMERACIONES)
    End Sub
    Public Sub AddToGRUPOSMENUS(ByVal gRUPOSMENUS As GRUPOSMENUS)
        AddObject("GRUPOSMENUS", gRUPOSMENUS)
    End Sub
    Public Sub AddToGRUPOSUSUARIOS(ByVal gRUPOSUSUARIOS As GRUPOSUSUARIOS)
        AddObject("GRUPOSUSUARIOS", gRUPOSUSUARIOS)
    End Sub
    Public Sub AddToHIJOS(ByVal hIJOS As HIJOS)
        AddObject("HIJOS", hIJOS)
    End Sub
    Public Sub AddToHIJOSHISTORICOIRPF(ByVal hIJOSHISTORICOIRPF As HIJOSHISTORICOIRPF)
        AddObject("HIJOSHISTORICOIRPF", hIJOSHISTORICOIRPF)
    End Sub
    Public Sub AddToHISTORICOIRPF(ByVal hISTORICOIRPF As HISTORICOIRPF)
        AddObject("HISTORICOIRPF", hISTORICOIRPF)
    End Sub
    Public Sub AddToHORARIOS(ByVal hORARIOS As HORARIOS)
        AddObject("HORARIOS", hORARIOS)
    End Sub
    Public Sub AddToHORARIOSPERSONAS(ByVal hORARIOSPERSONAS As HORARIOSPERSONAS)
        AddObject("HORARIOSPERSONAS", hORARIOSPERSONAS)
    End Sub
    Public Sub AddToHORASEXTRAS(ByVal hORASEXTRAS As HORASEXTRAS)
        AddObject("HORASEXTRAS", hORASEXTRAS)
    End Sub
    Public Sub AddToHORASMES(ByVal hORASMES As HORASMES)
        AddObject("HORASMES", hORASMES)
    End Sub
    Public Sub AddToHUELGAS(ByVal hUELGAS As HUELGAS)
        AddObject("HUELGAS", hUELGAS)
    End Sub
    Public Sub AddToINCIDENCIAS(ByVal iNCIDENCIAS As INCIDENCIAS)
        AddObject("INCIDENCIAS", iNCIDENCIAS)
    End Sub
    Public Sub AddToINCIDENCIASCONTROLHORARIO(ByVal iNCIDENCIASCONTROLHORARIO As INCIDENCIASCONTROLHORARIO)
        AddObject("INCIDENCIASCONTROLHORARIO", iNCIDENCIASCONTROLHORARIO)
    End Sub
    Public Sub AddToLEGISLATURAS(ByVal lEGISLATURAS As LEGISLATURAS)
        AddObject("LEGISLATURAS", lEGISLATURAS)
    End Sub
    Public Sub AddToLOGS(ByVal lOGS As LOGS)
        ' Each call adds one pending insert. Adding many entities before a single SaveChanges
        ' keeps them all in memory, and SaveChanges sends one insert per entity.
        AddObject("LOGS", lOGS)
    End Sub
    Public Sub AddToMATERNIDADES(ByVal mATERNIDADES As MATERNIDADES)
        AddObject("MATERNIDADES", mATERNIDADES)
    End Sub
    Public Sub AddToMENUS(ByVal mENUS As MENUS)
        AddObject("MENUS", mENUS)
    End Sub
    Public Sub AddToMUNICIPIOS(ByVal mUNICIPIOS As MUNICIPIOS)
        AddObject("MUNICIPIOS", mUNICIPIOS)
    End Sub
    Public Sub AddToNOMINAS(ByVal nOMINAS As NOMINAS)
        ' After a successful save, the default SaveChanges accepts all changes, which turns these
        ' Added entries into Unchanged ones.
        AddObject("NOMINAS", nOMINAS)
    End Sub
    Public Sub AddToNOMINATRABAJADORCABECERA(ByVal nOMINATRABAJADORCABECERA As NOMINATRABAJADORCABECERA)
        AddObject("NOMINATRABAJADORCABECERA", nOMINATRABAJADORCABECERA)
    End Sub
    Public Sub AddToNOMINATRABAJADORLINEA(ByVal nOMINATRABAJADORLINEA As NOMINATRABAJADORLINEA)
        AddObject("NOMINATRABAJADORLINEA", nOMINATRABAJADORLINEA)
    End Sub
    Public Sub AddToNOMINATRABAJADORLINEADESGLOSE(ByVal nOMINATRABAJADORLINEADESGLOSE As NOMINATRABAJADORLINEADESGLOSE)
        AddObject("NOMINATRABAJADORLINEADESGLOSE", nOMINATRABAJADORLINEADESGLOSE)
    End Sub
    Public Sub AddToNOMINATRABAJADORPAGOESPECIE(ByVal nOMINATRABAJADORPAGOESPECIE As NOMINATRABAJADORPAGOESPECIE)
        AddObject("NOMINATRABAJADORPAGOESPECIE", nOMINATRABAJADORPAGOESPECIE)
    End Sub
    Public Sub AddToOTRASRETRIBUCIONES(ByVal oTRASRETRIBUCIONES As OTRASRETRIBUCIONES)
        AddObject("OTRASRETRIBUCIONES", oTRASRETRIBUCIONES)
    End Sub
    Public Sub AddToPARTIDOSPOLITICOS(ByVal pARTIDOSPOLITICOS As PARTIDOSPOLITICOS)
        AddObject("PARTIDOSPOLITICOS", pARTIDOSPOLITICOS)
    End Sub
    Public Sub AddToPERCEPTORES(ByVal pERCEPTORES As PERCEPTORES)
        AddObject("PERCEPTORES", pERCEPTORES)
    End Sub
    Public Sub AddToPERIODOSSILTRA(ByVal pERIODOSSILTRA As PERIODOSSILTRA)
        AddObject("PERIODOSSILTRA", pERIODOSSILTRA)
    End Sub
    Public Sub AddToPERMISOS(ByVal pERMISOS As PERMISOS)
        AddObject("PERMISOS", pERMISOS)
    End Sub
    Public Sub AddToPERMISOSSINRETRIBUCION(ByVal pERMISOSSINRETRIBUCION As PERMISOSSINRETRIBUCION)
        AddObject("PERMISOSSINRETRIBUCION", pERMISOSSINRETRIBUCION)
    End Sub
    Public Sub AddToPERSONAS(ByVal pERSONAS As PERSONAS)
        ' If SaveChanges fails, the entity stays Added in this context. A retry then sends the
        ' insert again unless the entity is detached first.
        AddObject("PERSONAS", pERSONAS)
    End Sub
    Public Sub AddToPERSONASLEGISLATURAS(ByVal pERSONASLEGISLATURAS As PERSONASLEGISLATURAS)
        AddObject("PERSONASLEGISLATURAS", pERSONASLEGISLATURAS)
    End Sub
    Public Sub AddToPICADAS(ByVal pICADAS As PICADAS)
        AddObject("PICADAS", pICADAS)
    End Sub
    Public Sub AddToPLANTILLAS(ByVal pLANTILLAS As PLANTILLAS)
        AddObject("PLANTILLAS", pLANTILLAS)
    End Sub
    Public Sub AddToPRESTAMOS(ByVal pRESTAMOS As PRESTAMOS)
        AddObject("PRESTAMOS", pRESTAMOS)
    End Sub
    Public Sub AddToPROCESOS(ByVal pROCESOS As PROCESOS)
        AddObject("PROCESOS", pROCESOS)
    End Sub
    Public Sub AddToPRODUCTIVIDAD(ByVal pRODUCTIVIDAD As PRODUCTIVIDAD)
        AddObject("PRODUCTIVIDAD", pRODUCTIVIDAD)
    End Sub
    Public Sub AddToPROVINCIAS(ByVal pROVINCIAS As PROVINCIAS)
        AddObject("PROVINCIAS", pROVINCIAS)
    End Sub
    Public Sub AddToPUESTOSTRABAJO(ByVal pUESTOSTRABAJO As PUESTOSTRABAJO)
        AddObject("PUESTOSTRABAJO", pUESTOSTRABAJO)
    End Sub
    Public Sub AddToREDUCCIONDEJORNADA(ByVal rEDUCCIONDEJORNADA As REDUCCIONDEJORNADA)
        AddObject("REDUCCIONDEJORNADA", rEDUCCIONDEJORNADA)
    End Sub
    Public Sub AddToRELOJES(ByVal rELOJES As RELOJES)
        AddObject("RELOJES", rELOJES)
    End Sub
    Public Sub AddToRETENCIONJUDICIAL(ByVal rETENCIONJUDICIAL As RETENCIONJUDICIAL)
        AddObject("RETENCIONJUDICIAL", rETENCIONJUDICIAL)
    End Sub
    Public Sub AddToSESIONES(ByVal sESIONES As SESIONES)
        AddObject("SESIONES", sESIONES)
    End Sub
    Public Sub AddToSITUACIONACTUALIRPF(ByVal sITUACIONACTUALIRPF As SITUACIONACTUALIRPF)
        AddObject("SITUACIONACTUALIRPF", sITUACIONACTUALIRPF)
    End Sub
    Public Sub AddToTARIFACOTIZACION(ByVal tARIFACOTIZACION As TARIFACOTIZACION)
        AddObject("TARIFACOTIZACION", tARIFACOTIZACION)
    End Sub
    Public Sub AddToTARJETAS(ByVal tARJETAS As TARJETAS)
        AddObject("TARJETAS", tARJETAS)
    End Sub
    Public Sub AddToTIPOSOCUPACIONES(ByVal tIPOSOCUPACIONES As TIPOSOCUPACIONES)
        AddObject("TIPOSOCUPACIONES", tIPOSOCUPACIONES)
    End Sub
    Public Sub AddToTIPOSPUESTOSTRABAJO(ByVal tIPOSPUESTOSTRABAJO As TIPOSPUESTOSTRABAJO)
        AddObject("TIPOSPUESTOSTRABAJO", tIPOSPUESTOSTRABAJO)
    End Sub
    Public Sub AddToTIPOSSESIONES(ByVal tIPOSSESIONES As TIPOSSESIONES)
        AddObject("TIPOSSESIONES", tIPOSSESIONES)
    End Sub
    Public Sub AddToTIPOSTRAMOS(ByVal tIPOSTRAMOS As TIPOSTRAMOS)
        AddObject("TIPOSTRAMOS", tIPOSTRAMOS)
    End Sub
    Public Sub AddToTRABAJADORTIEMPOPARCIAL(ByVal tRABAJADORTIEMPOPARCIAL As TRABAJADORTIEMPOPARCIAL)
        AddObject("TRABAJADORTIEMPOPARCIAL", tRABAJADORTIEMPOPARCIAL)
    End Sub
    Public Sub AddToTRAMOSSILTRA(ByVal tRAMOSSILTRA As TRAMOSSILTRA)
        AddObject("TRAMOSSILTRA", tRAMOSSILTRA)
    End Sub
    Public Sub AddToTURNOSTEMPORALES(ByVal tURNOSTEMPORALES As TURNOSTEMPORALES)
        AddObject("TURNOSTEMPORALES", tURNOSTEMPORALES)
    End Sub
    Public Sub AddToUSUARIOS(ByVal uSUARIOS As USUARIOS)
        AddObject("USUARIOS", uSUARIOS)
    End Sub
    Public Sub AddToVALORESNOMINA(ByVal vALORESNOMINA As VALORESNOMINA)
        AddObject("VALORESNOMINA", vALORESNOMINA)
    End Sub
    Public Sub AddToVEHICULOS(ByVal vEHICULOS As VEHICULOS)
        ' Each AddTo method differs only in its parameter type and set literal, and one added by
        ' hand follows the same pairing of literal and type.
        AddObject("VEHICULOS", vEHICULOS)
    End Sub

    ''' <summary>
    ''' Calls the RESET_SEQUENCE function import at once, outside SaveChanges and outside change
    ''' tracking. Entities already loaded in this context are not refreshed by it.
    ''' </summary>
    Public Function RESET_SEQUENCE(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        ' Declared without a value. Each branch of the If below assigns it, so it is set before
        ' the Return whichever branch runs.
        Dim p_SEQ_NAMEParameter As ObjectParameter
        ' ObjectParameter does not accept Nothing as a value, so each argument needs a
        ' separate branch for the missing case.
        If p_SEQ_NAME IsNot Nothing Then
            ' The parameter type is taken from the value, so a String argument gives a String
            ' parameter. The name is sent as given, with no trimming or change of case.
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            ' A parameter built only from its type carries no value and reaches the procedure
            ' as a database null, not as an empty string.
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        ' Built separately from the name parameter, so all four combinations of null and value
        ' across the two arguments can reach the import.
        Dim p_VALParameter As ObjectParameter
        ' A Nothing value is sent the same way as a Decimal-typed null. For example, 1000 is
        ' passed as the Decimal 1000.
        If p_VAL.HasValue Then
            ' p_VAL is passed as its Decimal value, so 0 arrives as Decimal 0 and is not treated
            ' like Nothing. Only a missing value takes the Else branch.
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            ' GetType(Decimal), not the Nullable type, gives the parameter its type here. This
            ' matches the Decimal type that the value branch infers.
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' The function name and the parameter names P_SEQ_NAME and P_VAL must match the import
        ' declared in the model, or EF throws. The result is the affected-row count reported
        ' by the provider, not a sequence value.
        Return ExecuteFunction("RESET_SEQUENCE", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Same parameter handling as RESET_SEQUENCE; only the function import name differs. A
    ''' change to the null handling has to be repeated in every numbered variant.
    ''' </summary>
    Public Function RESET_SEQUENCE1(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        ' Example: RESET_SEQUENCE1 called with a non-Nothing name creates a String-typed
        ' P_SEQ_NAME that holds exactly that text.
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        ' Example: RESET_SEQUENCE1(name, 0) has HasValue True, so 0 goes out as Decimal 0 and is
        ' not confused with a missing value.
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' The literal RESET_SEQUENCE1 is the only thing that separates this method from the
        ' unnumbered one. A typo in it still compiles and fails when the call runs, because the
        ' name is looked up in the model at that point.
        Return ExecuteFunction("RESET_SEQUENCE1", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE2 that takes P_SEQ_NAME and P_VAL. Otherwise
    ''' this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE2(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        ' Only the reference is tested here, so any String object, whatever its text, takes the
        ' value branch.
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            ' An Integer argument widens to Decimal implicitly. RESET_SEQUENCE2(name, 42) arrives
            ' with HasValue True and sends Decimal 42.
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' ExecuteFunction opens the context's connection if it is closed and closes it again
        ' afterwards. A connection the caller opened explicitly is left open.
        Return ExecuteFunction("RESET_SEQUENCE2", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE3 that takes P_SEQ_NAME and P_VAL. Otherwise
    ''' this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE3(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        ' A Nothing name does not stop the call; the procedure still runs, with a null name.
        ' Whether that is accepted is decided in the database, not here.
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            ' A fractional value is not rounded here. 7.25 is sent as 7.25, and any rounding or
            ' rejection happens in the database.
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' The procedure runs as soon as this line executes, even while the context holds unsaved
        ' Added or Modified entities. Call SaveChanges first if those rows must be in the database
        ' before RESET_SEQUENCE3 runs.
        Return ExecuteFunction("RESET_SEQUENCE3", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE4 that takes P_SEQ_NAME and P_VAL. Otherwise
    ''' this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE4(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        ' The name is bound as a parameter value rather than joined into SQL text, so this method
        ' does not escape quotes or other characters in it.
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            ' A negative argument passes through unchanged: -1 becomes Decimal -1 on the
            ' parameter. Any range rule belongs to the procedure.
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' No Try block surrounds the call, so a database error raised while the procedure runs
        ' propagates out of RESET_SEQUENCE4 to its caller.
        Return ExecuteFunction("RESET_SEQUENCE4", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE5 that takes P_SEQ_NAME and P_VAL. Otherwise
    ''' this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE5(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        ' Left unassigned at declaration. The If/Else below gives it a value on both paths, which
        ' lets it be passed to ExecuteFunction without a null check.
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            ' A Long argument also widens. 9000000000 is too large for an Integer but fits in
            ' Decimal, and it is sent unchanged.
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' The Integer from ExecuteFunction is handed back without inspection, and this method does
        ' not compare it with any expected value.
        Return ExecuteFunction("RESET_SEQUENCE5", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE6 that takes P_SEQ_NAME and P_VAL. Otherwise
    ''' this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE6(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        ' Here the String type is taken from the value. The Else branch names the same type
        ' explicitly, so the import sees one parameter type on both paths.
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            ' Example: RESET_SEQUENCE6(name, Nothing) reaches this line and sends a Decimal-typed
            ' null, not 0.
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' New ObjectParameter objects are built on each call, so nothing from one call to
        ' RESET_SEQUENCE6 carries into the next.
        Return ExecuteFunction("RESET_SEQUENCE6", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE7 that takes P_SEQ_NAME and P_VAL. Otherwise
    ''' this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE7(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            ' Example: a name of 10 characters produces a String parameter holding those 10
            ' characters. No quoting is added, because the value travels as a parameter, not as
            ' SQL text.
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            ' Under Option Strict On, a Double argument needs CDec at the call site. A Double
            ' beyond the Decimal range throws OverflowException there, before this line is
            ' reached.
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' Calling this on a disposed context throws ObjectDisposedException before any parameter
        ' reaches the database.
        Return ExecuteFunction("RESET_SEQUENCE7", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE8 that takes P_SEQ_NAME and P_VAL. Otherwise
    ''' this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE8(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        ' With both arguments Nothing, this If and the one below each take their Else branch, and
        ' the procedure receives two nulls.
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        ' Built independently of the name parameter, so any mix of value and null across the two
        ' arguments reaches ExecuteFunction.
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' Entities already loaded keep their values after this runs. Refresh with
        ' RefreshMode.StoreWins, or a query with MergeOption.OverwriteChanges, rereads them.
        Return ExecuteFunction("RESET_SEQUENCE8", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE9 that takes P_SEQ_NAME and P_VAL. Otherwise
    ''' this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE9(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            ' A name variable that was never assigned is Nothing and so skips this line. The call
            ' still runs, with a null name.
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            ' Example: 0.001 is sent as 0.001. The Decimal keeps its digits, and this method
            ' applies no scale or precision limit.
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' Each call runs the procedure once. Calling RESET_SEQUENCE9 twice in a row runs it twice,
        ' and no result is cached.
        Return ExecuteFunction("RESET_SEQUENCE9", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE10 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE10(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        ' Example: p_SEQ_NAME Nothing with p_VAL 3 gives a typed null for the name and Decimal 3
        ' for the value, one of the four possible combinations.
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' The call runs on this context's connection, so it cannot overlap with a SaveChanges or a
        ' query on the same instance.
        Return ExecuteFunction("RESET_SEQUENCE10", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE11 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE11(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        ' The Visual Basic argument name has no effect at run time. The literal P_SEQ_NAME on the
        ' next line is what must keep matching the import.
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            ' Example: Decimal.MaxValue passes through this branch unchanged. Whether the database
            ' can hold it is settled only when the procedure runs.
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' Changes the procedure makes are not part of any pending SaveChanges. The two are
        ' separate round trips to the database.
        Return ExecuteFunction("RESET_SEQUENCE11", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE12 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE12(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        ' No type argument is given here because ObjectParameter takes the type from the Decimal
        ' value itself.
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' The non-generic ExecuteFunction runs an import with no result set, so this call
        ' materialises and tracks no entities.
        Return ExecuteFunction("RESET_SEQUENCE12", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE13 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE13(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        ' A name passed as Nothing is not replaced by a default here. The Else branch keeps it
        ' null all the way to the procedure.
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        ' Example: RESET_SEQUENCE13(name, 100) sets P_VAL to Decimal 100 through this branch.
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' What the procedure does with the two parameters is decided in the database. This method
        ' only builds them and names the import RESET_SEQUENCE13.
        Return ExecuteFunction("RESET_SEQUENCE13", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE14 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE14(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        ' Example: New Nullable(Of Decimal)() has HasValue False and goes to the Else branch,
        ' while p_VAL = 5 comes here.
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' If this context was built on a caller-supplied EntityConnection, the procedure runs on
        ' that same connection.
        Return ExecuteFunction("RESET_SEQUENCE14", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE15 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE15(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            ' Example: a name of 30 characters is passed with all 30. The method does not
            ' truncate, so any length limit is the database's.
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        ' HasValue decides the branch, and the Decimal inside is copied on the next line, so 5.5
        ' goes out as 5.5.
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' An import named RESET_SEQUENCE15 that is missing from the model shows up only when this
        ' line runs, not when the context is constructed.
        Return ExecuteFunction("RESET_SEQUENCE15", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE16 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE16(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        ' Whitespace is not trimmed. A name ending in a space keeps that space when it reaches
        ' P_SEQ_NAME.
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            ' Example: a caller's Decimal? field that was never assigned arrives as Nothing, skips
            ' this line, and reaches the procedure as null.
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' The context's CommandTimeout applies to this call as it does to queries, so a
        ' long-running procedure can end in a timeout exception.
        Return ExecuteFunction("RESET_SEQUENCE16", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE17 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE17(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        ' A DBNull.Value read from a data row cannot arrive here. Converting it to String throws
        ' InvalidCastException at the call site, so such values must be mapped to Nothing by the
        ' caller.
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            ' Example: p_VAL of 2 takes this branch and P_VAL carries Decimal 2. The Else line
            ' below is skipped.
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' The procedure executes here and now. Pending inserts added through the AddTo methods are
        ' not flushed first, because SaveChanges is not called.
        Return ExecuteFunction("RESET_SEQUENCE17", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE18 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE18(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        ' The check is on the argument itself, so a String variable whose value is Nothing behaves
        ' the same as the literal Nothing.
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            ' Example: -250 goes out as Decimal -250. No sign check is made before the call.
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' An exception from the provider or the procedure leaves this method at once. No value is
        ' returned and nothing is retried.
        Return ExecuteFunction("RESET_SEQUENCE18", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE19 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE19(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            ' The name travels as a parameter value, so characters such as quotes or semicolons
            ' are sent as data and are not read as SQL by this call.
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            ' Example: a Short argument such as 12 widens to Decimal 12 and lands here.
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' The count from ExecuteFunction is returned as is. RESET_SEQUENCE19 adds no check that it
        ' is positive or equal to any particular number.
        Return ExecuteFunction("RESET_SEQUENCE19", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE20 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE20(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        ' Has no value until the If below runs, and both branches assign it before it is used.
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            ' Example: RESET_SEQUENCE20(name, 1) sends Decimal 1, while RESET_SEQUENCE20(name,
            ' Nothing) takes the Else branch and sends null.
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' Both ObjectParameter objects are created for this call alone and are not kept after it
        ' returns.
        Return ExecuteFunction("RESET_SEQUENCE20", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE21 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE21(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        ' Example: a Nothing name with p_VAL 10 takes the Else branch here and the value branch
        ' below, so the procedure gets a null name and Decimal 10.
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' A context already disposed throws ObjectDisposedException at this call, and the
        ' parameters built above are discarded.
        Return ExecuteFunction("RESET_SEQUENCE21", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE22 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE22(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            ' The type inferred from the value is Decimal, the same type the Else line gives a
            ' null, so the import matches on both paths.
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' If the procedure changes rows that this context already tracks, the tracked copies keep
        ' their old values until they are reread.
        Return ExecuteFunction("RESET_SEQUENCE22", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE23 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE23(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            ' Example: a name of ABC goes out as the characters A, B and C, in that case and
            ' order.
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            ' Example: 99.99 is bound as Decimal 99.99 without rounding. Precision limits apply
            ' only on the database side.
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' Nothing here prevents repeated calls; each call to RESET_SEQUENCE23 runs the procedure
        ' again.
        Return ExecuteFunction("RESET_SEQUENCE23", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE24 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE24(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            ' The Else branch sends a typed null instead of leaving the parameter out, so the
            ' import receives both P_SEQ_NAME and P_VAL in every call.
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' This runs as its own database command and is unaffected by whether SaveChanges has been
        ' called on this context before or after.
        Return ExecuteFunction("RESET_SEQUENCE24", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE25 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE25(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        ' Example: RESET_SEQUENCE25(name, 500) has HasValue True here and passes Decimal 500 to
        ' ExecuteFunction below.
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' No rows come back to the context from this call. Only the Integer from ExecuteFunction
        ' is returned.
        Return ExecuteFunction("RESET_SEQUENCE25", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE26 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE26(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        ' Example: RESET_SEQUENCE26(Nothing, 8) takes the Else branch for the name and the value
        ' branch for 8.
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' This method builds the parameters and names the import RESET_SEQUENCE26. Its effect on
        ' the database is entirely the procedure's.
        Return ExecuteFunction("RESET_SEQUENCE26", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE27 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE27(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        ' Example: a Decimal of -0.5 goes out as -0.5. This method checks neither sign nor scale.
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' A misspelt literal is caught only when this line executes; constructing the context does
        ' not check it.
        Return ExecuteFunction("RESET_SEQUENCE27", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE28 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE28(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            ' GetType(String) supplies the parameter's type when there is no value to infer it
            ' from.
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' A CommandTimeout set on this context before the call limits how long the procedure may
        ' run before the call fails.
        Return ExecuteFunction("RESET_SEQUENCE28", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE29 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE29(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        ' This test is the only input check on the name in this method; its content, length and
        ' case pass through untouched.
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' If the connection is closed when this line runs, EF opens it for the call and closes it
        ' afterwards, so an open connection is not required.
        Return ExecuteFunction("RESET_SEQUENCE29", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE30 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE30(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        ' Example: 64 passed as an Integer widens to Decimal 64 on the way in and is sent from
        ' this branch.
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' Unsaved changes in the context are not sent before the procedure runs. Call SaveChanges
        ' first if the procedure depends on them.
        Return ExecuteFunction("RESET_SEQUENCE30", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE31 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE31(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        ' Example: with both arguments present, say a name and 15, the call produces a String
        ' parameter and a Decimal 15 parameter, and neither Else branch runs.
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' Database errors are not caught here and propagate out of RESET_SEQUENCE31 to the caller.
        Return ExecuteFunction("RESET_SEQUENCE31", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE32 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE32(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            ' Example: Nothing makes HasValue False and skips this line. The Else branch below
            ' then supplies the Decimal-typed null.
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' The Integer is returned unchanged, and no comparison with an expected count is made.
        Return ExecuteFunction("RESET_SEQUENCE32", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE33 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE33(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        ' Declared empty and filled by one of the two branches below, so its value at the Return
        ' depends only on whether p_SEQ_NAME is Nothing.
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' Parameters are built anew on each call, so no argument from an earlier call to
        ' RESET_SEQUENCE33 can leak into this one.
        Return ExecuteFunction("RESET_SEQUENCE33", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE34 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE34(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            ' Example: 1000000 is bound as Decimal 1000000. The method imposes no upper limit of
            ' its own.
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' On a disposed context, this line throws ObjectDisposedException and the procedure does
        ' not run.
        Return ExecuteFunction("RESET_SEQUENCE34", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE35 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE35(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            ' Example: 3.5 passes through as Decimal 3.5, because this line copies the Decimal
            ' without conversion.
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' Entities this context already holds are not updated by the call, even if the procedure
        ' touches their rows.
        Return ExecuteFunction("RESET_SEQUENCE35", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE36 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE36(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        ' Example: RESET_SEQUENCE36(Nothing, Nothing) takes both Else branches and sends two typed
        ' nulls.
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' One call runs the procedure once. Nothing in this method repeats or batches it.
        Return ExecuteFunction("RESET_SEQUENCE36", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE37 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE37(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            ' Example: a Byte of 7 widens to Decimal 7 and arrives here with HasValue True.
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' This call shares the context's connection, so it must not run while another operation on
        ' the same context is in progress.
        Return ExecuteFunction("RESET_SEQUENCE37", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE38 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE38(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        ' Both branches give the parameter the name P_SEQ_NAME, so the import receives it under
        ' one name whether or not a value was passed.
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' This is a separate database round trip from SaveChanges; the procedure's changes and the
        ' context's pending changes are written independently.
        Return ExecuteFunction("RESET_SEQUENCE38", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE39 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE39(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            ' Example: p_VAL of 20 takes this line. The Else line for P_VAL is skipped, and no
            ' null is sent for it.
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' This call yields only the Integer from ExecuteFunction; no entity set is queried and no
        ' object enters the state manager.
        Return ExecuteFunction("RESET_SEQUENCE39", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE40 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE40(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            ' Example: RESET_SEQUENCE40 given a name and Nothing sends the name as a String and
            ' P_VAL as null.
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' Only the import name RESET_SEQUENCE40 and the two parameters go to the database.
        ' Whatever the procedure does there is outside this method.
        Return ExecuteFunction("RESET_SEQUENCE40", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE41 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE41(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            ' Example: -10 is bound as Decimal -10. Negative values are not rejected before the
            ' procedure sees them.
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' When this context was created over a caller's EntityConnection, the procedure runs on
        ' that connection too.
        Return ExecuteFunction("RESET_SEQUENCE41", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE42 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE42(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        ' Example: a String variable set to Nothing and the literal Nothing both land in the Else
        ' branch below.
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' Whether the model contains an import named RESET_SEQUENCE42 is found out here, at run
        ' time, and a missing one makes this line throw.
        Return ExecuteFunction("RESET_SEQUENCE42", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE43 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE43(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            ' Example: 0 goes out as Decimal 0 from this line. Only a missing value reaches the
            ' Else branch.
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' The context's CommandTimeout governs this call, so a slow procedure fails with a timeout
        ' exception rather than blocking without limit.
        Return ExecuteFunction("RESET_SEQUENCE43", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE44 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE44(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            ' Example: RESET_SEQUENCE44 with a non-Nothing name binds it as a String, and the
            ' mixed case and spaces inside it are kept.
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' The literal RESET_SEQUENCE44 is checked against the model only when this line runs, so a
        ' wrong literal still compiles.
        Return ExecuteFunction("RESET_SEQUENCE44", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE45 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE45(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            ' Example: 250.75 is passed as Decimal 250.75. The procedure decides whether a
            ' fractional value is acceptable.
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' ExecuteFunction opens a closed connection for this call and closes it again afterwards.
        ' An explicitly opened connection stays open.
        Return ExecuteFunction("RESET_SEQUENCE45", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE46 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE46(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        ' Example: RESET_SEQUENCE46(Nothing, 1) sends a null name and Decimal 1, through the Else
        ' branch here and the value branch below.
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' The procedure runs before any pending SaveChanges; entities added but not yet saved are
        ' not in the database when it runs.
        Return ExecuteFunction("RESET_SEQUENCE46", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE47 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE47(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            ' Under Option Strict On, passing a Double such as 2.5 needs CDec(2.5) at the call.
            ' The resulting Decimal 2.5 then arrives here.
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' Failures inside the procedure surface as an exception from this line. No fallback value
        ' is returned.
        Return ExecuteFunction("RESET_SEQUENCE47", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE48 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE48(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            ' Reached only when p_VAL is Nothing. GetType(Decimal) keeps the parameter's type the
            ' same as in the value branch above.
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' Whatever count the provider reports is passed straight back to the caller of
        ' RESET_SEQUENCE48.
        Return ExecuteFunction("RESET_SEQUENCE48", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE49 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE49(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            ' Example: RESET_SEQUENCE49 with a name binds it here. The Else branch below runs only
            ' for Nothing.
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' New parameter objects per call mean two calls with different arguments cannot interfere
        ' through shared parameter state.
        Return ExecuteFunction("RESET_SEQUENCE49", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE50 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE50(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            ' Example: 5 arrives as Decimal 5 from this line. 5.0 carries the same value, and this
            ' method changes neither.
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' A disposed context makes this line throw ObjectDisposedException before the database is
        ' contacted.
        Return ExecuteFunction("RESET_SEQUENCE50", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE51 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE51(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        ' Example: when both arguments are Nothing, the Else branch runs here and below, and the
        ' procedure receives two nulls.
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' Rows changed by the procedure keep their stale values in this context until Refresh or
        ' an OverwriteChanges query rereads them.
        Return ExecuteFunction("RESET_SEQUENCE51", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE52 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE52(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            ' Example: 30 from a caller's Integer widens and is bound as Decimal 30 through this
            ' branch.
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' Each call executes the procedure afresh; results of earlier calls are not reused.
        Return ExecuteFunction("RESET_SEQUENCE52", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE53 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE53(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            ' Example: a name passed with a leading space keeps it here, because the method sends
            ' the text as given.
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' This call uses the same connection as the context's other operations, so do not start it
        ' while a query on this context is still being read.
        Return ExecuteFunction("RESET_SEQUENCE53", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE54 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE54(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            ' Example: -1 goes out as Decimal -1 from this line. No range check is done before the
            ' call.
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' This database command is separate from SaveChanges, and the context's pending changes
        ' are neither sent nor discarded by it.
        Return ExecuteFunction("RESET_SEQUENCE54", p_SEQ_NAMEParameter, p_VALParameter)
    End Function
    ''' <summary>
    ''' Needs a function import named RESET_SEQUENCE55 that takes P_SEQ_NAME and P_VAL.
    ''' Otherwise this behaves as RESET_SEQUENCE.
    ''' </summary>
    Public Function RESET_SEQUENCE55(ByVal p_SEQ_NAME As String, ByVal p_VAL As Nullable(Of Decimal)) As Integer
        Dim p_SEQ_NAMEParameter As ObjectParameter
        ' Example: RESET_SEQUENCE55(Nothing, 12) takes the Else branch for the name and the value
        ' branch for 12.
        If p_SEQ_NAME IsNot Nothing Then
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", p_SEQ_NAME)
        Else
            p_SEQ_NAMEParameter = New ObjectParameter("P_SEQ_NAME", GetType(String))
        End If
        Dim p_VALParameter As ObjectParameter
        If p_VAL.HasValue Then
            p_VALParameter = New ObjectParameter("P_VAL", p_VAL)
        Else
            p_VALParameter = New ObjectParameter("P_VAL", GetType(Decimal))
        End If
        ' Like the other variants, this returns the Integer from ExecuteFunction unchanged and
        ' runs the import RESET_SEQUENCE55 the moment this line executes.
        Return ExecuteFunction("RESET_SEQUENCE55", p_SEQ_NAMEParameter, p_VALParameter)
    End Function

End Class
