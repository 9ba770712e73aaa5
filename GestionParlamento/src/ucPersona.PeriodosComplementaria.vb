Imports bdParlamento
Imports DevExpress.Data.Filtering
Imports DevExpress.DataAccess.Native.Excel
Imports DevExpress.Data.ExpressionEditor
Imports DevExpress.DataAccess.ObjectBinding
Imports DevExpress.Xpo
Imports DevExpress.XtraReports.Design
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.Xpf.Printing
Imports tsLibrerias
Imports bdParlamento.Utilidades
Imports bdReloj
Imports AutoActualizador.Extensiones
Imports DevExpress.XtraRichEdit.Layout
Imports System.Data.Objects
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Windows.Ink
Imports System.Windows.Annotations
Imports System.ServiceModel.Syndication
Imports System.Web
Imports DevExpress.XtraPrinting.Native
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpo.DB
Imports DevExpress.XtraPrinting.NativeParameters
Imports System.Data.Linq.SqlClient
Imports System.Data.Objects.SqlClient
Imports System.Printing
Imports DevExpress.Pdf
Imports DevExpress.Utils.Drawing.Helpers
Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.Diagnostics.Eventing.Reader
Imports System.Activities.Expressions
Imports System.Activities.Statements
Imports DevExpress.Xpf.Spreadsheet.DocumentModel
Imports DevExpress.XtraSpreadsheet.Model
Imports AutoActualizador
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Windows.Xps.Packaging
Imports System.Runtime.InteropServices
Imports DevExpress.Xpo.Metadata.Helpers
Imports System.Web.UI
Imports System.Windows
Imports DevExpress.Xpf.Core
Imports zendaVex

Partial Public Class ucPersona
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin

#Region "PestañaNOMINAS"

#Region "Campos"

    ''' <summary>
    ''' Generates supplementary-payroll periods for the payroll row focused in gcNominas, after
    ''' first saving the person through apCL.Guardar; a True result from Guardar ends the method
    ''' before anything is generated. The payroll is accepted only when its NOMINAS description
    ''' contains "COMPLEMENTARIA", matched case-sensitively, so "Complementaria" is rejected with a
    ''' message box. Generation itself is done by AccionesPersonas.GeneraPeriodosComplementaria with
    ''' the shared bd context. Refrescar is set to True before RefrescaUC is called, so the control
    ''' reloads afterwards. With no row selected, nom is Nothing and reading NOMINAS throws.
    ''' </summary>
    Private Sub GenerarPerCom(sender As Object, e As RoutedEventArgs)
        If apCL.Guardar() = True Then Exit Sub
        Dim per = DirectCast(apCL.DataContext, PERSONAS)
        Dim dcn = NuevaConexion(apCL.dcn.BasesDatos(0))
        Dim perCom = (From p In dcn.PERSONAS Where p.IDPERSONA = per.IDPERSONA Select per.IDPERSONA).ToList
        Dim nom = DirectCast(gcNominas.CurrentItem, NOMINATRABAJADORCABECERA)
        If nom.NOMINAS.DESCRIPCION.Contains("COMPLEMENTARIA") = False Then DXMessageBox.Show("SOLO SE PERMITE EN NOMINAS COMPLEMENTARIAS", "Error") : Exit Sub
        AccionesPersonas.GeneraPeriodosComplementaria(bd, nom)
        apCL.Refrescar = True
        apCL.RefrescaUC()
    End Sub

#End Region

#End Region

End Class
