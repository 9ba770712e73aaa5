' Plugs a consult-only "overtime hours bank" report into an ApCabLin host through the IApCabLin
' interface. The host first passes itself in through EstableceApCabLin and gets the database
' context from ObtieneContexto. It then calls ObtieneDataContext, which presets the date editors
' and registers a single action. When the host raises EjecutarAccion for that action, the handler
' checks the dates, builds the overtime rows for the persons in lp and prints them with the
' SALHOR2 template, passing the dates as report parameters.
Imports zendaVex
Imports bdParlamento
Public Class ucSalHor
    Implements IApCabLin
    ''' <summary>
    ''' Set only in ObtieneContexto, so that call must run before an action is handled.
    ''' </summary>
    Private bd As parlamentoEntities
    ''' <summary>
    ''' WithEvents lets apCL_EjecutarAccion receive the host's EjecutarAccion event.
    ''' </summary>
    Private WithEvents apCL As ApCabLin
    ''' <summary>
    ''' Persons whose overtime is reported; it is read but never assigned in this class, so it must
    ''' be set before an action runs.
    ''' </summary>
    Friend lp As List(Of PERSONAS)
    Friend pl As PLANTILLAS
    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Bolsa de horas extraordinarias"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return ""
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ' Only Consultar is granted, so the host offers no new, edit, delete or other operations.
        Dim p As New Permisos
        p.Eliminar = False
        p.Nuevos = False
        p.Modificar = False
        p.Otros = False
        p.Consultar = True
        Return p
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        ' Casts the host's DataContext to SESIONES; it throws if that context is Nothing or of
        ' another type.
        Dim s As SESIONES = apCL.DataContext
        Return s.FECHAHORAINICIO.ToString & " " & s.DESCRIPCION
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

    End Sub


    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        ' Defaults to the last 24 hours, e.g. opened at 10:00 it spans yesterday 10:00 to today
        ' 10:00.
        teFechaInicial.EditValue = Now.Subtract(TimeSpan.FromDays(1))
        teFechaFinal.EditValue = Now
        Dim c As New List(Of Accion)
        ' Id 1 must match Case 1 in apCL_EjecutarAccion; no data context is returned.
        c.Add(New Accion With {.idAccion = 1, .Descripcion = "BOLSA DE HORAS EXTRAORDINARIAS"})
        apCL.ContenedorCL.cbAcciones.ItemsSource = c
        apCL.ContenedorCL.beAcciones.EditValue = c.First.idAccion
        Return Nothing
    End Function

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' Only the first database in the connection data is used.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Parcial, "", "")
        Return bd
    End Function

    ''' <summary>
    ''' Writes each person's range total into LibreAlfabetico1 and all-time total into
    ''' LibreAlfabetico2, then returns the flattened rows starting inside the range.
    ''' </summary>
    Private Function ObtieneHorasExtras(FechaInicio As Date, FechaFin As Date) As List(Of HORASEXTRAS)
        Try
            For Each c In lp
                ' The sum runs only if a row starts within the exact timestamps; the summed rows
                ' are then filtered by calendar date only.
                Dim HayHoras As Boolean = c.HORASEXTRAS.Any(Function(x) x.FECHAHORAINICIO >= FechaInicio And x.FECHAHORAINICIO <= FechaFin)
                Dim Ticks As Long = 0
                If HayHoras Then
                    Ticks = c.HORASEXTRAS.Where(Function(x) x.FECHAHORAINICIO.Value.Date >= FechaInicio.Date And x.FECHAHORAINICIO.Value.Date <= FechaFin.Date).Sum(Function(x) x.HORASASUMAR.Value.Ticks)
                End If
                ' Fix truncates TotalHours, so hours beyond 24 stay whole: 26h05 gives "26:05",
                ' and -2h15 gives TotalHours -2.25 and Minutes -15, so "-02:15".
                Dim Periodo As New TimeSpan(Ticks)
                If Periodo.TotalMinutes < 0 Then
                    c.LibreAlfabetico1 = "-" & Fix(Math.Abs(Periodo.TotalHours)).ToString.PadLeft(2, "0") & ":" & Math.Abs(Periodo.Minutes).ToString.PadLeft(2, "0")
                Else
                    c.LibreAlfabetico1 = Fix(Math.Abs(Periodo.TotalHours)).ToString.PadLeft(2, "0") & ":" & Math.Abs(Periodo.Minutes).ToString.PadLeft(2, "0")
                End If
                Dim Total As New TimeSpan(CLng(c.HORASEXTRAS.Sum(Function(x) x.HORASASUMAR_D).Value))
                If Total.TotalMinutes < 0 Then
                    c.LibreAlfabetico2 = "-" & Fix(Math.Abs(Total.TotalHours)).ToString.PadLeft(2, "0") & ":" & Math.Abs(Total.Minutes).ToString.PadLeft(2, "0")
                Else
                    c.LibreAlfabetico2 = Fix(Math.Abs(Total.TotalHours)).ToString.PadLeft(2, "0") & ":" & Math.Abs(Total.Minutes).ToString.PadLeft(2, "0")
                End If
            Next
            ' Rethrowing a new Exception keeps only the message, losing the original type and
            ' stack trace.
            Return lp.SelectMany(Function(x) x.HORASEXTRAS).Where(Function(x) x.FECHAHORAINICIO >= FechaInicio And x.FECHAHORAINICIO <= FechaFin).ToList
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Turns decimal hours into hh:mm:ss, e.g. "7.5" gives 0.5*60=30, so "07:30:00"; "8" gives
    ''' "08:00:00".
    ''' </summary>
    Private Function Fdah(HoraDecimal As String) As String
        Try
            Dim Horas As String
            Dim Minutos As String = "0000"
            If HoraDecimal.Contains(".") Then
                Horas = HoraDecimal.Split(".")(0).PadLeft(2, "0")
                ' The dot is swapped for a comma before parsing, so the fraction is read with a
                ' culture whose decimal separator is a comma.
                Minutos = Math.Round(Math.Round(((Double.Parse(HoraDecimal.Replace(".", ",")) - Math.Truncate(Double.Parse(HoraDecimal.Replace(".", ",")))) * 60) / 100, 2, MidpointRounding.AwayFromZero) * 100).ToString.PadLeft(2, "0") & "00"
                ' Rounding can reach 60 minutes, e.g. "1.999" gives 59.94, rounded to 60, so the
                ' hour carries to "02:00:00".
                If Minutos = "6000" Then
                    Minutos = "0000"
                    Horas = (Integer.Parse(Horas) + 1).ToString.PadLeft(2, "0")
                End If
            Else
                Horas = HoraDecimal.PadLeft(2, "0")
            End If
            Return Horas & ":" & Minutos.Substring(0, 2) & ":" & Minutos.Substring(2, 2)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function EsFiestaSabadoDomingo(bd As parlamentoEntities, Fecha As Date) As Boolean
        Try
            ' Or, not OrElse, evaluates all three terms, so the FIESTAS query runs even on
            ' weekends; a holiday must match FECHA exactly, including time.
            Return (Fecha.DayOfWeek = DayOfWeek.Sunday) Or
                        (Fecha.DayOfWeek = DayOfWeek.Saturday) Or
                        bd.FIESTAS.Where(Function(x) x.FECHA = Fecha).Count > 0
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Private Function Fhad(Hora As TimeSpan) As Double
        Try
            Dim Hd As Double
            ' Digits are read as a number, so 08:30:00 becomes 83000/10000 = 8.3, with minutes as
            ' decimal digits, not a fraction of an hour.
            Hd = Double.Parse(Hora.ToString.Replace(":", "")) / 10000
            Return Hd
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function Fdah(HoraDouble As Double) As TimeSpan
        Try
            Dim s As String
            s = HoraDouble.ToString.Replace(",", "").PadLeft(6)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    Private Function MaxHora(Hora1 As TimeSpan, Hora2 As TimeSpan) As TimeSpan
        Try
            ' On equal values Hora2 is returned.
            If Hora1 > Hora2 Then Return Hora1
            Return Hora2
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    Private Function MinHora(Hora1 As TimeSpan, Hora2 As TimeSpan) As TimeSpan
        Try
            ' On equal values Hora2 is returned.
            If Hora1 < Hora2 Then Return Hora1
            Return Hora2
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    Private Sub apCL_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Select Case idAccion
            Case 1
                Try
                    Dim fi As Date? = teFechaInicial.EditValue
                    Dim ff As Date? = teFechaFinal.EditValue
                    If (Not fi.HasValue) Or (Not ff.HasValue) Then Throw New Exception("Las fechas de inicio y fin son obligatorias")
                    ' Equal dates are allowed; only an end before the start is rejected.
                    If fi.HasValue And ff.HasValue AndAlso (ff < fi) Then Throw New Exception("La fecha de inicio no puede ser posterior a la de fin")

                    Dim l = ListadosParlamento.ListadosParlamento.ObtieneHorasExtras(lp, teFechaInicial.EditValue, teFechaFinal.EditValue)
                    ' First throws if no template has code SALHOR2, and the Catch below reports
                    ' it.
                    Dim idp As Integer = bd.PLANTILLAS.First(Function(x) x.CODIGO = "SALHOR2").IDPLANTILLA
                    Dim ht As New Hashtable
                    ht.Add("FechaInicio", fi)
                    ht.Add("FechaFin", ff)
                    MuestraImpresos(bd, idp, l, apCL.GrupoDocumentos, zendaVex.Comun.dm.DockController, "", ht, False)
                Catch ex As Exception
                    ' Any failure, including the validation messages above, is shown in a dialog
                    ' instead of propagating to the host.
                    DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
                End Try
        End Select
    End Sub


End Class
