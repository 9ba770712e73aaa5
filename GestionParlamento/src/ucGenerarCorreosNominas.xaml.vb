' A WPF user control, hosted by zendaVex.ApLineas through IApLineas, lists the worker payroll
' headers of one payroll and turns the selected ones into email records. The host calls
' EstableceApLin and ObtieneContexto, which opens bd, then EstableceDataContext, after which
' ObtieneNominaTrabajadorCabecera loads rows. The load copies LDAP addresses into PERSONAS, checks
' each payslip PDF on an SFTP server, and records problems per NIF in htIncidencias for the
' unbound incidencias column. Selection handlers drop rows without a plausible address or file,
' and action 1 hands the remaining selection to CorreosNominas.GeneraCorreos.
Imports System.Data.Objects.DataClasses
Imports bdParlamento.Utilidades
Imports DevExpress.Office.Utils
Imports zendaVex.Comun
Imports bdParlamento
Imports DevExpress.Export
Imports DevExpress.Xpf.Printing
Imports DevExpress.Printing.Core.PdfExport.Metafile
Imports ucReloj
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.Windows.Controls.Primitives
Imports DevExpress.Xpf.Bars
Imports DevExpress.Utils.CommonDialogs
Imports DevExpress.Xpo.DB
Imports norbeno.Datos
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports Renci.SshNet

