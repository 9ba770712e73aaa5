' POCO entity classes of the parlamentoEntities model (tables of the same names), with the members the
' program reads and writes. Navigation properties are Overridable so that lazy loading can proxy them.

Imports System.Collections.Generic
Imports System.ComponentModel.DataAnnotations.Schema

Partial Public Class AMORTIZACIONESPRESTAMOS
    ''' <summary>
    ''' The key is a plain Integer, so a newly constructed row reads 0 here until a key is assigned,
    ''' and 0 alone cannot tell an unsaved row from a saved one.
    ''' </summary>
    Public Property IDAMORTIZACIONESPRESTAMOS As Integer
    ''' <summary>
    ''' A non-nullable Boolean, so a new instance starts False rather than unknown.
    ''' </summary>
    Public Property AMORTIZADO As Boolean
    ''' <summary>
    ''' AÑO and MES are separate nullable integers with no range check here: a month of 13 or a
    ''' missing year is kept as given, and code that builds a Date from them must test for Nothing
    ''' first.
    ''' </summary>
    Public Property AÑO As Integer?
    ''' <summary>
    ''' Nullable decimals carry Nothing through VB arithmetic: with SALDORESTANTE = Nothing and
    ''' CANTIDADAMORTIZADA = 50, SALDORESTANTE - CANTIDADAMORTIZADA is Nothing, not -50. Use
    ''' GetValueOrDefault where zero is meant.
    ''' </summary>
    Public Property CANTIDADAMORTIZADA As Decimal?
    ''' <summary>
    ''' IDPRESTAMO and the PRESTAMOS navigation below are two separate members, and nothing in this
    ''' class keeps them in step, so assigning one on an object leaves the other as it was.
    ''' </summary>
    Public Property IDPRESTAMO As Integer?
    Public Property IMPORTEPAGOESPECIE As Decimal?
    Public Property INTERESBANCOESPAÑA As Decimal?
    Public Property MES As Integer?
    Public Overridable Property PRESTAMOS As PRESTAMOS
    Public Property SALDORESTANTE As Decimal?
End Class

Partial Public Class ASCENDIENTES
    ''' <summary>
    ''' Holds only its key; no other column of this table is read or written through this class.
    ''' </summary>
    Public Property IDASCENDIENTES As Integer
End Class

Partial Public Class ASCENDIENTESHISTORICOIRPF
    ''' <summary>
    ''' Rows of this type sit in HISTORICOIRPF.ASCENDIENTESHISTORICOIRPF, but this class has no
    ''' navigation back, so from a row the parent is reached only by querying with IDHISTORICOIRPF.
    ''' </summary>
    Public Property IDASCENDIENTESHISTORICOIRPF As Integer
    ''' <summary>
    ''' Free text: no set of allowed values is enforced here.
    ''' </summary>
    Public Property CONVIVENCIA As String
    Public Property FECHANACIMIENTO As Date?
    ''' <summary>
    ''' A bare id with no navigation, unlike HIJOSHISTORICOIRPF, which has a navigation,
    ''' DICAPACIDAD, beside the same column.
    ''' </summary>
    Public Property IDDISCAPACIDAD As Integer?
    Public Property IDHISTORICOIRPF As Integer?
    Public Property MOVILIDADREDUCIDA As Boolean
End Class

Partial Public Class ASIGNACIONTEMPORALCOBRADA
    Public Property IDASIGNACIONTEMPORALCOBRADA As Integer
    ''' <summary>
    ''' Decimal?, so fractional days such as 2.5 can be stored, and Nothing is distinct from 0.
    ''' </summary>
    Public Property DIASPAGADO As Decimal?
    Public Property IDPERSONA As Integer?
End Class

Partial Public Class ASISTENCIAS
    ''' <summary>
    ''' Each new instance gets its own empty ESTADOSASISTENCIA collection, so
    ''' x.ESTADOSASISTENCIA.Count returns 0 instead of failing on a fresh object.
    ''' </summary>
    Public Property IDASISTENCIA As Integer
    Public Property COMPENSACIONESYDESCUENTOS As Boolean
    ''' <summary>
    ''' ESTADOSASISTENCIA rows carry IDASISTENCIA but no navigation back to this class.
    ''' </summary>
    Public Overridable Property ESTADOSASISTENCIA As Coleccion(Of ESTADOSASISTENCIA) = New Coleccion(Of ESTADOSASISTENCIA)
    Public Property FECHA As Date?
    Public Property FECHAFIN As Date?
    ''' <summary>
    ''' FECHAINICIO is a non-nullable Date: when unset it is Date.MinValue (1 January of year 1),
    ''' while FECHA, FECHAFIN and the two occurrence dates are nullable and read Nothing when unset.
    ''' </summary>
    Public Property FECHAINICIO As Date
    Public Property FECHAOCURRENCIA As Date?
    Public Property FECHAOCURRENCIAFIN As Date?
    ''' <summary>
    ''' The fields ending in _D are Decimal? and stand apart from the TimeSpan? fields
    ''' HORASTRABAJADASMAÑANA and HORASTRABAJADASTARDE. Nothing here converts one form into the
    ''' other, so each form has to be written wherever it is later read.
    ''' </summary>
    Public Property HORAFINMAÑANAEXTRA_D As Decimal?
    Public Property HORAFINMAÑANA_D As Decimal?
    Public Property HORAFINTARDEEXTRA_D As Decimal?
    Public Property HORAFINTARDE_D As Decimal?
    Public Property HORAINCIDENCIA_D As Decimal?
    Public Property HORAINICIOMAÑANAEXTRA_D As Decimal?
    Public Property HORAINICIOMAÑANA_D As Decimal?
    Public Property HORAINICIOTARDEEXTRA_D As Decimal?
    Public Property HORAINICIOTARDE_D As Decimal?
    Public Property HORASCOMPENSACION_D As Decimal?
    ''' <summary>
    ''' HORASDURACION and COMPENSACIONESYDESCUENTOS are non-nullable Booleans and start False on a
    ''' new instance.
    ''' </summary>
    Public Property HORASDURACION As Boolean
    Public Property HORASTRABAJADASMAÑANA As TimeSpan?
    Public Property HORASTRABAJADASMAÑANAEXTRA_D As Decimal?
    ''' <summary>
    ''' A third form of the morning hours, as text, and like the others it is not derived from
    ''' anything in this class.
    ''' </summary>
    Public Property HORASTRABAJADASMAÑANASTRING As String
    Public Property HORASTRABAJADASMAÑANA_D As Decimal?
    Public Property HORASTRABAJADASTARDE As TimeSpan?
    Public Property HORASTRABAJADASTARDEEXTRAS_D As Decimal?
    Public Property HORASTRABAJADASTARDE_D As Decimal?
    ''' <summary>
    ''' Pairs with the INCIDENCIASCONTROLHORARIO navigation, whose own key is named IDINCIDENCIA.
    ''' The names differ, and nothing here ties the id to the navigation.
    ''' </summary>
    Public Property IDINCIDENCIACONTROLHORARIO As Integer?
    Public Property IDPERSONA As Integer?
    Public Overridable Property INCIDENCIASCONTROLHORARIO As INCIDENCIASCONTROLHORARIO
    ''' <summary>
    ''' Stored, not computed from FECHAINICIO and FECHAFIN, so it can disagree with them.
    ''' </summary>
    Public Property NUMERODEDIAS As Integer?
    Public Overridable Property PERSONAS As PERSONAS
End Class

Partial Public Class ASISTENCIASSESIONES
    ''' <summary>
    ''' IDPERSONA and IDSESION are both nullable, so a row may name only one side. PERSONAS and
    ''' SESIONES each also expose a Coleccion of this type.
    ''' </summary>
    Public Property IDASISTENCIASSESION As Integer
    Public Property IDPERSONA As Integer?
    Public Property IDSESION As Integer?
    ''' <summary>
    ''' A bare id with no navigation in this class.
    ''' </summary>
    Public Property IDTIPOSESION As Integer?
    Public Overridable Property PERSONAS As PERSONAS
    Public Overridable Property SESIONES As SESIONES
End Class

Partial Public Class AUTORIZACIONESGRUPOS
    ''' <summary>
    ''' The five PERMITIR flags and OTROSPERMISOS are independent non-nullable Booleans, so a new
    ''' row has all of them False until each is set.
    ''' </summary>
    Public Property IDAUTORIZACIONESGRUPOS As Integer
    ''' <summary>
    ''' GRUPOSUSUARIOS has a key property of the same name, but there is no navigation here, so the
    ''' group is found only by query.
    ''' </summary>
    Public Property IDGRUPO As Integer?
    ''' <summary>
    ''' IDPERMISO and the PERMISOS navigation are separate members that nothing here synchronises.
    ''' </summary>
    Public Property IDPERMISO As Integer?
    Public Property OTROSPERMISOS As Boolean
    Public Overridable Property PERMISOS As PERMISOS
    Public Property PERMITIRCONSULTAS As Boolean
    Public Property PERMITIRELIMINACIONES As Boolean
    Public Property PERMITIRIMPRESIONES As Boolean
    Public Property PERMITIRMODIFICACIONES As Boolean
    Public Property PERMITIRNUEVOS As Boolean
End Class

Partial Public Class AUTORIZACIONESUSUARIOS
    ''' <summary>
    ''' Same shape as AUTORIZACIONESGRUPOS, keyed by IDUSUARIO instead of IDGRUPO. Nothing in either
    ''' class merges a user's rows with those of the user's group.
    ''' </summary>
    Public Property IDAUTORIZACIONESUSUARIOS As Integer
    Public Property IDPERMISO As Integer?
    Public Property IDUSUARIO As Integer?
    Public Property OTROSPERMISOS As Boolean
    Public Overridable Property PERMISOS As PERMISOS
    Public Property PERMITIRCONSULTAS As Boolean
    Public Property PERMITIRELIMINACIONES As Boolean
    Public Property PERMITIRIMPRESIONES As Boolean
    Public Property PERMITIRMODIFICACIONES As Boolean
    Public Property PERMITIRNUEVOS As Boolean
End Class

Partial Public Class BANCOS
    Public Property IDBANCOS As Integer
    ''' <summary>
    ''' BIC and CODIGO are plain strings with no format or length check here.
    ''' </summary>
    Public Property BIC As String
    Public Property CODIGO As String
    Public Property NOMBRE As String
    ''' <summary>
    ''' A Boolean flag beside the row. Nothing in this class excludes obsolete banks, so each query
    ''' that must skip them has to test it.
    ''' </summary>
    Public Property OBSOLETO As Boolean
End Class

Partial Public Class BLOQUEOS
    ''' <summary>
    ''' Holds only its key.
    ''' </summary>
    Public Property IDBLOQUEOS As Integer
End Class

Partial Public Class CARGOSPARLAMENTARIOS
    Public Property IDCARGOPARLAMENTARIO As Integer
    ''' <summary>
    ''' When FECHABAJA is Nothing, a comparison such as x.FECHABAJA &lt; Today gives Nothing; If
    ''' treats that as False, and a Where in LINQ to Entities drops the row, so unset dates have to
    ''' be handled explicitly.
    ''' </summary>
    Public Property FECHABAJA As Date?
End Class

Partial Public Class CENTROCOSTES
    Public Property IDCENTROCOSTES As Integer
    ''' <summary>
    ''' IMPUTACION is free text; CENTROCOSTES is reached from REDUCCIONDEJORNADA,
    ''' TRABAJADORTIEMPOPARCIAL and PUESTOSTRABAJO through navigations.
    ''' </summary>
    Public Property IMPUTACION As String
End Class

Partial Public Class CODIGOSPOSTALES
    Public Property IDCODIGOSPOSTALES As Integer
    ''' <summary>
    ''' Codes are strings, so a value such as "01234" keeps its leading zero, which an Integer would
    ''' drop.
    ''' </summary>
    Public Property CODIGOMUNICIPIO As String
    Public Property CODIGOPOSTAL As String
    Public Property DESCRIPCIONADICIONAL As String
    Public Property IDMUNICIPIOS As Integer?
    ''' <summary>
    ''' CODIGOMUNICIPIO here and on MUNICIPIOS are separate copies; reading this row does not
    ''' refresh one from the other.
    ''' </summary>
    Public Overridable Property MUNICIPIOS As MUNICIPIOS
End Class

Partial Public Class COMARCAS
    ''' <summary>
    ''' Holds only its key.
    ''' </summary>
    Public Property IDCOMARCAS As Integer
End Class

Partial Public Class CONCEPTOSGENERALES
    ''' <summary>
    ''' The key is IDCONCEPTOSGENERALES, while IDCONCEPTOGENERAL further down is a separate nullable
    ''' column. The names differ by one letter, so check which one a query compares.
    ''' </summary>
    Public Property IDCONCEPTOSGENERALES As Integer
    ''' <summary>
    ''' One budget string per kind of staff is kept side by side; nothing here chooses among them.
    ''' </summary>
    Public Property APLICACIONPRESUPUESTARIAALTOSCARGOS As String
    Public Property APLICACIONPRESUPUESTARIAEVENTUAL As String
    Public Property APLICACIONPRESUPUESTARIAFUNCIONARIOA1 As String
    Public Property APLICACIONPRESUPUESTARIALABORAL As String
    Public Property CODIGOCONCEPTO As String
    Public Property CONCEPTOAPLICACIONPRESUPUESTARIA As String
    ''' <summary>
    ''' These flags are Boolean here, while CONCEPTOSPUESTOSDETRABAJO and
    ''' CONCEPTOSTIPOSPUESTOSTRABAJO hold COTIZAIRPF and COTIZASEGURIDADSOCIAL as String, and
    ''' DEDUCCIONES and RETRIBUCIONES as Decimal?, so copying between these types needs an explicit
    ''' conversion.
    ''' </summary>
    Public Property COTIZAIRPF As Boolean
    Public Property COTIZASEGURIDADSOCIAL As Boolean
    Public Property DEDUCCIONES As Boolean
    Public Property DESCRIPCION As String
    Public Property EXTRA As Boolean
    Public Property IDCONCEPTOGENERAL As Integer?
    Public Property NOMBRE As String
    ''' <summary>
    ''' Nullable. An in-memory OrderBy on it puts rows with Nothing before every numbered row.
    ''' </summary>
    Public Property ORDEN As Integer?
    Public Property PERTENECELIQUIDACIONES As Boolean
    Public Property PERTENECENOMINA As Boolean
    Public Property RETRIBUCIONES As Boolean
    Public Property TIPO As String
End Class

Partial Public Class CONCEPTOSPUESTOSDETRABAJO
    ''' <summary>
    ''' Rows of this type sit in PUESTOSTRABAJO.CONCEPTOSPUESTOSDETRABAJO, linked by
    ''' IDPUESTOSTRABAJO, but this class has no navigation back to the job.
    ''' </summary>
    Public Property IDCONCEPTOSPUESTOSDETRABAJO As Integer
    Public Property APLICACIONPRESUPUESTARIA As String
    Public Property CONCEPTOAPLICACIONPRESUPUESTARIA As String
    ''' <summary>
    ''' CONCEPTOAPLPRES and CONCEPTOAPLICACIONPRESUPUESTARIA are two separate columns, and nothing
    ''' copies one into the other.
    ''' </summary>
    Public Property CONCEPTOAPLPRES As String
    Public Property COTIZAIRPF As String
    Public Property COTIZASEGURIDADSOCIAL As String
    Public Property DEDUCCIONES As Decimal?
    Public Property DESCRIPCION As String
    Public Property EXTRA As Boolean
    Public Property IDCONCEPTOGENERAL As Integer?
    Public Property IDPUESTOSTRABAJO As Integer?
    ''' <summary>
    ''' IMPORTE, RETRIBUCIONES and DEDUCCIONES are all Decimal?. IMPORTE = 100 plus DEDUCCIONES =
    ''' Nothing gives Nothing, while Enumerable.Sum over Decimal? values skips Nothing, so 100 and
    ''' Nothing sum to 100.
    ''' </summary>
    Public Property IMPORTE As Decimal?
    Public Property NOMBRE As String
    Public Property RETRIBUCIONES As Decimal?
