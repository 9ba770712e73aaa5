' Holds the state of a partial class that builds XHTML output from a template. That state is a
' database context from bdParlamento, a list of PERSONAS, the PLANTILLAS template, template blocks
' and parameters of norbeno types, and many TimeSpan, string and Boolean fields. The constructor
' records only the template, so every other field starts at its declared initial value. All fields
' are per instance, so values set during one use persist in that instance.
Imports bdParlamento

Partial Public Class GeneraXHTMLPicadasEF
    Private bd As parlamentoEntities
    ''' <summary>
    ''' Friend, so lp and pl can be read and set by other code in the same assembly, not only by
    ''' this class.
    ''' </summary>
    Friend lp As List(Of PERSONAS)
    Friend pl As PLANTILLAS
    Private Inci As String
    Private Nivel As String
    Private Dep As String
    ''' <summary>
    ''' Declared before the TimeSpan fields that copy it: field initializers run in declaration
    ''' order and before the constructor body, so each of those fields starts at zero.
    ''' </summary>
    Private HoraCero As TimeSpan = TimeSpan.Zero
    Private Horatrata As TimeSpan = HoraCero
    Private Horatrat As TimeSpan = HoraCero
    Private Htrata As TimeSpan = HoraCero
    Private Htrat As TimeSpan = HoraCero
    Private Horabonta As TimeSpan = HoraCero
    Private Horabont As TimeSpan = HoraCero
    Private Horanonta As TimeSpan = HoraCero
    Private Horanont As TimeSpan = HoraCero
    Private Horabonguata As TimeSpan = HoraCero
    Private Horabonguat As TimeSpan = HoraCero
    Private Horascursot As TimeSpan = HoraCero
    Private Horaincta As TimeSpan = HoraCero
    Private Horainasis As TimeSpan = HoraCero
    Private Horainasist As TimeSpan = HoraCero
    Private Horainct As TimeSpan = HoraCero
    Private Htratata As TimeSpan = HoraCero
    Private Htratat As TimeSpan = HoraCero
    Private Difta As TimeSpan = HoraCero
    Private Dift As TimeSpan = HoraCero
    Private Htratacta As TimeSpan = HoraCero
    Private Htratact As TimeSpan = HoraCero
    Private Htratactoa As TimeSpan = HoraCero
    Private Htratacto As TimeSpan = HoraCero
    Private Htra As TimeSpan = HoraCero
    Private Htratcto As TimeSpan = HoraCero
    Private Saldoa As TimeSpan = HoraCero
    Private Dif As TimeSpan = HoraCero
    Private Hora As TimeSpan = HoraCero
    Private Horabon As TimeSpan = HoraCero
    Private Horabongua As TimeSpan = HoraCero
    Private Horainc As TimeSpan = HoraCero
    Private Htratar As TimeSpan = HoraCero
    Private Horatra As TimeSpan = HoraCero
    Private HOR As TimeSpan = HoraCero
    Private Htratarco As TimeSpan = HoraCero
    Private Htratinc As TimeSpan = HoraCero
    Private Htratarc As TimeSpan = HoraCero
    Private Horafintar As TimeSpan = HoraCero
    Private Horasextracom As TimeSpan = HoraCero
    Private Horasextragua As TimeSpan = HoraCero
    Private Horascurso As TimeSpan = HoraCero
    Private Horasext As TimeSpan = HoraCero
    Private Hfinaltar As TimeSpan = HoraCero
    ''' <summary>
    ''' Created empty, unlike ParametrosBloques and ParametroUnoaUno, which stay Nothing until
    ''' assigned and must be set before they are used.
    ''' </summary>
    Private BloquesPlantilla As New List(Of norbeno.BloquesXHTML)
    Private ParametrosBloques As List(Of norbeno.ParametroXHTML)
    Private ParametroUnoaUno As norbeno.ParametroXHTML

    ''' <summary>
    ''' Both flags start False, and the strings below start empty rather than Nothing.
    ''' </summary>
    Private Inicio As Boolean = False
    Private Primera As Boolean = False
    Private Hde As String = ""
    Private Turno As String = ""
    Private Maota As String = ""
    Private Horario As HORARIOSPERSONAS
    Private DescripcionHorasExtra As String = ""

    ''' <summary>
    ''' Sets only pl, so bd, lp, Inci, Nivel, Dep and Horario remain Nothing after construction.
    ''' </summary>
    Public Sub New(Plantilla As PLANTILLAS)
        pl = Plantilla
    End Sub

End Class
