Imports zendaVex
Imports DevExpress.Xpf.Core
Imports norbeno.Datos
Imports DevExpress.Xpf.Grid
Imports System.Data.Objects
Imports Oracle.ManagedDataAccess.Client
Imports bdParlamento.ENUMERACIONES

Public Class ucPerceptores
    Implements IApLineas

    Dim bd As bdParlamento.parlamentoEntities


    Public ReadOnly Property Titulo As String
        Get
            Return "Perceptores"
        End Get
    End Property


    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False)

        Try
            Dim dc = From p In bd.PERCEPTORES
            DataContext = dc
            gc.ItemsSource = dc
            Dim la As New List(Of Accion)
            la.Add(New Accion With {.idAccion = 1, .Descripcion = "OBTIENE DEVENGOS SICALWIN"})
            ApLineas.ContenedorL.cbAcciones.ItemsSource = la
            ApLineas.ContenedorL.beAcciones.EditValue = la.First.idAccion
        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try

    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "PERCEPTORES"
        End Get
    End Property

    Public Sub Nuevo()
        Dim uc As New ucPerceptor
        Dim vt As dxwInicio = Window.GetWindow(Me)
        Comun.AbrirUcCL(uc, vt.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)

    End Sub


    Private WithEvents ApLineas As ApLineas



    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin

    End Sub

    Public Function ObtieneContexto(dcn As Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        ' bd is created only here, so this must run before EstableceDataContext, ObtienePermisos
        ' or any action.
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.Normal, "", "")
        Return bd
    End Function

    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.GESTIONECONOMICA", ApLineas.dsc.idUsuario)
    End Function

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function

    Private Sub ApLineas_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles ApLineas.EjecutarAccion
        Select Case idAccion
            Case 1
                Dim OraConsexion, tabla As String
                Try
                    'TRAEMOS DATOS CALVAR (Cadena de conexio/Tabla)
                    OraConsexion = (From x In bd.ENUMERACIONES Where x.CODIGO = "CONF.SICALWIN-CS").First.VALORALFABETICOLARGO
                    tabla = (From x In bd.ENUMERACIONES Where x.CODIGO = "CONF.SICALWIN-NV").First.VALORALFABETICO1
                    'conexion    
                    Dim cn As OracleConnection = New OracleConnection(OraConsexion)
                    cn.Open()

                    Dim dsCore As DataSet = New DataSet
                    Dim adpCargo As OracleDataAdapter
                    ' The table name comes from the setting as stored.
                    adpCargo = New OracleDataAdapter("Select * FROM " & tabla, cn)
                    adpCargo.Fill(dsCore, "Datos190")
                    Dim contDevengo As Integer = 0, contPerceptor = 0
                    For Each fila In dsCore.Tables(0).Rows
                        ' Direct casts from the row, so a DBNull in any of these columns throws
                        ' and ends the whole import.
                        Dim nif As String = fila("DNI")
                        Dim nombre As String = fila("NOMBRE")
                        Dim clave As String = fila("CLAVE")
                        Dim subclave As String = fila("SUBCLAVE")
                        Dim concepto As String = fila("CONCEPTO")
                        Dim ejercicio As Integer = fila("EJERCICIO")
                        Dim mes As Integer = fila("MES")
                        Dim fecha As Date = fila("FECHA")
                        Dim ejercicioDevengo As Integer = fila("EJERCICIO_DEVENGO")
                        Dim base As Double = fila("BASE")
                        Dim cuota As Double = fila("CUOTA")
                        Dim gastos As Double = fila("GASTOS")
                        Dim tipoRetencion As Double = fila("TIPO_RETENCION")
                        Dim Perceptor As bdParlamento.PERCEPTORES
                        'COMPROBAR SI PERCEPTOR EXISTE EN EL CAMBIO, SI EXISTE COMPROBAR SI EXISTE DEVENGO SINO AÑADIR, SINO CREAR PERCEPTOR Y DEVENGO
                        If bd.PERCEPTORES.Any(Function(x) x.NIFPERCEPTOR = nif) Then
                            'SI EXISTE EL PERCEPTOR
                            Perceptor = (From x In bd.PERCEPTORES Where x.NIFPERCEPTOR = nif).First
                        Else
                            contPerceptor += 1
                            ' The source rows only give NIF and name, so the other required fields
                            ' take fixed values.
                            Perceptor = New bdParlamento.PERCEPTORES
                            Perceptor.NIFPERCEPTOR = nif
                            Perceptor.APELLIDOSNOMBREDENOMINACION = nombre
                            Perceptor.CODIGOPROVINCIA = "41"
                            Perceptor.NIFREPRESENTANTE = ""
                            Perceptor.RENTASOBTENIDASENCEUTAOMELILLA = False
                            bd.PERCEPTORES.AddObject(Perceptor)
                            ' Saved at once because the Any query above reads the database, where
                            ' unsaved added recipients do not show up; without this, a later row
                            ' with the same NIF would create a second recipient.
                            bd.SaveChanges()
                        End If

                        ' A payment counts as already recorded only when base, retention, date,
                        ' key code and subkey code all match an existing one.
                        If Not Perceptor.DEVENGOS.Any(Function(x) x.PERCEPCIONESINTEGRAS = base AndAlso x.CLAVE.CODIGO = "CLAVDEV." & clave AndAlso x.IDSUBCLAVE IsNot Nothing AndAlso x.SUBCLAVE.CODIGO = "SUBCLAVDEV." & subclave AndAlso x.RETENCIONES = cuota AndAlso x.FECHA = fecha) Then
                            Dim dev As New bdParlamento.DEVENGOS
                            dev.FECHA = fecha
                            ' First throws if no enumeration has this key code. The catch then
                            ' skips the SaveChanges after the loop, so recipients saved during the
                            ' loop stay and this run's payments are all lost.
                            dev.IDCLAVE = (From x In bd.ENUMERACIONES Where x.CODIGO = "CLAVDEV." & clave).First.IDENUMERACION
                            ' An empty subkey leaves IDSUBCLAVE unset.
                            If subclave <> "" Then
                                dev.IDSUBCLAVE = (From x In bd.ENUMERACIONES Where x.CODIGO = "SUBCLAVDEV." & subclave).First.IDENUMERACION
                            End If
                            dev.PERCEPCIONESINTEGRAS = base
                            dev.RETENCIONES = cuota
                            dev.EJERCICIO = ejercicioDevengo
                            dev.MES = mes
                            dev.CONCEPTO = concepto
                            dev.ORIGENDATO = "SICALWIN"
                            Perceptor.DEVENGOS.Add(dev)
                            contDevengo += 1
                        End If

                    Next
                    bd.SaveChanges()
                    DXMessageBox.Show("Nº De perceptores incorporados: " & contPerceptor.ToString & " Nº de devengos incorporados: " & contDevengo.ToString)
                    ' Rebuilds the query so the grid shows the recipients added by the import.
                    EstableceDataContext(Nothing)
                Catch ex As Exception
                    MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error")
                End Try
        End Select
    End Sub
    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        ' Takes the first selected row and throws when none is selected.
        Dim idPerceptor As Integer = CInt(gc.SelectedItems(0).idPerceptor)
        Dim uc As New ucPerceptor
        Dim vt As dxwInicio = Window.GetWindow(Me)
        Comun.AbrirUcCL(uc, vt.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idPerceptor, True)

    End Sub

    Public Function ObtieneCampoIndice() As String
        Return "IDPERCEPTOR"
    End Function
End Class
