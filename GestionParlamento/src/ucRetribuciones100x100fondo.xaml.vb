' Runs the yearly remuneration summary for the social fund as a user control that an ApLineas host
' drives through IApLineas. The host hands over itself in EstableceApLin and gets a context from
' ObtieneContexto, which stores it in bd. On the Cargado event the select and invert buttons are
' hidden, and EstableceDataContext offers one action and a default year. Running that action reads
' the year and calls RetribucionesTotales, which picks a routine for that year behind a splash
' screen.
Imports System.Data.Objects
Imports System.Collections.ObjectModel
Imports System.Windows
Imports bdParlamento
Imports DevExpress.XtraRichEdit
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports System.Windows.Threading
Imports zendaVex
Imports norbeno.Datos
Imports norbeno
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Office.History
Imports System.Math

Partial Public Class ucRetribuciones100x100fondo
    Inherits System.Windows.Controls.UserControl
    Implements IApLineas

    ''' <summary>
    ''' Stays Nothing until ObtieneContexto runs; ObtienePermisos and the action both use it, so the
    ''' host must request the context first.
    ''' </summary>
    Private bd As bdParlamento.parlamentoEntities

    Friend _idNomina As Integer

#Region "Implementación IApLineas"

    Private WithEvents apLineas As ApLineas
    Private ElementosSeleccionados As New SelectionHelper(Of Integer)

    Public Sub New()
        InitializeComponent()
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "ENUMERACIONES"
        End Get
    End Property

    ''' <summary>
    ''' Connects to the first database in the connection data with normal logging and keeps that
    ''' same context in bd.
    ''' </summary>
    Public Function ObtieneContexto(dcn As DatosConexionCliente) As ObjectContext Implements IApLineas.ObtieneContexto
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.Normal, "", "")
        Return bd
    End Function

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDENUMERACION"
    End Function


    Public Sub Nuevo() Implements IApLineas.Nuevo

    End Sub

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        apLineas = ApLin
    End Sub

    ''' <summary>
    ''' Starts from the "AP.ADMINISTRATIVOS" permissions of the current user, then turns off delete
    ''' and new whatever the profile grants, so rows can be neither added nor removed here.
    ''' </summary>
    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        Dim permisos As Permisos

        permisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apLineas.dsc.idUsuario)
        permisos.Eliminar = False
        permisos.Nuevos = False

        Return permisos
    End Function

    Private Sub apLineas_Cargado() Handles apLineas.Cargado
        '
        'event en el que cargar los elemntos auxiliares q se vayan a utulizar , p.j. ComboBox para pintar una rejilla
        '(recuerda pasar un ObservableCollection actualizado en EstableceDataContext
        'y hacer referencia al mismo con un {BindingPath=nombreProp}
        '

        apLineas.ContenedorL.btSeleccionar.IsVisible = False
        apLineas.ContenedorL.btInvertir.IsVisible = False

    End Sub

    ''' <summary>
    ''' Offers only action 1 and preselects it. The year defaults to the previous calendar year, so
    ''' a run during year N proposes N-1.
    ''' </summary>
    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext


        Dim nominas As New List(Of Accion)
        nominas.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERAR FICHEROS SELECCIONADOS"})

        apLineas.ContenedorL.cbAcciones.ItemsSource = nominas
        apLineas.ContenedorL.beAcciones.EditValue = nominas.First.idAccion
        teAño.EditValue = Now.Year - 1

    End Sub

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Dim cadena As String
            cadena = "Retribuciones 100x100 fondo anual"

            Return cadena
        End Get
    End Property

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gcTipo
    End Function


    ''' <summary>
    ''' Only action 1 does anything; other ids fall through silently. Any exception is shown in a
    ''' message box instead of reaching the host.
    ''' </summary>
    Private Sub apLineas_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apLineas.EjecutarAccion
        Try
            Select Case idAccion
                Case 1


                    Dim Año As Integer
                    ' CInt throws if the editor is empty or not numeric, and the Catch below
                    ' reports it.
                    Año = CInt(teAño.EditValue)

                    Dim Tipos() As Integer
                    Dim listaTipos As IEnumerable(Of TipoPersonal) = gcTipo.ElementosSeleccionados.Cast(Of TipoPersonal)()
                    Tipos = listaTipos.Select(Function(x) x.id).ToArray()

                    RetribucionesTotales(bd, Año)


            End Select
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try

    End Sub

    ''' <summary>
    ''' Accepts 2015 through 2099 inclusive. Or evaluates both sides, so e.Value is converted twice.
    ''' </summary>
    Private Sub teAño_Validate(sender As Object, e As DevExpress.Xpf.Editors.ValidationEventArgs)
        If CInt(e.Value) < 2015 Or CInt(e.Value) > 2099 Then
            e.IsValid = False
        Else
            e.IsValid = True
        End If

    End Sub

    ''' <summary>
    ''' Being Shared, it can run without an instance. The splash is opened only if none is active,
    ''' so a caller's splash is reused and only its text changes.
    ''' </summary>
    Friend Shared Sub RetribucionesTotales(bd As parlamentoEntities, Año As Integer)
        If DXSplashScreen.IsActive = False Then
            DXSplashScreen.Show(Of SplashScreenJalberen)(WindowStartupLocation.CenterScreen, Nothing, SplashScreenClosingMode.Default)
        End If
        DXSplashScreen.SetState("Generando Resumen Retribuciones Anuales Fondo Social...")
        Try

            ' Years 2017 to 2020 have their own routines; any other year, e.g. 2016 or 2021, goes
            ' to the generic one.
            Select Case Año
                Case 2017
                    RetribucionesTotales2017(bd, Año)
                Case 2018
                    RetribucionesTotales2018(bd, Año)
                Case 2019
                    RetribucionesTotales2019(bd, Año)
                Case 2020
                    RetribucionesTotales2020(bd, Año)
                Case Else
                    RetribucionesTotalesAnno(bd, Año)
            End Select


        Catch ex As Exception
            ' Closes the splash before rethrowing the message with the original as inner
            ' exception; Finally checks IsActive again, so it is never closed twice.
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
            Throw New Exception(ex.Message, ex)
        Finally
            If DXSplashScreen.IsActive Then
                DXSplashScreen.Close()
            End If
        End Try


    End Sub

#End Region

End Class