End Class

Partial Public Class CONCEPTOSTIPOSPUESTOSTRABAJO
    ''' <summary>
    ''' Has the same columns as CONCEPTOSPUESTOSDETRABAJO, plus a CONCEPTOSGENERALES navigation and
    ''' two id columns, IDCONCEPTOGENERAL and IDCONCEPTOSGENERALES. Neither id is derived from the
    ''' navigation here.
    ''' </summary>
    Public Property IDCONCEPTOSTIPOSPUESTOSTRABAJO As Integer
    Public Property APLICACIONPRESUPUESTARIA As String
    Public Property CONCEPTOAPLICACIONPRESUPUESTARIA As String
    Public Property CONCEPTOAPLPRES As String
    Public Overridable Property CONCEPTOSGENERALES As CONCEPTOSGENERALES
    Public Property COTIZAIRPF As String
    Public Property COTIZASEGURIDADSOCIAL As String
    Public Property DEDUCCIONES As Decimal?
    Public Property DESCRIPCION As String
    Public Property EXTRA As Boolean
    Public Property IDCONCEPTOGENERAL As Integer?
    Public Property IDCONCEPTOSGENERALES As Integer?
    ''' <summary>
    ''' TIPOSPUESTOSTRABAJO, whose key is IDTIPOPUESTO, holds a Coleccion of this type; there is no
    ''' navigation back from here.
    ''' </summary>
    Public Property IDTIPOPUESTOSTRABAJO As Integer?
    Public Property IMPORTE As Decimal?
    Public Property NOMBRE As String
    Public Property RETRIBUCIONES As Decimal?
End Class

Partial Public Class CONEXIONES
    ''' <summary>
    ''' Holds only its key.
    ''' </summary>
    Public Property IDCONEXIONES As Integer
End Class

Partial Public Class CONEXIONESBD
    ''' <summary>
    ''' Holds only its key.
    ''' </summary>
    Public Property IDCONEXIONESBD As Integer
End Class

Partial Public Class CONTRATOS
    Public Property IDCONTRATO As Integer
    ''' <summary>
    ''' Near-duplicate pairs such as CONTCOMUNPORCENTEMPR and CONTINGENCIASCOMUNESPORCENTAJEEMPRESA,
    ''' or FORMACIONPROFPORCENTEMPR and FORMACIONPROFESIONALPORCENTAJEEMPRESA, are separate
    ''' properties: setting one leaves the other unchanged.
    ''' </summary>
    Public Property CONTCOMUNPORCENTEMPR As Decimal?
    ''' <summary>
    ''' The percentage and amount fields are Decimal?, and this class fixes no scale for a
    ''' percentage, so the stored rows have to be read before computing with them.
    ''' </summary>
    Public Property CONTIGENCIASCOMUNESIMPORTEEMPRESA As Decimal?
    Public Property CONTINGENCIASCOMUNESPORCENTAJEEMPRESA As Decimal?
    Public Property CONTINGENCIASCOMUNESPORCENTAJETRABAJADOR As Decimal?
    Public Property DESCRIPCION As String
    Public Property DESEMPLEOPORCENTAJEEMPRESA As Decimal?
    Public Property FOGASAPORCENTAJEEMPRESA As Decimal?
    Public Property FORMACIONPROFESIONALPORCENTAJEEMPRESA As Decimal?
    Public Property FORMACIONPROFPORCENTEMPR As Decimal?
End Class

Partial Public Class CORREOS
    ''' <summary>
    ''' IDCUENTA has the same name as the CUENTASCORREO key, but there is no navigation. REMITENTE
    ''' also exists on CUENTASCORREO and is not filled from it here.
    ''' </summary>
    Public Property IDCORREOS As Integer
    Public Property ASUNTO As String
    Public Property CODIGOAPLICACION As String
    Public Property CUERPO As String
    Public Property DESTINATARIO As String
    Public Property DIRECCIONRESPUESTA As String
    ''' <summary>
    ''' Nullable and not stamped by the class, so a row built in code has no creation date unless
    ''' one is assigned.
    ''' </summary>
    Public Property FECHACREACION As Date?
    Public Property IDAPLICACION As Integer?
    Public Property IDCUENTA As Integer?
    ''' <summary>
    ''' IDFICHEROADJUNTO and RUTAFICHEROADJUNTO are two independent ways of naming an attachment; a
    ''' row may set both, one or neither.
    ''' </summary>
    Public Property IDFICHEROADJUNTO As Integer?
    Public Property IDPERSONA As Integer?
    Public Property REMITENTE As String
    Public Property RUTAFICHEROADJUNTO As String
End Class

Partial Public Class CUENTASCORREO
    Public Property IDCUENTA As Integer
    ''' <summary>
    ''' CODIGO and REMITENTE are plain strings, with no uniqueness or format check here.
    ''' </summary>
    Public Property CODIGO As String
    Public Property REMITENTE As String
End Class

Partial Public Class CUENTASCOTIZACIONPATRONAL
    Public Property IDCUENTACOTIZACIONPATRONAL As Integer
    ''' <summary>
    ''' ALTOCARGO is a Boolean, but AUTORIZADO is a String, so it cannot be tested with If directly.
    ''' </summary>
    Public Property ALTOCARGO As Boolean
    Public Property AUTORIZADO As String
    Public Property CODIGO As String
    ''' <summary>
    ''' A string of any length; no single-character limit is enforced here.
    ''' </summary>
    Public Property LETRAIDENTIFICACIONFICHERO As String
    Public Property NOMBRE As String
    Public Property REGIMEN As String
End Class

Partial Public Class CURSOS
    ''' <summary>
    ''' The navigation SALASTABLE is of type SALAS, and its key IDSALA matches the IDSALA column
    ''' here by name only; nothing in this class links the two.
    ''' </summary>
    Public Property IDCURSO As Integer
    Public Property DENOMINACION As String
    Public Property IDSALA As Integer?
    ''' <summary>
    ''' MODIMP is a nullable Integer with no range check here.
    ''' </summary>
    Public Property MODIMP As Integer?
    Public Overridable Property SALASTABLE As SALAS
End Class

Partial Public Class DECLARACIONESDEVENGOS
    ''' <summary>
    ''' AÑO, MES and AÑOMES are three stored values. AÑOMES is not built from the other two here, so
    ''' they can disagree.
    ''' </summary>
    Public Property IDDECLARACION As Integer
    Public Property AÑO As Integer?
    Public Property AÑOMES As String
    ''' <summary>
    ''' DEVENGOS rows carry IDDECLARACION, so each charge can also be found by querying that column.
    ''' </summary>
    Public Overridable Property DEVENGOS As Coleccion(Of DEVENGOS) = New Coleccion(Of DEVENGOS)
    Public Property FECHADECLARACION As Date?
    Public Property MES As Integer?
End Class

Partial Public Class DEDUCCIONESRETENCIONESJUDICI
    ''' <summary>
    ''' IDNOMINA is a bare id, while IDRETENCIONJUDICIAL has the RETENCIONJUDICIAL navigation beside
    ''' it.
    ''' </summary>
    Public Property IDDEDUCCIONESRETENCIONESJUDICI As Integer
    Public Property CANTIDADDEDUCIDA As Decimal?
    Public Property IDNOMINA As Integer?
    Public Property IDRETENCIONJUDICIAL As Integer?
    Public Overridable Property RETENCIONJUDICIAL As RETENCIONJUDICIAL
End Class

Partial Public Class DESGLOSETRIYCOMPLANTIGUEDAD
    ''' <summary>
    ''' Holds only its key.
    ''' </summary>
    Public Property IDDESGLOSETRIYCOMPLANTIGUEDAD As Integer
End Class

Partial Public Class DEVENGOS
    Public Property IDDEVENGO As Integer
    ''' <summary>
    ''' CLAVE and SUBCLAVE are two navigations to the same ENUMERACIONES type, with ids IDCLAVE and
    ''' IDSUBCLAVE, so they can be told apart only by column, not by type.
    ''' </summary>
    Public Overridable Property CLAVE As ENUMERACIONES
    Public Property CONCEPTO As String
    ''' <summary>
    ''' EJERCICIO and MES are stored on their own and not taken from FECHA, which is a non-nullable
    ''' Date that reads Date.MinValue when unset.
    ''' </summary>
    Public Property EJERCICIO As Integer?
    Public Property FECHA As Date
    Public Property FECHAFISCALIZACION As Date?
    Public Property IDCLAVE As Integer?
    Public Property IDDECLARACION As Integer?
    Public Property IDNOMINA As Integer?
    Public Property IDPERCEPTOR As Integer?
    Public Property IDSUBCLAVE As Integer?
    Public Property INGRESOSACUENTAEFECTUADOS As Decimal?
    Public Property MES As Integer?
    Public Property ORIGENDATO As String
    ''' <summary>
    ''' PERCEPCIONESINTEGRAS, RETENCIONES, INGRESOSACUENTAEFECTUADOS and VALORACION are Decimal?.
    ''' Summing them row by row with + gives Nothing as soon as one is Nothing, while Enumerable.Sum
    ''' skips such values: Sum of 10, Nothing and 5 is 15.
    ''' </summary>
    Public Property PERCEPCIONESINTEGRAS As Decimal?
    ''' <summary>
    ''' PERCEPTORES.DEVENGOS holds rows of this type, so a charge can be reached from either the
    ''' recipient or the declaration.
    ''' </summary>
    Public Overridable Property PERCEPTORES As PERCEPTORES
    Public Property RETENCIONES As Decimal?
    Public Overridable Property SUBCLAVE As ENUMERACIONES
    Public Property VALORACION As Decimal?
End Class

Partial Public Class DIASCOMPENSACION
    Public Property IDDIASCOMPENSACION As Integer
    ''' <summary>
    ''' HORASMES.DIASCOMPENSACION holds rows of this type, linked by IDHORAMES.
    ''' </summary>
    Public Overridable Property HORASMES As HORASMES
    Public Property HORASPARASALDOARECUPERAR_D As Decimal?
    Public Property IDHORAMES As Integer?
    ''' <summary>
    ''' NUMEROHORAS_D is Integer? despite the _D suffix it shares with the Decimal? field above.
    ''' Converting a Decimal with CInt rounds halves to even, so 2.5 becomes 2 and 3.5 becomes 4.
    ''' </summary>
    Public Property NUMEROHORAS_D As Integer?
End Class

Partial Public Class DIFERENCIAPAGODELEGADO
    Public Property IDDIFERENCIAPAGODELEGADO As Integer
    ''' <summary>
    ''' Both dates are nullable, and nothing here checks that FECHAINICIO comes before FECHAFIN.
    ''' </summary>
    Public Property BASEDIARIASEGURIDADSOCIAL As Decimal?
    Public Property BASEPAGODIRECTO As Decimal?
    Public Property FECHAFIN As Date?
    Public Property FECHAINICIO As Date?
    Public Property IDPERSONA As Integer?
End Class

Partial Public Class DIFERENCIATRIENIOS
    ''' <summary>
    ''' IDTIPO and TIPO are an id and a string held side by side, and neither is derived from the
    ''' other.
    ''' </summary>
    Public Property IDDIFERENCIATRIENIOS As Integer
    Public Property AÑO As Integer?
    Public Property DESCRIPCION As String
    Public Property FECHAALTA As Date?
    Public Property FECHABAJA As Date?
    ''' <summary>
    ''' Pairs with the NOMINAS navigation, whose own key is named IDNOMINAS.
    ''' </summary>
    Public Property IDNOMINA As Integer?
    Public Property IDPERSONA As Integer?
    Public Property IDTIPO As Integer?
    Public Overridable Property NOMINAS As NOMINAS
    ''' <summary>
    ''' NUMEROTRIENIOS is Integer?, and PAGAEXTRA a non-nullable Boolean that starts False.
    ''' </summary>
    Public Property NUMEROTRIENIOS As Integer?
    Public Property PAGAEXTRA As Boolean
    Public Property TIPO As String
End Class

Partial Public Class DIPUTADOS
    ''' <summary>
    ''' Holds only its key.
    ''' </summary>
    Public Property IDDIPUTADOS As Integer
End Class

Partial Public Class ENFERMEDADES
    Public Property IDENFERMEDADES As Integer
    ''' <summary>
    ''' BASE is Decimal?, and the CONTINUIDAD and MOTIVOEXCLUSION flags are non-nullable Booleans.
    ''' </summary>
    Public Property BASE As Decimal?
    Public Property CONTINUIDAD As Boolean
    Public Property FECHAFIN As Date?
    Public Property FECHAINICIO As Date?
    Public Property IDPERSONA As Integer?
    Public Property MOTIVOEXCLUSION As Boolean
    ''' <summary>
    ''' This id is Decimal? where most ids are Integer?. Comparing it with an Integer works because
    ''' the Integer widens, but assigning it to an Integer needs an explicit conversion.
    ''' </summary>
    Public Property TIPOENFERMEDADESID As Decimal?
End Class

Partial Public Class ENLACES
    Public Property IDENLACES As Integer
    ''' <summary>
    ''' IDSECCION is a bare id, and URL is kept as a plain string with no validation here.
    ''' </summary>
    Public Property IDSECCION As Integer?
    Public Property DESCRIPCION As String
    Public Property URL As String
End Class

Partial Public Class ENUMERACIONES
    ''' <summary>
    ''' Many navigations of other types point at this table, such as NOMINAS.ENUMERACIONES1,
    ''' PERSONAS.SEXO and DEVENGOS.CLAVE, so one row can be shared by unrelated owners.
    ''' </summary>
    Public Property IDENUMERACION As Integer
    ''' <summary>
    ''' ACTIVO and OCULTO are independent flags, and nothing here makes an inactive row hidden or
    ''' the reverse.
    ''' </summary>
    Public Property ACTIVO As Boolean
    ''' <summary>
    ''' In memory, String equality is case-sensitive, so "ABC" does not match "abc", while a LINQ to
    ''' Entities comparison follows the database collation. A lookup by CODIGO can therefore behave
    ''' differently before and after loading.
    ''' </summary>
    Public Property CODIGO As String
    Public Property DESCRIPCION As String
    ''' <summary>
    ''' GRUPOSENUMERACIONES.ENUMERACIONES holds rows of this type, linked by IDGRUPOENUMERACION.
    ''' </summary>
    Public Overridable Property GRUPOSENUMERACIONES As GRUPOSENUMERACIONES
    Public Property IDGRUPOENUMERACION As Integer?
    Public Property OCULTO As Boolean
    Public Property ORDEN As Integer?
    ''' <summary>
    ''' The VALORALFABETICO, VALORNUMERICO and VALORFECHA slots are generic columns, and nothing in
    ''' this class gives any of them a fixed meaning.
    ''' </summary>
    Public Property VALORALFABETICO1 As String
    Public Property VALORALFABETICO2 As String
    Public Property VALORALFABETICO3 As String
    Public Property VALORALFABETICO4 As String
    Public Property VALORALFABETICOLARGO As String
    Public Property VALORFECHA1 As Date?
    Public Property VALORFECHA2 As Date?
    Public Property VALORNUMERICO1 As Decimal?
    Public Property VALORNUMERICO2 As Decimal?
    Public Property VALORNUMERICO3 As Decimal?
    Public Property VALORNUMERICO4 As Decimal?
End Class

