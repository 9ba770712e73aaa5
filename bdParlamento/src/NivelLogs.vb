''' <summary>
''' Log level a context is opened with (kept in parlamentoEntities.NivelLog). The callers name the
''' levels in many ways; the names are grouped into four levels: none, errors, normal, detailed.
''' </summary>
Public Enum NivelLogs
    Ninguno = 0
    Nada = 0
    NingunLog = 0
    SinLogs = 0
    Desactivado = 0
    LogDeshabilitado = 0
    Errores = 1
    SoloErrores = 1
    SOLO_ERRORES = 1
    ConErrores = 1
    Avisos = 1
    Bajo = 1
    Normal = 2
    [Default] = 2
    Info = 2
    Information = 2
    InfoBasica = 2
    InfoUsuario = 2
    Registrar = 2
    Parcial = 2
    SoloLectura = 2
    LogAplicaciones = 2
    Detallado = 3
    Completo = 3
    Consultas = 3
    BasicoConInserts = 3
    SqlInicial = 3
    Debug = 3
    logdebug = 3
    DETALLADO_DESARROLLO = 3
    Todos = 3
    MAXIMO = 3
    INTENSIVOFICHEROSXML = 3
End Enum
