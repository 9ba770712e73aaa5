''' <summary>
''' Holds one position with its ids, start and end dates, several day counts, two ratio fields, a
''' base amount, a person type and a group string. A second class gathers the positions of one month
''' in a list and reports whether more than one person type appears among them. The field
''' constructor copies values as given, with no checks between dates and day counts.
''' </summary>
Public Class PuestoDeTrabajo
    Public idPuesto As Integer
    Public idTipoPuesto As Integer
    Public FechaInicio As DateTime
    Public FechaFin As DateTime
    Public diasPuesto As Integer
    Public diasPuestoSS As Integer
    Public diasMes As Integer = New Integer
    Public PorRedJor As Double
    Public PorRedTra As Double
    Public BaseSegSocialPuesto As Double
    Public idTipoPersona As Integer
    Public GrupoTarifa As String

    Public Sub New()
        idPuesto = 0
        idTipoPuesto = 0
        FechaInicio = New DateTime
        FechaFin = New DateTime
        diasPuesto = 0
        diasPuestoSS = 0
        diasMes = 0
        ' Both ratio fields default to 1 rather than 0, unlike the other numeric fields, so a
        ' default instance holds a factor of one.
        PorRedJor = 1
        PorRedTra = 1
        BaseSegSocialPuesto = 0
        idTipoPersona = 0
        GrupoTarifa = ""
    End Sub

    Public Sub New(ByVal idPuesto As Integer, ByVal idTipoPuesto As Integer, ByVal FechaInicio As DateTime, ByVal FechaFin As DateTime, ByVal diasPuesto As Integer, ByVal diasPuestoSS As Integer, ByVal diasMes As Integer,
                   ByVal PorRedJor As Double, ByVal PorRedTra As Double, ByVal basesegsocialpuesto As Double, ByVal idTipoPersona As Integer, ByVal GrupoTarifa As String)
        Me.idPuesto = idPuesto
        Me.idTipoPuesto = idTipoPuesto
        Me.FechaInicio = FechaInicio
        Me.FechaFin = FechaFin
        Me.diasPuesto = diasPuesto
        Me.diasPuestoSS = diasPuestoSS
        Me.diasMes = diasMes
        Me.PorRedJor = PorRedJor
        Me.PorRedTra = PorRedTra
        Me.BaseSegSocialPuesto = basesegsocialpuesto
        Me.idTipoPersona = idTipoPersona
        Me.GrupoTarifa = GrupoTarifa

    End Sub
End Class

Public Class PuestosDeTrabajoEnUnMes

    Public puestos As New List(Of PuestoDeTrabajo)

    Public Sub New()

    End Sub
    Public Sub New(ByVal ListaDePuestosDeTrabajo As List(Of PuestoDeTrabajo))

        ' Keeps the caller's list reference, so positions added later through that reference are
        ' counted by HayDiferentesTiposDePersona.
        puestos = ListaDePuestosDeTrabajo

    End Sub
    Public Function HayDiferentesTiposDePersona() As Boolean
        Dim diferentesTipo As Boolean = False
        ' Counts the distinct idTipoPersona values. For example, positions with types 1, 1, 2 form
        ' two groups, giving True, while an empty list or a single type gives False.
        Dim numTiposPersonas As Integer = puestos.GroupBy(Function(x) x.idTipoPersona).Count
        If numTiposPersonas > 1 Then diferentesTipo = True
        Return diferentesTipo
    End Function

End Class
