Imports System.IO
Imports zendaVex

Public Class ucLisConFinDePues
    Implements IApCabLin
    Private WithEvents apCL As zendaVex.ApCabLin
    Dim bd As bdParlamento.parlamentoEntities
    Friend lp As List(Of bdParlamento.PERSONAS)
    Friend pl As bdParlamento.PLANTILLAS

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Listado de Personas que tiene fin de Puesto"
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

    Public Sub EstableceApCabLin(ApCabLin As zendaVex.ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin

    End Sub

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
        Dim se As bdParlamento.SESIONES = apCL.DataContext
        Return se.FECHAHORAINICIO.ToString & " " & se.DESCRIPCION
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext

        ' Defaults to this time yesterday.
        teFechaInicial.EditValue = Now.Subtract(New TimeSpan(1, 0, 0, 0))

        Dim la As New List(Of zendaVex.Accion)
        la.Add(New zendaVex.Accion With {.idAccion = 1, .Descripcion = "LISTADO DE PERSONAS QUE TIENE FIN DE PUESTO"})
        apCL.ContenedorCL.cbAcciones.ItemsSource = la
        apCL.ContenedorCL.beAcciones.EditValue = la.First.idAccion

        Return Nothing
    End Function

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.Normal, "", "")
        Return bd
    End Function

    Public Sub apCL_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Select Case idAccion
            Case 1
                Try

                    Dim exu As Date? = teFechaInicial.EditValue

                    Dim wb As New DevExpress.Spreadsheet.Workbook
                    ' First throws if no template has code FINPUESTO. The catch shows that error
                    ' as a message.
                    Dim pl As bdParlamento.PLANTILLAS = (From x In bd.PLANTILLAS Where x.CODIGO = "FINPUESTO").First
                    Dim bytesPlantilla As Byte() = pl.FICHEROS.FICHERO
                    wb.LoadDocument(bytesPlantilla, DevExpress.Spreadsheet.DocumentFormat.Xls)
                    If exu Is Nothing Then Throw New Exception("La fecha es obligatoria")
                    Dim idenumeraciontipper As Integer = (From x In bd.ENUMERACIONES Where x.CODIGO = "TIPPER.ALTOCARGO").First.IDENUMERACION

                    ' Active people, or those whose leave date is on or after the chosen date, are
                    ' candidates. The post end date then narrows the list.
                    Dim lp As List(Of bdParlamento.PERSONAS) = (From x In bd.PERSONAS Where x.FECHABAJA.HasValue = False Or (x.FECHABAJA.HasValue AndAlso x.FECHABAJA >= exu)).ToList
                    Dim conta As Integer = 1
                    For Each p As bdParlamento.PERSONAS In lp
                        ' FECHAFIN must equal the chosen day at midnight, because the time part of
                        ' the picked date is dropped.
                        If p.PUESTOSTRABAJO.Any(Function(x) x.FECHAFIN.HasValue AndAlso x.FECHAFIN = exu.Value.Date) Then
                            ' Only the first post ending on that day is listed and cleared. Any
                            ' other post of the same person with the same end date stays set.
                            Dim pt As bdParlamento.PUESTOSTRABAJO = p.PUESTOSTRABAJO.First(Function(x) x.FECHAFIN.HasValue AndAlso x.FECHAFIN = exu.Value.Date)
                            ' conta starts at 1 and is raised before writing, so the first person
                            ' lands on row 2 (A2) and the template's row 1 is kept.
                            conta += 1
                            wb.Worksheets(0).Cells("A" & conta.ToString).Value = p.NIF
                            wb.Worksheets(0).Cells("B" & conta.ToString).Value = p.APELLIDOSNOMBRE
                            wb.Worksheets(0).Cells("C" & conta.ToString).Value = p.FECHAALTA
                            ' Column D stays empty for people without a leave date.
                            If p.FECHABAJA.HasValue Then
                                wb.Worksheets(0).Cells("D" & conta.ToString).Value = p.FECHABAJA
                            End If
                            wb.Worksheets(0).Cells("E" & conta.ToString).Value = pt.FECHAINICIO.Value.Date
                            wb.Worksheets(0).Cells("F" & conta.ToString).Value = pt.FECHAFIN.Value.Date
                            wb.Worksheets(0).Cells("G" & conta.ToString).Value = p.TIPOPERSONAL.DESCRIPCION
                            ' Clearing the end date only changes the loaded entity. It reaches the
                            ' database at SaveChanges, after the file has been written and opened,
                            ' so any earlier exception leaves every end date untouched.
                            pt.FECHAFIN = Nothing
                        End If
                    Next
                    ' Each run overwrites the same file.
                    File.WriteAllBytes("c:\tmp\LISTADOFINPUESTO.xls", wb.SaveDocument(DevExpress.Spreadsheet.DocumentFormat.Xls))

                    Process.Start("c:\tmp\LISTADOFINPUESTO.xls")

                    bd.SaveChanges()

                Catch ex As Exception
                    DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
                End Try
        End Select
    End Sub

End Class
