Imports bdParlamento
Imports zendaVex

''' <summary>The record of the person file, in the style of ucPersonaDatosTarjeta.</summary>
Partial Public Class ucPersona

    ''' <summary>A new PERSONAS for Nothing, else the person of that IDPERSONA; the photo editor always gets a FICHEROS to write into.</summary>
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim p As PERSONAS
        If ValorCampoIndice Is Nothing Then
            p = New PERSONAS
        Else
            Dim id = CInt(ValorCampoIndice)
            p = (From x In bd.PERSONAS Where x.IDPERSONA = id).First
        End If
        If Not p.IDFICHEROFOTO.HasValue Then
            Dim idFoto As Integer = (From x In bd.ENUMERACIONES Where x.CODIGO = "TIPFIC.FOTO" Select x.IDENUMERACION).First
            p.FICHEROS = New FICHEROS With {.DESCRIPCION = "Foto", .IDTIPO = idFoto}
        End If
        IDPERSONA = p.IDPERSONA
        _IDPERSONA = p.IDPERSONA
        NIF = p.NIF
        Return p
    End Function

    ''' <summary>Payslip menu "Acumulado del Año": the person's payslip lines of the current payslip's year up to
    ''' its month, summed by concept, in a listing tab.</summary>
    Private Sub AcumuladoAño(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim n As NOMINATRABAJADORCABECERA = gcNominas.CurrentItem
        If n Is Nothing Then Exit Sub
        Dim l = AccionesPersonas.AcumuladoAño(n)
        zendaVex.ucListado.MuestraListado(l, "Acumulado " & n.AÑONOMINA & " " & n.PERSONAS.APELLIDOSNOMBRE, apCL.GrupoDocumentos, apCL.dcfg, apCL.dcn, apCL.dsc, Nothing, Nothing)
    End Sub

    ''' <summary>Deputies' menu "Copiar Incidencia": the current settlement incidence is copied into a later
    ''' settlement chosen in dxwSeleccionNomina (as GeneraIncidencia does for payslip lines).</summary>
    Private Sub CopiarIncidenciaLiquidacion(sender As Object, e As System.Windows.RoutedEventArgs)
        If apCL.Guardar(Nothing, Nothing, False, False) Then Exit Sub
        Dim i As INCIDENCIAS = gcIncidenciasLiquidaciones.CurrentItem
        If i Is Nothing Then Exit Sub
        Dim nominas As List(Of bdParlamento.NOMINAS) = (From x In bd.NOMINAS Where x.IDTIPO <> 111 Order By x.AÑO Descending, x.MES Descending).ToList
        Dim w As New dxwSeleccionNomina(bd, nominas)
        If w.ShowDialog Then
            AccionesPersonas.CopiaIncidencia(i, w.Nomina)
            bd.SaveChanges()
        End If
    End Sub

    ''' <summary>An incidence already taken into a payslip (IDNOMINACABECERA) is not deleted.</summary>
    Private Sub gcIncidencias_AntesEliminar(gc As zendaVex.tsGridControl, ByRef Cancelar As Boolean) Handles gcIncidencias.AntesEliminar, gcIncidenciasLiquidaciones.AntesEliminar
        Dim i = TryCast(gc.CurrentItem, INCIDENCIAS)
        If i IsNot Nothing AndAlso i.IDNOMINACABECERA.HasValue Then
            Cancelar = True
            DevExpress.Xpf.Core.DXMessageBox.Show("La incidencia ya está incluida en una nómina calculada y no puede eliminarse", "Atención")
        End If
    End Sub

    ''' <summary>A new leave starts with the person's base before the leave (BASEANTERIORALABAJA).</summary>
    Private Sub tvEnfermedades_CellValueChanged(sender As Object, e As DevExpress.Xpf.Grid.CellValueChangedEventArgs) Handles tvEnfermedades.CellValueChanged
        Dim r = TryCast(e.Row, bdParlamento.ENFERMEDADES)
        If r IsNot Nothing AndAlso e.Column.FieldName.ToLower = "fechainicio" AndAlso Not r.BASE.HasValue Then r.BASE = CType(apCL.DataContext, PERSONAS).BASEANTERIORALABAJA
    End Sub

    Private Sub tvMaternidades_CellValueChanged(sender As Object, e As DevExpress.Xpf.Grid.CellValueChangedEventArgs) Handles tvMaternidades.CellValueChanged
        Dim r = TryCast(e.Row, bdParlamento.MATERNIDADES)
        If r IsNot Nothing AndAlso e.Column.FieldName.ToLower = "fechainicio" AndAlso Not r.BASECOTIZACIONSEGURIDADSOCIAL.HasValue Then r.BASECOTIZACIONSEGURIDADSOCIAL = CType(apCL.DataContext, PERSONAS).BASEANTERIORALABAJA
    End Sub

    ''' <summary>As tvPrestamos_InitNewRow: a new row starts today, full time.</summary>
    Private Sub tvMaternidades_InitNewRow(sender As Object, e As DevExpress.Xpf.Grid.InitNewRowEventArgs) Handles tvMaternidades.InitNewRow
        gcMaternidades.SetCellValue(e.RowHandle, "FECHAINICIO", Today)
        gcMaternidades.SetCellValue(e.RowHandle, "PORCENTAJEREDUCCIONJORNADA", 0D)
    End Sub

    ''' <summary>"copiar al Pdf" of the PDF panel: the current payslip's PDF, as the payslip menu "Ver Pdf Nómina".</summary>
    Private Sub bbiPdf_ItemClick(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs)
        If gcNominas.CurrentItem IsNot Nothing Then ImprimirNomina(sender, Nothing)
    End Sub

End Class