Partial Public Class ESTADOSASISTENCIA
    ''' <summary>
    ''' IDASISTENCIA is a bare id; rows are reached from ASISTENCIAS.ESTADOSASISTENCIA. IDESTADO and
    ''' IDTIPOESTADOASISTENCIA are separate ids.
    ''' </summary>
    Public Property IDESTADOASISTENCIA As Integer
    Public Property FECHAACCIDENTE As Date?
    Public Property FECHAFINAL As Date?
    ''' <summary>
    ''' The Date? fields carry a time part as well: a value at 10:30 is not equal to that day's
    ''' Date.Today, so compare .Value.Date when only the day matters.
    ''' </summary>
    Public Property FECHAHORA As Date?
    Public Property FECHAINICIAL As Date?
    Public Property FECHAREINCORPORACION As Date?
    Public Property FECHAREINCORPORACIONACCIDENTADO As Date?
    Public Property FECHAREINCORPORACIONENFER As Date?
    Public Property IDASISTENCIA As Integer?
    Public Property IDESTADO As Integer?
    Public Property IDTIPOESTADOASISTENCIA As Integer?
    Public Property OBSERVACIONES As String
    ''' <summary>
    ''' USUARIO and OBSERVACIONES are plain strings.
    ''' </summary>
    Public Property USUARIO As String
End Class

Partial Public Class EXCEPCIONESHORARIOS
    ''' <summary>
    ''' ControlHorario.CargaHorario takes the row with the lowest IDEXCEPCIONHORARIO among those
    ''' with a given IDHORARIO, so adding a row with a lower key to a schedule changes the times it
    ''' returns.
    ''' </summary>
    Public Property IDEXCEPCIONHORARIO As Integer
    Public Property DESCRIPCION As String
    ''' <summary>
    ''' The HABITUAL, OBLIGADO and POSIBLE start and end times are TimeSpan?, and nothing here
    ''' checks that a start comes before its end.
    ''' </summary>
    Public Property HABITUALFINMAÑANA As TimeSpan?
    Public Property HABITUALFINTARDE As TimeSpan?
    Public Property HABITUALINICIOMAÑANA As TimeSpan?
    Public Property HABITUALINICIOTARDE As TimeSpan?
    ''' <summary>
    ''' A TimeSpan cannot be multiplied by a Decimal directly; going through TotalHours, 1:30
    ''' becomes 1.5, and times a factor of 2 gives 3.
    ''' </summary>
    Public Property HORASTRABAJOMAÑANA As TimeSpan?
    Public Property HORASTRABAJOTARDE As TimeSpan?
    ''' <summary>
    ''' HORARIOS.EXCEPCIONESHORARIOS holds rows of this type, while CargaHorario queries the table
    ''' by this column.
    ''' </summary>
    Public Property IDHORARIO As Integer?
    Public Property OBLIGADOFINMAÑANA As TimeSpan?
    Public Property OBLIGADOFINTARDE As TimeSpan?
    Public Property OBLIGADOINICIOMAÑANA As TimeSpan?
    Public Property OBLIGADOINICIOTARDE As TimeSpan?
    Public Property POSIBLEFINMAÑANA As TimeSpan?
    Public Property POSIBLEFINTARDE As TimeSpan?
    Public Property POSIBLEINICIOMAÑANA As TimeSpan?
    Public Property POSIBLEINICIOTARDE As TimeSpan?
    ''' <summary>
    ''' The TRAMO1 and TRAMO2 bands are independent, and nothing here checks that they do not
    ''' overlap or that each factor is set when its band is.
    ''' </summary>
    Public Property TRAMO1FACTOR As Decimal?
    Public Property TRAMO1FIN As TimeSpan?
    Public Property TRAMO1INICIO As TimeSpan?
    Public Property TRAMO2FACTOR As Decimal?
    Public Property TRAMO2FIN As TimeSpan?
    Public Property TRAMO2INICIO As TimeSpan?
End Class

Partial Public Class EXCEPCIONESINCIDENCIAS
    Public Property IDEXCEPCIONINCIDENCIA As Integer
    ''' <summary>
    ''' PERSONAS.EXCEPCIONESINCIDENCIAS holds rows of this type, linked by IDPERSONA.
    ''' </summary>
    Public Property IDPERSONA As Integer?
End Class

Partial Public Class EXCEPCIONESPERMISOS
    Public Property IDEXCEPCIONPERMISO As Integer
    ''' <summary>
    ''' IDDEPARTAMENTO and IDPERSONA are both nullable, so a row may carry either one, both or
    ''' neither.
    ''' </summary>
    Public Property IDDEPARTAMENTO As Integer?
    Public Property IDPERSONA As Integer?
End Class

Partial Public Class EXPEDIENTESPERSONAS
    ''' <summary>
    ''' Holds only its key.
    ''' </summary>
    Public Property IDEXPEDIENTESPERSONAS As Integer
End Class

Partial Public Class FICHEROS
    Public Property IDFICHERO As Integer
    Public Property DESCRIPCION As String
    ''' <summary>
    ''' The whole file content sits in this array, so loading the entity brings every byte into
    ''' memory; a query that selects only DESCRIPCION or NOMBREFICHERO avoids that.
    ''' </summary>
    Public Property FICHERO As Byte()
    ''' <summary>
    ''' IDTIPO is a bare id, and NOMBREFICHERO is a plain string, not checked against the content.
    ''' </summary>
    Public Property IDTIPO As Integer?
    Public Property NOMBREFICHERO As String
    Public Property OBSERVACIONES As String
End Class

Partial Public Class FICHEROSCONFIGURACION
    Public Property IDFICHEROCONFIGURACION As Integer
    ''' <summary>
    ''' IDUSUARIO and APLICACION are stored side by side, and no uniqueness of the pair is enforced
    ''' here.
    ''' </summary>
    Public Property IDUSUARIO As Integer?
    Public Property APLICACION As String
    ''' <summary>
    ''' DISEÑO is an opaque byte array that is loaded whole with the row.
    ''' </summary>
    Public Property DISEÑO As Byte()
End Class

Partial Public Class FIESTAS
    Public Property IDFIESTAS As Integer
    Public Property DESCRIPCION As String
    ''' <summary>
    ''' Nullable and carrying a time part, so a holiday check has to compare .Value.Date with the
    ''' day in question.
    ''' </summary>
    Public Property FECHA As Date?
End Class

Partial Public Class FORMACION
    Public Property IDFORMACION As Integer
    Public Property APROVECHAMIENTO As Boolean
    Public Property CENTRO As String
    ''' <summary>
    ''' DURACION is Integer? with no unit stated here, and RUTA is a plain string path.
    ''' </summary>
    Public Property DURACION As Integer?
    ''' <summary>
    ''' FECHA_EXPEDICION and NOMBRE_CURSO keep their underscores, unlike most names in this model.
    ''' </summary>
    Public Property FECHA_EXPEDICION As Date?
    Public Property IDPERSONA As Integer?
    Public Property NOMBRE_CURSO As String
    Public Property OBSERVACIONES As String
    Public Property OFICIAL As Boolean
    Public Property RUTA As String
End Class

Partial Public Class GRUPOBD
    ''' <summary>
    ''' Holds only its key.
    ''' </summary>
    Public Property IDGRUPOBD As Integer
End Class

Partial Public Class GRUPOSENUMERACIONES
    Public Property IDGRUPOENUMERACION As Integer
    Public Property DESCRIPCION As String
    ''' <summary>
    ''' Rows of ENUMERACIONES point back here by IDGRUPOENUMERACION. OCULTO on this group is
    ''' independent of OCULTO on each enumeration.
    ''' </summary>
    Public Overridable Property ENUMERACIONES As Coleccion(Of ENUMERACIONES) = New Coleccion(Of ENUMERACIONES)
    Public Property GRUPO As String
    Public Property OCULTO As Boolean
End Class

Partial Public Class GRUPOSINCIDENCIAS
    Public Property IDGRUPOINCIDENCIA As Integer
    Public Property DESCRIPCION As String
    ''' <summary>
    ''' SUBGRUPOSINCIDENCIAS rows carry IDGRUPOINCIDENCIA but no navigation back.
    ''' </summary>
    Public Overridable Property SUBGRUPOSINCIDENCIAS As Coleccion(Of SUBGRUPOSINCIDENCIAS) = New Coleccion(Of SUBGRUPOSINCIDENCIAS)
End Class

Partial Public Class GRUPOSMENUS
    Public Property IDGRUPOSMENUS As Integer
    ''' <summary>
    ''' IDGRUPO and IDMENU are bare ids, and MENUS names its key IDMENUS, not IDMENU.
    ''' </summary>
    Public Property IDGRUPO As Integer?
    Public Property IDMENU As Integer?
End Class

Partial Public Class GRUPOSUSUARIOS
    ''' <summary>
    ''' USUARIOS.IDGRUPO, GRUPOSMENUS.IDGRUPO and AUTORIZACIONESGRUPOS.IDGRUPO share this key's
    ''' name, but none of them has a navigation to this class.
    ''' </summary>
    Public Property IDGRUPO As Integer
    Public Property NOMBRE As String
End Class

Partial Public Class HIJOS
    Public Property IDHIJOS As Integer
    ''' <summary>
    ''' Nullable, so age calculations must handle Nothing. Today.Year - FECHANACIMIENTO.Value.Year
    ''' overcounts before the birthday: born in December of one year, in January ten years later it
    ''' gives 10 while the age is 9.
    ''' </summary>
    Public Property FECHANACIMIENTO As Date?
    Public Property IDPERSONA As Integer?
End Class

Partial Public Class HIJOSHISTORICOIRPF
    Public Property IDHIJOSHISTORICOIRPF As Integer
    ''' <summary>
    ''' DICAPACIDAD, named as it stands, is the navigation beside IDDISCAPACIDAD.
    ''' </summary>
    Public Overridable Property DICAPACIDAD As ENUMERACIONES
    ''' <summary>
    ''' ENTEROIRPF and MOVILIDADREDUCIDA are non-nullable Booleans that start False.
    ''' </summary>
    Public Property ENTEROIRPF As Boolean
    ''' <summary>
    ''' FECHAADOPCION and FECHANACIMIENTO are both nullable and independent.
    ''' </summary>
    Public Property FECHAADOPCION As Date?
    Public Property FECHANACIMIENTO As Date?
    Public Property IDDISCAPACIDAD As Integer?
    Public Property IDHISTORICOIRPF As Integer?
    Public Property MOVILIDADREDUCIDA As Boolean
End Class

Partial Public Class HISTORICOIRPF
    Public Property IDHISTORICOIRPF As Integer
    ''' <summary>
    ''' The year column is ANNO here, where most other tables use AÑO, so a query joining the two
    ''' must name each one as spelled.
    ''' </summary>
    Public Property ANNO As Integer?
    Public Property ANUALPORALIFAVORHIJOS As Decimal?
    ''' <summary>
    ''' Each new instance starts with its own empty collections of ascendants and children.
    ''' </summary>
    Public Overridable Property ASCENDIENTESHISTORICOIRPF As Coleccion(Of ASCENDIENTESHISTORICOIRPF) = New Coleccion(Of ASCENDIENTESHISTORICOIRPF)
    Public Property FECHACALCULO As Date?
    Public Overridable Property HIJOSHISTORICOIRPF As Coleccion(Of HIJOSHISTORICOIRPF) = New Coleccion(Of HIJOSHISTORICOIRPF)
    Public Property IDPERSONA As Integer?
    ''' <summary>
    ''' IDSITUACIONFAMILIAR, NIFCONYUGE and the two TIPODERETENCION values also exist on
    ''' SITUACIONACTUALIRPF. Here they are stored on this row and not read from that entity, so they
    ''' keep the values written with the row.
    ''' </summary>
    Public Property IDSITUACIONFAMILIAR As Integer?
    ''' <summary>
    ''' A non-nullable Boolean, False on a new instance.
    ''' </summary>
    Public Property NECEAYUDATERCPERSOMOVILRED As Boolean
    Public Property NIFCONYUGE As String
    Public Property PAGOSADQUISICIONVIVIENDAHABITUAL As Decimal?
    Public Property PENSIONCOMPENSATORIAAFAVORDELCONYUGE As Decimal?
    Public Overridable Property PERSONAS As PERSONAS
    Public Property PORCENTAJEDEDISCAPACIDAD As Decimal?
    ''' <summary>
    ''' Both rates are stored, and nothing here chooses between the rate to apply and the calculated
    ''' one.
    ''' </summary>
    Public Property TIPODERETENCIONAAPLICAR As Decimal?
    Public Property TIPODERETENCIONCALCULADO As Decimal?
End Class

Partial Public Class HORARIOS
    ''' <summary>
    ''' HORARIOS.EXCEPCIONESHORARIOS and a query on EXCEPCIONESHORARIOS.IDHORARIO reach the same
    ''' kind of rows; CargaHorario uses the query.
    ''' </summary>
    Public Property IDHORARIO As Integer
    Public Property DESCRIPCION As String
    Public Overridable Property EXCEPCIONESHORARIOS As Coleccion(Of EXCEPCIONESHORARIOS) = New Coleccion(Of EXCEPCIONESHORARIOS)
End Class

Partial Public Class HORARIOSCURSOS
    Public Property IDHORARIOSCURSOS As Integer
    ''' <summary>
    ''' ASIGNATURA is a plain string.
    ''' </summary>
    Public Property ASIGNATURA As String
End Class

Partial Public Class HORARIOSPERSONAS
    Public Property IDHORARIOPERSONA As Integer
    ''' <summary>
    ''' APLICAFACTORUJIER and APLICAFACTPERSONHAB are independent flags, False on a new instance.
    ''' </summary>
    Public Property APLICAFACTORUJIER As Boolean
    Public Property APLICAFACTPERSONHAB As Boolean
    ''' <summary>
    ''' FACTOREXTRA1 and FACTOREXTRA2 are Decimal?, but FACTORVIESABDOM is a non-nullable Decimal
    ''' that reads 0 when unset.
    ''' </summary>
    Public Property FACTOREXTRA1 As Decimal?
    Public Property FACTOREXTRA2 As Decimal?
    Public Property FACTORVIESABDOM As Decimal
    ''' <summary>
    ''' With FECHAFIN = Nothing, the test FECHAINICIO &lt;= d AndAlso FECHAFIN &gt;= d yields
    ''' Nothing, which If treats as False, so a row with no end date fails it unless Nothing is
    ''' tested first.
    ''' </summary>
    Public Property FECHAFIN As Date?
    Public Property FECHAINICIO As Date
    Public Property HORAEXTRACOMPENSAMES As Boolean
    ''' <summary>
    ''' Each extra-hour bound exists as TimeSpan? and as a _D Decimal?, and nothing here keeps the
    ''' two in step.
    ''' </summary>
    Public Property HORAFINEXTRA1 As TimeSpan?
    Public Property HORAFINEXTRA1_D As Decimal?
    Public Property HORAFINEXTRA2 As TimeSpan?
    Public Property HORAFINEXTRA2_D As Decimal?
    Public Property HORAINICIOEXTRA1 As TimeSpan?
    Public Property HORAINICIOEXTRA1_D As Decimal?
    Public Property HORAINICIOEXTRA2 As TimeSpan?
    Public Property HORAINICIOEXTRA2_D As Decimal?
    ''' <summary>
    ''' HORASLACTANCIA_D has only the Decimal? form.
    ''' </summary>
    Public Property HORASLACTANCIA_D As Decimal?
    Public Property IDHORARIO As Integer?
    Public Property IDPERSONA As Integer?
    Public Property IDTURNO As Integer?
    Public Overridable Property PERSONAS As PERSONAS
    ''' <summary>
    ''' TURNOSTEMPORALES rows carry IDHORARIOPERSONA, the key of this class, but no navigation back.
    ''' </summary>
    Public Overridable Property TURNOSTEMPORALES As Coleccion(Of TURNOSTEMPORALES) = New Coleccion(Of TURNOSTEMPORALES)
End Class

Partial Public Class HORASEXTRAS
    Public Property IDHORASEXTRA As Integer
    ''' <summary>
    ''' FECHAHORAINICIO and FECHAHORAFIN, the HORAINICIOSTRING and HORAFINSTRING texts, and
    ''' HORASASUMAR in its TimeSpan? and _D forms are four separate representations, none derived
    ''' from another here.
    ''' </summary>
    Public Property DESCRIPCION As String
    ''' <summary>
    ''' FACTOR is Decimal? and is not applied to HORASASUMAR by this class.
    ''' </summary>
    Public Property FACTOR As Decimal?
    Public Property FECHAHORAFIN As Date?
    Public Property FECHAHORAINICIO As Date?
    Public Property HORAFINSTRING As String
    Public Property HORAINICIOSTRING As String
    Public Property HORASASUMAR As TimeSpan?
    Public Property HORASASUMAR_D As Decimal?
    Public Property IDPERSONA As Integer?
    Public Overridable Property PERSONAS As PERSONAS
End Class

Partial Public Class HORASMES
    Public Property IDHORAMES As Integer
    ''' <summary>
    ''' Each new instance starts with an empty DIASCOMPENSACION collection of its own.
    ''' </summary>
    Public Overridable Property DIASCOMPENSACION As Coleccion(Of DIASCOMPENSACION) = New Coleccion(Of DIASCOMPENSACION)
    Public Property FECHAFIN As Date?
    ''' <summary>
    ''' FECHAINICIO is non-nullable (Date.MinValue when unset) while FECHAFIN is nullable. MES,
    ''' NOMBREMES and NOMBREMESAÑO are stored and not derived from either.
    ''' </summary>
    Public Property FECHAINICIO As Date
    Public Property HORASCURSOS As TimeSpan?
    Public Property HORASJORNADAHABITUAL As TimeSpan?
    Public Property HORASTRABAJADASFUERAJORNADAHABITUALEXTX1 As TimeSpan?
    Public Property HORASTRABAJADASJORNADAHABITUAL As TimeSpan?
    Public Property IDPERSONA As Integer?
    Public Property MES As Integer?
    Public Property NOMBREMES As String
    Public Property NOMBREMESAÑO As String
    Public Overridable Property PERSONAS As PERSONAS
    ''' <summary>
    ''' The TimeSpan? balances can be negative: TimeSpan.FromHours(-1.5).ToString() gives
    ''' "-01:30:00", and Duration() drops the sign.
    ''' </summary>
    Public Property SALDOADETRAER As TimeSpan?
    ''' <summary>
    ''' SALDOHORARECUPERABLES (Decimal?) and SALDOHORASRECUPERABLES (TimeSpan?) differ by one letter
    ''' and by type, so check which one a change targets.
    ''' </summary>
    Public Property SALDOHORARECUPERABLES As Decimal?
    Public Property SALDOHORASRECUPERABLES As TimeSpan?
    Public Property SALDOJORNADAHABITUAL As TimeSpan?
    Public Property SALDOJORNADAHABITUAL_D As Decimal?
    Public Property SALDOSEMESTRE As TimeSpan?
    Public Property SALDOSEMESTREHORASRECUP_D As Decimal?
    Public Property SALDOSEMESTRE_D As Decimal?
