' A user control hosted by the ApLineas line editor through IApLineas, used to choose payrolls,
' staff types and an account type and to generate social security transfer letters into a folder.
' The field bd is set only by ObtieneContexto, and apLineasActual only by EstableceApLin, so both
' must run before ObtienePermisos or EstableceDataContext use them. EstableceDataContext fills the
' action list, the staff type grid, the payroll grid and the account combo from bd. When the host
' raises action 1, GenerarFicheros validates the folder and the selections and hands them to
' CartaTransferenciaSS.GeneraCarta.
Imports zendaVex
Imports norbeno
Imports norbeno.Extensiones

Partial Public Class ucCartaTransferenciaSS
    Implements IApLineas

    ''' <summary>
    ''' Entity context shared by every query in the control; it stays Nothing until ObtieneContexto
    ''' runs.
    ''' </summary>
    Private bd As bdParlamento.parlamentoEntities

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "ENUMERACIONES"
        End Get
    End Property

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        ' Connects to the first database listed in dcn with full logging, and keeps the context
        ' for later queries as well as returning it to the host.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.Completo, "", "")
        Return bd
    End Function

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDENUMERACION"
    End Function

    Public Sub Nuevo() Implements IApLineas.Nuevo
    End Sub

    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind to the host's Cargado and EjecutarAccion
    ''' events whenever a host is assigned.
    ''' </summary>
    Dim WithEvents apLineasActual As ApLineas

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        apLineasActual = ApLin
    End Sub

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        ' Starts from the permissions of "AP.ADMINISTRATIVOS" for the host's current user, then
        ' forces delete and new off whatever that entry grants.
        Dim p = zendaVex.Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apLineasActual.dsc.idUsuario)
        p.Eliminar = False
        p.Nuevos = False
        Return p
    End Function

    Private Sub apLineas_Cargado() Handles apLineasActual.Cargado
        ' Runs once the host has loaded, hiding its select and invert buttons.
        apLineasActual.ContenedorL.btSeleccionar.IsVisible = False
        apLineasActual.ContenedorL.btInvertir.IsVisible = False
    End Sub

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        'Acciones de linea
        Dim acciones As New List(Of Accion)
        acciones.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERAR CARTA TRANSFERENCIA DE SEGURIDAD SOCIAL"})
        apLineasActual.ContenedorL.cbAcciones.ItemsSource = acciones
        ' Only one action exists, so it is preselected and can be run at once.
        apLineasActual.ContenedorL.beAcciones.EditValue = acciones.First.idAccion

        Dim tipoPersonas As New List(Of TipoPersonal)

        ' Staff types are the ENUMERACIONES rows of group "TIPPER"; GenerarFicheros later reads
        ' back their id from the grid selection.
        For Each tp In (From x In bd.ENUMERACIONES
                        Where x.GRUPOSENUMERACIONES.GRUPO = "TIPPER").ToList
            tipoPersonas.Add(New TipoPersonal With {
                .id = tp.IDENUMERACION,
                .Tipo = tp.DESCRIPCION
            })
        Next

        gcTipo.ItemsSource = tipoPersonas

        ' Newest year first, then month and type ascending, so all of 2024 (months 1 to 12) is
        ' listed before 2023 (months 1 to 12).
        Me.gcNominas.ItemsSource = bd.NOMINAS.OrderByDescending(Function(n) n.AÑO).ThenBy(Function(n) n.MES).ThenBy(Function(n) n.IDTIPO).ToList

        Dim eq1 As List(Of bdParlamento.ENUMERACIONES) = (From enumeracion In bd.ENUMERACIONES
                                                          Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "TIPCUEN"
                                                          Order By enumeracion.DESCRIPCION Select enumeracion).ToList
        cbCuenta.ItemsSource = eq1
        ' First throws if no "TIPCUEN" row has code "TIPCUEN.001", so loading fails without that
        ' entry.
        cbCuenta.EditValue = eq1.First(Function(X) X.CODIGO = "TIPCUEN.001").IDENUMERACION

    End Sub

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Generacion Carta Transferencia"
        End Get
    End Property

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return Me.gcNominas
    End Function

    Private Sub apLineas_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apLineasActual.EjecutarAccion
        ' Only action id 1 is handled; other ids do nothing.
        Select Case idAccion
            Case 1
                GenerarFicheros()
        End Select
    End Sub

    Private ElementosSeleccionados As New zendaVex.SelectionHelper(Of Integer)

    Private Sub GenerarFicheros()
        Try
            If Not IO.Directory.Exists(beDirectorioManual.EditValue) Then
                Throw New Exception("No existe el directorio")
            End If
            Dim dirManual As String = beDirectorioManual.EditValue
            ' A trailing backslash is added so the folder ends in a separator, e.g. "C:\Cartas"
            ' becomes "C:\Cartas\".
            If Not dirManual.EndsWith("\") Then
                dirManual += "\"
            End If
            Dim tipos = (From x In gcTipo.ElementosSeleccionados Select CType(x, TipoPersonal).id).ToList
            ' Selected payrolls are sorted ascending by year and month, whatever order the grid
            ' shows.
            Dim nominas = (From x In gcNominas.ElementosSeleccionados Order By CType(x, bdParlamento.NOMINAS).AÑO, CType(x, bdParlamento.NOMINAS).MES Select CType(x, bdParlamento.NOMINAS)).ToList
            If tipos.Count = 0 OrElse nominas.Count = 0 Then
                Throw New Exception("Seleccione al menos una nómina y un tipo de personal")
            End If
            ' The folder is saved as the last used path only after the folder and selection checks
            ' pass.
            My.Settings.UltimaRuta = dirManual
            My.Settings.Save()
            DevExpress.Xpf.Core.DXSplashScreen.Show(Of zendaVex.SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, DevExpress.Xpf.Core.SplashScreenClosingMode.Default)
            DevExpress.Xpf.Core.DXSplashScreen.SetState("Preparando Documentos ...")
            ' The letter is built and written by CartaTransferenciaSS.GeneraCarta (this routine's lines, moved there
            ' unchanged), with the ticked staff types and the account of the combo.
            CartaTransferenciaSS.GeneraCarta(bd, dirManual, nominas, tipos, cbCuenta.EditValue)
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
        Catch ex As Exception
            ' The splash is closed on the error path too, and any exception, including one from
            ' GeneraCarta, is shown with its message.
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub


    Private Sub biVerDirectorio_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Pushes the typed text to its binding source and validates it before the folder
            ' check.
            Dim bindingExpression As System.Windows.Data.BindingExpression = beDirectorioManual.GetBindingExpression(DevExpress.Xpf.Editors.BaseEdit.EditValueProperty)
            If bindingExpression IsNot Nothing Then bindingExpression.UpdateSource()
            beDirectorioManual.DoValidate()
            ' An empty value is accepted; a non-empty path that does not exist is rejected and the
            ' field cleared.
            If beDirectorioManual.EditValue <> "" Then
                If Not IO.Directory.Exists(beDirectorioManual.EditValue) Then
                    Throw New Exception("No existe el directorio")
                End If
            End If
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show("Directorio no válido o permiso denegado", "Error")
            beDirectorioManual.EditValue = ""
        End Try
    End Sub

    Private Sub beDirectorioManual_DefaultButtonClick(sender As Object, e As RoutedEventArgs)
        Dim fbd As New System.Windows.Forms.FolderBrowserDialog
        If fbd.ShowDialog() = Windows.Forms.DialogResult.OK Then
            beDirectorioManual.EditValue = fbd.SelectedPath
            ' After a folder is picked the editor is made editable, and the path goes through the
            ' same check as the verify button.
            beDirectorioManual.IsTextEditable = True
            beDirectorioManual.IsReadOnly = False
            biVerDirectorio_Click(Nothing, Nothing)
        End If
    End Sub
End Class
