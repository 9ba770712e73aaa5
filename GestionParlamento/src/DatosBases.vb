' Plain data holders for several kinds of period, each with an id, day counts (a raw value and a
' separate normalizada30 value) and a base amount, plus wrapper classes that each hold a list of
' one kind. Every class is fields plus constructors, with no logic. The field constructors copy
' values as given. The list wrappers share the caller's list rather than building their own.
' Nothing here reads or checks the values, so any consistency between days and bases is up to the
' code that fills them.
Imports Oracle.ManagedDataAccess.Client

''' <summary>
''' One period with its id, day counts and base. The parameterless constructor sets every field to
''' zero, the same value the field initializers already give.
''' </summary>
Public Class Maternidades
    Public idMaternidad As Integer = New Integer
    Public DiasPeriodoMaternidad As Double = New Double
    Public DiasPeriodoMaternidadnormalizada30 As Double = New Double
    Public DiasMesMaternidad As Double
    Public BaseMaternidad As Double = New Double

    Public Sub New()
        idMaternidad = 0
        DiasPeriodoMaternidad = 0
        DiasPeriodoMaternidadnormalizada30 = 0
        DiasMesMaternidad = 0
        BaseMaternidad = 0

    End Sub

    ''' <summary>
    ''' Copies each argument into the field of the same name without validation, so negative or
    ''' inconsistent day counts are kept exactly as passed.
    ''' </summary>
    Public Sub New(ByVal idMaternidad As Integer,
                   ByVal DiasPeriodoMaternidad As Double, ByVal DiasPeriodoMaternidadnormalizada30 As Double, ByVal DiasMesMaternidad As Double, ByVal BaseMaternidad As Double)


        Me.idMaternidad = idMaternidad
        Me.DiasPeriodoMaternidad = DiasPeriodoMaternidad
        Me.DiasPeriodoMaternidadnormalizada30 = DiasPeriodoMaternidadnormalizada30
        Me.DiasMesMaternidad = DiasMesMaternidad
        Me.BaseMaternidad = BaseMaternidad

    End Sub

End Class

''' <summary>
''' Unlike the other period classes, this one carries start and end dates and a per-day base next to
''' the total base. The two bases are stored independently; nothing here derives one from the other.
''' </summary>
Public Class PagosDirectos
    Public idPagoDirecto As Integer = New Integer
    Public DiasPeriodoPagosDirectos As Double = New Double
    Public DiasPeriodoPagosDirectosnormalizada30 As Double = New Double
    Public BasePagoDirecto As Double = New Double
    Public BasePagoDirectoDia As Double = New Double
    Public FechaInicio As DateTime = New DateTime
    Public FechaFin As DateTime = New DateTime

    Public Sub New()
        idPagoDirecto = 0
        DiasPeriodoPagosDirectos = 0
        DiasPeriodoPagosDirectosnormalizada30 = 0
        BasePagoDirecto = 0
        BasePagoDirectoDia = 0
        ' Default dates are the current time rather than a fixed value, so two default instances
        ' created at different moments have different dates.
        FechaInicio = Now()
        FechaFin = Now()

    End Sub

    ''' <summary>
    ''' Both day counts arrive as Integer and widen into the Double fields, so instances built here
    ''' always hold whole day numbers.
    ''' </summary>
    Public Sub New(ByVal idPagoDirecto As Integer,
                   ByVal DiasPeriodoPagoDirectos As Integer, ByVal DiasPeriodoPagoDirectosnormalizada30 As Integer, ByVal BasePagoDirecto As Double, BasePagoDirectoDia As Double, ByVal FechaInicio As DateTime, ByVal FechaFin As DateTime)


        Me.idPagoDirecto = idPagoDirecto
        Me.DiasPeriodoPagosDirectos = DiasPeriodoPagoDirectos
        Me.DiasPeriodoPagosDirectosnormalizada30 = DiasPeriodoPagoDirectosnormalizada30
        Me.BasePagoDirecto = BasePagoDirecto
        Me.BasePagoDirectoDia = BasePagoDirectoDia
        Me.FechaInicio = FechaInicio
        Me.FechaFin = FechaFin

    End Sub

End Class

