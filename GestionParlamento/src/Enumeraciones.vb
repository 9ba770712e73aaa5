Imports System.Windows

Public Enum TipoAplicacionPersona
    ''' <summary>
    ''' The later members count up from this explicit zero, so SOLO_DATOS_GESTIONECONOMICA is 2.
    ''' </summary>
    SOLO_DATOS_PERSONAL = 0
    SOLO_DATOS_DIPUTADOS
    SOLO_DATOS_GESTIONECONOMICA
End Enum

''' <summary>
''' DEFECTO is zero, so an unassigned PestañaAAbrir field selects it.
''' </summary>
Public Enum PestañaAAbrir
    DEFECTO = 0
    INCIDENCIAS_LIQUIDACIONES
    INCIDENCIAS_NOMINAS
End Enum

Namespace EnumeracionesApp
#Region " Exportación "

Friend Enum EnumTiposFicherosExportacion
    GESTION_ECONOMICA
    DFERIA_PERSONAL
End Enum

Friend Enum EnumTiposFicheros
    COMIDAS
    ''' <summary>
    ''' Utilidades.ListadoTipoFicheros turns this member into id 1 with the description "DIETAS
    ''' MENSUALES", so renaming or reordering members changes what that list shows.
    ''' </summary>
    DIETAS_MENSUALES
End Enum

Friend Enum EnumPersonasExportacion
    TODOS
    PERSONAL
    ALTOS_CARGOS
    DIPUTADOS_EN_ASIGNACION
End Enum

Friend Enum EnumPartidosPoliticosExportar
    TODOS
    PSOE
    PP
    IU
    PARTIDO_ANDALUCISTA
    PODEMOS
    CIUDADANOS
    GRUPO_MIXTO
    CONSEJO_ASESOR
End Enum

#End Region

End Namespace
