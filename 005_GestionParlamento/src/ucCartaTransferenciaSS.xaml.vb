Imports zendaVex
Imports norbeno
Imports norbeno.Extensiones

Partial Public Class ucCartaTransferenciaSS
    Implements IApLineas

    Private bd As bdParlamento.parlamentoEntities

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "ENUMERACIONES"
        End Get
    End Property

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.Completo, "", "")
        Return bd
    End Function

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDENUMERACION"
    End Function

    Public Sub Nuevo() Implements IApLineas.Nuevo
    End Sub

    Dim WithEvents apLineasActual As ApLineas

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        apLineasActual = ApLin
    End Sub

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        Dim p = zendaVex.Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apLineasActual.dsc.idUsuario)
        ' Regardless of stored permissions, this screen never allows deleting or creating records.
        p.Eliminar = False
        p.Nuevos = False
        Return p
    End Function

    Private Sub apLineas_Cargado() Handles apLineasActual.Cargado
        apLineasActual.ContenedorL.btSeleccionar.IsVisible = False
        apLineasActual.ContenedorL.btInvertir.IsVisible = False
    End Sub

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        'Acciones de linea
        Dim acciones As New List(Of Accion)
        acciones.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERAR CARTA TRANSFERENCIA DE SEGURIDAD SOCIAL"})
        apLineasActual.ContenedorL.cbAcciones.ItemsSource = acciones
        apLineasActual.ContenedorL.beAcciones.EditValue = acciones.First.idAccion

        Dim tipoPersonas As New List(Of TipoPersonal)

        For Each tp In (From x In bd.ENUMERACIONES
                        Where x.GRUPOSENUMERACIONES.GRUPO = "TIPPER").ToList
            tipoPersonas.Add(New TipoPersonal With {
                .id = tp.IDENUMERACION,
                .Tipo = tp.DESCRIPCION
            })
        Next

        gcTipo.ItemsSource = tipoPersonas

        ' Newest year first, then month and payroll type ascending.
        Me.gcNominas.ItemsSource = bd.NOMINAS.OrderByDescending(Function(n) n.AÑO).ThenBy(Function(n) n.MES).ThenBy(Function(n) n.IDTIPO).ToList

        Dim eq1 As List(Of bdParlamento.ENUMERACIONES) = (From enumeracion In bd.ENUMERACIONES
                                                          Where enumeracion.GRUPOSENUMERACIONES.GRUPO = "TIPCUEN"
                                                          Order By enumeracion.DESCRIPCION Select enumeracion).ToList
        cbCuenta.ItemsSource = eq1
        ' First throws if no account has code TIPCUEN.001, which stops the screen from loading.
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
        Select Case idAccion
            Case 1
                GenerarFicheros()
        End Select
    End Sub

    Private ElementosSeleccionados As New zendaVex.SelectionHelper(Of Integer)

    Private Sub GenerarFicheros()
        Try
            ' Directory.Exists returns False for an empty or null path, so a blank folder stops
            ' here.
            If Not IO.Directory.Exists(beDirectorioManual.EditValue) Then
                Throw New Exception("No existe el directorio")
            End If
            Dim dirManual As String = beDirectorioManual.EditValue
            ' A trailing separator is needed because the file name is appended by plain
            ' concatenation.
            If Not dirManual.EndsWith("\") Then
                dirManual += "\"
            End If
            Dim tipos = (From x In gcTipo.ElementosSeleccionados Select CType(x, TipoPersonal).id).ToList
            ' Sorting by year then month lets ObtieneNominasCartaSS treat First and Last as the
            ' earliest and latest payroll.
            Dim nominas = (From x In gcNominas.ElementosSeleccionados Order By CType(x, bdParlamento.NOMINAS).AÑO, CType(x, bdParlamento.NOMINAS).MES Select CType(x, bdParlamento.NOMINAS)).ToList
            If tipos.Count = 0 OrElse nominas.Count = 0 Then
                Throw New Exception("Seleccione al menos una nómina y un tipo de personal")
            End If
            ' The folder is saved only after the path and both selections have passed the checks.
            My.Settings.UltimaRuta = dirManual
            My.Settings.Save()
            DevExpress.Xpf.Core.DXSplashScreen.Show(Of zendaVex.SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, DevExpress.Xpf.Core.SplashScreenClosingMode.Default)
            DevExpress.Xpf.Core.DXSplashScreen.SetState("Preparando Documentos ...")
            ' First throws when the template is missing. The Catch below closes the splash and
            ' shows the message.
            Dim doc = bd.PLANTILLAS.First(Function(x) x.CODIGO = "CARTSSVN")
            Dim nominasCarta = ObtieneNominasCartaSS(nominas)
            Dim carta = dirManual & "CARTA A SEGURIDAD SOCIAL.pdf"
            tsXtraReport.ExportarAPDF(doc.FICHEROS.FICHERO, nominasCarta, carta, Nothing)
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
        Catch ex As Exception
            If DevExpress.Xpf.Core.DXSplashScreen.IsActive Then
                DevExpress.Xpf.Core.DXSplashScreen.Close()
            End If
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub


    Private Sub biVerDirectorio_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim bindingExpression As System.Windows.Data.BindingExpression = beDirectorioManual.GetBindingExpression(DevExpress.Xpf.Editors.BaseEdit.EditValueProperty)
            If bindingExpression IsNot Nothing Then bindingExpression.UpdateSource()
            beDirectorioManual.DoValidate()
            ' An empty path is allowed here. Only a non-empty path that does not exist is rejected
            ' and cleared.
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
            beDirectorioManual.IsTextEditable = True
            beDirectorioManual.IsReadOnly = False
            biVerDirectorio_Click(Nothing, Nothing)
        End If
    End Sub

    Private Function ObtieneNominasCartaSS(ns As List(Of bdParlamento.NOMINAS)) As List(Of CartaSS)
        Try
            Dim carta = New CartaSS
            carta.Destinatario1 = (From x In bd.ENUMERACIONES
                                           Where x.CODIGO = "CABFD.DEST1").First.VALORALFABETICOLARGO
            carta.Destinatario2 = (From x In bd.ENUMERACIONES
                                           Where x.CODIGO = "CABFD.DEST2").First.VALORALFABETICOLARGO
            carta.CodigoPostalMunicipio = (From x In bd.ENUMERACIONES
                                           Where x.CODIGO = "CABFD.CPM").First.VALORALFABETICOLARGO
            carta.DireccionDestinatario = (From x In bd.ENUMERACIONES
                                           Where x.CODIGO = "CABFD.DD").First.VALORALFABETICOLARGO

            ' This throws if no account is selected. The combo is preset at load time, so this
            ' only happens after the value is cleared.
            Dim cants = Integer.Parse(cbCuenta.EditValue)
            ' The selected account's VALORALFABETICO1 is a code, and the IBAN lives in another
            ' enumeration whose code is that value plus ".IBAN".
            Dim codigoCuenta = (From x In bd.ENUMERACIONES
                                Where x.IDENUMERACION = cants).First.VALORALFABETICO1
            carta.CuentaCorriente = (From x In bd.ENUMERACIONES
                                     Where x.CODIGO = codigoCuenta & ".IBAN").First.VALORALFABETICO1
            ' This is the fallback text used when no account has a non-zero total: the month and
            ' year of the latest payroll.
            carta.DescripcionNomina = norbeno.Utilidades.MesCastellano(ns.Last.MES) & " " & ns.Last.AÑO
            Dim idsTipos = (From x In gcTipo.ElementosSeleccionados Select CType(x, TipoPersonal).id).ToList
            Dim cuentas As New List(Of CuentaCotizacionCartaSS)
            For Each no In ns
                ' Staff types are re-read from the grid, and deputy settlement lines are excluded.
                Dim nominaTrab = bd.NOMINATRABAJADORCABECERA.Where(Function(x) x.IDNOMINA = no.IDNOMINAS And
                                                                     idsTipos.Contains(x.IDTIPOPERSONA) And
                                                                     x.ESLIQUIDACIONDIPUTADO = False).ToList
                If nominaTrab.Count > 0 Then
                    ' Only lines whose insurer is "SEGURIDAD SOCIAL" form groups, one per employer
                    ' contribution account, ordered by account id so the letter lists accounts in
                    ' a stable order.
                    Dim ntss = From l In nominaTrab Where l.MUTUA.DESCRIPCION = "SEGURIDAD SOCIAL" Select l Order By l.PERSONAS.IDCUENTACOTIZACIONPATRONAL Group By pi = l.PERSONAS.IDCUENTACOTIZACIONPATRONAL Into lineasagrupadas = Group, Count() Order By pi
                    If ntss.Count > 0 Then
                        For Each x In ntss.ToList
                            Dim cuenta As New CuentaCotizacionCartaSS
                            With cuenta
                                .Nomina = no.DESCRIPCION
                                .CuentaCotizacion = bd.CUENTASCOTIZACIONPATRONAL.First(Function(c) c.IDCUENTACOTIZACIONPATRONAL = x.pi).CODIGO
                                ' The total covers every line of this payroll for the account, and
                                ' is kept as text because the letter's Importe field is a string.
                                .Importe = CStr((From z In nominaTrab Where z.PERSONAS.IDCUENTACOTIZACIONPATRONAL = x.pi).Sum(Function(c) c.SUMACONCEPTO998IMPORTEGLOBAL))
                                .Tipo = "Liquidación: L00"
                                ' Any payroll whose description contains "COMPLEMENTARIA" is
                                ' tagged L03, and all others L00.
                                If no.DESCRIPCION.Contains("COMPLEMENTARIA") Then
                                    .Tipo = "Liquidación: L03"
                                End If
                            End With
                            ' CStr and CDbl both use the current culture, so the round trip holds.
                            ' Accounts that total zero are left out of the letter.
                            If CDbl(cuenta.Importe) <> 0D Then
                                cuentas.Add(cuenta)
                            End If
                        Next
                    End If
                End If
            Next
            carta.Cuentas = cuentas
            If cuentas.Count > 0 Then
                carta.DescripcionNomina = "de los meses de " & ns.First.FECHAINICIO.Value.MesCastellano.ToUpper & " a " & ns.Last.FECHAINICIO.Value.MesCastellano.ToUpper & " de " & ns.First.AÑO
            End If
            Return New List(Of CartaSS) From {carta}
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
