' Completes the setup of the person view once the application raises its loaded event. It first
' opens the tab requested for this instance. Then, depending on whether the view shows staff or
' deputies, it builds the context menus of the payroll, job-position and settlement-incident
' grids. The title exposed through IApCabLin follows the same view type. The job-position menu
' handler reads the grid's current row and opens the file that the retributions helper returns for
' it.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Net.Mail
Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Xpf.Grid
Imports bd = bdParlamento.Procedimientos
Imports DevExpress.Xpf.Core
Imports bdParlamento
Imports DevExpress.XtraPrinting
Imports DevExpress.Xpf.Printing
Imports DevExpress.XtraRichEdit
Imports DevExpress.Xpf.Docking
Imports zendaVex.Aplicacion
Imports zendaVex

Partial Public Class ucPersona
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin

    ''' <summary>
    ''' Runs only after apCL raises Cargado, so the grids and their ContextMenu objects must already
    ''' exist. The staff menu items are fields that this handler adds to the menus each time it
    ''' runs.
    ''' </summary>
    Private Sub Aplicacion_Cargado() Handles apCL.Cargado
        Try
            ' If _Pestaña matches neither case, the tab control keeps whichever tab it already
            ' shows.
            Select Case _Pestaña
                Case PestañaAAbrir.INCIDENCIAS_LIQUIDACIONES
                    DXTabPersonal.SelectedItem = tiIncidenciasLiquidaciones
                Case PestañaAAbrir.INCIDENCIAS_NOMINAS
                    DXTabPersonal.SelectedItem = tiIncidencias
            End Select

            ' Staff views get the payroll and job-position menus, and deputy views get only the
            ' copy command on settlement incidents. Any other type adds no menu items.
            Select Case _TipoAplicacionPersona
                Case TipoAplicacionPersona.SOLO_DATOS_PERSONAL
                    mig.Header = "Generar Nómina"
                    AddHandler mig.Click, AddressOf GenerarNomina
                    gcNominas.ContextMenu.Items.Add(mig)
                    AddHandler gcNominas.ContextMenu.Opened, AddressOf menucontextualabierto

                    mi.Header = "Ver Pdf Nómina"
                    AddHandler mi.Click, AddressOf ImprimirNomina
                    gcNominas.ContextMenu.Items.Add(mi)

                    miexp.Header = "Exportar a Excel"
                    AddHandler miexp.Click, AddressOf ExportarAExcel
                    gcNominas.ContextMenu.Items.Add(miexp)

                    miacu.Header = "Acumulado del Año"
                    AddHandler miacu.Click, AddressOf AcumuladoAño
                    gcNominas.ContextMenu.Items.Add(miacu)

                    miGeneraIncidencia.Header = "Genera Incidencia en otra nómina"
                    AddHandler miGeneraIncidencia.Click, AddressOf GeneraIncidencia
                    gcNominas.ContextMenu.Items.Add(miGeneraIncidencia)

                    mico.Header = "Generar Periodos Complementaria"
                    AddHandler mico.Click, AddressOf GenerarPerCom
                    gcNominas.ContextMenu.Items.Add(mico)
                    AddHandler gcNominas.ContextMenu.Opened, AddressOf menucontextualabierto

                    miRPB.Header = "Retribuciones Puesto Básico"
                    AddHandler miRPB.Click, AddressOf RetribucionesPuestoBasico
                    gcPuestosTrabajo.ContextMenu.Items.Add(miRPB)
                    AddHandler gcPuestosTrabajo.ContextMenu.Opened, AddressOf menucontextualabiertopuestostrabajo

                    miRPP.Header = "Retribuciones Puesto Persona"
                    AddHandler miRPP.Click, AddressOf RetribucionesPuestoPersona
                    gcPuestosTrabajo.ContextMenu.Items.Add(miRPP)
                    AddHandler gcPuestosTrabajo.ContextMenu.Opened, AddressOf menucontextualabiertopuestostrabajo
                Case TipoAplicacionPersona.SOLO_DATOS_DIPUTADOS
                    ' Created locally, unlike the staff menu items, so no field keeps a reference
                    ' to it.
                    Dim miCopiarIncidendia As New MenuItem
                    miCopiarIncidendia.Header = "Copiar Incidendia"
                    AddHandler miCopiarIncidendia.Click, AddressOf CopiarIncidenciaLiquidacion
                    gcIncidenciasLiquidaciones.ContextMenu.Items.Add(miCopiarIncidendia)
            End Select
        Catch ex As Exception
            ' Rewraps the error with the same message and keeps the original as InnerException, so
            ' the caller of the load event can still reach the original stack.
            Throw New Exception(ex.Message, ex)
        End Try
    End Sub


    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            ' SOLO_DATOS_PERSONAL and any other value fall through to the staff title.
            Select Case _TipoAplicacionPersona
                Case TipoAplicacionPersona.SOLO_DATOS_DIPUTADOS
                    Return "Diputado"
                Case Else
                    Return "Trabajador"
            End Select
        End Get
    End Property

    Private Sub RetribucionesPuestoPersona(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' CType throws if the current row is not a PUESTOSTRABAJO. With no row selected it yields
        ' Nothing, which is passed on as is.
        Dim _PT As PUESTOSTRABAJO = CType(gcPuestosTrabajo.CurrentItem, PUESTOSTRABAJO)
        ' Process.Start hands the returned path to the shell, so the file opens in whatever
        ' program is associated with its type.
        Process.Start(RetribucionesPuestos.HojaPuestoBasico(bd, _PT))
    End Sub

End Class
