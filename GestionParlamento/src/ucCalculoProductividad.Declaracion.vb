Option Strict Off

Imports System.Windows.Controls
Imports System.Windows.Markup
Imports bdParlamento
Imports System.Data.Entity
Imports zendaVex

Partial Public Class ucCalculoProductividad
    Inherits UserControl
    Implements IApCabLin
End Class
