' Sets up a consultation-only screen that writes a punches listing between two dates to a
' temporary HTML file and opens it. The host hands over its ApCabLin through EstableceApCabLin,
' obtains the database context from ObtieneContexto, then calls ObtieneDataContext to preset the
' dates and the single action. Choosing that action raises EjecutarAccion, whose handler checks
' the dates, generates the listing with bd, opens the file and closes the panel. The fields lp and
' pl let a caller supply the persons and template; otherwise database defaults are used.
Imports bdParlamento
Imports System.Collections.Generic
Imports System.Data.Objects
Imports ListadosParlamento
Imports DevExpress.Xpf.Core
Imports zendaVex

Public Class ucPicadasEF
    Implements IApCabLin
    ''' <summary>
    ''' Context created in ObtieneContexto and used later by the action handler, so that call must
    ''' come before any action runs.
    ''' </summary>
    Private bd As parlamentoEntities
    Private WithEvents apCL As ApCabLin

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Picadas entre Fecha"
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
        Me.apCL = ApCabLin

    End Sub

    ''' <summary>
    ''' The screen only reads data, so every permission except Consultar is denied.
    ''' </summary>
    Public Function ObtienePermisos() As zendaVex.Permisos Implements IApCabLin.ObtienePermisos
        Dim p As New zendaVex.Permisos

        p.Eliminar = False
        p.Nuevos = False
        p.Modificar = False
        p.Otros = False
        p.Consultar = True

        Return p
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        ' Assumes the host's DataContext holds a SESIONES entity; the cast fails for any other
        ' type.
        Dim s As SESIONES = apCL.DataContext
        Return s.FECHAHORAINICIO.ToString & " " & s.DESCRIPCION
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        ' Presets the range to the last 24 hours, running from this moment back one day.
        Me.teFechaInicial.EditValue = Now.Subtract(New TimeSpan(1, 0, 0, 0))
        Me.teFechaFinal.EditValue = Now

        'prepara cbAcciones en el tab Opciones
        Dim acciones As New List(Of zendaVex.Accion) _
        From {
            New zendaVex.Accion With {.idAccion = 1, .Descripcion = "GENERAR LISTADO ENTRE PICADAS"}
           }


        ' Action id 1 is the only case that apCL_EjecutarAccion handles. It is selected at once so
        ' the user can run it without picking it first.
        CType(apCL.ContenedorCL.cbAcciones, DevExpress.Xpf.Editors.Settings.LookUpEditSettingsBase).ItemsSource = acciones
        apCL.ContenedorCL.beAcciones.EditValue = acciones.First.idAccion

        ' The screen edits no record, so it returns no data context.
        Return Nothing
    End Function

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As ObjectContext Implements IApCabLin.ObtieneContexto
        ' Connects to the first database listed in the connection data, with logging turned off.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos.Item(0), NivelLogs.NingunLog, "", "")
        Return bd
    End Function
    ''' <summary>
    ''' When left Nothing, the handler falls back to the database's default persons and template.
    ''' </summary>
    Friend lp As List(Of PERSONAS)
    Friend pl As PLANTILLAS

    Private Sub apCL_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Select Case idAccion
            Case 1
                Try
                    Dim FechaInicial As Date? = CType(teFechaInicial.EditValue, Date?)
                    Dim FechaFinal As Date? = CType(teFechaFinal.EditValue, Date?)
                    Dim ActualizarMes As Boolean = CType(Me.liActualizoMes.EditValue, Boolean)

                    ' Or evaluates both sides, but both operands are plain HasValue checks, so
                    ' neither can throw.
                    If Not FechaInicial.HasValue Or Not FechaFinal.HasValue Then
                        Throw New Exception("Las fechas de inicio y fin son obligatorias")
                    End If

                    ' PeriodoMes is the first day of the start date's month. Day 0 of the
                    ' following month is that month's last day, so a start in a 30-day month gives
                    ' day 1 and day 30.
                    Dim PeriodoMes As Date = DateSerial(Year(FechaInicial), Month(FechaInicial), 1)
                    Dim PeriodoMesSiguiente As Date = DateSerial(Year(FechaInicial), Month(FechaInicial) + 1, 0)

                    If FechaFinal < FechaInicial Then
                        Throw New Exception("La fecha de inicio no puede ser posterior a la de fin")
                    End If

                    ' The month-exact range is required only when the month figures are to be
                    ' updated; a plain listing accepts any range.
                    If (FechaInicial.Value.Date <> PeriodoMes Or FechaFinal.Value.Date <> PeriodoMesSiguiente) And ActualizarMes Then
                        Throw New Exception("Para Actualizar datos Horas Mes debe ser inicio y fin de mes")
                    End If

                    ' Opened from the menu, nobody hands the screen a template or persons: it takes the
                    ' punches template PICADAS and the persons of RegistrosControlHorario.PersonasListadoPicadas.
                    Dim glp As New GeneraXHTMLPicadasEF(If(pl, bd.PLANTILLAS.First(Function(x) x.CODIGO = "PICADAS")))
                    ' Each run writes to a new random .html file, and Process.Start opens it with
                    ' the system's default handler.
                    Dim fich As String = norbeno.Utilidades.ObtieneFicheroAleatorio("html")
                    glp.Generar(bd, FechaInicial, FechaFinal, ActualizarMes, If(lp, RegistrosControlHorario.PersonasListadoPicadas(bd, FechaInicial.Value)), fich, False, False)
                    Process.Start(fich)

                    ' Closes this document panel only after the listing is generated, because any
                    ' exception skips to the Catch.
                    Comun.dwi.grupodoc.Remove(Me.apCL.DocPanel)

                Catch ex As Exception
                    ' Validation errors and generation failures alike end here and are shown to
                    ' the user as a message box.
                    DXMessageBox.Show(ex.Message, "Atención")
                End Try

        End Select
    End Sub

End Class
