''' <summary>
''' One sick-leave or accident stretch of a payroll month, as EnfermedadMes builds it
''' (Calculos/Nominas.Enfermedad.vb): days and amounts at full pay and in the 60% and 75% bands.
''' </summary>
Public Class enfermedades
    ''' <summary>
    ''' Nullable, so a stretch can be built without a start date or without an end date.
    ''' </summary>
    Public FechaInicio As Date?
    Public FechaFin As Date?
    Public idEnfermedad As Integer
    Public Dias As Double
    Public DiasNormalizada30 As Double
    Public Cuantia As Double
    Public Dias60 As Double
    Public Importe60 As Double
    Public Dias75 As Double
    Public Importe75 As Double
    Public DiasAccidente As Double
    Public DiasMesAccidente As Double
    Public CuantiaAccidente As Double
    Public DiasSinSalario As Double
    Public Importe75Accidente As Double
    Public BaseMensualOriginal As Double
    ' Person, SILTRA period type and full base of the stretch (read by liquidaciones.CompletaPeriodosSiltra).
    Public DNITRABAJADOR As String
    Public IDTIPOPERIODOTRAMO As Integer
    ''' <summary>
    ''' Not set by the constructor, so it reads 0 until the caller assigns it.
    ''' </summary>
    Public BaseEnfermedad100x100 As Double

    ''' <summary>
    ''' Sets sixteen fields by position; DNITRABAJADOR, IDTIPOPERIODOTRAMO and BaseEnfermedad100x100
    ''' are not parameters, so they stay Nothing or 0 until assigned after construction. Fifteen
    ''' Double parameters sit side by side, so passing two of them in the wrong order still compiles
    ''' and silently swaps amounts.
    ''' </summary>
    Public Sub New(FechaInicio As Date?, FechaFin As Date?, idEnfermedad As Integer, Dias As Double, DiasNormalizada30 As Double, Cuantia As Double,
                   Dias60 As Double, Importe60 As Double, Dias75 As Double, Importe75 As Double, DiasAccidente As Double, DiasMesAccidente As Double,
                   CuantiaAccidente As Double, DiasSinSalario As Double, Importe75Accidente As Double, BaseMensualOriginal As Double)
        Me.FechaInicio = FechaInicio
        Me.FechaFin = FechaFin
        Me.idEnfermedad = idEnfermedad
        Me.Dias = Dias
        Me.DiasNormalizada30 = DiasNormalizada30
        Me.Cuantia = Cuantia
        Me.Dias60 = Dias60
        Me.Importe60 = Importe60
        Me.Dias75 = Dias75
        Me.Importe75 = Importe75
        Me.DiasAccidente = DiasAccidente
        Me.DiasMesAccidente = DiasMesAccidente
        Me.CuantiaAccidente = CuantiaAccidente
        Me.DiasSinSalario = DiasSinSalario
        Me.Importe75Accidente = Importe75Accidente
        Me.BaseMensualOriginal = BaseMensualOriginal
    End Sub
End Class

Public Class EnfermedadPeriodos
    ''' <summary>
    ''' Created together with the object, so on a new instance the list is never Nothing and starts
    ''' empty.
    ''' </summary>
    Public enfermedad As New List(Of enfermedades)
End Class

''' <summary>
''' One strike stretch, as HuelgaMes builds it (Calculos/Nominas.HuelgaYLineas.vb); shaped like PermisosSinRetribuir.
''' </summary>
Public Class Huelga
    Public idHuelga As Integer
    ''' <summary>
    ''' Whole days, while the hours of the same stretch are kept as Double.
    ''' </summary>
    Public DiasHuelga As Integer
    Public Horas As Double
    Public ImporteHuelga As Double
    Public IdNominaAplicacion As Integer
    Public IdNominaOrigen As Integer
    Public DiasNominaOrigen As Integer
    Public FechaInicio As Date?
    Public FechaFin As Date?
    Public Observaciones As String

    ''' <summary>
    ''' Assigns all ten fields by position; IdNominaAplicacion, IdNominaOrigen and DiasNominaOrigen
    ''' are adjacent Integer parameters, so swapping two of them still compiles.
    ''' </summary>
    Public Sub New(idHuelga As Integer, DiasHuelga As Integer, Horas As Double, ImporteHuelga As Double, IdNominaAplicacion As Integer,
                   IdNominaOrigen As Integer, DiasNominaOrigen As Integer, FechaInicio As Date?, FechaFin As Date?, Observaciones As String)
        Me.idHuelga = idHuelga
        Me.DiasHuelga = DiasHuelga
        Me.Horas = Horas
        Me.ImporteHuelga = ImporteHuelga
        Me.IdNominaAplicacion = IdNominaAplicacion
        Me.IdNominaOrigen = IdNominaOrigen
        Me.DiasNominaOrigen = DiasNominaOrigen
        Me.FechaInicio = FechaInicio
        Me.FechaFin = FechaFin
        Me.Observaciones = Observaciones
    End Sub
End Class
