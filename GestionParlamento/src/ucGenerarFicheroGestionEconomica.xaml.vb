' A user control that lists the per-worker payroll headers of one payroll (idNomina), filtered by
' the person type chosen in cbTipoPersona, and writes a text export for economic management from
' the rows the user picks. It works inside an ApLineas host. The host passes itself through
' EstableceApLin, opens the connection through ObtieneContexto, and then calls
' EstableceDataContext to fill the action list and the person types. Changing the person type
' reloads the grid through ObtenerNominas. Running action 1 gathers rows with
' ObtieneListaNominasSeleccionadas and hands them to the shared GenerarFichero, which picks the
' target file and delegates the writing to EscribeFicheroGestionEconomica.
Imports System.Data.Objects.DataClasses
Imports bdParlamento
Imports bdParlamento.Utilidades
Imports DevExpress.Xpf.Grid
Imports GestionParlamento.EnumeracionesApp
Imports System.IO
Imports System.Text
Imports System.Windows.Controls
Imports norbeno.Datos
Imports zendaVex
Imports zendaVex.AyudantesVB
Imports bdParlamento.PERSONAS
Imports System.Windows
Imports System.Data.Objects
Imports DevExpress.Xpf.Editors
Imports DevExpress.Data
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports System.Data.Entity
Imports bdParlamento.Enumeraciones.Auditoria

