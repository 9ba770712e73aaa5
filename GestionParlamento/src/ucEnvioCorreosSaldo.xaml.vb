' A WPF user control, hosted by ApCabLin through the IApCabLin interface, that sets up the screen
' for sending balance emails. The host hands itself over in EstableceApCabLin and gets the
' database context from ObtieneContexto. ObtieneDataContext then fills the year, month and
' mail-type selectors and registers the single action, so it needs both apCL and bd set first. The
' remaining members give fixed title, index-field and base-table names and a permission set
' limited to viewing, printing and exporting.
Imports System.ComponentModel
Imports bdParlamento
Imports System.Data.Objects.SqlClient
Imports System.Data.Objects
Imports DevExpress.Xpf.Printing
Imports DevExpress.XtraPrinting
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.LayoutControl
Imports bdParlamento.Utilidades
Imports DevExpress.XtraEditors
Imports DevExpress.Export
Imports DevExpress.Utils
Imports norbeno
Imports DevExpress.DocumentServices.ServiceModel.DataContracts
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.XtraRichEdit.Layout
Imports DevExpress.Xpf.TreeListControls
Imports DevExpress.XtraRichEdit.Model
Imports GestionParlamento.tsReportExpress
Imports System.Data.SqlClient
Imports Llamadas_API
Imports DevExpress.XtraScheduler
Imports Renci.SshNet.Messages
Imports DevExpress.DashboardCommon
Imports GestionParlamento.ucConsultaMensajesCalendar
Imports DevExpress.XtraReports.Wizards3
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpf.Spreadsheet
Imports DevExpress.XtraSpreadsheet.Model
Imports Calendar = System.Globalization.Calendar
Imports zendaVex
Imports System.Globalization
Imports DevExpress.XtraRichEdit
Imports DevExpress.DataAccess.Native.Json
Imports System.Data.SqlTypes
Imports DevExpress.Pdf.Native.BouncyCastle.Security
Imports Renci.SshNet.Messages.Authentication
Imports DevExpress.Xpo.DB.Helpers
Imports System.Data.Entity
Imports DevExpress.Data.Helpers
Imports Correo
Imports System.Data.Entity.Core.Objects
Imports DevExpress.Spreadsheet.Export
Imports System.Xml.Serialization
Imports DevExpress.Xpf.DocumentViewer

Partial Public Class ucEnvioCorreosSaldo
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin


    ''' <summary>
    ''' Set only by ObtieneContexto and queried by ObtieneDataContext, so that call must come first.
    ''' </summary>
    Private bd As parlamentoEntities

    ''' <summary>
    ''' WithEvents lets this control handle events raised by the host; it is assigned in
    ''' EstableceApCabLin.
    ''' </summary>
    Private WithEvents apCL As ApCabLin
    Friend lp As List(Of PERSONAS)
    Friend pl As PLANTILLAS



    Public Sub New()
        InitializeComponent()
    End Sub

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Envio de Correos de Saldo"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "IDHORAMES"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "HORASMES"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    ''' <summary>
    ''' Every editing right is turned off and only Consultar, Impresion and Exportar are granted.
    ''' </summary>
    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        Dim p As New Permisos
        p.Eliminar = False
        p.Nuevos = False
        p.Modificar = False

        p.Otros = False

        p.Consultar = True

        p.Impresion = True
        p.Exportar = True

        Return p
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        ' The tab title is the month-year name of the HORASMES record held in the host's
        ' DataContext.
        Dim objeto As HORASMES = apCL.DataContext
        Return objeto.NOMBREMESAÑO
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

    End Sub

    ''' <summary>
    ''' Ignores both ValorCampoIndice and BackGround; it only fills the filter controls and the
    ''' action list, and returns Nothing rather than a record.
    ''' </summary>
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext

        ' The year editor starts at the current year taken from the system clock.
        Me.teAño.EditValue = Now.Year

        Dim lista As New List(Of Accion)

        Dim Meses As List(Of norbeno.Utilidades.Mes) = norbeno.Utilidades.Meses
        cbMes.ItemsSource = Meses

        lista.Add(New Accion() With {.idAccion = 1, .Descripcion = "Envio de Correos de Saldos"})
        apCL.ContenedorCL.cbAcciones.ItemsSource = lista
        ' Preselects the first and only action, id 1, so the user does not have to pick it.
        apCL.ContenedorCL.beAcciones.EditValue = lista.First.idAccion

        ' Mail types are the enumeration rows whose group code is "TIPCOR"; ToList runs the query
        ' at once.
        cbTipoCorreo.ItemsSource = (From x In bd.ENUMERACIONES Where x.GRUPOSENUMERACIONES.GRUPO = "TIPCOR").ToList

        Return Nothing
    End Function

    Public Function ObtieneContexto(dcn As Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        ' Connects to the first database listed in dcn with logging level Ninguno, keeps the
        ' context in bd and returns that same object to the host.
        bd = NuevaConexion(dcn.BasesDatos(0), bdParlamento.NivelLogs.Ninguno, "", "")
        Return bd
    End Function

End Class
