Imports System.Data.Objects.DataClasses
Imports bdParlamento
''' <summary>
''' This is a plain data holder with no change notification, so a bound view is not told when a
''' property is reassigned after it is shown.
''' </summary>
Public Class CabeceraFirmadoc
    Public Property Destinatario1 As String
    Public Property Destinatario2 As String
    Public Property DireccionDestinatario As String
    Public Property CodigoPostalMunicipio As String
    Public Property CuentaCorriente As String
    ' Añado la definición de las tres cuentas destino
    Public Property CuentaDestinoMuface As String
    Public Property CuentaDestinoMugeju As String
    Public Property CuentaDestinoIsfas As String
    'Añado la propiedad Nómina para mantenerla y utilizarla cuando llamemos a liquidar Muface y aquí para la
    '     modificación de los conceptos indexados (variación de tipos impositivos, por ejemplo), 
    Public Property Nomina As NOMINAS
    ''' <summary>
    ''' These lists start as Nothing, so they must be assigned before items are added or iterated.
    ''' </summary>
    Public Property ConceptosRetenciones As List(Of ConceptoRetencion)
    Public Property PersonasServiciosEspeciales As List(Of PersonaServicioEspecial)
    Public Property PersonasDerechosPasivos As List(Of PersonaDerechoPasivo)
    Public Property PersonasMugeju As List(Of PersonaMugeju)
    Public Property PersonasIsfas As List(Of PersonaIsfas)
    Public Property TotalTransferencia As Double
    ''' <summary>
    ''' The amount in words is a separate value, not derived from TotalTransferencia, so the two
    ''' must be set together. The same holds for the Muface, Mugeju and Isfas pairs.
    ''' </summary>
    Public Property TotalTransferenciaLetras As String
    'Añado a la clase las totales y total en letras con los totales de MUFACE
    Public Property TotalTransferenciaMuface As Double
    Public Property TotalTransferenciaLetrasMuface As String
    ''' <summary>
    ''' Only Muface has a person count. For Mugeju and Isfas the only count is the Count of their
    ''' lists.
    ''' </summary>
    Public Property TotalPersonasMuface As Integer
    'Añado a la clase las totales y total en letras con los totales de MUGEJU
    Public Property TotalTransferenciaMugeju As Double
    Public Property TotalTransferenciaLetrasMugeju As String
    'Añado a la clase las totales y total en letras con los totales de ISFAS
    Public Property TotalTransferenciaIsfas As Double
    Public Property TotalTransferenciaLetrasIsfas As String
    Public Property TotalTransferenciaDerechosPasivos As Double
    Public Property TotalSeguridadSocialFuncionarios As Double
    Public Property TotalSeguridadSocialLaboralesEventuales As Double
    Public Property TotalSeguridadSocialDiputados As Double
    Public Property Referencia As String
    Public Property DescripcionTipoDerechosPasivos As String
    Public Property DescripcionTipoDerechosPasivosMinusculas As String
    '     AÑADO DESCRIPCION PARA LOS NUEVOS TIPOS DE DERECHOS PASIVOS
    Public Property DescripcionTipoDerechosPasivosNue As String
    Public Property DescripcionTipoDerechosPasivosMinusculasNue As String
    'Esta propiedad representa los datos de las personas que formarán parte de la transferencia a Muface
    Public Property nsmuface As List(Of NOMINATRABAJADORCABECERA)
    Public Property liquidacionesSegSoc As List(Of Liquidaciones)
    Public Property DescripcionNomina As String
    ' Esta propiedad representa la lista con las personas con retenciones con sindicatos
    Public Property LisSindicatos As List(Of PersonaConSindicatos)
    ' Esta propiedad representa las actualizaciones que se mostrarán en otro listado
    Public Property LisPerAporPar As List(Of PersonaConAporPartido)

End Class