Partial Public Class ucGenerarCorreosNominas
    Implements zendaVex.IApLineas


    ''' <summary>
    ''' Context used by every query, by SaveChanges and by the permission lookup; it only exists
    ''' after ObtieneContexto has run.
    ''' </summary>
    Dim bd As bdParlamento.parlamentoEntities
    Dim WithEvents apLineas As zendaVex.ApLineas
    Dim ElementosSeleccionados As New zendaVex.SelectionHelper(Of Integer)
    ''' <summary>
    ''' Filters every header query and names the payroll in the group header; NOMINAS.First throws
    ''' if no row has this IDNOMINAS.
    ''' </summary>
    Friend idNomina As Integer
    ''' <summary>
    ''' Set only by the constructor here. When True, the person-type filter is hidden, only alto
    ''' cargo headers flagged ESLIQUIDACIONDIPUTADO are listed, and PDFs are looked up under
    ''' nominas/dietas.
    ''' </summary>
    Dim _EsLiquidacion As Boolean
    ''' <summary>
    ''' Maps NIF to a comma-separated incident text and is rebuilt on every load; Add throws on a
    ''' second header with the same NIF, which ends the load in its catch block.
    ''' </summary>
    Dim htIncidencias As Hashtable
    ''' <summary>
    ''' Setting cbTipoPersona.EditValue raises EditValueChanged, so this flag stays False until that
    ''' assignment is done, keeping the reload it triggers a no-op.
    ''' </summary>
    Private DatacontextEstablecido As Boolean

    Public ReadOnly Property NombreTablaBase As String Implements zendaVex.IApLineas.NombreTablaBase
        Get
            Return "NOMINATRABAJADORCABECERA"
        End Get
    End Property
    Public Function ObtieneContexto(dcn As DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements zendaVex.IApLineas.ObtieneContexto
        bd = NuevaConexion(dcn.BasesDatos(0), NivelLogs.Ninguno)
        Return bd
    End Function

    Public Function ObtieneCampoIndice() As String Implements zendaVex.IApLineas.ObtieneCampoIndice
        Return "IDNOMINATRABAJADOR"
    End Function

    Public Sub Nuevo() Implements zendaVex.IApLineas.Nuevo

    End Sub

    Public Sub EstableceApLin(ApLin As zendaVex.ApLineas) Implements zendaVex.IApLineas.EstableceApLin
        apLineas = ApLin
    End Sub

    Public Function ObtienePermisos() As zendaVex.Permisos Implements zendaVex.IApLineas.ObtienePermisos

        ' Rights come from the AP.ADMINISTRATIVOS entry for the current user, with deleting and
        ' adding always switched off for this screen.
        Dim P As zendaVex.Permisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apLineas.dsc.idUsuario)
        P.Eliminar = False
        P.Nuevos = False
        Return P
    End Function
    Private Sub apLineas_Cargado() Handles apLineas.Cargado
        lgFiltro.Header = "Generación correos: " & bd.NOMINAS.First(Function(x) x.IDNOMINAS = idNomina).DESCRIPCION
        apLineas.ContenedorL.btSeleccionar.IsVisible = False
        apLineas.ContenedorL.btInvertir.IsVisible = False
        If Me._EsLiquidacion Then liTipoPersona.Visibility = Visibility.Hidden
        gcCorreoElectronico.AllowEditing = False
        gcCorreoElectronico.ReadOnly = False
    End Sub
    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements zendaVex.IApLineas.EstableceDataContext
        Dim TipoMovimiento As New List(Of zendaVex.Accion)
        ' The only action offered; its idAccion 1 is the value apLineas_EjecutarAccion dispatches
        ' on.
        TipoMovimiento.Add(New zendaVex.Accion With {.idAccion = 1, .Descripcion = "GENERAR CORREOS CON LAS NÓMINAS"})

        apLineas.ContenedorL.cbAcciones.ItemsSource = TipoMovimiento
        apLineas.ContenedorL.beAcciones.EditValue = TipoMovimiento.First.idAccion

        cbTipoPersona.ItemsSource = EnumeracionesApp.Utilidades.ListadoTipoPersonasExportar
        ' At this point DatacontextEstablecido is still False, so the handler's reload returns at
        ' once and the single real load happens two lines below.
        cbTipoPersona.EditValue = 0

        DatacontextEstablecido = True
        ObtieneNominaTrabajadorCabecera()

        tvNominas.AllowEditing = True
    End Sub
    Private Function ObtieneNominaTrabajadorCabecera() As List(Of NOMINATRABAJADORCABECERA)
        Dim li As SftpClient = Nothing
        Try
            ' Returns before li is created, so the Finally block has nothing to dispose.
            If Not DatacontextEstablecido Then Return Nothing

            Dim NominasTrabajadorCabecera As List(Of NOMINATRABAJADORCABECERA)

            ' Both person-type ids are resolved by code; First throws if either code is absent,
            ' and the catch then reports the message.
            Dim idTipoPersD As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.ALTOCARGO").IDENUMERACION
            Dim idTipoPersC As Integer = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPPER.DIPASIG").IDENUMERACION

            ' Liquidation mode ignores the combo. Otherwise ALTOS_CARGOS and
            ' DIPUTADOS_EN_ASIGNACION pick one type, PERSONAL picks every other type, and any
            ' other value keeps all types, always limited to non-liquidation headers.
            If Me._EsLiquidacion Then
                NominasTrabajadorCabecera = bd.NOMINATRABAJADORCABECERA.Where(Function(x) x.IDNOMINA = idNomina And x.IDTIPOPERSONA = idTipoPersD And x.ESLIQUIDACIONDIPUTADO = True).ToList
            Else
                Select Case DirectCast(cbTipoPersona.EditValue, EnumeracionesApp.EnumPersonasExportacion)
                    Case EnumeracionesApp.EnumPersonasExportacion.ALTOS_CARGOS
                        NominasTrabajadorCabecera = bd.NOMINATRABAJADORCABECERA.Where(Function(x) x.IDNOMINA = idNomina And x.IDTIPOPERSONA = idTipoPersD And x.ESLIQUIDACIONDIPUTADO = False).ToList
                    Case EnumeracionesApp.EnumPersonasExportacion.DIPUTADOS_EN_ASIGNACION
                        NominasTrabajadorCabecera = bd.NOMINATRABAJADORCABECERA.Where(Function(x) x.IDNOMINA = idNomina And x.IDTIPOPERSONA = idTipoPersC And x.ESLIQUIDACIONDIPUTADO = False).ToList
                    Case EnumeracionesApp.EnumPersonasExportacion.PERSONAL
                        NominasTrabajadorCabecera = bd.NOMINATRABAJADORCABECERA.Where(Function(x) x.IDNOMINA = idNomina And Not (x.IDTIPOPERSONA = idTipoPersD Or x.IDTIPOPERSONA = idTipoPersC) And x.ESLIQUIDACIONDIPUTADO = False).ToList
                    Case Else
                        NominasTrabajadorCabecera = bd.NOMINATRABAJADORCABECERA.Where(Function(x) x.IDNOMINA = idNomina And x.ESLIQUIDACIONDIPUTADO = False).ToList
                End Select
            End If

            htIncidencias = New Hashtable

            ' One SFTP connection serves the file checks of the whole loop and is disposed in
            ' Finally even when a query or check throws.
            li = bdParlamento.Utilidades.ConectaServidorSftp(bd)
            li.Connect()
            Dim ficheroLocalNomina As String = ""

            For Each NominaTrabajador In NominasTrabajadorCabecera
                Dim correoElectronico As String = NominaTrabajador.PERSONAS.CORREOELECTRONICOLDAP

                Dim strIncidencia As String = ""

                ' An LDAP address containing both @ and . replaces the stored one when different;
                ' the entity change is written by SaveChanges after the loop.
                If correoElectronico.Contains("@") And correoElectronico.Contains(".") And correoElectronico <> NominaTrabajador.PERSONAS.CORREOELECTRONICO Then
                    NominaTrabajador.PERSONAS.CORREOELECTRONICO = correoElectronico
                ElseIf correoElectronico = "** ERROR EN LA LECTURA LDAP **" Then
                    strIncidencia = "ERROR EN LA LECTURA LDAP"
                End If

                ' Each incident is appended with a leading comma and space, trimmed below. LDAP
                ' error plus missing file gives "ERROR EN LA LECTURA LDAP, FICHERO NO GENERADO";
                ' only a missing file gives ", FICHERO NO GENERADO", trimmed to "FICHERO NO
                ' GENERADO".
                If (NominaTrabajador.PERSONAS.CORREOELECTRONICO Is Nothing OrElse Not NominaTrabajador.PERSONAS.CORREOELECTRONICO.Contains("@") OrElse Not NominaTrabajador.PERSONAS.CORREOELECTRONICO.Contains(".")) Then
                    strIncidencia &= ", CORREO ELECTRÓNICO INVALIDO"
                End If

                If Me._EsLiquidacion Then
                    ' The month is padded to two digits, so MES 3 with IDPERSONA 57 yields a name
                    ' of the form nominas/dietas/AÑO/03/AÑO03-57.pdf; ordinary payrolls use
                    ' nominas/ordinarias with the same pattern.
                    ficheroLocalNomina = "nominas/dietas/" & NominaTrabajador.NOMINAS.AÑO.ToString & "/" & NominaTrabajador.NOMINAS.MES.ToString.PadLeft(2, "0") & "/" & NominaTrabajador.NOMINAS.AÑO.ToString & NominaTrabajador.NOMINAS.MES.ToString.PadLeft(2, "0") & "-" & NominaTrabajador.IDPERSONA.ToString & ".pdf"
                Else
                    ficheroLocalNomina = "nominas/ordinarias/" & NominaTrabajador.NOMINAS.AÑO.ToString & "/" & NominaTrabajador.NOMINAS.MES.ToString.PadLeft(2, "0") & "/" & NominaTrabajador.NOMINAS.AÑO.ToString & NominaTrabajador.NOMINAS.MES.ToString.PadLeft(2, "0") & "-" & NominaTrabajador.IDPERSONA.ToString & ".pdf"
                End If
                ' The path is relative, so it resolves against the SFTP session's working
                ' directory.
                If Not li.Exists(ficheroLocalNomina) Then
                    strIncidencia &= ", FICHERO NO GENERADO"
                End If
                If strIncidencia.StartsWith(", ") Then
                    strIncidencia = strIncidencia.Substring(2)
                End If
                If strIncidencia <> "" Then
                    htIncidencias.Add(NominaTrabajador.PERSONAS.NIF, strIncidencia)
                End If
            Next

            ' Saves the addresses copied from LDAP before the list is sorted and checked further.
            bd.SaveChanges()
            NominasTrabajadorCabecera = NominasTrabajadorCabecera.OrderBy(Function(x) x.PERSONAS.APELLIDOS & x.PERSONAS.NOMBRE).ToList
            ' IDFICHERONOMINA is read right after this call to decide which rows start selected.
            CompruebaFicherosNomina(bd, NominasTrabajadorCabecera)

            gcNominas.ItemsSource = NominasTrabajadorCabecera.OrderBy(Function(x) x.PERSONAS.APELLIDOS & x.PERSONAS.NOMBRE)
            ' Preselects only rows with a payslip file id and an address containing @ and .;
            ' everything else starts unselected.
            Dim NominasTrabajadorCabeceraSeleccionadas As List(Of NOMINATRABAJADORCABECERA) = NominasTrabajadorCabecera.Where(Function(x) x.IDFICHERONOMINA IsNot Nothing AndAlso x.PERSONAS.CORREOELECTRONICO IsNot Nothing AndAlso x.PERSONAS.CORREOELECTRONICO.Contains("@") AndAlso x.PERSONAS.CORREOELECTRONICO.Contains(".")).ToList
            If NominasTrabajadorCabeceraSeleccionadas.Count > 0 Then
                gcNominas.SelectedItems = NominasTrabajadorCabeceraSeleccionadas
            End If

            Return NominasTrabajadorCabecera
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
            Return Nothing
        Finally
            If li IsNot Nothing Then li.Dispose()
        End Try
    End Function

    Private Sub GenerarCorreos()
        Dim bdDestino As parlamentoEntities = Nothing
        Try


            ' A second context is opened for the destination and passed with bd to GeneraCorreos;
            ' it is disposed in Finally whatever happens.
            bdDestino = bdParlamento.Utilidades.NuevaConexion(apLineas.dcn.BasesDatos(0), NivelLogs.Ninguno)


            Dim NominasSeleccionadas As List(Of NOMINATRABAJADORCABECERA) = gcNominas.ElementosSeleccionados.Cast(Of NOMINATRABAJADORCABECERA).ToList

            If NominasSeleccionadas.Count = 0 Then
                ' Thrown so the catch below shows the text as a warning and nothing is generated.
                Throw New Exception("Marque primero las personas de las que quiere enviar el correo electrónico")
            End If

            ' The CORREOS rows are built and saved in CorreosNominas.GeneraCorreos (the same code, moved there unchanged
            ' so that it runs where WPF is absent).
            CorreosNominas.GeneraCorreos(bd, bdDestino, NominasSeleccionadas, Me._EsLiquidacion)

            ' The reported count is the number of selected rows handed to GeneraCorreos.
            DevExpress.Xpf.Core.DXMessageBox.Show("Se han generado " & NominasSeleccionadas.Count.ToString & " correos.", "Generacion Correos")


        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        Finally
            If bdDestino IsNot Nothing Then bdDestino.Dispose()
        End Try

    End Sub


    Private Sub cbTipoPersona_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles cbTipoPersona.EditValueChanged
        ' A cleared combo leaves the current list in place instead of reloading.
        If cbTipoPersona.EditValue Is Nothing Then Return
        ObtieneNominaTrabajadorCabecera()

    End Sub

    Private Sub gcNominas_SeleccionCambiada(sender As zendaVex.tsGridControl, e As DevExpress.Xpf.Grid.GridSelectionChangedEventArgs) Handles gcNominas.SeleccionCambiada
        Select Case e.Action
            Case ComponentModel.CollectionChangeAction.Add
                ' A single added row is checked through the grid's focused row handle.
                Dim RowHandle As Integer = tvNominas.FocusedRowHandle
                Dim correoElectronico As String = gcNominas.GetCellValue(RowHandle, "PERSONAS.CORREOELECTRONICO")
                Dim IDNOMINATRABAJADOR As Integer = gcNominas.GetCellValue(RowHandle, "IDNOMINATRABAJADOR")
                ' The header is read again from bd to evaluate ExisteFichero, which the grid cell
                ' values do not supply.
                Dim P As NOMINATRABAJADORCABECERA = bd.NOMINATRABAJADORCABECERA.First(Function(X) X.IDNOMINATRABAJADOR = IDNOMINATRABAJADOR)

                If String.IsNullOrEmpty(correoElectronico) OrElse Not (correoElectronico.Contains(".") And correoElectronico.Contains("@")) Or Not P.ExisteFichero Then
                    gcNominas.UnselectItem(RowHandle)
                End If
            ' Bulk selection changes recheck every selected row with the same address and file
            ' rules as a single addition.
            Case ComponentModel.CollectionChangeAction.Refresh

                ' The handles are copied into an array before any row is unselected, so the loop
                ' walks a fixed set.
                Dim SelectedRows() As Integer = gcNominas.GetSelectedRowHandles()
                For i = SelectedRows.Count - 1 To 0 Step -1
                    Dim correoElectronico As String = gcNominas.GetCellValue(SelectedRows(i), "PERSONAS.CORREOELECTRONICO")
                    Dim IDNOMINATRABAJADOR As Integer = gcNominas.GetCellValue(SelectedRows(i), "IDNOMINATRABAJADOR")
                    Dim P As NOMINATRABAJADORCABECERA = bd.NOMINATRABAJADORCABECERA.First(Function(X) X.IDNOMINATRABAJADOR = IDNOMINATRABAJADOR)
                    If String.IsNullOrEmpty(correoElectronico) OrElse Not (correoElectronico.Contains(".") And correoElectronico.Contains("@")) Or Not P.ExisteFichero Then
                        gcNominas.UnselectItem(SelectedRows(i))
                    End If
                Next

        End Select
    End Sub


    Public ReadOnly Property Titulo As String Implements zendaVex.IApLineas.Titulo
        Get
            Return "Generar Correos Electrónicos de Nóminas"
        End Get
    End Property

    Public Function ObtieneRejilla() As zendaVex.tsGridControl Implements zendaVex.IApLineas.ObtieneRejilla
        Return gcNominas
    End Function

    ''' <summary>
    ''' Only idAccion 1, the one action registered in EstableceDataContext, does anything.
    ''' </summary>
    Private Sub apLineas_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apLineas.EjecutarAccion
        Select Case idAccion
            Case 1
                GenerarCorreos()
        End Select
    End Sub

    Public Sub New(EsLiquidacion As Boolean)

        ' Stored before InitializeComponent so the flag is already set when the designer-built
        ' controls come up.
        Me._EsLiquidacion = EsLiquidacion
        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Fills the unbound incidencias column by NIF from htIncidencias, showing an empty string for
    ''' people with no recorded incident.
    ''' </summary>
    Private Sub gcNominas_CustomUnboundColumnData(sender As Object, e As DevExpress.Xpf.Grid.GridColumnDataEventArgs)
        Dim strColumn As String = e.Column.FieldName.ToLower

        Select Case strColumn
            Case "incidencias"
                Dim strNif As String = e.GetListSourceFieldValue("PERSONAS.NIF")

                If htIncidencias.Contains(strNif) Then
                    e.Value = htIncidencias(strNif)
                Else
                    e.Value = ""
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Editing an address in the grid re-applies the selection rule to the focused row.
    ''' </summary>
    Private Sub tvNominas_CellValueChanged(sender As Object, e As DevExpress.Xpf.Grid.CellValueChangedEventArgs) Handles tvNominas.CellValueChanged
        Dim strColumn As String = e.Column.FieldName.ToLower


        Select Case strColumn
            Case "personas.correoelectronico"
                Dim RowHandle As Integer = tvNominas.FocusedRowHandle
                Dim CorreoElectronico As String = gcNominas.GetCellValue(RowHandle, "PERSONAS.CORREOELECTRONICO")

                Dim idFicheroNomina? As Integer = gcNominas.GetCellValue(RowHandle, "IDFICHERONOMINA")

                ' Unlike the selection handler, this test uses IDFICHERONOMINA from the grid, not
                ' ExisteFichero, as the proof that a payslip file exists.
                If String.IsNullOrEmpty(CorreoElectronico) OrElse Not (CorreoElectronico.Contains(".") And CorreoElectronico.Contains("@")) Or idFicheroNomina Is Nothing Then
                    gcNominas.UnselectItem(RowHandle)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Clicking the name or NIF cell opens ucNominaPersona for the current row's person; any
    ''' failure is only written to debug output.
    ''' </summary>
    Private Sub apLineas_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles apLineas.Enlazar
        Try
            Select Case CType(Celda, DevExpress.Xpf.Grid.GridCellData).Column.FieldName
                Case "PERSONAS.APELLIDOSNOMBRE", "PERSONAS.NIF"

                    Dim idPersona As Integer = CType(gcNominas.CurrentItem, NOMINATRABAJADORCABECERA).IDPERSONA

                    Dim uc As New ucNominaPersona
                    ' The hosting window is cast to dxwInicio so the new control can open in its
                    ' document group.
                    Dim DxwInicio As dxwInicio = Window.GetWindow(Me)
                    Comun.AbrirUcCL(uc, DxwInicio.grupodoc, Nothing, apLineas.dcfg, apLineas.dcn, 0, apLineas.dsc, apLineas.OtrosParametros, idPersona, True)
            End Select
        Catch ex As Exception
            Debug.Write(ex.Message)
        End Try

    End Sub

End Class