Public Class ucGenerarFicheroGestionEconomica : Implements IApLineas

    ''' <summary>
    ''' Created in ObtieneContexto and used by the queries, the header text and the permission
    ''' lookup, so ObtieneContexto has to run before any of them.
    ''' </summary>
    Private bd As parlamentoEntities
    Private WithEvents apLineas As ApLineas
    ''' <summary>
    ''' Read by ObtenerNominas and apLineas_Cargado, so it must hold an existing payroll id before
    ''' the host loads the control.
    ''' </summary>
    Friend idNomina As Integer

    ''' <summary>
    ''' With a non-empty DirectorioDestino the file name is fixed and simply appended, so the
    ''' directory must end with a path separator, and no confirmation is shown. With an empty
    ''' DirectorioDestino a save dialog asks for the target. Errors are shown in a message box and
    ''' are not rethrown, so callers never receive an exception.
    ''' </summary>
    Friend Shared Sub GenerarFichero(bd As parlamentoEntities, ns As List(Of NOMINATRABAJADORCABECERA), DirectorioDestino As String)

        Try
            If ns.Count = 0 Then Throw New Exception("Marque primero las personas de las que quiere generar el fichero SEPA")

            ' Only the first row's payroll is looked up, and its year and month name the proposed
            ' file.
            Dim primera = ns(0)
            Dim rt As String
            Dim Fichero As String
            Dim n = bd.NOMINAS.Where(Function(x) x.IDNOMINAS = primera.IDNOMINA).First

            Dim bProcede As Boolean
            bProcede = True

            Fichero = ""
            If DirectorioDestino <> "" Then
                Fichero = DirectorioDestino & "FICHERO_GESTION_ECONOMICA.txt"
            Else
                Dim save = New Microsoft.Win32.SaveFileDialog()
                ' The month is padded to two digits, so month 3 becomes 03 in the proposed name.
                save.FileName = "geseco" & n.AÑO.ToString & n.MES.ToString.PadLeft(2, "0") & ".txt"
                save.Filter = "Archivo txt|*.txt"
                save.DefaultExt = ".txt"
                ' ShowDialog returns a nullable Boolean, and cancelling leaves bProcede False, so
                ' nothing is written and no message appears.
                If save.ShowDialog() Then
                    Fichero = save.FileName
                Else
                    bProcede = False
                End If
            End If

            If bProcede Then
                EscribeFicheroGestionEconomica(ns, Fichero)

                If DirectorioDestino = "" Then DXMessageBox.Show("GENERADOS REGISTROS DE INTERCAMBIO DE " & ns.Count.ToString() & " PERSONAS", "Atención", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If

        Catch ex As Exception
            ' A splash screen opened by a caller would otherwise stay on top of the error message.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show(ex.Message, "Atención", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

    Public Sub CalculaTotales()
    End Sub

    Private Sub cbTipoPersona_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles cbTipoPersona.EditValueChanged
        Try
            If cbTipoPersona.EditValue IsNot Nothing Then ObtenerNominas()
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub

    ''' <summary>
    ''' Throws when no person type is chosen. Otherwise it binds the grid and returns the same list,
    ''' so callers can use it either way.
    ''' </summary>
    Public Function ObtenerNominas() As List(Of NOMINATRABAJADORCABECERA)
        Try
            If cbTipoPersona.EditValue Is Nothing Then Throw New Exception("Primero debe seleccionar un tipo de Persona")

            Dim idTipoPersona As Integer = DirectCast(cbTipoPersona.EditValue, Integer)

            Dim result = FuncionesNominas.ObtieneNominaTrabajadorCabecera(bd, idNomina, CType(idTipoPersona, EnumPersonasExportacion), False)

            gcNominas.ItemsSource = result

            Return result

        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Sub apLineas_Cargado() Handles apLineas.Cargado
        ' First throws if idNomina has no matching row in NOMINAS.
        lgFiltro.Header = "Generación Fichero para Gestión Económica Nómina: " & bd.NOMINAS.First(Function(x) x.IDNOMINAS = idNomina).DESCRIPCION

        apLineas.ContenedorL.btSeleccionar.IsVisible = True
        apLineas.ContenedorL.btInvertir.IsVisible = True
    End Sub

    ''' <summary>
    ''' Only action 1, registered in EstableceDataContext, does anything.
    ''' </summary>
    Private Sub apLineas_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apLineas.EjecutarAccion
        Select Case idAccion
            Case 1 'Crear fichero

                Dim ns = ObtieneListaNominasSeleccionadas()
                GenerarFichero(bd, ns, "")

            Case Else
        End Select
    End Sub

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        apLineas = ApLin
    End Sub

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try
            ' A single action is offered and preselected, so the host's run button works without
            ' picking one.
            Dim ac As New List(Of Accion)
            ac.Add(New Accion With {.idAccion = 1, .Descripcion = "CREAR FICHERO"})
            apLineas.ContenedorL.cbAcciones.ItemsSource = ac
            apLineas.ContenedorL.beAcciones.EditValue = ac.First.idAccion
            cbTipoPersona.ItemsSource = EnumeracionesApp.Utilidades.ListadoTipoPersonasExportar()

            If cbTipoPersona.EditValue Is Nothing Then
                gcNominas.ItemsSource = ObtenerNominas()
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements ILineas.NombreTablaBase
        Get
            Return "NOMINATRABAJADORCABECERA"
        End Get
    End Property

    Public Sub Nuevo() Implements ILineas.Nuevo
    End Sub

    Public Function ObtieneCampoIndice() As String Implements ILineas.ObtieneCampoIndice
        Return "IDNOMINATRABAJADOR"
    End Function

    Public Function ObtieneContexto(dcn As DatosConexionCliente) As ObjectContext Implements ILineas.ObtieneContexto
        bd = NuevaConexion(dcn.BasesDatos(0), NivelLogs.Normal, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements ILineas.ObtienePermisos
        ' Permissions come from the AP.ADMINISTRATIVOS profile, and deleting and adding are
        ' switched off because the control only reads rows.
        Dim pp = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apLineas.dsc.idUsuario)
        pp.Eliminar = False
        pp.Nuevos = False
        Return pp
    End Function

    Public Function ObtieneRejilla() As tsGridControl Implements ILineas.ObtieneRejilla
        Return gcNominas
    End Function

    Public ReadOnly Property Titulo As String Implements ILineas.Titulo
        Get
            Return "Generación fichero gestión económica"
        End Get
    End Property

    Private Function ObtieneListaNominasSeleccionadas() As List(Of NOMINATRABAJADORCABECERA)
        Dim res As List(Of NOMINATRABAJADORCABECERA)

        ' In selection mode, the rows are those whose IDNOMINATRABAJADOR is ticked in
        ' ElementosSeleccionados, taken from the grid's DataContext query.
        If apLineas.ContenedorL.btSeleccionar.IsChecked Then

            Dim nn = CType(gcNominas.DataContext, ObjectQuery(Of NOMINATRABAJADORCABECERA)).ToList

            res = (From n In nn
                   Where apLineas.ElementosSeleccionados.GetIsSelected(n.IDNOMINATRABAJADOR)
                   Select n).ToList

            If res.Count = 0 Then Throw New Exception("Marque primero las nominas a las que quiere realizar la acción (Columna Seleccionar)")

        Else
            '--cogiendo las marcadas en la rejilla
            res = New List(Of NOMINATRABAJADORCABECERA)
            ' Without selection mode, every visible data row is taken. Group rows are skipped, and
            ' rows inside collapsed groups are not visible, so they are left out, which the error
            ' message below explains.
            For i As Integer = 0 To gcNominas.VisibleRowCount - 1

                Dim varianceHandle As Integer = gcNominas.GetRowHandleByVisibleIndex(i)
                If (Not gcNominas.IsGroupRowHandle(varianceHandle)) Then
                    Dim o As NOMINATRABAJADORCABECERA = gcNominas.GetRow(varianceHandle)
                    res.Add(o)
                End If
            Next
            If res.Count = 0 Then Throw New Exception("No hay nadie a quien realizar la acción. Si el listado está agrupado, debe expandir los grupos que desee")

        End If
        Return res
    End Function

End Class
