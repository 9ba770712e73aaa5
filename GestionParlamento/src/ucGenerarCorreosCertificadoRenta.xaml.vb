Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Documents
Imports bdParlamento
Imports zendaVex
Imports System.Collections.Generic
Imports System.ComponentModel

Partial Public Class ucGenerarCorreosCertificadoRenta
    Implements zendaVex.IApLineas
    ''' <summary>
    ''' Entity context created by ObtieneContexto. ObtienePermisos, the certificate query and
    ''' GenerarCorreos all read through it, so ObtieneContexto must run before any of them.
    ''' </summary>
    Private bd As bdParlamento.parlamentoEntities
    ''' <summary>
    ''' The host is set through EstableceApLin. Its Cargado, EjecutarAccion and Enlazar events drive
    ''' this screen, and its dsc, dcn and dcfg supply permissions, the second connection and the
    ''' data for opening a person's record.
    ''' </summary>
    Private WithEvents apLineas As zendaVex.ApLineas
    Dim ElementosSeleccionados As New zendaVex.SelectionHelper(Of Integer)

    Friend idNomina As Integer
    ''' <summary>
    ''' Incidence text keyed by NIF, read by gcNominas_CustomUnboundColumnData. It is also passed,
    ''' with the year, to CertificadosRenta.ObtieneCertificados.
    ''' </summary>
    Private htIncidencias As Hashtable
    Public ReadOnly Property NombreTablaBase As String Implements zendaVex.IApLineas.NombreTablaBase
        Get
            ' The rows of this screen are PERSONAS, keyed by the IDPERSONA field that
            ' ObtieneCampoIndice returns.
            Return "PERSONAS"
        End Get
    End Property

    Public Function ObtieneContexto(ByVal dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements zendaVex.IApLineas.ObtieneContexto
        ' Only the first database in the client connection data is used.
        Me.bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.Info)
        Return Me.bd
    End Function

    Public Function ObtieneCampoIndice() As String Implements zendaVex.IApLineas.ObtieneCampoIndice

        Return "IDPERSONA"
    End Function

    Public Sub Nuevo() Implements zendaVex.IApLineas.Nuevo
    End Sub

    Public Sub EstableceApLin(ByVal ApLin As zendaVex.ApLineas) Implements zendaVex.IApLineas.EstableceApLin
        Me.apLineas = ApLin
    End Sub

    Public Function ObtienePermisos() As zendaVex.Permisos Implements zendaVex.IApLineas.ObtienePermisos
        Dim permisos As zendaVex.Permisos

        ' Starts from the user's rights on AP.ADMINISTRATIVOS, so bd and apLineas must already be
        ' set.
        permisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", Me.apLineas.dsc.idUsuario)
        ' Deleting and adding rows are always disabled here, whatever the user's permissions on
        ' AP.ADMINISTRATIVOS allow.
        permisos.Eliminar = False
        permisos.Nuevos = False
        Return permisos
    End Function

    Private Sub apLineas_Cargado() Handles apLineas.Cargado
        ' The year defaults to the previous calendar year.
        teAño.EditValue = Now.Year - 1
        lgFiltro.Header = "Generación correos: Certificado Renta " & teAño.EditValue
        ' Select-all and invert are hidden so the selection stays limited to the rows this screen
        ' allows.
        CType(apLineas.ContenedorL.btSeleccionar, DevExpress.Xpf.Bars.BarItem).IsVisible = False
        CType(apLineas.ContenedorL.btInvertir, DevExpress.Xpf.Bars.BarItem).IsVisible = False

        gcCorreoElectronico.AllowEditing = DevExpress.Utils.DefaultBoolean.False
        gcCorreoElectronico.ReadOnly = False
    End Sub


    ''' <summary>
    ''' Guard flag. Until EstableceDataContext sets it, ObtieneCertificadoHacienda loads nothing and
    ''' returns Nothing.
    ''' </summary>
    Dim DatacontextEstablecido As Boolean
    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional ByVal BackGround As Boolean = False) Implements zendaVex.IApLineas.EstableceDataContext
        Dim lst As New List(Of Accion)
        ' The only action offered. Its idAccion of 1 is the value apLineas_EjecutarAccion matches
        ' to call GenerarCorreos.
        lst.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERAR CORREOS CERTIFICACO HACIENDA"})
        CType(apLineas.ContenedorL.cbAcciones, DevExpress.Xpf.Editors.Settings.LookUpEditSettingsBase).ItemsSource = lst
        ' Preselects that action so the user can run it without picking it first.
        apLineas.ContenedorL.beAcciones.EditValue = lst.First.idAccion
        DatacontextEstablecido = True

        ' The grid is filled only after the flag is set, using whatever year teAño holds at this
        ' moment.
        ObtieneCertificadoHacienda()

        tvNominas.AllowEditing = True
    End Sub

    Private Function ObtieneCertificadoHacienda() As List(Of PERSONAS)
        Try
            If DatacontextEstablecido Then
                ' Runs the certificate query for the year currently in teAño, through bd.
                Dim seleccion = CertificadosRenta.ObtieneCertificados(bd, teAño.EditValue, htIncidencias)

                ' Sorts on surname and name joined with no separator, so "GARCIA" and "ANA" sort
                ' as "GARCIAANA".
                gcNominas.ItemsSource = seleccion.OrderBy(Function(x) x.APELLIDOS & x.NOMBRE)
                ' The address test only needs "@" and "." anywhere, so "ana@dominio" is left out
                ' while "a.b@c" passes. Unlike the selection handlers, it does not check the
                ' certificate file.
                Dim lst = seleccion.Where(Function(x) x.CORREOELECTRONICO IsNot Nothing AndAlso x.CORREOELECTRONICO.Contains("@") AndAlso x.CORREOELECTRONICO.Contains(".")).ToList
                ' Seleccionamos los que tengan correo electrónico
                If lst.Count > 0 Then
                    ' Rows with an address containing "@" and "." are preselected, so only those
                    ' are sent unless the user changes the selection.
                    gcNominas.SelectedItems = lst
                End If

                ' Returns the full result, selected or not. The caller in this class ignores it.
                Return seleccion
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ' On error the message is shown, Nothing is returned and the grid keeps its previous
            ' source.
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
            Return Nothing
        End Try
    End Function

    Private Sub GenerarCorreos()
        Try
            ' A second context on the same first database, passed next to bd to GeneraCorreos.
            Dim bdCorreos As bdParlamento.parlamentoEntities = Utilidades.NuevaConexion(apLineas.dcn.BasesDatos(0), NivelLogs.Info)
            ' Only the grid's current selection is used, so the filters in the selection handlers
            ' decide who gets mail. The cast fails if a selected row is not a PERSONAS.
            Dim seleccion As List(Of PERSONAS) = gcNominas.ElementosSeleccionados.Cast(Of PERSONAS).ToList
            ' An empty selection ends here, and the Catch shows this text as a warning.
            If seleccion.Count = 0 Then Throw New Exception("Marque primero las personas de las que quiere enviar el correo electrónico")

            CertificadosRenta.GeneraCorreos(bd, bdCorreos, seleccion, teAño.EditValue)
            ' The number reported is the size of the selection, not a count returned by
            ' GeneraCorreos.
            DevExpress.Xpf.Core.DXMessageBox.Show("Se han generado " & seleccion.Count.ToString & " correos.", "Generacion Correos")
        Catch ex As Exception
            ' Every exception ends here as a warning, including the empty-selection one.
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Private Sub gcNominas_SeleccionCambiada(sender As zendaVex.tsGridControl, e As DevExpress.Xpf.Grid.GridSelectionChangedEventArgs) Handles gcNominas.SeleccionCambiada
        ' A row that is added to the selection is unselected again when its e-mail looks invalid
        ' or it has no certificate file.
        Select Case e.Action
            Case CollectionChangeAction.Add
                ' The row checked is the focused one, which is taken to be the row just added.
                Dim fila As Integer = tvNominas.FocusedRowHandle
                Dim correo As String = gcNominas.GetCellValue(fila, "CORREOELECTRONICO")

                ' The rows are PERSONAS; LibreAlfabetico1 holds the path of the row's certificate.
                Dim Seleccionada As String = gcNominas.GetCellValue(fila, "LibreAlfabetico1")

                If (String.IsNullOrEmpty(correo) OrElse Not (correo.Contains(".") And correo.Contains("@"))) Or String.IsNullOrEmpty(Seleccionada) Then
                    gcNominas.UnselectItem(fila)
                End If


            ' Refresh checks every selected row with the same test, as happens when the whole
            ' selection changes at once.
            Case CollectionChangeAction.Refresh
                Dim seleccionadas() As Integer = gcNominas.GetSelectedRowHandles()
                ' The loop runs backwards because unselecting rows changes the set of selected
                ' handles.
                For i As Integer = seleccionadas.Count - 1 To 0 Step -1
                    Dim correo As String = gcNominas.GetCellValue(seleccionadas(i), "CORREOELECTRONICO")


                    Dim Seleccionada As String = gcNominas.GetCellValue(seleccionadas(i), "LibreAlfabetico1")

                    If (String.IsNullOrEmpty(correo) OrElse Not (correo.Contains(".") And correo.Contains("@"))) Or String.IsNullOrEmpty(Seleccionada) Then
                        gcNominas.UnselectItem(seleccionadas(i))
                    End If
                Next
        End Select
    End Sub

    Private Sub teAño_Validate(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs)
        ' Only years from 2015 to 2099 inclusive are accepted.
        If CInt(e.Value) < 2015 Or CInt(e.Value) > 2099 Then
            ' For example, 2014 and 2100 are rejected, while 2015 and 2099 are accepted.
            e.IsValid = False
        Else
            e.IsValid = True
        End If
    End Sub

    Public ReadOnly Property Titulo As String Implements zendaVex.IApLineas.Titulo
        Get
            Return "Generar Correos Electrónicos de Nóminas"
        End Get
    End Property

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        ' The host works on this grid as the screen's row grid.
        Return Me.gcNominas
    End Function

    Private Sub apLineas_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apLineas.EjecutarAccion
        Select Case idAccion
            ' Matches the idAccion of 1 registered in EstableceDataContext. Any other id does
            ' nothing.
            Case 1
                GenerarCorreos()
        End Select
    End Sub

    ''' <summary>
    ''' The Incidencias column has no backing field. Its value comes from htIncidencias, or is empty
    ''' when the NIF has no incidence.
    ''' </summary>
    Private Sub gcNominas_CustomUnboundColumnData(sender As Object, e As DevExpress.Xpf.Grid.GridColumnDataEventArgs)
        ' The field name is lowercased, so the match ignores the case of the column's FieldName.
        Select Case e.Column.FieldName.ToLower()
            Case "incidencias"
                ' The NIF comes from the list source, because the unbound column has no value of
                ' its own.
                Dim NIF As String = e.GetListSourceFieldValue("NIF")
                If htIncidencias.Contains(NIF) Then
                    e.Value = htIncidencias.Item(NIF)
                Else
                    ' Rows without an incidence show an empty text rather than Nothing.
                    e.Value = ""
                End If

        End Select
    End Sub

    Private Sub tvNominas_CellValueChanged(sender As Object, e As DevExpress.Xpf.Grid.CellValueChangedEventArgs) Handles tvNominas.CellValueChanged
        Select Case e.Column.FieldName.ToLower()
            Case "correoelectronico"
                ' An edited address is checked again on the focused row. A row that stops passing
                ' is unselected, but one that starts passing is not selected automatically.
                Dim fila As Integer = tvNominas.FocusedRowHandle
                Dim correo As String = gcNominas.GetCellValue(fila, "CORREOELECTRONICO")

                Dim IdFichero As String = gcNominas.GetCellValue(fila, "LibreAlfabetico1")

                ' Same test as in gcNominas_SeleccionCambiada, with LibreAlfabetico1 read as the
                ' row's certificate file.
                If (String.IsNullOrEmpty(correo) OrElse Not (correo.Contains(".") And correo.Contains("@"))) Or String.IsNullOrEmpty(IdFichero) Then
                    gcNominas.UnselectItem(fila)
                End If
        End Select
    End Sub

    Private Sub apLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, ByVal Defecto As Boolean) Handles apLineas.Enlazar
        Try
            Dim strNombreColumna As String = Celda.Column.FieldName
            ' Only the name and NIF cells open the person's payroll record. Other linked cells do
            ' nothing.
            Select Case strNombreColumna
                Case "APELLIDOSNOMBRE", "NIF"
                    ' Abrimos la ficha de nomina de una persona
                    Dim IdPersona As Integer = CType(gcNominas.CurrentItem, PERSONAS).IDPERSONA
                    Dim uc As New ucNominaPersona
                    ' The hosting window is cast to dxwInicio, and its grupodoc receives the new
                    ' document.
                    Dim inicio As dxwInicio = Window.GetWindow(Me)
                    Comun.AbrirUcCL(uc, inicio.grupodoc, Nothing, apLineas.dcfg, apLineas.dcn, 0, apLineas.dsc, apLineas.OtrosParametros, IdPersona, True)
            End Select
        Catch ex As Exception
            ' Errors while opening the record are only written to debug output, so the user sees
            ' nothing.
            Debug.Write(ex.Message)
        End Try
    End Sub

End Class
