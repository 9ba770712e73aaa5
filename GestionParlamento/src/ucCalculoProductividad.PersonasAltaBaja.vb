' Shared queries list the PERSONAS rows whose FECHAALTA or FECHABAJA falls within a date range,
' read from the given context.
Imports zendaVex
Imports System.Data.OleDb
Imports DevExpress.Xpf.Docking
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraReports.UI
Imports DevExpress.Xpf.Printing
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.Parameters
Imports bdParlamento
Imports DevExpress.Docs
Imports DevExpress.Utils
Imports System.Windows.Threading
Imports System.Windows
Imports DevExpress.Data
Imports System.Data.Entity.Migrations
Imports System.Data.Entity
Imports DevExpress.CodeParser

Partial Public Class ucCalculoProductividad
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin


    ''' <summary>
    ''' Both bounds are inclusive, so with fi equal to ff only rows matching that exact date-time
    ''' are returned.
    ''' </summary>
    Public Shared Function Peralta(fi As Date, ff As Date, bd As parlamentoEntities)
        Return (From x In bd.PERSONAS
                Where x.FECHAALTA >= fi And x.FECHAALTA <= ff).ToList
    End Function
    ''' <summary>
    ''' Works like Peralta but on FECHABAJA; with no declared return type, callers receive Object.
    ''' </summary>
    Public Shared Function Perbaja(fi As Date, ff As Date, bd As parlamentoEntities)
        Return (From x In bd.PERSONAS
                Where x.FECHABAJA >= fi And x.FECHABAJA <= ff).ToList
    End Function

End Class