End Class

Partial Public Class HUELGAS
    Public Property IDHUELGA As Integer
    Public Property FECHAFIN As Date?
    Public Property FECHAINICIO As Date?
    ''' <summary>
    ''' HORAS is Decimal? and can hold fractions of an hour.
    ''' </summary>
    Public Property HORAS As Decimal?
    ''' <summary>
    ''' IDNOMINAAPLICACION and IDNOMINAORIGENDATOS are two separate payroll ids, with no navigation
    ''' to NOMINAS.
    ''' </summary>
    Public Property IDNOMINAAPLICACION As Integer?
    Public Property IDNOMINAORIGENDATOS As Integer?
    Public Property IDPERSONA As Integer?
    ''' <summary>
    ''' NOMINANORMAL and NOMINASEGURIDADSOCIAL are independent flags; a row may set both.
    ''' </summary>
    Public Property NOMINANORMAL As Boolean
    Public Property NOMINASEGURIDADSOCIAL As Boolean
    Public Property OBSERVACIONES As String
    Public Overridable Property PERSONAS As PERSONAS
End Class

Partial Public Class INCIDENCIAS
    ''' <summary>
    ''' NOMINAS.INCIDENCIAS, NOMINATRABAJADORCABECERA.INCIDENCIAS and PERSONAS.INCIDENCIAS all hold
    ''' this type, so one row can be reached through several owners.
    ''' </summary>
    Public Property IDINCIDENCIA As Integer
    Public Property ALTA As Boolean
    Public Property APLICACIONPRESUPUESTARIA As String
    ''' <summary>
    ''' AÑONOMINA and MESNOMINA are stored separately from the payroll ids and not taken from
    ''' NOMINAS.
    ''' </summary>
    Public Property AÑONOMINA As Integer?
    ''' <summary>
    ''' CANTIDAD, IMPORTE and IRPF are Decimal?, so CANTIDAD * IMPORTE is Nothing when either is
    ''' Nothing.
    ''' </summary>
    Public Property CANTIDAD As Decimal?
    Public Property CLASIFICACION As String
    Public Overridable Property CONCEPTOSGENERALES As CONCEPTOSGENERALES
    Public Property COTIZASEGURIDADSOCIAL As Boolean
    ''' <summary>
    ''' DEVENGO, named in the singular, is the navigation beside IDDEVENGO.
    ''' </summary>
    Public Overridable Property DEVENGO As DEVENGOS
    ''' <summary>
    ''' ESDELIQUIDACION, ALTA, IRPFFICHA and SUSTITUYECONCEPTO are non-nullable Booleans that start
    ''' False.
    ''' </summary>
    Public Property ESDELIQUIDACION As Boolean
    Public Property FECHAFIN As Date?
    Public Property FECHAINICIO As Date?
    ''' <summary>
    ''' As on CONCEPTOSTIPOSPUESTOSTRABAJO, IDCONCEPTOGENERAL and IDCONCEPTOSGENERALES are two
    ''' columns beside the CONCEPTOSGENERALES navigation.
    ''' </summary>
    Public Property IDCONCEPTOGENERAL As Integer?
    Public Property IDCONCEPTONOMINA As Integer?
    Public Property IDCONCEPTOSGENERALES As Integer?
    Public Property IDDEVENGO As Integer?
    ''' <summary>
    ''' IDNOMINA, IDNOMINACABECERA and IDNOMINAORIGEN are three separate ids; only the NOMINAS
    ''' navigation is declared for them here.
    ''' </summary>
    Public Property IDNOMINA As Integer?
    Public Property IDNOMINACABECERA As Integer?
    Public Property IDNOMINAORIGEN As Integer?
    Public Property IDPERSONA As Integer?
    Public Property IDTIPOINCIDENCIA As Integer?
    Public Property IMPORTE As Decimal?
    Public Property IRPF As Decimal?
    Public Property IRPFFICHA As Boolean
    Public Property MESNOMINA As Integer?
    Public Property NOMINANORMAL As Boolean
    Public Overridable Property NOMINAS As NOMINAS
    Public Property NOMINASEGURIDADSOCIAL As Boolean
    Public Overridable Property PERSONAS As PERSONAS
    Public Property SUSTITUYECONCEPTO As Boolean
    Public Property TEXTO As String
    ''' <summary>
    ''' TIPOCONCEPTO and TIPOSINCIDENCIA both point at ENUMERACIONES and are distinct navigations,
    ''' with IDCONCEPTONOMINA and IDTIPOINCIDENCIA as separate ids.
    ''' </summary>
    Public Overridable Property TIPOCONCEPTO As ENUMERACIONES
    Public Overridable Property TIPOSINCIDENCIA As ENUMERACIONES
End Class

Partial Public Class INCIDENCIASCONTROLHORARIO
    ''' <summary>
    ''' The key shares its name with the INCIDENCIAS key, but these are different tables.
    ''' PICADAS.IDINCIDENCIA and ASISTENCIAS.IDINCIDENCIACONTROLHORARIO refer to this one.
    ''' </summary>
    Public Property IDINCIDENCIA As Integer
    Public Property CODIGO As String
    Public Property COMPENSAHORASHORARIO As Boolean
    Public Property DESCRIPCION As String
    Public Overridable Property ENUMERACIONES As ENUMERACIONES
    Public Property ESINCIDENCIADERELOJ As Boolean
    ''' <summary>
    ''' FECHABAJA is nullable, with the same comparison behaviour on Nothing as other optional
    ''' dates.
    ''' </summary>
    Public Property FECHABAJA As Date?
    ''' <summary>
    ''' HORASACOMPENSAR is held as a TimeSpan? and a _D Decimal?, and they are not synchronised.
    ''' </summary>
    Public Property HORASACOMPENSAR As TimeSpan?
    Public Property HORASACOMPENSAR_D As Decimal?
    Public Property IDGRUPOINCIDENCIA As Integer?
    Public Property IDTIPOINCIDENCIA As Integer?
    ''' <summary>
    ''' The limit exists as days (Integer?), as hours in TimeSpan?, as a string and as a _D
    ''' Integer?, and none of these is derived from another.
    ''' </summary>
    Public Property NUMEROMAXOCURRENCIASDIAS As Integer?
    Public Property NUMEROMAXOCURRENCIASHORAS As TimeSpan?
    Public Property NUMEROMAXOCURRENCIASHORASSTRING As String
    Public Property NUMEROMAXOCURRENCIASHORAS_D As Integer?
    ''' <summary>
    ''' An alias with no setter: it returns the ENUMERACIONES navigation, so on a proxy it triggers
    ''' the same load. LINQ to Entities cannot translate it, so queries have to use ENUMERACIONES.
    ''' </summary>
    Public ReadOnly Property TIPOINCIDENCIA As ENUMERACIONES
        Get
            Return ENUMERACIONES
        End Get
    End Property
End Class

Partial Public Class LEGISLATURAS
    Public Property IDLEGISLATURA As Integer
    Public Property FECHAFIN As Date?
    Public Property FECHAINICIO As Date?
    ''' <summary>
    ''' NUMERO is Integer?, and both dates are nullable, with no ordering check.
    ''' </summary>
    Public Property NUMERO As Integer?
End Class

Partial Public Class LOGS
    ''' <summary>
    ''' Holds only its key.
    ''' </summary>
    Public Property IDLOGS As Integer
End Class

Partial Public Class MAPEOSUSUARIOS
    Public Property IDMAPEOSUSUARIOS As Integer
    Public Property IDPERSONA As Integer?
    ''' <summary>
    ''' USUARIO is a plain string, compared case-sensitively in memory and by collation in queries.
    ''' </summary>
    Public Property USUARIO As String
End Class

Partial Public Class MATERNIDADES
    Public Property IDMATERNIDADES As Integer
    Public Property BASECOTIZACIONSEGURIDADSOCIAL As Decimal?
    Public Property FECHAFIN As Date?
    Public Property FECHAINICIO As Date?
    Public Property IDPERSONA As Integer?
    ''' <summary>
    ''' PORCENTAJEREDUCCIONJORNADA is Decimal?, with no scale fixed here.
    ''' </summary>
    Public Property PORCENTAJEREDUCCIONJORNADA As Decimal?
End Class

Partial Public Class MENUS
    Public Property IDMENUS As Integer
    ''' <summary>
    ''' GRUPO, APLICACION and PARAMETROS are plain strings, and ORDEN is nullable, so Nothing sorts
    ''' first in memory.
    ''' </summary>
    Public Property GRUPO As String
    Public Property DESCRIPCION As String
    Public Property APLICACION As String
    Public Property PARAMETROS As String
    Public Property ORDEN As Integer?
End Class

Partial Public Class MODALIDADESRETRIBUTIVAS
    ''' <summary>
    ''' Reached from PERSONAS through PERSONAS_IDMODALIDADRETRIBUTIVA, whose name does not match
    ''' this type.
    ''' </summary>
    Public Property IDMODALIDADRETRIBUTIVA As Integer
    Public Property FECHAALTA As Date?
    Public Property FECHABAJA As Date?
    Public Property IDPERSONA As Integer?
End Class

Partial Public Class MUNICIPIOS
    Public Property IDMUNICIPIOS As Integer
    Public Property CODIGOMUNICIPIO As String
    ''' <summary>
    ''' CODIGOPROVINCIA is a copy of the value on PROVINCIAS and is not refreshed from the
    ''' navigation.
    ''' </summary>
    Public Property CODIGOPROVINCIA As String
    Public Property IDPROVINCIAS As Integer?
    Public Property NOMBRE As String
    Public Overridable Property PROVINCIAS As PROVINCIAS
End Class

