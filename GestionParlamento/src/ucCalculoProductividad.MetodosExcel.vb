#Region "Imports"

Imports bd = bdParlamento.NOMINASEntities
Imports datos = bdParlamento.NOMINASEntities

Imports zendaVex
Imports System.Data.Objects.SqlClient
Imports norbeno
Imports bdParlamento
Imports DevExpress.Spreadsheet
Imports System.Drawing
Imports System.Runtime.InteropServices.Marshal
Imports DevExpress.Xpf.Spreadsheet

Imports System.Windows.Forms.Application
Imports System.Windows.Forms

#End Region
Partial Public Class ucCalculoProductividad
    Inherits System.Windows.Controls.UserControl

#Region "Metodos"
#Region "Excel"

#End Region
#End Region
End Class
