' Edits one RELOJES record through the ApCabLin host and, once a record is loaded, opens a second
' Entity Framework context (bdr) on the clock's own database using the record's IP, user, password
' and port. ObtieneDataContext loads the record and calls ConectarReloj, which replaces bdr and
' binds the grids for actions, incidents, mail accounts, enumerations, people, cards and punches.
' Before the host saves, mail-account passwords added or changed in bdr go through FEncS. After
' the host saves, bdr is saved if connected and the clock is reconnected. The
' ConexionbdRelojEstablecida flag gates both that save and the reset action.
Imports zendaVex
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Editors
Imports System.Windows

Public Class ucReloj
    Implements zendaVex.IApCabLin
    ''' <summary>
    ''' Set by ObtieneContexto, which must run before ObtieneDataContext and ObtienePermisos because
    ''' both read it.
    ''' </summary>
    Dim bd As bdParlamento.parlamentoEntities
    ''' <summary>
    ''' Starts as a default context; ConectarReloj disposes whichever context it replaces.
    ''' </summary>
    Dim bdr As bdReloj.controlhorarioEntities = New bdReloj.controlhorarioEntities
    Private WithEvents apCL As ApCabLin
    ''' <summary>
    ''' False for a new record or after a failed connection; set True only once ConectarReloj has
    ''' bound every grid.
    ''' </summary>
    Dim ConexionbdRelojEstablecida As Boolean

    ''' <summary>
    ''' Only rewrites PasswordEnc in memory; the write to the clock database happens in the
    ''' bdr.SaveChanges call in apCL_DespuesGuardar. Errors are shown, but Cancelar is left
    ''' unchanged, so the host save still goes ahead.
    ''' </summary>
    Private Sub apCL_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable) Handles apCL.AntesGuardar
        Try
            ' For modified accounts the value is transformed only when PasswordEnc itself changed,
            ' so editing another field of an account does not transform an already stored password
            ' again.
            For Each ose As System.Data.Entity.Core.Objects.ObjectStateEntry In bdr.ObjectStateManager.GetObjectStateEntries(System.Data.Entity.EntityState.Modified).Where(Function(x) x.EntitySet.Name.ToLower = "cuentascorreo")
                If ose.GetModifiedProperties.Contains("PasswordEnc") Then
                    With CType(ose.Entity, bdReloj.cuentascorreo)
                        .PasswordEnc = norbeno.crypt.FEncS(.PasswordEnc, "[AN]", "[AN]", 829372712L)
                    End With
                End If
            Next
            ' Every newly added account has its password transformed before its first save.
            For Each ose As System.Data.Entity.Core.Objects.ObjectStateEntry In bdr.ObjectStateManager.GetObjectStateEntries(System.Data.Entity.EntityState.Added).Where(Function(x) x.EntitySet.Name.ToLower = "cuentascorreo")
                With CType(ose.Entity, bdReloj.cuentascorreo)
                    .PasswordEnc = norbeno.crypt.FEncS(.PasswordEnc, "[AN]", "[AN]", 829372712L)
                End With
            Next
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Reconnecting rebuilds bdr from the freshly saved record, so an edited IP, port or credential
    ''' takes effect at once and pending bdr state is discarded.
    ''' </summary>
    Private Sub apCL_DespuesGuardar(sender As Object, e As ItemClickEventArgs, Cancelar As Boolean) Handles apCL.DespuesGuardar
        If ConexionbdRelojEstablecida Then
            bdr.SaveChanges()
        End If
        ConectarReloj(CType(apCL.DataContext, bdParlamento.RELOJES))
    End Sub

    Private Sub apCL_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion

        Try
            Select Case idAccion

                Case 1

                    ' The reset continues only when Guardar returns False, and then asks the user
                    ' to confirm that all punches on the clock will be erased.
                    If Not apCL.Guardar(Nothing, Nothing, False, False) Then
                        If DXMessageBox.Show("Esta acción eliminará todas las picadas que actualmente existen en el reloj. ¿Desea continuar?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                            If Not ConexionbdRelojEstablecida Then
                                Throw New Exception("Conexión no establecida con el reloj")
                            End If
                            DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen)
                            DXSplashScreen.SetState("Conectando a servidor ...")
                            ' Receives both contexts; the reconnect that follows replaces bdr so
                            ' the grids show the clock's state after the reset.
                            Comun.ReseteaReloj(bd, bdr)

                            ConectarReloj(CType(apCL.DataContext, bdParlamento.RELOJES))
                        End If
                    End If
            End Select

        Catch ex As Exception
            ' The splash is closed before the message box so it cannot cover the error.
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            DXMessageBox.Show(ex.Message, "Error")
        Finally
            ' Closes the splash on the success path too; any error raised while closing it is
            ' swallowed.
            Try
                If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            Catch

            End Try
        End Try
    End Sub

    Private Sub ucpersona_ValidarControl(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs, ByRef ev As ErrorValidacion, ByRef ValorOriginalCambiado As Object) Handles apCL.ValidarControl
        Dim pr As PropiedadesTS = sender.parent.propiedadests
        If pr IsNot Nothing Then
            Dim r As bdParlamento.RELOJES = CType(apCL.DataContext, bdParlamento.RELOJES)
            Select Case pr.NombreCampo.ToLower
            End Select
        End If
    End Sub

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Reloj"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "IDRELOJ"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "RELOJES"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        Me.apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' Uses the first database in the client connection data.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.Errores, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As zendaVex.Permisos Implements IApCabLin.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        Dim pp As bdParlamento.RELOJES = CType(apCL.DataContext, bdParlamento.RELOJES)
        Return pp.DESCRIPCION
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

    End Sub

    ''' <summary>
    ''' A Nothing index means a new record: no clock connection is attempted and the flag is
    ''' cleared. Otherwise First throws if no row has that IDRELOJ. The single-entry action list is
    ''' rebuilt on every call and preselected, and its id 1 matches Case 1 in apCL_EjecutarAccion.
    ''' </summary>
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext

        Dim p As bdParlamento.RELOJES
        If ValorCampoIndice Is Nothing Then
            p = New bdParlamento.RELOJES
            ConexionbdRelojEstablecida = False
        Else
            Dim id As Integer = CInt(ValorCampoIndice)
            p = (From r As bdParlamento.RELOJES In bd.RELOJES Where r.IDRELOJ = id).First
            ConectarReloj(p)
        End If

        Dim l = New List(Of zendaVex.Accion)
        l.Add(New zendaVex.Accion With {
              .idAccion = 1,
              .Descripcion = "RESETEA RELOJ"})

        apCL.ContenedorCL.cbAcciones.ItemsSource = l
        apCL.ContenedorCL.beAcciones.EditValue = l.First.idAccion
        Return p
    End Function

    ''' <summary>
    ''' Empty date editors default to the last 24 hours; opened at 10:00, the grid shows punches
    ''' from 10:00 the previous day up to 10:00 now. The filters stay composed on an IQueryable, so
    ''' they run in the database when ToList is called.
    ''' </summary>
    Private Function ObtienePicadas() As List(Of bdReloj.picadas)
        Dim lr = New List(Of bdReloj.picadas)
        If teFechaInicial.EditValue Is Nothing Then teFechaInicial.EditValue = Now.Subtract(New TimeSpan(24, 0, 0))
        If teFechaFinal.EditValue Is Nothing Then teFechaFinal.EditValue = Now
        Dim lp As IQueryable(Of bdReloj.picadas) = bdr.picadas
        If teFechaFinal.EditValue IsNot Nothing Then
            lp = lp.Where(Function(p) p.Hora >= CType(teFechaInicial.EditValue, Date))
        End If

        If teFechaFinal.EditValue IsNot Nothing Then
            lp = lp.Where(Function(p) p.Hora <= CType(teFechaFinal.EditValue, Date))
        End If

        lr = lp.ToList
        Return lr
    End Function

    ''' <summary>
    ''' Either date changing reloads the punches grid with the new range.
    ''' </summary>
    Private Sub teFechaInicial_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles teFechaInicial.EditValueChanged
        gcPicadas.ItemsSource = ObtienePicadas()
    End Sub

    Private Sub teFechaFinal_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles teFechaFinal.EditValueChanged
        gcPicadas.ItemsSource = ObtienePicadas()
    End Sub


    ''' <summary>
    ''' The row is only marked deleted in bdr. Cancelar stops the grid's own delete, and the row
    ''' leaves the clock database at the next bdr.SaveChanges.
    ''' </summary>
    Private Sub gcAcciones_AntesEliminar(gc As tsGridControl, ByRef Cancelar As Boolean) Handles gcAcciones.AntesEliminar

        Dim r As bdReloj.acciones
        r = CType(gcAcciones.CurrentItem, bdReloj.acciones)
        bdr.DeleteObject(r)
        Cancelar = True
    End Sub

    Private Sub gcCuentasCorreo_AntesEliminar(gc As tsGridControl, ByRef Cancelar As Boolean) Handles gcCuentasCorreo.AntesEliminar

        Dim r As bdReloj.cuentascorreo
        r = CType(gcCuentasCorreo.CurrentItem, bdReloj.cuentascorreo)
        bdr.DeleteObject(r)
        Cancelar = True
    End Sub

    ''' <summary>
    ''' The new context is created before the old one is disposed, so if Conectar throws, bdr still
    ''' holds the previous context and the flag becomes False. A null PUERTO also ends up in the
    ''' Catch.
    ''' </summary>
    Friend Sub ConectarReloj(re As bdParlamento.RELOJES)
        Try
            Dim anterior As bdReloj.controlhorarioEntities = bdr
            bdr = bdReloj.Utilidades.Conectar(re.IP, "controlhorario", re.USUARIO, re.CONTRASENNA, re.PUERTO.Value)
            If anterior IsNot Nothing Then anterior.Dispose()
            ' Opening the connection explicitly makes an unreachable clock fail here, inside the
            ' Try, rather than later at the first grid query.
            bdr.Connection.Open()
            gcAcciones.ItemsSource = bdr.acciones
            gcIncidencias.ItemsSource = bdr.incidencias
            gcCuentasCorreo.ItemsSource = bdr.cuentascorreo
            gcEnumeraciones.ItemsSource = bdr.enumeraciones
            gcPersonas.ItemsSource = bdr.personas
            gcTarjetas.ItemsSource = bdr.tarjetas
            ' On first use this fills the default dates; the punches grid is reloaded from the
            ' current context.
            gcPicadas.ItemsSource = ObtienePicadas()
            ConexionbdRelojEstablecida = True
        Catch ex As Exception
            ' Called during a reset while the splash may be showing, so the splash is closed first
            ' to keep the warning visible.
            If DXSplashScreen.IsActive Then DXSplashScreen.Close()
            DXMessageBox.Show("No se puede conectar al reloj." & vbNewLine & ex.Message, "Atención")
            ConexionbdRelojEstablecida = False
        End Try
    End Sub

End Class