Partial Public Class NOMINAS
    Public Property IDNOMINAS As Integer
    ''' <summary>
    ''' ABIERTA, PAGAEXTRA and GENERANOMINILLA are non-nullable Booleans that start False.
    ''' </summary>
    Public Property ABIERTA As Boolean
    Public Property AÑO As Integer?
    Public Property CODIGOCONCEPTO As String
    Public Property DESCRIPCION As String
    Public Property DESCRIPCIONDETALLADA As String
    ''' <summary>
    ''' The numbered navigations give no hint of their role: ENUMERACIONES is read through
    ''' SITUACIONNOMINA and ENUMERACIONES1 through TIPONOMINA, beside the IDSITUACIONNOMINA and
    ''' IDTIPO ids.
    ''' </summary>
    Public Overridable Property ENUMERACIONES As ENUMERACIONES
    Public Overridable Property ENUMERACIONES1 As ENUMERACIONES
    Public Property FECHAFIN As Date?
    ''' <summary>
    ''' The allowance dates are separate from FECHAINICIO and FECHAFIN and are not derived from
    ''' them.
    ''' </summary>
    Public Property FECHAFINLIQUIDACIONDIETA As Date?
    Public Property FECHAINICIO As Date?
    Public Property FECHAINICIOLIQUIDACIONDIETA As Date?
    Public Property FECHAPAGO As Date?
    Public Property GENERANOMINILLA As Boolean
    Public Property IDPERSONA As Integer?
    Public Property IDSITUACIONNOMINA As Integer?
    Public Property IDTIPO As Integer?
    ''' <summary>
    ''' Each new instance starts with empty INCIDENCIAS and NOMINATRABAJADORCABECERA collections.
    ''' </summary>
    Public Overridable Property INCIDENCIAS As Coleccion(Of INCIDENCIAS) = New Coleccion(Of INCIDENCIAS)
    Public Property MES As Integer?
    Public Overridable Property NOMINATRABAJADORCABECERA As Coleccion(Of NOMINATRABAJADORCABECERA) = New Coleccion(Of NOMINATRABAJADORCABECERA)
    Public Property PAGAEXTRA As Boolean
    Public Overridable Property PERSONAS As PERSONAS
    ''' <summary>
    ''' Returns the same object as ENUMERACIONES1, so it is Nothing when that navigation is unset or
    ''' not loaded, and reading .CODIGO on it then throws NullReferenceException.
    ''' </summary>
    Public ReadOnly Property TIPONOMINA As ENUMERACIONES
        Get
            Return ENUMERACIONES1
        End Get
    End Property
    ''' <summary>
    ''' Returns ENUMERACIONES, not ENUMERACIONES1. Swapping the two getters would silently change
    ''' what every caller reads.
    ''' </summary>
    Public ReadOnly Property SITUACIONNOMINA As ENUMERACIONES
        Get
            Return ENUMERACIONES
        End Get
    End Property
End Class

Partial Public Class NOMINATRABAJADORCABECERA
    ''' <summary>
    ''' IDNOMINA and IDNOMINAS are two nullable ids beside the NOMINAS navigation. IDPERSONA is a
    ''' non-nullable Integer here, unlike most IDPERSONA columns, so a new instance holds 0.
    ''' </summary>
    Public Property IDNOMINATRABAJADOR As Integer
    ''' <summary>
    ''' ACUMULADA, ESLIQUIDACIONDIPUTADO and ExisteFichero, named in mixed case as it stands, are
    ''' stored flags.
    ''' </summary>
    Public Property ACUMULADA As Boolean
    Public Property AÑONOMINA As Integer?
    ''' <summary>
    ''' The BASE amounts are Decimal?; any one left as Nothing makes a + sum of them Nothing.
    ''' </summary>
    Public Property BASEACCIDENTES As Decimal?
    Public Property BASECCACTI As Decimal?
    Public Property BASECCENF As Decimal?
    Public Property BASEDPNR As Decimal?
    Public Property BASEDYFPACTI As Decimal?
    Public Property BASEDYFPENF As Decimal?
    Public Property BASEENFERMEDADAL60 As Decimal?
    Public Property BASEENFERMEDADAL75 As Decimal?
    Public Property BASEMATE As Decimal?
    Public Property BASEPAGODIRECTO As Decimal?
    Public Property BASESEGURIDADSOCIAL100X100 As Decimal?
    ''' <summary>
    ''' These percentages are Decimal?, while the matching SUMACONCEPTO497 to 499 totals further
    ''' down are non-nullable Decimal.
    ''' </summary>
    Public Property CONCEPTO497PORCENTAJETRABAJADOR As Decimal?
    Public Property CONCEPTO498PORCENTAJETRABAJADOR As Decimal?
    Public Property CONCEPTO499PORCENTAJETRABAJADOR As Decimal?
    ''' <summary>
    ''' The DIAS fields are Decimal?, so half days such as 0.5 can be stored.
    ''' </summary>
    Public Property DIASACCIDENTES As Decimal?
    Public Property DIASBASEPAGODIRECTO As Decimal?
    Public Property DIASEFECTIVOS As Decimal?
    Public Property DIASENFERMEDADAL60 As Decimal?
    Public Property DIASENFERMEDADAL75 As Decimal?
    Public Property DIASENFERMOS As Decimal?
    Public Property DIASFALTA As Decimal?
    Public Property DIASMATERNIDAD As Decimal?
    Public Property DIASPERMISOSSINRETRIBUIR As Decimal?
    ''' <summary>
    ''' ENUMERACIONES3 is read through the TIPOPERSONA alias. MUTUA and MUTUA2 are separate
    ''' navigations, with ids IDMUTUA and IDMUTUA2.
    ''' </summary>
    Public Overridable Property ENUMERACIONES3 As ENUMERACIONES
    Public Property ESLIQUIDACIONDIPUTADO As Boolean
    ''' <summary>
    ''' A stored flag, not computed from FICHEROS or IDFICHERONOMINA here, so it can disagree with
    ''' them.
    ''' </summary>
    Public Property ExisteFichero As Boolean
    Public Property FECHA As Date?
    ''' <summary>
    ''' FICHEROS carries the whole file array, so loading this navigation loads the payslip file's
    ''' bytes.
    ''' </summary>
    Public Overridable Property FICHEROS As FICHEROS
    Public Property IDFICHERONOMINA As Integer?
    Public Property IDGRUPOFUNCIONARIO As Integer?
    Public Property IDMUTUA As Integer?
    Public Property IDMUTUA2 As Integer?
    Public Property IDNOMINA As Integer?
    Public Property IDNOMINAS As Integer?
    Public Property IDPERSONA As Integer
    Public Property IDSINDICATO1 As Integer?
    Public Property IDSINDICATO2 As Integer?
    Public Property IDTIPO As Integer?
    Public Property IDTIPOPERSONA As Integer?
    Public Property IMPORTEPDACC As Decimal?
    Public Property IMPORTEPDENF As Decimal?
    Public Overridable Property INCIDENCIAS As Coleccion(Of INCIDENCIAS) = New Coleccion(Of INCIDENCIAS)
    Public Property MESNOMINA As Integer?
    Public Overridable Property MUTUA As ENUMERACIONES
    Public Overridable Property MUTUA2 As ENUMERACIONES
    Public Property NIVEL As Integer?
    Public Overridable Property NOMINAS As NOMINAS
    Public Overridable Property NOMINATRABAJADORLINEA As Coleccion(Of NOMINATRABAJADORLINEA) = New Coleccion(Of NOMINATRABAJADORLINEA)
    Public Overridable Property NOMINATRABAJADORPAGOESPECIE As Coleccion(Of NOMINATRABAJADORPAGOESPECIE) = New Coleccion(Of NOMINATRABAJADORPAGOESPECIE)
    Public Property NUMERODEDESPLAZAMIENTOS As Integer?
    Public Property NUMEROPLURIEMPLEO As Integer?
    Public Property OBSERVACIONES As String
    Public Property OTRASDEDUCCIONES As Decimal?
    ''' <summary>
    ''' Each new instance starts with its own empty collections of lines, payments in kind and
    ''' SILTRA periods.
    ''' </summary>
    Public Overridable Property PERIODOSSILTRA As Coleccion(Of PERIODOSSILTRA) = New Coleccion(Of PERIODOSSILTRA)
    Public Property PERSONALTIPOPERSONA As String
    Public Overridable Property PERSONAS As PERSONAS
    ''' <summary>
    ''' PLURIEMPLEO is a non-nullable Decimal, while NUMEROPLURIEMPLEO above is Integer?.
    ''' </summary>
    Public Property PLURIEMPLEO As Decimal
    Public Property PRORRATAPAGAEXTRA As Decimal?
    Public Property PRORRATAPRODUCTIVIDAD As Decimal?
    ''' <summary>
    ''' A plain String, not the SESIONES entity type.
    ''' </summary>
    Public Property SESIONES As String
    ''' <summary>
    ''' NotMapped: these totals are neither saved nor loaded, so every row read from the database
    ''' starts with Nothing, or 0 for the Decimal ones, and must be filled in memory. A LINQ to
    ''' Entities query that filters or sorts on them fails.
    ''' </summary>
    <NotMapped> Public Property SUMACONCEPTO200IMPORTE As Decimal?
    <NotMapped> Public Property SUMACONCEPTO200IMPORTEEMPRESA As Decimal?
    <NotMapped> Public Property SUMACONCEPTO200IMPORTEGLOBAL As Decimal?
    <NotMapped> Public Property SUMACONCEPTO200IMPORTETRABAJADOR As Decimal?
    ''' <summary>
    ''' The non-nullable SUMACONCEPTO497 to 499 totals start at 0, so += accumulates directly,
    ''' whereas the Decimal? ones need If(x, 0D) first: Nothing + 5 is Nothing.
    ''' </summary>
    <NotMapped> Public Property SUMACONCEPTO497IMPORTE As Decimal
    <NotMapped> Public Property SUMACONCEPTO497IMPORTETRABAJADOR As Decimal
    <NotMapped> Public Property SUMACONCEPTO498IMPORTE As Decimal
    <NotMapped> Public Property SUMACONCEPTO498IMPORTETRABAJADOR As Decimal
    <NotMapped> Public Property SUMACONCEPTO499IMPORTE As Decimal
    <NotMapped> Public Property SUMACONCEPTO499IMPORTETRABAJADOR As Decimal
    <NotMapped> Public Property SUMACONCEPTO500IMPORTE As Decimal?
    <NotMapped> Public Property SUMACONCEPTO500IMPORTEEMPRESA As Decimal?
    <NotMapped> Public Property SUMACONCEPTO500IMPORTEGLOBAL As Decimal?
    <NotMapped> Public Property SUMACONCEPTO500IMPORTETRABAJADOR As Decimal?
    <NotMapped> Public Property SUMACONCEPTO509IMPORTE As Decimal?
    <NotMapped> Public Property SUMACONCEPTO509IMPORTEEMPRESA As Decimal?
    <NotMapped> Public Property SUMACONCEPTO509IMPORTEGLOBAL As Decimal?
    <NotMapped> Public Property SUMACONCEPTO509IMPORTETRABAJADOR As Decimal?
    <NotMapped> Public Property SUMACONCEPTO551IMPORTEEMPRESA As Decimal?
    <NotMapped> Public Property SUMACONCEPTO551IMPORTEGLOBAL As Decimal?
    <NotMapped> Public Property SUMACONCEPTO551IMPORTETRABAJADOR As Decimal?
    <NotMapped> Public Property SUMACONCEPTO563IMPORTE As Decimal?
    <NotMapped> Public Property SUMACONCEPTO598IMPORTEEMPRESA As Decimal?
    <NotMapped> Public Property SUMACONCEPTO598IMPORTEGLOBAL As Decimal?
    <NotMapped> Public Property SUMACONCEPTO598IMPORTETRABAJADOR As Decimal?
    <NotMapped> Public Property SUMACONCEPTO601IMPORTE As Decimal?
    <NotMapped> Public Property SUMACONCEPTO601IMPORTEEMPRESA As Decimal?
    <NotMapped> Public Property SUMACONCEPTO601IMPORTEGLOBAL As Decimal?
    <NotMapped> Public Property SUMACONCEPTO601IMPORTETRABAJADOR As Decimal?
    <NotMapped> Public Property SUMACONCEPTO611IMPORTE As Decimal?
    <NotMapped> Public Property SUMACONCEPTO611IMPORTEEMPRESA As Decimal?
    <NotMapped> Public Property SUMACONCEPTO611IMPORTEGLOBAL As Decimal?
    <NotMapped> Public Property SUMACONCEPTO611IMPORTETRABAJADOR As Decimal?
    <NotMapped> Public Property SUMACONCEPTO663IMPORTE As Decimal?
    <NotMapped> Public Property SUMACONCEPTO698IMPORTEEMPRESA As Decimal?
    <NotMapped> Public Property SUMACONCEPTO698IMPORTEGLOBAL As Decimal?
    <NotMapped> Public Property SUMACONCEPTO698IMPORTETRABAJADOR As Decimal?
    <NotMapped> Public Property SUMACONCEPTO700IMPORTE As Decimal?
    <NotMapped> Public Property SUMACONCEPTO700IMPORTEEMPRESA As Decimal?
    <NotMapped> Public Property SUMACONCEPTO700IMPORTEGLOBAL As Decimal?
    <NotMapped> Public Property SUMACONCEPTO700IMPORTETRABAJADOR As Decimal?
    <NotMapped> Public Property SUMACONCEPTO798IMPORTEEMPRESA As Decimal?
    <NotMapped> Public Property SUMACONCEPTO798IMPORTEGLOBAL As Decimal?
    <NotMapped> Public Property SUMACONCEPTO798IMPORTETRABAJADOR As Decimal?
    <NotMapped> Public Property SUMACONCEPTO998IMPORTEEMPRESA As Decimal?
    <NotMapped> Public Property SUMACONCEPTO998IMPORTEGLOBAL As Decimal?
    <NotMapped> Public Property SUMACONCEPTO998IMPORTETRABAJADOR As Decimal?
    ''' <summary>
    ''' TOTALDEVENGADO, TOTALIRPF and TOTALSEGURIDADSOCIAL are non-nullable, so reading a NULL
    ''' stored in one of those columns fails when the row is loaded; the other totals are Decimal?
    ''' and accept it.
    ''' </summary>
    Public Property TOTALDEDUCCIONES As Decimal?
    Public Property TOTALDEVENGADO As Decimal
    Public Property TOTALEPIGRAFE126 As Decimal?
    Public Property TOTALHABERES As Decimal?
    Public Property TOTALIRPF As Decimal
    ''' <summary>
    ''' Stored and not computed here from TOTALDEVENGADO and TOTALDEDUCCIONES, so the three can
    ''' disagree.
    ''' </summary>
    Public Property TOTALLIQUIDO As Decimal?
    Public Property TOTALMATERNIDADPATERNIDAD As Decimal?
    Public Property TOTALPAGOESPECIE As Decimal?
    Public Property TOTALPERMISOSINRETRIBUIR As Decimal?
    Public Property TOTALSEGURIDADSOCIAL As Decimal
    Public Property TOTALSEGURIDADSOCIALCONCEPTO As Decimal?
    Public Property TOTALSEGURIDADSOCIALPAGOENESPECIE As Decimal?
    ''' <summary>
    ''' Returns ENUMERACIONES3 of this payroll header. PERSONAS.TIPOPERSONAL reads
    ''' PERSONAS.ENUMERACIONES3, a different navigation on a different entity.
    ''' </summary>
    Public ReadOnly Property TIPOPERSONA As ENUMERACIONES
        Get
            Return ENUMERACIONES3
        End Get
    End Property
End Class

Partial Public Class NOMINATRABAJADORLINEA
    Public Property IDNOMINATRABAJADORLINEA As Integer
    Public Property APLICACIONPRESUPUESTARIA As String
    ''' <summary>
    ''' CANTIDAD is non-nullable while CANTIDADMODIFICADA is Decimal?, so "modified to 0" (0) and
    ''' "not modified" (Nothing) stay distinguishable; the same holds for IMPORTE and
    ''' IMPORTEMODIFICADO.
    ''' </summary>
    Public Property CANTIDAD As Decimal
    Public Property CANTIDADMODIFICADA As Decimal?
    Public Property CODIGOCONCEPTO As String
    Public Property CONCEPTOAL100 As String
    Public Overridable Property CONCEPTOSGENERALES As CONCEPTOSGENERALES
    Public Property DESCRIPCIONCONCEPTO As String
    Public Property FECHAFINCONCEPTO As Date?
    Public Property FECHAINICIOCONCEPTO As Date?
    Public Property IDCONCEPTOGENERAL As Integer?
    Public Property IDCONCEPTOSGENERALES As Integer?
    ''' <summary>
    ''' Spelled PUESTODETRABAJO, while the type is CONCEPTOSPUESTOSDETRABAJO, and there is no
    ''' navigation to it.
    ''' </summary>
    Public Property IDCONCEPTOSPUESTODETRABAJO As Integer?
    Public Property IDENUMERACIONCONCEPTONOMINA As Integer?
    Public Property IDMUTUA As Integer?
    Public Property IDNOMINATRABAJADOR As Integer?
    Public Property IDPUESTOTRABAJO As Integer?
    Public Property IDTIPOPERSONA As Integer?
    Public Property IMPORTE As Decimal?
    Public Property IMPORTEMODIFICADO As Decimal?
    ''' <summary>
    ''' The navigation back to the header, beside IDNOMINATRABAJADOR, which matches the header's key
    ''' by name.
    ''' </summary>
    Public Overridable Property NOMINATRABAJADORCABECERA As NOMINATRABAJADORCABECERA
    ''' <summary>
    ''' TIENEDESGLOSE is a stored flag, not computed from this collection's Count, so the two can
    ''' disagree.
    ''' </summary>
    Public Overridable Property NOMINATRABAJADORLINEADESGLOSE As Coleccion(Of NOMINATRABAJADORLINEADESGLOSE) = New Coleccion(Of NOMINATRABAJADORLINEADESGLOSE)
    Public Property ORDEN As Integer?
    ''' <summary>
    ''' PERCEPCIONDEDUCCION is a String, not an enumeration or Boolean.
    ''' </summary>
    Public Property PERCEPCIONDEDUCCION As String
    Public Property PORCENTAJEIRPF As Decimal?
    ''' <summary>
    ''' REDUCCIONJORNADA is non-nullable here, while PERIODOSSILTRA.REDUCCIONJORNADA is Decimal?.
    ''' </summary>
    Public Property REDUCCIONJORNADA As Decimal
    Public Property TIENEDESGLOSE As Boolean
    Public Property TOTALDEDUCCIONES As Decimal?
    Public Property TOTALDEDUCCIONESMODIFICADA As Decimal?
    ''' <summary>
    ''' TOTALRETRIBUCIONES is non-nullable while TOTALDEDUCCIONES is Decimal?, and each has a
    ''' separate MODIFICADA twin.
    ''' </summary>
    Public Property TOTALRETRIBUCIONES As Decimal
    Public Property TOTALRETRIBUCIONESMODIFICADA As Decimal?
    Public Property TRABAJOATIEMPOPARCIAL As Decimal?
    ''' <summary>
    ''' A String, not a Boolean, so it cannot be tested with If directly.
    ''' </summary>
    Public Property VIENEDEINCIDENCIA As String
End Class

Partial Public Class NOMINATRABAJADORLINEADESGLOSE
    ''' <summary>
    ''' Breakdown rows mirror the line's amount fields, and nothing here checks that their IMPORTE
    ''' values add up to the line's IMPORTE.
    ''' </summary>
    Public Property IDNOMINATRABAJADORLINEADESGLOSE As Integer
    Public Property APLICACIONPRESUPUESTARIA As String
    Public Property CANTIDAD As Decimal
    Public Property CANTIDADMODIFICADA As Decimal?
    Public Property CONCEPTOAL100 As String
    Public Property DESCRIPCIONCONCEPTO As String
    Public Property IDCONCEPTOSPUESTODETRABAJO As Integer?
    Public Property IDNOMINATRABAJADORLINEA As Integer?
    Public Property IDPUESTOTRABAJO As Integer?
    Public Property IDTIPOPERSONA As Integer?
    Public Property IMPORTE As Decimal?
    Public Property IMPORTEMODIFICADO As Decimal?
    ''' <summary>
    ''' The navigation back to the line, beside IDNOMINATRABAJADORLINEA.
    ''' </summary>
    Public Overridable Property NOMINATRABAJADORLINEA As NOMINATRABAJADORLINEA
    Public Property PORCENTAJEIRPF As Decimal?
    Public Property REDUCCIONJORNADA As Decimal
    Public Property TOTALDEDUCCIONES As Decimal?
    Public Property TOTALDEDUCCIONESMODIFICADA As Decimal?
    Public Property TOTALRETRIBUCIONES As Decimal
    Public Property TRABAJOATIEMPOPARCIAL As Decimal?
