' Implements a read-only host panel that prints a PDF report of absences between two user-chosen
' dates. The host hands over its ApCabLin through EstableceApCabLin, gets the database context
' from ObtieneContexto and calls ObtieneDataContext to preset the dates and the action list.
' Running action 1 then reads both dates, queries absences with the shared context bd, renders
' them through the "LISAUSEN" template and opens the file. bd and apCL must both be set before any
' action runs.
Imports System.Data.Objects
Imports ListadosParlamento.ListadosParlamento
Imports norbeno

Public Class ucLisAusen
    Implements zendaVex.IApCabLin

    Private bd As bdParlamento.parlamentoEntities

#Region " ApCabLin "

    Private WithEvents apCL As zendaVex.ApCabLin

    Public ReadOnly Property Titulo As String Implements zendaVex.IApCabLin.Titulo
        Get
            Return "Incidencias entre Fecha"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements zendaVex.IApCabLin.CampoIndice
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements zendaVex.IApCabLin.NombreTablaBase
        Get
            Return ""
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As zendaVex.ApCabLin) Implements zendaVex.IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtienePermisos() As zendaVex.Permisos Implements zendaVex.IApCabLin.ObtienePermisos
        ' Only consultation is granted, so the host offers no insert, edit or delete on this
        ' panel.
        Return New zendaVex.Permisos With {.Eliminar = False, .Nuevos = False, .Modificar = False, .Otros = False, .Consultar = True}
    End Function

    Public Function ObtieneTituloPestaña() As String Implements zendaVex.IApCabLin.ObtieneTituloPestaña

        ' CType throws if the host's DataContext holds anything other than a SESIONES.
        Dim objSes = CType(apCL.DataContext, bdParlamento.SESIONES)

        Return objSes.FECHAHORAINICIO.ToString + " " + objSes.DESCRIPCION

    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements zendaVex.IApCabLin.EstableceOrigenDatosAuxiliares

    End Sub

    ''' <summary>
    ''' Loads no record and returns Nothing; it only resets the date editors and the action menu
    ''' each time it is called.
    ''' </summary>
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements zendaVex.IApCabLin.ObtieneDataContext

        ' Defaults to the last 24 hours, e.g. called at 10:00 the range runs from 10:00 the day
        ' before to now.
        teFechaInicial.EditValue = Now.Subtract(New TimeSpan(1, 0, 0, 0))
        teFechaFinal.EditValue = Now

        Dim listaAcciones = New List(Of zendaVex.Accion)()
        listaAcciones.Add(New zendaVex.Accion With {.idAccion = 1, .Descripcion = "LISTADO AUSENTES ENTRE FECHAS"})

        apCL.ContenedorCL.cbAcciones.ItemsSource = listaAcciones
        ' Preselects the only action so the user can run it at once.
        apCL.ContenedorCL.beAcciones.EditValue = listaAcciones.First.idAccion

        Return Nothing

    End Function

    Public Function ObtieneContexto(dcn As Datos.DatosConexionCliente) As ObjectContext Implements zendaVex.IApCabLin.ObtieneContexto

        ' Uses only the first database in the connection data; the context is kept in bd for the
        ' report query.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.Detallado, "", "")

        Return bd

    End Function

#End Region

    Friend lp As List(Of bdParlamento.PERSONAS)
    Friend pl As bdParlamento.PLANTILLAS

    Private Sub apCL_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion

        Select Case idAccion

            Case 1  ''GENERAR LISTADO
                Try

                    Dim fechaInicio As DateTime? = teFechaInicial.EditValue
                    Dim fechaFin As DateTime? = teFechaFinal.EditValue

                    ' Both dates are checked before their Value is read further down, where a
                    ' missing value would throw.
                    If Not fechaInicio.HasValue Or Not fechaFin.HasValue Then
                        Throw New Exception("Las fechas de inicio y fin son obligatorias")
                    End If

                    Dim pFechaInicial As DateTime = DateSerial(Year(fechaInicio.Value), Month(fechaInicio.Value), 1)
                    Dim pFechaFinal As DateTime = DateSerial(Year(fechaInicio.Value), Month(fechaInicio.Value) + 1, 0)

                    If fechaFin < fechaInicio Then
                        Throw New Exception("La fecha de inicio no puede ser posterior a la de fin")
                    End If

                    ' First throws if no template has code "LISAUSEN"; the catch below shows that
                    ' error to the user.
                    Dim plantillaFich = bd.PLANTILLAS.First(Function(x) x.CODIGO = "LISAUSEN")
                    Dim idPlantillaFich As Integer = plantillaFich.IDPLANTILLA


                    Dim pFichero As String = norbeno.Utilidades.ObtieneFicheroAleatorio("pdf")

                    Dim listaAusencias = ObtieneAusenciasEF(bd, lp, fechaInicio.Value, fechaFin.Value)

                    ' Flattens both nested levels so a report is produced only when at least one
                    ' absence exists, not merely people with empty lists.
                    If listaAusencias.SelectMany(Function(x) x.LisPerAuse).SelectMany(Function(x) x.LisAusencias).Count() > 0 Then


                        Dim bytes As Byte() = bdParlamento.Utilidades.ObtieneImpreso(bd, plantillaFich, listaAusencias, Nothing)


                        IO.File.WriteAllBytes(pFichero, bytes)


                        Process.Start(pFichero)

                        ' The panel closes itself once the PDF has been handed to its viewer.
                        Comun.dwi.grupodoc.Remove(apCL.DocPanel)

                    Else

                        DevExpress.Xpf.Core.DXMessageBox.Show("No se ha encontrado ninguna Ausencia en ese Périodo")
                    End If

                Catch ex As Exception
                    ' Every failure, validation messages included, reaches the user with its stack
                    ' trace appended.
                    DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message & ex.StackTrace, "Atención")

                End Try

        End Select

    End Sub

End Class