Public Class MaternidadesPeriodos
    Public maternidad As New List(Of Maternidades)

    Public Sub New()

    End Sub
    Public Sub New(ByVal MaternidadPeriodos As List(Of Maternidades))

        ' Stores the caller's list reference, not a copy, so later changes through either
        ' reference are seen by both. Passing Nothing replaces the default empty list with
        ' Nothing.
        maternidad = MaternidadPeriodos

    End Sub

End Class

Public Class PagoDirectoSeguridadSocial
    Public PagoDirecto As New List(Of PagosDirectos)

    Public Sub New()

    End Sub
    Public Sub New(ByVal PagoDirectoSeguridadSocial As List(Of PagosDirectos))

        ' Same shared-reference rule as the other wrappers: the field and the argument are one
        ' list afterwards.
        PagoDirecto = PagoDirectoSeguridadSocial


    End Sub
End Class

Public Class PeriodosHuelgas
    Public Huelgas As New List(Of Huelga)

    Public Sub New()

    End Sub
    Public Sub New(ByVal PeriodosHuelgas As List(Of Huelga))

        ' Keeps the passed list itself, so adding a Huelga through the caller's reference also
        ' changes this object.
        Huelgas = PeriodosHuelgas

    End Sub

End Class

Public Class PermisosSinRetribuir
    Public idPermisosSinRetribuir As Integer = New Integer
    Public DiasPeriodoPermisosSinRetribuir As Integer = New Integer
    Public DiasPeriodoPermisosSinRetribuirnormalizada30 As Integer = New Integer
    Public BasePeriodoPermisosSinRetribuir As Double = New Double
    Public IdNominaAplicacion As Integer = New Integer
    Public IdNominaOrigen As Integer = New Integer
    Public DiasNominaOrigen As Integer = New Integer
    Public FechaInicioPermiso As Date = New Date
    Public FechaFinPermiso As Date = New Date
    Public Observaciones As String

    Public Sub New()
        idPermisosSinRetribuir = 0
        DiasPeriodoPermisosSinRetribuir = 0
        DiasPeriodoPermisosSinRetribuirnormalizada30 = 0
        BasePeriodoPermisosSinRetribuir = 0
        IdNominaAplicacion = 0
        IdNominaOrigen = 0
        DiasNominaOrigen = 0
        ' Both dates default to 1 January 1900, a fixed value distinct from New Date (year 1),
        ' whereas the payment class defaults to Now.
        FechaInicioPermiso = #01/01/1900#
        FechaFinPermiso = #01/01/1900#
        Observaciones = ""

    End Sub

    Public Sub New(ByVal idPermisosSinRetribuir As Integer,
                   ByVal DiasPeriodoPermisosSinRetribuir As Integer, ByVal DiasPeriodoPermisoSinRetribuirnormalizada30 As Integer, ByVal BasePeriodoPermisosSinRetribuir As Double,
                   ByVal IdNominaAplicacion As Integer, ByVal IdNominaOrigen As Integer, ByVal DiasNominaOrigen As Integer, ByVal FechaInicioPermiso As Date, ByVal FechaFinPermiso As Date, ByVal Observaciones As String)


        Me.idPermisosSinRetribuir = idPermisosSinRetribuir
        Me.DiasPeriodoPermisosSinRetribuir = DiasPeriodoPermisosSinRetribuir
        Me.DiasPeriodoPermisosSinRetribuirnormalizada30 = DiasPeriodoPermisoSinRetribuirnormalizada30
        Me.BasePeriodoPermisosSinRetribuir = BasePeriodoPermisosSinRetribuir
        Me.IdNominaAplicacion = IdNominaAplicacion
        Me.IdNominaOrigen = IdNominaOrigen
        Me.DiasNominaOrigen = DiasNominaOrigen
        Me.FechaInicioPermiso = FechaInicioPermiso
        Me.FechaFinPermiso = FechaFinPermiso
        Me.Observaciones = Observaciones

    End Sub

End Class

Public Class PermisosSinRetribuirPeriodos
    Public permisosinretribuir As New List(Of PermisosSinRetribuir)

    Public Sub New()

    End Sub
    Public Sub New(ByVal PermisosSinRetribuirPeriodos As List(Of PermisosSinRetribuir))

        ' Shares the caller's list. A Nothing argument leaves the field Nothing instead of an
        ' empty list.
        permisosinretribuir = PermisosSinRetribuirPeriodos

    End Sub

End Class