End Class

Partial Public Class NOMINATRABAJADORPAGOESPECIE
    Public Property IDNOMINATRABAJADORPAGOESPECIE As Integer
    ''' <summary>
    ''' CUOTA and IMPORTE are Decimal?, while SEGURIDADSOCIAL is a String.
    ''' </summary>
    Public Property CUOTA As Decimal?
    Public Property DESCRIPCION As String
    Public Property IDNOMINATRABAJADOR As Integer?
    Public Property IMPORTE As Decimal?
    Public Overridable Property NOMINATRABAJADORCABECERA As NOMINATRABAJADORCABECERA
    Public Property SEGURIDADSOCIAL As String
End Class

Partial Public Class OTRASRETRIBUCIONES
    Public Property IDOTRASRETRIBUCIONES As Integer
    ''' <summary>
    ''' AÑO and MES are separate nullable integers with no range check.
    ''' </summary>
    Public Property AÑO As Integer?
    Public Property DESCRIPCION As String
    Public Property IDPERSONA As Integer?
    Public Property IMPORTE As Decimal?
    Public Property MES As Integer?
End Class

Partial Public Class PARTIDOSPOLITICOS
    Public Property IDPARTIDOPOLITICO As Integer
    ''' <summary>
    ''' Bracketed because Alias is a Visual Basic keyword; after a dot, x.ALIAS works without
    ''' brackets.
    ''' </summary>
    Public Property [ALIAS] As String
    Public Property DIRECCION As String
    ''' <summary>
    ''' IBAN is a plain string with no format check here.
    ''' </summary>
    Public Property IBAN As String
    Public Property NOMBRE As String
    ''' <summary>
    ''' Stored, not counted from any rows.
    ''' </summary>
    Public Property NUMERODIPUTADOS As Integer?
    Public Property POBLACION As String
End Class

Partial Public Class PERCEPTORES
    Public Property IDPERCEPTOR As Integer
    Public Property APELLIDOSNOMBREDENOMINACION As String
    Public Property CODIGOPROVINCIA As String
    Public Overridable Property DEVENGOS As Coleccion(Of DEVENGOS) = New Coleccion(Of DEVENGOS)
    ''' <summary>
    ''' The NIF fields are plain strings, with no format check here.
    ''' </summary>
    Public Property NIFPERCEPTOR As String
    Public Property NIFREPRESENTANTE As String
    ''' <summary>
    ''' A non-nullable Boolean, False on a new instance.
    ''' </summary>
    Public Property RENTASOBTENIDASENCEUTAOMELILLA As Boolean
End Class

Partial Public Class PERIODOS
    Public Property IDPERIODOS As Integer
    ''' <summary>
    ''' PERSONAS.AMPLIACIONICOACTIVA is a separate flag and is not derived from this one.
    ''' </summary>
    Public Property ESAMPLIACIONICO As Boolean
    Public Property FECHAINICIO As Date?
End Class

Partial Public Class PERIODOSSILTRA
    ''' <summary>
    ''' The key is declared after a navigation, and member order plays no part in how the class is
    ''' used.
    ''' </summary>
    Public Overridable Property CUENTASCOTIZACIONPATRONAL As CUENTASCOTIZACIONPATRONAL
    Public Property IDPERIODOSILTRA As Integer
    Public Property CNAE As String
    ''' <summary>
    ''' DIAS is Decimal?, while NUMERODIASIRPF is Integer?.
    ''' </summary>
    Public Property DIAS As Decimal?
    Public Property EXCLUIDOTCPATRONAL As Boolean
    Public Property FECHAFIN As Date?
    Public Property FECHAINICIO As Date?
    Public Property GRUPOTARIFA As Integer?
    ''' <summary>
    ''' IDCONTRATO is a bare id, while IDCUENTACOTIZACIONPATRONAL has the CUENTASCOTIZACIONPATRONAL
    ''' navigation.
    ''' </summary>
    Public Property IDCONTRATO As Integer?
    Public Property IDCUENTACOTIZACIONPATRONAL As Integer?
    Public Property IDNOMINATRABAJADORCABECERA As Integer?
    Public Property IDTIPOLIQUIDACION As Integer?
    ''' <summary>
    ''' TIPOPERIODOSTRAMOS is an ENUMERACIONES navigation beside this id.
    ''' </summary>
    Public Property IDTIPOPERIODOTRAMO As Integer?
    Public Property IMPORTEIRPF As Decimal?
    Public Overridable Property NOMINATRABAJADORCABECERA As NOMINATRABAJADORCABECERA
    Public Property NUMERODIASIRPF As Integer?
    Public Property NUMEROLIQUIDACION As Integer?
    Public Property OCUPACION As String
    Public Property REDUCCIONJORNADA As Decimal?
    Public Overridable Property TIPOPERIODOSTRAMOS As ENUMERACIONES
    ''' <summary>
    ''' Each new instance starts with an empty collection of SILTRA bands.
    ''' </summary>
    Public Overridable Property TRAMOSSILTRA As Coleccion(Of TRAMOSSILTRA) = New Coleccion(Of TRAMOSSILTRA)
End Class

' PERMISOS sits in a module: bdParlamento.PERMISOS still names it, while a bare `Permisos` in files that
' import both bdParlamento and zendaVex finds zendaVex.Permisos (a type of a namespace wins over a module member).
Public Module EntidadPermisos
Partial Public Class PERMISOS
    ''' <summary>
    ''' The two collections reach the group grants and the user grants separately; CODIGOPERMISO is
    ''' a plain string.
    ''' </summary>
    Public Property IDPERMISO As Integer
    Public Overridable Property AUTORIZACIONESGRUPOS As Coleccion(Of AUTORIZACIONESGRUPOS) = New Coleccion(Of AUTORIZACIONESGRUPOS)
    Public Overridable Property AUTORIZACIONESUSUARIOS As Coleccion(Of AUTORIZACIONESUSUARIOS) = New Coleccion(Of AUTORIZACIONESUSUARIOS)
    Public Property CODIGOPERMISO As String
End Class
End Module

Partial Public Class PERMISOSSINRETRIBUCION
    ''' <summary>
    ''' The key is spelled IDPERMISOSDERETRIBUCION, unlike the type name, and IDNOMINAORIGENDEDATOS
    ''' differs from HUELGAS.IDNOMINAORIGENDATOS.
    ''' </summary>
    Public Property IDPERMISOSDERETRIBUCION As Integer
    Public Property FECHAFIN As Date?
    Public Property FECHAINICIO As Date?
    Public Property IDNOMINAAPLICACION As Integer?
    Public Property IDNOMINAORIGENDEDATOS As Integer?
    Public Property IDPERSONA As Integer?
    Public Property NOMINASEGURIDADSOCIAL As Boolean
    Public Property OBSERVACIONES As String
End Class

