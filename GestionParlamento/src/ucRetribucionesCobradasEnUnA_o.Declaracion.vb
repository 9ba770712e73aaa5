Imports System.Windows.Controls
Imports bd = bdParlamento
Imports Ican = bdReloj.bdReloj
Imports System.Data.Entity
Imports DevExpress.Xpf.Grid
Imports DevExpress.Utils
Imports zendaVex
Imports bdParlamento
Imports DevExpress.Xpf.Spreadsheet
Imports DevExpress.Xpf.Core
Imports DevExpress.Spreadsheet
Imports DevExpress.CodeParser
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraSpreadsheet
Imports norbeno.tsModOficCentCosteTableAdapters.APCONTROLNOMINASTableAdapter
Imports DevExpress.XtraPrinting
Imports DevExpress.Office
Imports System.Windows
Imports DevExpress.Docs.Office
Imports DevExpress.XtraReports.UI

Partial Public Class ucRetribucionesCobradasEnUnAño
    Inherits System.Windows.Controls.UserControl
    Implements IApLineas

End Class
