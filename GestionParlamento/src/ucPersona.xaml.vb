' Declares the fields of a partial user control implementing IApCabLin: a parlamentoEntities
' context, an ApCabLin helper, nullable original dates and department ID, person identifiers, and
' tab, application-type and menu-loaded state.
Imports System.Data.Entity
Imports System.Diagnostics.CodeAnalysis
Imports System.Windows.Interop
Imports zendaVex
Imports System.Windows
Imports System.Windows.Controls
Imports bdParlamento
Imports DevExpress.Export
Imports DevExpress.Spreadsheet
Imports Microsoft.Win32
Imports DevExpress.Xpf.Core
Imports norbeno
Imports System.Data.Entity.Core.Objects

Partial Public Class ucPersona
    Inherits UserControl
    Implements IApCabLin

    Private bd As parlamentoEntities

    ''' <summary>
    ''' WithEvents lets methods of this class handle apCL's events through Handles clauses.
    ''' </summary>
    Private WithEvents apCL As ApCabLin

    Dim fechaaltaoriginal As Date?
    Dim fechabajaoriginal As Date?
    Dim iddepartamentoori As Integer?


    Dim IDPERSONA As Integer

    Dim NIF As String

    ''' <summary>
    ''' Friend makes this ID readable across the assembly, unlike the private IDPERSONA.
    ''' </summary>
    Friend _IDPERSONA As Integer

    Dim _Pestaña As PestañaAAbrir
    Dim _TipoAplicacionPersona As TipoAplicacionPersona

    Dim MenuLiquidacionCargado As Boolean


End Class