Partial Public Class PERSONAS
    Public Property IDPERSONA As Integer
    Public Property AMPLIACIONICOACTIVA As Boolean
    ''' <summary>
    ''' APELLIDOS, NOMBRE and APELLIDOSNOMBRE are stored separately, and APELLIDOSNOMBRE is not
    ''' built from the other two here.
    ''' </summary>
    Public Property APELLIDOS As String
    Public Property APELLIDOSNOMBRE As String
    ''' <summary>
    ''' Each new instance starts with its own empty collections, so a Count on them is 0 instead of
    ''' failing.
    ''' </summary>
    Public Overridable Property ASIGNACIONTEMPORALCOBRADA As Coleccion(Of ASIGNACIONTEMPORALCOBRADA) = New Coleccion(Of ASIGNACIONTEMPORALCOBRADA)
    Public Overridable Property ASISTENCIAS As Coleccion(Of ASISTENCIAS) = New Coleccion(Of ASISTENCIAS)
    Public Overridable Property ASISTENCIASSESIONES As Coleccion(Of ASISTENCIASSESIONES) = New Coleccion(Of ASISTENCIASSESIONES)
    Public Property BASEANTERIORALABAJA As Decimal?
    ''' <summary>
    ''' CAUSABAJA is the navigation beside IDCAUSADEBAJA.
    ''' </summary>
    Public Overridable Property CAUSABAJA As ENUMERACIONES
    ''' <summary>
    ''' Address fields come twice, main and notification, and the suffix varies:
    ''' CODIGOMUNICIPIONOTIFICACION versus CODIGOPOSTALNOTIFICACIONES.
    ''' </summary>
    Public Property CODIGOMUNICIPIO As String
    Public Property CODIGOMUNICIPIONOTIFICACION As String
    Public Property CODIGOPOSTAL As String
    Public Property CODIGOPOSTALNOTIFICACIONES As String
    ''' <summary>
    ''' The COMPLEMENTOCARRERA fields are Integer?, one per letter group.
    ''' </summary>
    Public Property COMPLEMENTOCARRERAA1 As Integer?
    Public Property COMPLEMENTOCARRERAA2 As Integer?
    Public Property COMPLEMENTOCARRERAB As Integer?
    Public Property COMPLEMENTOCARRERAC1 As Integer?
    Public Property COMPLEMENTOCARRERAC2 As Integer?
    Public Property COMPLEMENTOCARRERAE As Integer?
    Public Overridable Property CONTRATOS As CONTRATOS
    Public Property CORREOELECTRONICO As String
    ''' <summary>
    ''' CUENTABANCARIA, CUENTABANCARIADIPUTADO and CUENTABANCARIAPARTIDO are three independent
    ''' strings.
    ''' </summary>
    Public Property CUENTABANCARIA As String
    Public Property CUENTABANCARIADIPUTADO As String
    Public Property CUENTABANCARIAPARTIDO As String
    Public Overridable Property CUENTASCOTIZACIONPATRONAL As CUENTASCOTIZACIONPATRONAL
    ''' <summary>
    ''' CUOTASINDICAL1 and CUOTASINDICAL2 are Decimal?, and IDSINDICATO1 and IDSINDICATO2 are bare
    ''' ids.
    ''' </summary>
    Public Property CUOTASINDICAL1 As Decimal?
    Public Property CUOTASINDICAL2 As Decimal?
    Public Property DIASACOMPENSARPERSONAS As Decimal?
    Public Overridable Property DIFERENCIAPAGODELEGADO As Coleccion(Of DIFERENCIAPAGODELEGADO) = New Coleccion(Of DIFERENCIAPAGODELEGADO)
    Public Overridable Property DIFERENCIATRIENIOS As Coleccion(Of DIFERENCIATRIENIOS) = New Coleccion(Of DIFERENCIATRIENIOS)
    Public Overridable Property ENFERMEDADES As Coleccion(Of ENFERMEDADES) = New Coleccion(Of ENFERMEDADES)
    ''' <summary>
    ''' Of the numbered navigations, only ENUMERACIONES3 and ENUMERACIONES6 have aliases,
    ''' TIPOPERSONAL and DEPARTAMENTO. IDDEPARTAMENTO is a separate column that nothing here ties to
    ''' ENUMERACIONES6.
    ''' </summary>
    Public Overridable Property ENUMERACIONES As ENUMERACIONES
    Public Overridable Property ENUMERACIONES3 As ENUMERACIONES
    Public Overridable Property ENUMERACIONES6 As ENUMERACIONES
    Public Overridable Property ENUMERACIONES8 As ENUMERACIONES
    Public Property ESTANCIAYMANUTENCION As Decimal?
    Public Overridable Property EXCEPCIONESINCIDENCIAS As Coleccion(Of EXCEPCIONESINCIDENCIAS) = New Coleccion(Of EXCEPCIONESINCIDENCIAS)
    Public Overridable Property EXCEPCIONESPERMISOS As Coleccion(Of EXCEPCIONESPERMISOS) = New Coleccion(Of EXCEPCIONESPERMISOS)
    ''' <summary>
    ''' All the start and end dates are nullable, with the comparison behaviour on Nothing that If
    ''' and Where give.
    ''' </summary>
    Public Property FECHAALTA As Date?
    Public Property FECHAALTADIETAS As Date?
    Public Property FECHABAJA As Date?
    Public Property FECHABAJADIETAS As Date?
    Public Property FECHABAJASEGURIDADSOCIAL As Date?
    Public Property FECHACUMPLIMIENTOTRIENIO As Date?
    Public Property FECHANACIMIENTO As Date?
    ''' <summary>
    ''' FICHEROS is the navigation beside IDFICHEROFOTO, and loading it loads the whole image array.
    ''' </summary>
    Public Overridable Property FICHEROS As FICHEROS
    Public Overridable Property FORMACION As Coleccion(Of FORMACION) = New Coleccion(Of FORMACION)
    Public Property GRUPOFUNCIONARIODESCRIPCION As String
    Public Overridable Property HIJOS As Coleccion(Of HIJOS) = New Coleccion(Of HIJOS)
    Public Overridable Property HISTORICOIRPF As Coleccion(Of HISTORICOIRPF) = New Coleccion(Of HISTORICOIRPF)
    Public Overridable Property HORARIOSPERSONAS As Coleccion(Of HORARIOSPERSONAS) = New Coleccion(Of HORARIOSPERSONAS)
    Public Overridable Property HORASEXTRAS As Coleccion(Of HORASEXTRAS) = New Coleccion(Of HORASEXTRAS)
    Public Overridable Property HORASMES As Coleccion(Of HORASMES) = New Coleccion(Of HORASMES)
    Public Overridable Property HUELGAS As Coleccion(Of HUELGAS) = New Coleccion(Of HUELGAS)
    Public Property IDCAUSADEBAJA As Integer?
    Public Property IDCONTRATO As Integer?
    Public Property IDCUENTACOTIZACIONPATRONAL As Integer?
    Public Property IDDEPARTAMENTO As Integer?
    Public Property IDFICHEROFOTO As Integer?
    Public Property IDGRUPOFUNCIONARIO As Integer?
    ''' <summary>
    ''' IDIOMAS is a single Integer? despite its plural name.
    ''' </summary>
    Public Property IDIOMAS As Integer?
    Public Property IDMUNICIPIOS As Integer?
    Public Property IDMUTUA As Integer?
    Public Property IDOCUPACION As Integer?
    Public Property IDPERIODOS As Integer?
    Public Property IDREGIMEN As Integer?
    Public Property IDSEXO As Integer?
    Public Property IDSINDICATO1 As Integer?
    Public Property IDSINDICATO2 As Integer?
    Public Property IDSITUACIONACTUALIRPF As Integer?
    Public Property IDTIPO As Integer?
    Public Property IMPORTETRIENIOADMINISTRACION As Decimal?
    Public Property IMPORTETRIENIOADMINISTRACIONPAGAEXTRA As Decimal?
    Public Property IMPORTEULTIMANOMINA As Decimal?
    Public Overridable Property INCIDENCIAS As Coleccion(Of INCIDENCIAS) = New Coleccion(Of INCIDENCIAS)
    Public Property INGRADMNAUTO As Date?
    Public Property KILOMETROS As Decimal?
    Public Property LISTABLEPARAELHORARIO As Boolean
    Public Overridable Property MATERNIDADES As Coleccion(Of MATERNIDADES) = New Coleccion(Of MATERNIDADES)
    Public Overridable Property MUNICIPIOS As MUNICIPIOS
    Public Property NIF As String
    Public Property NIVEL As Integer?
    Public Property NIVELPUESTODETRABAJOACTUAL As Integer?
    Public Property NOMBRE As String
    Public Property NOMBREPARTIDOPOLITICOACTUAL As String
    Public Overridable Property NOMINATRABAJADORCABECERA As Coleccion(Of NOMINATRABAJADORCABECERA) = New Coleccion(Of NOMINATRABAJADORCABECERA)
    Public Property NUMEROAFILIACIONMUTUA As String
    Public Property NUMEROPLURIEMPLEO As Integer?
    Public Property NUMEROQUINQUENIO As Integer?
    Public Property NUMEROSEXENIO As Integer?
    Public Property PEAJESAUTOPISTA As Decimal?
    Public Overridable Property PERIODOS As PERIODOS
    Public Overridable Property PERMISOSSINRETRIBUCION As Coleccion(Of PERMISOSSINRETRIBUCION) = New Coleccion(Of PERMISOSSINRETRIBUCION)
    Public Overridable Property PERSONASLEGISLATURAS As Coleccion(Of PERSONASLEGISLATURAS) = New Coleccion(Of PERSONASLEGISLATURAS)
    ''' <summary>
    ''' The navigation name does not match its type, MODALIDADESRETRIBUTIVAS.
    ''' </summary>
    Public Overridable Property PERSONAS_IDMODALIDADRETRIBUTIVA As Coleccion(Of MODALIDADESRETRIBUTIVAS) = New Coleccion(Of MODALIDADESRETRIBUTIVAS)
    Public Property PERTENECEAMESA As Boolean
    Public Overridable Property PICADAS As Coleccion(Of PICADAS) = New Coleccion(Of PICADAS)
    ''' <summary>
    ''' A non-nullable Decimal that reads 0 when unset, unlike NUMEROPLURIEMPLEO.
    ''' </summary>
    Public Property PLURIEMPLEO As Decimal
    Public Property POBLACION As String
    Public Property POBLACIONNOTIFICACIONES As String
    Public Overridable Property PRESTAMOS As Coleccion(Of PRESTAMOS) = New Coleccion(Of PRESTAMOS)
    Public Overridable Property PRODUCTIVIDAD As Coleccion(Of PRODUCTIVIDAD) = New Coleccion(Of PRODUCTIVIDAD)
    Public Property PROVINCIA As String
    Public Property PROVINCIANOTIFICACIONES As String
    Public Property PUEDETELETRABAJAR As Boolean
    ''' <summary>
    ''' PUESTODETRABAJOACTUAL is Decimal?, while NIVELPUESTODETRABAJOACTUAL is Integer?.
    ''' </summary>
    Public Property PUESTODETRABAJOACTUAL As Decimal?
    Public Overridable Property PUESTOSTRABAJO As Coleccion(Of PUESTOSTRABAJO) = New Coleccion(Of PUESTOSTRABAJO)
    Public Property QUINQUENIO As Boolean
    Public Overridable Property REDUCCIONDEJORNADA As Coleccion(Of REDUCCIONDEJORNADA) = New Coleccion(Of REDUCCIONDEJORNADA)
    Public Property RENUNCIADIETA As Boolean
    Public Property RENUNCIAKMS As Boolean
    Public Property SEGUROACCIDENTE As Decimal?
    Public Property SEXENIOS As Boolean
    ''' <summary>
    ''' SEXO is the navigation beside IDSEXO.
    ''' </summary>
    Public Overridable Property SEXO As ENUMERACIONES
    ''' <summary>
    ''' SITUACIONACTUALIRPF.PERSONAS holds rows of this type, linked by IDSITUACIONACTUALIRPF.
    ''' </summary>
    Public Overridable Property SITUACIONACTUALIRPF As SITUACIONACTUALIRPF
    Public Overridable Property TARJETAS As Coleccion(Of TARJETAS) = New Coleccion(Of TARJETAS)
    Public Overridable Property TELETRABAJO As Coleccion(Of TELETRABAJO) = New Coleccion(Of TELETRABAJO)
    Public Property TIPOPERSONALDESCRIPCION As String
    Public Overridable Property TIPOSSESIONES As Coleccion(Of TIPOSSESIONES) = New Coleccion(Of TIPOSSESIONES)
    Public Overridable Property TRABAJADORTIEMPOPARCIAL As Coleccion(Of TRABAJADORTIEMPOPARCIAL) = New Coleccion(Of TRABAJADORTIEMPOPARCIAL)
    Public Property TRATAMIENTO As String
    ''' <summary>
    ''' One Integer? per letter group. The PARLAMENTO series also has A-suffixed twins, such as
    ''' TRIENIOSPARLAMENTOA1A, that are separate columns.
    ''' </summary>
    Public Property TRIENIOSADMINISTRACIONA1 As Integer?
    Public Property TRIENIOSADMINISTRACIONA2 As Integer?
    Public Property TRIENIOSADMINISTRACIONB As Integer?
    Public Property TRIENIOSADMINISTRACIONC1 As Integer?
    Public Property TRIENIOSADMINISTRACIONC2 As Integer?
    Public Property TRIENIOSADMINISTRACIONE As Integer?
    Public Property TRIENIOSPARLAMENTOA1 As Integer?
    Public Property TRIENIOSPARLAMENTOA1A As Integer?
    Public Property TRIENIOSPARLAMENTOA2 As Integer?
    Public Property TRIENIOSPARLAMENTOA2A As Integer?
    Public Property TRIENIOSPARLAMENTOB As Integer?
    Public Property TRIENIOSPARLAMENTOBA As Integer?
    Public Property TRIENIOSPARLAMENTOC1 As Integer?
    Public Property TRIENIOSPARLAMENTOC1A As Integer?
    Public Property TRIENIOSPARLAMENTOC2 As Integer?
    Public Property TRIENIOSPARLAMENTOC2A As Integer?
    Public Property TRIENIOSPARLAMENTOE As Integer?
    Public Property TRIENIOSPARLAMENTOEA As Integer?
    ''' <summary>
    ''' An alias with no setter over ENUMERACIONES3. It is Nothing when that navigation is, and LINQ
    ''' to Entities cannot translate it.
    ''' </summary>
    Public ReadOnly Property TIPOPERSONAL As ENUMERACIONES
        Get
            Return ENUMERACIONES3
        End Get
    End Property
    ''' <summary>
    ''' An alias over ENUMERACIONES6, not tied to the IDDEPARTAMENTO column.
    ''' </summary>
    Public ReadOnly Property DEPARTAMENTO As ENUMERACIONES
        Get
            Return ENUMERACIONES6
        End Get
    End Property
End Class

Partial Public Class PERSONASCURSOS
    Public Property IDPERSONASCURSOS As Integer
    Public Property CONVOCANTE As String
    Public Property DEDICACION As String
    Public Property FECHAFINCURSO As Date?
    Public Property FECHAFINPERIODO As Date?
    Public Property FECHAINICIOCURSO As Date?
    Public Property FECHAINICIOPERIODO As Date?
    ''' <summary>
    ''' HORASNUCLEARES and HORASTOTALES are Decimal?, and nothing here checks that one is within the
    ''' other.
    ''' </summary>
    Public Property HORASNUCLEARES As Decimal?
    Public Property HORASTOTALES As Decimal?
    Public Property IDSOLICITUD As Integer?
    Public Property IDUNIVERSIDADEXTERNA As Integer?
    Public Property NOMBRE As String
    ''' <summary>
    ''' NUMDOCUMENTO is Integer?, so leading zeros in a document number are not kept.
    ''' </summary>
    Public Property NUMDOCUMENTO As Integer?
End Class

Partial Public Class PERSONASLEGISLATURAS
    Public Property IDPERSONASLEGISLATURAS As Integer
    ''' <summary>
    ''' The CANTIDAD and PORCENTAJE pairs are stored separately, and neither is computed from the
    ''' other here.
    ''' </summary>
    Public Property CANTIDADAPARTIDO As Decimal?
    Public Property CANTIDADAPERSONA As Decimal?
    ''' <summary>
    ''' Independent of PERSONAS.CUENTABANCARIA and PARTIDOSPOLITICOS.IBAN.
    ''' </summary>
    Public Property CUENTABANCARIA As String
    Public Property FECHAFIN As Date?
    Public Property FECHAINICIO As Date?
    Public Property IDLEGISLATURA As Integer?
    Public Property IDPARTIDOPOLITICO As Integer?
    Public Property IDPERSONA As Integer?
    Public Overridable Property LEGISLATURAS As LEGISLATURAS
    Public Overridable Property PARTIDOSPOLITICOS As PARTIDOSPOLITICOS
    Public Overridable Property PERSONAS As PERSONAS
    Public Property PORCENTAJEAPARTIDO As Decimal?
    Public Property PORCENTAJEAPERSONA As Decimal?
End Class

Partial Public Class PICADAS
    Public Property IDPICADA As Integer
    ''' <summary>
    ''' HORA is a Date? holding both day and time.
    ''' </summary>
    Public Property HORA As Date?
    ''' <summary>
    ''' Refers to INCIDENCIASCONTROLHORARIO, the type of the navigation below, even though
    ''' INCIDENCIAS has a key of the same name.
    ''' </summary>
    Public Property IDINCIDENCIA As Integer?
    Public Property IDPERSONA As Integer?
    Public Overridable Property INCIDENCIASCONTROLHORARIO As INCIDENCIASCONTROLHORARIO
    Public Overridable Property PERSONAS As PERSONAS
End Class

Partial Public Class PLANTILLAS
    Public Property IDPLANTILLA As Integer
    Public Property IDGRUPOPLANTILLA As Integer?
    Public Property CODIGO As String
    Public Property DESCRIPCION As String
    ''' <summary>
    ''' FICHEROS is the navigation beside IDFICHERO, and loading it brings the template's whole byte
    ''' array into memory.
    ''' </summary>
    Public Overridable Property FICHEROS As FICHEROS
    Public Property IDFICHERO As Integer?
End Class

Partial Public Class PRESTAMOS
    Public Property IDPRESTAMOS As Integer
    Public Property AMORTIZACION As String
    Public Overridable Property AMORTIZACIONESPRESTAMOS As Coleccion(Of AMORTIZACIONESPRESTAMOS) = New Coleccion(Of AMORTIZACIONESPRESTAMOS)
    ''' <summary>
    ''' FECHAINICIO is non-nullable and FECHAFIN nullable. IMPORTE, MESES and SALDO are stored and
    ''' not recomputed here from AMORTIZACIONESPRESTAMOS.
    ''' </summary>
    Public Property FECHAFIN As Date?
    Public Property FECHAINICIO As Date
    Public Property IDNOMINAINICIO As Integer?
    Public Property IDPERSONA As Integer?
    Public Property IMPORTE As Decimal?
    Public Property MESES As Integer?
    Public Overridable Property PERSONAS As PERSONAS
    Public Property SALDO As Decimal?
End Class

Partial Public Class PROCESOS
    ''' <summary>
    ''' Holds only its key.
    ''' </summary>
    Public Property IDPROCESOS As Integer
End Class

Partial Public Class PRODUCTIVIDAD
    Public Property IDPRODUCTIVIDAD As Integer
    Public Property AÑO As Integer?
    Public Property IDNOMINAS As Integer?
    Public Property IDPERSONA As Integer?
    ''' <summary>
    ''' IMPORTEMES, IMPORTEPAGADO and IMPORTETOTAL are stored side by side, and nothing here checks
    ''' that they add up.
    ''' </summary>
    Public Property IMPORTEMES As Decimal?
    Public Property IMPORTEPAGADO As Decimal?
    Public Property IMPORTETOTAL As Decimal?
    Public Property MES As Integer?
End Class

Partial Public Class PROFESORESCURSOS
    Public Property IDPROFESORESCURSOS As Integer
    ''' <summary>
    ''' ASIGNATURA is a plain string.
    ''' </summary>
    Public Property ASIGNATURA As String
End Class

Partial Public Class PROVINCIAS
    Public Property IDPROVINCIAS As Integer
    ''' <summary>
    ''' CODIGOPROVINCIA is a string, so leading zeros are kept.
    ''' </summary>
    Public Property CODIGOPROVINCIA As String
    Public Property NOMBRE As String
End Class

Partial Public Class PUESTOSTRABAJO
    Public Property IDPUESTOSTRABAJO As Integer
    Public Overridable Property CARGOSPARLAMENTARIOS As CARGOSPARLAMENTARIOS
    Public Overridable Property CENTROCOSTES As CENTROCOSTES
    Public Overridable Property CONCEPTOSPUESTOSDETRABAJO As Coleccion(Of CONCEPTOSPUESTOSDETRABAJO) = New Coleccion(Of CONCEPTOSPUESTOSDETRABAJO)
    ''' <summary>
    ''' EPIGRAFE, GRUPOTARIFA, NIVEL, IDOCUPACION and IDGRUPOFUNCIONARIO also exist on
    ''' TIPOSPUESTOSTRABAJO. Each row holds its own copy, and nothing here copies them from the
    ''' type.
    ''' </summary>
    Public Property EPIGRAFE As String
    Public Property FECHAFIN As Date?
    Public Property FECHAINICIO As Date?
    Public Property GRUPOTARIFA As Integer?
    Public Property IDCARGOPARLAMENTARIO As Integer?
    Public Property IDCENTROCOSTES As Integer?
    Public Property IDGRUPOFUNCIONARIO As Integer?
    Public Property IDOCUPACION As Integer?
    Public Property IDPERSONA As Integer?
    Public Property IDTIPO As Integer?
    Public Property IDTIPOPUESTOTRABAJO As Integer?
    ''' <summary>
    ''' A non-nullable Boolean, False on a new instance.
    ''' </summary>
    Public Property LIQUIDAPAGA As Boolean
    Public Property NIVEL As Integer?
    Public Overridable Property PERSONAS As PERSONAS
    Public Overridable Property TIPOPERSONA As ENUMERACIONES
    ''' <summary>
    ''' TIPOSPUESTOSTRABAJO's key is named IDTIPOPUESTO, while the column here is
    ''' IDTIPOPUESTOTRABAJO.
    ''' </summary>
    Public Overridable Property TIPOSPUESTOSTRABAJO As TIPOSPUESTOSTRABAJO
End Class

Partial Public Class REDUCCIONDEJORNADA
    Public Property IDREDUCCIONDEJORNADA As Integer
    Public Overridable Property CENTROCOSTES As CENTROCOSTES
    ''' <summary>
    ''' FECHA is stored beside FECHAINICIO and FECHAFIN, and is not derived from either.
    ''' </summary>
    Public Property FECHA As Date?
    Public Property FECHAFIN As Date?
    Public Property FECHAINICIO As Date?
    Public Property IDCENTROCOSTES As Integer?
    Public Property IDPERSONA As Integer?
    Public Property PORCENTAJEDEREDUCCION As Decimal?
End Class

