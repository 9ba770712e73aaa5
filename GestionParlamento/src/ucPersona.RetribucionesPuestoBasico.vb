' Handles a routed event by building the basic pay sheet for the job post selected in the grid,
' then opening that file.
Imports zendaVex
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports bdParlamento
Imports System.IO
Imports System.Windows
Imports DevExpress.Spreadsheet

Partial Public Class ucPersona
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin

    Private Sub RetribucionesPuestoBasico(sender As Object, e As RoutedEventArgs)

        ' The grid's current row gives the post passed with bd to HojaPuestoBasico, whose returned
        ' path Process.Start opens.
        Dim cpt As PUESTOSTRABAJO = gcPuestosTrabajo.CurrentItem
        ' Opens the file just written (c:\tmp\<categoria>_<fecha>.xlsx) with the default .xlsx handler.
        Process.Start(RetribucionesPuestos.HojaPuestoBasico(bd, cpt))
    End Sub

End Class
