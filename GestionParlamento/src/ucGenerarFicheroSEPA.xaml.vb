' A user control that lists the payroll header rows of one payroll (idNomina), lets the user pick
' some of them and builds a SEPA 34.14 transfer XML, a letter to the bank and, if wanted, a
' transfer listing. It plugs into an ApLineas host through IApLineas: EstableceApLin hooks the
' host's events, ObtieneContexto opens the shared context bd, and EstableceDataContext fills the
' combos and loads the grid. Action 1 sends the grid selection to the shared GeneraFicherosBanco.
' That method can also run without the control if it is given file names. _EsLiquidacion is fixed
' at construction and changes which rows load and which controls show.
Imports System.Data
Imports System.Data.OleDb
Imports System.Windows.Controls
Imports zendaVex
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Grid
Imports System.IO
Imports System.Data.Objects
Imports norbeno.SEPA3414
Imports System.Windows.Forms
Imports bdParlamento
Imports norbeno
Imports System.Data.Objects.DataClasses
Imports DevExpress.XtraRichEdit
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Spreadsheet
Imports System.Net.Mail
Imports ListadosParlamento
Imports System.Drawing
Imports DevExpress.XtraPrinting.Native.LayoutAdjustment
Imports System.Drawing.Drawing2D
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI

Public Class ucGenerarFicheroSEPA
    Implements zendaVex.IApLineas

    ''' <summary>
    ''' Entity context set by ObtieneContexto; every query in the control uses it, so
    ''' ObtieneContexto must run before ObtienePermisos, EstableceDataContext or the Cargado
    ''' handler.
    ''' </summary>
    Dim bd As bdParlamento.parlamentoEntities

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "NOMINATRABAJADORCABECERA"
        End Get
    End Property

    ''' <summary>
    ''' Opens a new context on the first database of the connection data, keeps it in bd and also
    ''' returns it to the host.
    ''' </summary>
    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0))
        Return bd
    End Function

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDNOMINATRABAJADOR"
    End Function

    Public Sub Nuevo() Implements IApLineas.Nuevo

    End Sub

    ''' <summary>
    ''' Declared WithEvents so the Cargado and EjecutarAccion handlers attach once EstableceApLin
    ''' assigns the host.
    ''' </summary>
    WithEvents apLineas As ApLineas
    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        apLineas = ApLin
    End Sub

    ''' <summary>
    ''' Starts from the current user's permissions for "AP.ADMINISTRATIVOS", then turns off delete
    ''' and new, so the grid can only select existing rows.
    ''' </summary>
    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        Dim Permisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apLineas.dsc.idUsuario)
        Permisos.Eliminar = False
        Permisos.Nuevos = False
        Return Permisos
    End Function

    Private Sub apLineas_Cargado() Handles apLineas.Cargado
        ' First throws if idNomina matches no NOMINAS row, so idNomina must be set before the host
        ' loads the control.
        lgFiltro.Header = "Generación Fichero para Gestión Económica Nómina: " & (From x In bd.NOMINAS Where x.IDNOMINAS = Me.idNomina).First.DESCRIPCION
        apLineas.ContenedorL.btSeleccionar.IsVisible = False
        apLineas.ContenedorL.btInvertir.IsVisible = False
        ' In liquidation mode the person-type filter is hidden because
        ' ObtieneNominaTrabajadorCabecera ignores it there.
        If _EsLiquidacion Then
            liTipoPersona.Visibility = Windows.Visibility.Hidden
        End If
    End Sub

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional ByVal BackGround As Boolean = False) Implements IApLineas.EstableceDataContext

        ' The only action offered is id 1, the one value apLineas_EjecutarAccion handles.
        Dim listado As New List(Of Accion)
        listado.Add(New Accion With {.idAccion = 1, .Descripcion = "CREAR FICHERO TRANSFERENCIA BANCO"})

        Me.apLineas.ContenedorL.cbAcciones.ItemsSource = listado
        Me.apLineas.ContenedorL.beAcciones.EditValue = listado.First.idAccion

        cbTipoPersona.ItemsSource = EnumeracionesApp.Utilidades.ListadoTipoPersonasExportar()
        cbTipoPersona.EditValue = 0


        ' LLenamos combo cuentas
        Dim lstCuentas = (From enumeracion In bd.ENUMERACIONES
                          Order By enumeracion.DESCRIPCION
                          Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "TIPCUEN").ToList
        cbCuenta.ItemsSource = lstCuentas

        Dim lstFirmantes = (From enumeracion In bd.ENUMERACIONES
                            Order By enumeracion.DESCRIPCION
                            Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "FIRMAS").ToList

        txtFechaEjecucion.EditValue = Now()
        txtFechaEmision.EditValue = Now()

        Call ObtieneNominaTrabajadorCabecera()
    End Sub


#Region "Info"
    Dim ElementosSeleccionados As New SelectionHelper(Of Integer)
#End Region

    ''' <summary>
    ''' Payroll whose header rows are listed; the code that creates the control sets it, since the
    ''' constructor does not take it.
    ''' </summary>
    Friend idNomina As Integer

    Private _EsLiquidacion As Boolean
    ''' <summary>
    ''' Loads every header row of the payroll from the database, then filters the loaded objects in
    ''' memory by TIPOPERSONA code and liquidation flag. Liquidation mode keeps only ALTOCARGO rows
    ''' marked as liquidation. Otherwise the person-type combo picks ALTOCARGO, DIPASIG or everyone
    ''' else, always without liquidation rows, and any other value keeps all non-liquidation rows.
    ''' On error it shows the message and returns Nothing.
    ''' </summary>
    Private Function ObtieneNominaTrabajadorCabecera() As List(Of bdParlamento.NOMINATRABAJADORCABECERA)
        Try

            Dim query As List(Of bdParlamento.NOMINATRABAJADORCABECERA)
            If _EsLiquidacion Then
                query = bd.NOMINATRABAJADORCABECERA.Where(Function(x) x.IDNOMINA = idNomina).ToList.Where(Function(x) x.TIPOPERSONA.CODIGO = "TIPPER.ALTOCARGO" And x.ESLIQUIDACIONDIPUTADO = True).ToList
            Else
                Select Case CType(cbTipoPersona.EditValue, EnumeracionesApp.EnumPersonasExportacion)
                    Case EnumeracionesApp.EnumPersonasExportacion.ALTOS_CARGOS
                        query = bd.NOMINATRABAJADORCABECERA.Where(Function(x) x.IDNOMINA = idNomina).ToList.Where(Function(x) x.TIPOPERSONA.CODIGO = "TIPPER.ALTOCARGO" And x.ESLIQUIDACIONDIPUTADO = False).ToList
                    Case EnumeracionesApp.EnumPersonasExportacion.DIPUTADOS_EN_ASIGNACION
                        query = bd.NOMINATRABAJADORCABECERA.Where(Function(x) x.IDNOMINA = idNomina).ToList.Where(Function(x) x.TIPOPERSONA.CODIGO = "TIPPER.DIPASIG" And x.ESLIQUIDACIONDIPUTADO = False).ToList
                    Case EnumeracionesApp.EnumPersonasExportacion.PERSONAL
                        query = bd.NOMINATRABAJADORCABECERA.Where(Function(x) x.IDNOMINA = idNomina).ToList.Where(Function(x) Not (x.TIPOPERSONA.CODIGO = "TIPPER.ALTOCARGO" Or x.TIPOPERSONA.CODIGO = "TIPPER.DIPASIG") And x.ESLIQUIDACIONDIPUTADO = False).ToList
                    Case Else
                        query = bd.NOMINATRABAJADORCABECERA.Where(Function(x) x.IDNOMINA = idNomina And x.ESLIQUIDACIONDIPUTADO = False).ToList
                End Select
            End If
            ' Sorts on surname and name joined with no separator, so a row's key is APELLIDOS
            ' followed directly by NOMBRE.
            gcNominas.ItemsSource = query.OrderBy(Function(x) x.PERSONAS.APELLIDOS & x.PERSONAS.NOMBRE)
            ' Every listed row starts selected, so the selection-changed handler shows the total
            ' of the whole list at once.
            gcNominas.SelectAll()
            Return query
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Function

    Private Sub GenerarFichero()
        Try
            ' Reads the current grid selection; the account must be chosen before anything is
            ' generated.
            Dim listado As List(Of bdParlamento.NOMINATRABAJADORCABECERA) = DirectCast(gcNominas.ElementosSeleccionados, IList).Cast(Of bdParlamento.NOMINATRABAJADORCABECERA).ToList
            If cbCuenta.EditValue Is Nothing Then
                DevExpress.Xpf.Core.DXMessageBox.Show("Elija primero la cuenta", "Atención")
                Exit Sub
            End If

            GeneraFicherosBanco(bd, listado, _EsLiquidacion, txtFechaEmision.EditValue, txtFechaEjecucion.EditValue, cbCuenta.EditValue, apLineas.GrupoDocumentos)

        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Shared, so it can run with or without this control. An empty FicheroXML makes it ask for the
    ''' path and report the transfer count. A given FicheroXML skips both. An empty
    ''' FicheroRelacionTransferencia asks whether to print the listing, and a given one prints it
    ''' without asking. Errors are logged and shown here and are not passed back to the caller.
    ''' </summary>
    Friend Shared Sub GeneraFicherosBanco(bd As parlamentoEntities, ns As List(Of bdParlamento.NOMINATRABAJADORCABECERA), EsLiquidacion As Boolean, FechaEmision As Date, FechaEjecucion As Date, _
                                                 idCuenta As Integer, Optional GrupoDocumentos As DevExpress.Xpf.Docking.DocumentGroup = Nothing, Optional FicheroXML As String = "", _
                                                 Optional FicheroCartaBanco As String = "", Optional FicheroRelacionTransferencia As String = "")
        Try

            If ns.Count = 0 Then
                Throw New Exception("Marque primero las personas de las que quiere generar el fichero SEPA")
            End If

            ' The payroll is taken from the first row's IDNOMINA, so all rows are expected to
            ' belong to one payroll.
            Dim Nomina As NOMINAS = bd.NOMINAS.Where(Function(x) x.IDNOMINAS = ns(0).IDNOMINA).First
            ' Only positive net amounts count toward the letter's total. For example, rows of
            ' 1200, 800 and -50 give 2000, while tbTotal on the screen would show 1950.
            Dim ImporteTotal = (From x In ns Where x.TOTALLIQUIDO > 0).Sum(Function(x) x.TOTALLIQUIDO)

            Dim TransferenciasSEPA As New List(Of Beneficiario)
            Dim Ordenante As New Ordenante


            Dim NombreFicheroXML As String
            Dim continuar As Boolean = True
            If FicheroXML = "" Then
                Dim dlgFichero = New Microsoft.Win32.SaveFileDialog
                ' The month is left-padded to two digits, so month 3 gives "03" after the year in
                ' the default name.
                dlgFichero.FileName = "SEPA34.14" & Nomina.AÑO.ToString & Nomina.MES.ToString.PadLeft(2, "0"c) & ".xml" ' Default file name
                If EsLiquidacion Then
                    dlgFichero.FileName = "SEPA34.14LIQUIDACION" & Nomina.AÑO.ToString & Nomina.MES.ToString.PadLeft(2, "0"c) & ".xml" ' Default file name
                End If
                dlgFichero.Filter = "Archivo xml|*.xml"
                dlgFichero.DefaultExt = ".xml" ' Default file extension
                ' Show save file dialog box
                If Not dlgFichero.ShowDialog() Then
                    continuar = False
                Else
                    NombreFicheroXML = dlgFichero.FileName
                End If
            Else
                NombreFicheroXML = FicheroXML
            End If

            If continuar Then

                ' Must come first. The message below reads TransferenciasSEPA.Count, and the same
                ' Ordenante object is then passed to CartaAlBanco.
                FicheroSEPA.GeneraXMLNominas(bd, ns, EsLiquidacion, idCuenta, Ordenante, TransferenciasSEPA, NombreFicheroXML, FechaEmision, FechaEjecucion)

                Dim Mensaje As String = "Se han  generado " & TransferenciasSEPA.Count.ToString & " transferencias de nominas en el fichero: " & NombreFicheroXML
                If FicheroXML = "" Then
                    DevExpress.Xpf.Core.DXMessageBox.Show(Mensaje, "Generación Fichero SEPA 34.14")
                End If

                Dim Identificador As String = Nomina.DESCRIPCION
                FicheroSEPA.CartaAlBanco(bd, ns, EsLiquidacion, ImporteTotal, Ordenante, FechaEmision, FechaEjecucion, FicheroCartaBanco)
                Dim ImprimeListado As Boolean
                If FicheroRelacionTransferencia = "" Then
                    ImprimeListado = DevExpress.Xpf.Core.DXMessageBox.Show("¿Desea imprimir relación de personas con su transferencia", "Listado Transferencias", System.Windows.MessageBoxButton.YesNo) = System.Windows.MessageBoxResult.Yes
                Else
                    ImprimeListado = True
                End If

                If ImprimeListado Then
                    Call Informes.ListadoBanco(ns, Nomina, bd, GrupoDocumentos, zendaVex.Comun.dm.DockController, FicheroRelacionTransferencia)
                End If

            End If

        Catch ex As Exception
            ' Logs the exception before showing it. GenerarFichero's own Catch therefore never
            ' receives errors raised in here.
            GeneraRegistroCorreoExcepcion(Nothing, ex, "ucGeneraFicheroSEPA.GeneraFicherosBanco")
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the grid whenever a person type is chosen; a cleared (Nothing) value leaves the
    ''' current list in place.
    ''' </summary>
    Private Sub cbTipoPersona_EditValueChanged(sender As Object, e As DevExpress.Xpf.Editors.EditValueChangedEventArgs) Handles cbTipoPersona.EditValueChanged
        If Not cbTipoPersona.EditValue Is Nothing Then
            Call ObtieneNominaTrabajadorCabecera()
        End If
    End Sub

    Private Sub gcNominas_SeleccionCambiada(sender As tsGridControl, e As GridSelectionChangedEventArgs) Handles gcNominas.SeleccionCambiada
        Try
            If Not gcNominas.ElementosSeleccionados Is Nothing Then
                ' Sums TOTALLIQUIDO over every selected row, negatives included. Any failure is
                ' only written to debug output, and the previous total stays.
                tbTotal.EditValue = (From x In DirectCast(gcNominas.ElementosSeleccionados, IList).Cast(Of bdParlamento.NOMINATRABAJADORCABECERA).ToList Select x.TOTALLIQUIDO).Sum
            Else
                tbTotal.EditValue = 0
            End If
        Catch ex As Exception
            System.Diagnostics.Debug.Write(ex.Message)
        End Try
    End Sub

#Region "IApLineas"
    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Generar Fichero Transferencia"
        End Get
    End Property

    Public Function ObtieneRejilla() As zendaVex.tsGridControl Implements IApLineas.ObtieneRejilla
        Return gcNominas
    End Function

#End Region

    ''' <summary>
    ''' Only action 1 does anything; any other id is ignored.
    ''' </summary>
    Private Sub apLineas_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles apLineas.EjecutarAccion
        Select Case idAccion
            Case 1
                Call GenerarFichero()
        End Select
    End Sub

    ''' <summary>
    ''' The liquidation flag is stored before InitializeComponent and stays the same for the life of
    ''' the control.
    ''' </summary>
    Public Sub New(EsLiquidacion As Boolean)
        _EsLiquidacion = EsLiquidacion
        InitializeComponent()
    End Sub
End Class