Partial Public Class RELOJES
    Public Property IDRELOJ As Integer
    Public Property ACTIVO As Boolean
    Public Property CONTRASENNA As String
    Public Property DESCRIPCION As String
    Public Property IP As String
    ''' <summary>
    ''' PUERTO is Integer?, and ACTIVO is a non-nullable Boolean.
    ''' </summary>
    Public Property PUERTO As Integer?
    Public Property USUARIO As String
End Class

Partial Public Class RETENCIONJUDICIAL
    Public Property IDRETENCIONJUDICIAL As Integer
    Public Property DESCRIPCION As String
    Public Property IBAN As String
    Public Property JUZGADO As String
    ''' <summary>
    ''' Rows are reached from DEDUCCIONESRETENCIONESJUDICI through its RETENCIONJUDICIAL navigation.
    ''' </summary>
    Public Property REFERENCIAFICHERO As String
End Class

Partial Public Class SALAS
    ''' <summary>
    ''' Reached from CURSOS through the navigation named SALASTABLE.
    ''' </summary>
    Public Property IDSALA As Integer
    Public Property DENOMINACION As String
    Public Property IDUBICACION As Integer?
End Class

Partial Public Class SERVICIOS
    ''' <summary>
    ''' Holds only its key.
    ''' </summary>
    Public Property IDSERVICIOS As Integer
End Class

Partial Public Class SESIONES
    Public Property IDSESION As Integer
    Public Overridable Property ASISTENCIASSESIONES As Coleccion(Of ASISTENCIASSESIONES) = New Coleccion(Of ASISTENCIASSESIONES)
    Public Property DESCRIPCION As String
    Public Property FECHAHORAINICIO As Date?
    ''' <summary>
    ''' IDTIPO and IDTURNO are bare ids, and FECHAHORAINICIO holds both day and time.
    ''' </summary>
    Public Property IDTIPO As Integer?
    Public Property IDTURNO As Integer?
End Class

Partial Public Class SITUACIONACTUALIRPF
    Public Property IDSITUACIONACTUALIRPF As Integer
    ''' <summary>
    ''' Eleven separate Booleans, so a test for any cause must name each one.
    ''' </summary>
    Public Property CAUSAREGULARIZACION1 As Boolean
    Public Property CAUSAREGULARIZACION10 As Boolean
    Public Property CAUSAREGULARIZACION11 As Boolean
    Public Property CAUSAREGULARIZACION2 As Boolean
    Public Property CAUSAREGULARIZACION3 As Boolean
    Public Property CAUSAREGULARIZACION4 As Boolean
    Public Property CAUSAREGULARIZACION5 As Boolean
    Public Property CAUSAREGULARIZACION6 As Boolean
    Public Property CAUSAREGULARIZACION7 As Boolean
    Public Property CAUSAREGULARIZACION8 As Boolean
    Public Property CAUSAREGULARIZACION9 As Boolean
    Public Property IDSITUACIONFAMILIAR As Integer?
    Public Property NIFCONYUGE As String
    ''' <summary>
    ''' Each new instance starts with an empty PERSONAS collection of its own.
    ''' </summary>
    Public Overridable Property PERSONAS As Coleccion(Of PERSONAS) = New Coleccion(Of PERSONAS)
    Public Property TIPODERETENCIONAAPLICAR As Decimal?
    Public Property TIPODERETENCIONCALCULADO As Decimal?
End Class

Partial Public Class SUBGRUPOSINCIDENCIAS
    Public Property IDSUBGRUPOSINCIDENCIAS As Integer
    Public Property DESCRIPCION As String
    ''' <summary>
    ''' Linked to GRUPOSINCIDENCIAS only by this nullable id.
    ''' </summary>
    Public Property IDGRUPOINCIDENCIA As Integer?
End Class

Partial Public Class TARIFACOTIZACION
    ''' <summary>
    ''' Holds only its key.
    ''' </summary>
    Public Property IDTARIFACOTIZACION As Integer
End Class

Partial Public Class TARJETAS
    Public Property IDTARJETA As Integer
    ''' <summary>
    ''' NUMEROTARJETA is a string, so leading zeros are kept. ESMAESTRA is a non-nullable Boolean.
    ''' </summary>
    Public Property ESMAESTRA As Boolean
    Public Property FECHAALTA As Date?
    Public Property FECHABAJA As Date?
    Public Property IDPERSONA As Integer?
    Public Property NUMEROTARJETA As String
    Public Overridable Property PERSONAS As PERSONAS
End Class

Partial Public Class TELETRABAJO
    Public Property IDTELETRABAJO As Integer
    Public Property FECHAINICIO As Date?
    Public Property IDPERSONA As Integer?
    ''' <summary>
    ''' One Boolean per weekday from Monday to Friday, with none for the weekend. Date.DayOfWeek
    ''' must be mapped by hand, for example DayOfWeek.Monday (value 1) to LUNES.
    ''' </summary>
    Public Property JUEVES As Boolean
    Public Property LUNES As Boolean
    Public Property MARTES As Boolean
    Public Property MIERCOLES As Boolean
    Public Property VIERNES As Boolean
End Class

Partial Public Class TIPOSESTADOSASISTENCIA
    Public Property IDTIPOESTADOASISTENCIA As Integer
    Public Property ESTADO As String
    ''' <summary>
    ''' Each new instance starts with an empty collection.
    ''' </summary>
    Public Overridable Property POSIBLESESTADOSASISTENCIA As Coleccion(Of POSIBLESESTADOSASISTENCIA) = New Coleccion(Of POSIBLESESTADOSASISTENCIA)
End Class

Partial Public Class POSIBLESESTADOSASISTENCIA
    Public Property IDPOSIBLEESTADOASISTENCIA As Integer
    ''' <summary>
    ''' Both ids are bare, with no navigation, so the type named by IDTIPOESTADOASISTENCIASIGUIENTE
    ''' is found by query.
    ''' </summary>
    Public Property IDTIPOESTADOASISTENCIA As Integer?
    Public Property IDTIPOESTADOASISTENCIASIGUIENTE As Integer?
End Class

Partial Public Class TIPOSOCUPACIONES
    ''' <summary>
    ''' Holds only its key.
    ''' </summary>
    Public Property IDTIPOSOCUPACIONES As Integer
End Class

Partial Public Class TIPOSPUESTOSTRABAJO
    Public Property IDTIPOPUESTO As Integer
    Public Overridable Property CONCEPTOSTIPOSPUESTOSTRABAJO As Coleccion(Of CONCEPTOSTIPOSPUESTOSTRABAJO) = New Coleccion(Of CONCEPTOSTIPOSPUESTOSTRABAJO)
    Public Property DESCRIPCION As String
    Public Property EPIGRAFE As String
    ''' <summary>
    ''' FECHABAJA is nullable, with the same comparison behaviour on Nothing as the other optional
    ''' dates.
    ''' </summary>
    Public Property FECHABAJA As Date?
    Public Property GRUPOTARIFA As Integer?
    Public Property IDGRUPOFUNCIONARIO As Integer?
    Public Property IDOCUPACION As Integer?
    Public Property IDTIPOPERSONA As Integer?
    Public Property NIVEL As Integer?
End Class

Partial Public Class TIPOSSESIONES
    Public Property IDTIPOSSESIONES As Integer
    Public Property DESCRIPCION As String
    Public Overridable Property ENUMERACIONES As ENUMERACIONES
    Public Property IDPERSONA As Integer?
    Public Property IDTIPOSESION As Integer?
    ''' <summary>
    ''' The alias has the class's own name, so inside this class the bare name TIPOSSESIONES means
    ''' this property and the type must be qualified.
    ''' </summary>
    Public ReadOnly Property TIPOSSESIONES As ENUMERACIONES
        Get
            Return ENUMERACIONES
        End Get
    End Property
End Class

Partial Public Class TIPOSTRAMOS
    Public Property IDTIPOTRAMOS As Integer
    ''' <summary>
    ''' Most of the descriptive columns are plain strings with no fixed values here.
    ''' </summary>
    Public Property ANTIGUEDADRECONOCIDACD As String
    Public Property ANTIGUEDADRECONOCIDALEY30 As String
    Public Property APDO23CV As String
    Public Property CODIGO As String
    Public Property CODIGOMINIMOTRAMOSACUMULADOS As String
    Public Property CODREGAPLXML As String
    ''' <summary>
    ''' COTIZACIONTRABAJADORDYFP and COTIZATRABAJADORCC are named differently but are both
    ''' non-nullable Booleans.
    ''' </summary>
    Public Property COTIZACIONTRABAJADORDYFP As Boolean
    Public Property COTIZATRABAJADORCC As Boolean
    Public Property DESCRIPCION As String
    Public Property DIASNOPRECEPTIVOS As Decimal?
    Public Property DIASPRECEPTIVOS As Decimal?
    ''' <summary>
    ''' IDCODIGOTRAMOACUMULA is a bare id, with no navigation to the band it names.
    ''' </summary>
    Public Property IDCODIGOTRAMOACUMULA As Integer?
    Public Property MODIFICABLE As Boolean
    Public Property RESTAENACUMULADO As Boolean
    Public Property TIPOFICXML As String
    Public Property SOLICITADOALUSUARIO As Boolean
    Public Property SEMANDAIMPORTEEMPRESA As Boolean
    ''' <summary>
    ''' TIPOFICHEROXML is the navigation beside this id, while TIPOFICXML is a separate string that
    ''' nothing synchronises with it.
    ''' </summary>
    Public Property IDTIPOFICHEROXML As Integer?
    Public Overridable Property TIPOFICHEROXML As ENUMERACIONES
End Class

Partial Public Class TRABAJADORTIEMPOPARCIAL
    Public Property IDTRABAJADORTIEMPOPARCIAL As Integer
    Public Overridable Property CENTROCOSTES As CENTROCOSTES
    Public Property FECHAFIN As Date?
    Public Property FECHAINICIO As Date?
    Public Property IDCENTROCOSTES As Integer?
    Public Property IDPERSONA As Integer?
    ''' <summary>
    ''' PORCENTAJEPARCIALIDAD is Decimal?, with no range check here.
    ''' </summary>
    Public Property PORCENTAJEPARCIALIDAD As Decimal?
End Class

Partial Public Class TRAMOSSILTRA
    Public Property IDTRAMOSILTRA As Integer
    ''' <summary>
    ''' The PORCENTAJE and IMPORTE columns are stored side by side, and no amount is computed here
    ''' from a percentage.
    ''' </summary>
    Public Property CONTCOMUNIMPORTEEMPR As Decimal?
    Public Property CONTCOMUNIMPORTETRAB As Decimal?
    Public Property CONTCOMUNPORCENTEMPR As Decimal?
    Public Property CONTCOMUNPORCENTTRAB As Decimal?
    Public Property DESEMPLEOIMPORTEEMPRESA As Decimal?
    Public Property DESEMPLEOIMPORTETRABAJADOR As Decimal?
    Public Property DESEMPLEOPORCENTAJEEMPRESA As Decimal?
    Public Property DESEMPLEOPORCENTAJETRABAJADOR As Decimal?
    Public Property FOGASAIMPORTEEMPRESA As Decimal?
    Public Property FOGASAIMPORTETRABAJADOR As Decimal?
    Public Property FOGASAPORCENTAJEEMPRESA As Decimal?
    Public Property FOGASAPORCENTAJETRABAJADOR As Decimal?
    Public Property FORMACIONPROFIMPORTEEMPR As Decimal?
    Public Property FORMACIONPROFIMPORTETRAB As Decimal?
    Public Property FORMACIONPROFPORCENTEMPR As Decimal?
    Public Property FORMACIONPROFPORCENTTRAB As Decimal?
    Public Property IDPERIODOSILTRA As Integer?
    ''' <summary>
    ''' IDTIPOTRAMO and IDTIPOTRAMOS are two separate columns beside the TIPOSTRAMOS navigation.
    ''' </summary>
    Public Property IDTIPOTRAMO As Integer?
    Public Property IDTIPOTRAMOS As Integer?
    Public Property IMPORTE As Decimal?
    Public Property IMPORTEEMPRESA As Decimal?
    Public Property IMPORTEGLOBAL As Decimal?
    Public Property IMPORTETRABAJADOR As Decimal?
    Public Property IMSEMPRESA As Decimal?
    Public Property IMSIMPORTEEMPRESA As Decimal?
    Public Property ITEMPRESA As Decimal?
    Public Property ITIMPORTEEMPRESA As Decimal?
    Public Overridable Property PERIODOSSILTRA As PERIODOSSILTRA
    Public Property PORCENTAJEEMPRESA As Decimal?
    Public Property PORCENTAJETRABAJADOR As Decimal?
    Public Overridable Property TIPOSTRAMOS As TIPOSTRAMOS
End Class

Partial Public Class TURNOSTEMPORALES
    Public Property IDTURNO As Integer
    Public Property FECHAFIN As Date?
    ''' <summary>
    ''' FECHAINICIO is non-nullable, while FECHAFIN is nullable.
    ''' </summary>
    Public Property FECHAINICIO As Date
    Public Property IDHORARIO As Integer?
    Public Property IDHORARIOPERSONA As Integer?
End Class

Partial Public Class USUARIOS
    Public Property IDUSUARIO As Integer
    Public Property IDGRUPO As Integer?
    ''' <summary>
    ''' NOMBRE and USUARIO are separate strings, and USUARIO is compared case-sensitively in memory.
    ''' </summary>
    Public Property NOMBRE As String
    Public Property USUARIO As String
End Class

Partial Public Class VALIDACIONDOCUMENTOS
    Public Property IDVALIDACIONDOCUMENTOS As Integer
    Public Property CSV As String
    ''' <summary>
    ''' HASHFICHERO and RUTAFICHERO are plain strings, and nothing here computes or checks the hash.
    ''' </summary>
    Public Property HASHFICHERO As String
    Public Property IDTIPODOCUMENTO As Integer?
    Public Property RUTAFICHERO As String
End Class

Partial Public Class VALORESNOMINA
    Public Property IDVALNOMINA As Integer
    Public Property COMCARRA1 As Decimal?
    Public Property COMCARRA2 As Decimal?
    Public Property COMCARRB As Decimal?
    Public Property COMCARRC1 As Decimal?
    Public Property COMCARRC2 As Decimal?
    Public Property COMCARRE As Decimal?
    Public Property FECHAFIN As Date?
    ''' <summary>
    ''' The start date is spelled FECHAINCIO, so code and queries must use that spelling.
    ''' </summary>
    Public Property FECHAINCIO As Date?
    ''' <summary>
    ''' The TRIADM, TRIPAR and COMCARR values are Decimal?, one per letter group, each TRI value
    ''' with an X-suffixed twin that is a separate column.
    ''' </summary>
    Public Property TRIADMA1 As Decimal?
    Public Property TRIADMA1X As Decimal?
    Public Property TRIADMA2 As Decimal?
    Public Property TRIADMA2X As Decimal?
    Public Property TRIADMB As Decimal?
    Public Property TRIADMBX As Decimal?
    Public Property TRIADMC1 As Decimal?
    Public Property TRIADMC1X As Decimal?
    Public Property TRIADMC2 As Decimal?
    Public Property TRIADMC2X As Decimal?
    Public Property TRIADME As Decimal?
    Public Property TRIADMEX As Decimal?
    Public Property TRIPARA1 As Decimal?
    Public Property TRIPARA1X As Decimal?
    Public Property TRIPARA2 As Decimal?
    Public Property TRIPARA2X As Decimal?
    Public Property TRIPARB As Decimal?
    Public Property TRIPARBX As Decimal?
    Public Property TRIPARC1 As Decimal?
    Public Property TRIPARC1X As Decimal?
    Public Property TRIPARC2 As Decimal?
    Public Property TRIPARC2X As Decimal?
    Public Property TRIPARE As Decimal?
    Public Property TRIPAREX As Decimal?
End Class

Partial Public Class VEHICULOS
    ''' <summary>
    ''' Holds only its key.
    ''' </summary>
    Public Property IDVEHICULOS As Integer
End Class
