' Saves the shown person, runs the payroll calculation for the selected payroll and that person on
' the first database, then refreshes the control.
Imports System.Linq.Expressions
Imports System.Windows
Imports bdParlamento
Imports zendaVex

Partial Public Class ucPersona
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin

    Private Sub GenerarNomina(sender As Object, e As RoutedEventArgs)
        ' A True result from Guardar stops the handler before any calculation.
        If apCL.Guardar(Nothing, Nothing, False, False) Then Return

        Dim reg = CType(apCL.DataContext, PERSONAS)
        Dim objCn = Utilidades.NuevaConexion(apCL.dcn.BasesDatos(0), NivelLogs.Normal, "", "")
        ' The list holds the person's ID once if that row exists on the new connection; otherwise
        ' it is empty.
        Dim lstIDPERSONAS = (From p As PERSONAS In objCn.PERSONAS
         Where p.IDPERSONA = reg.IDPERSONA
         Select reg.IDPERSONA).ToList
        Dim regNomina = CType(gcNominas.CurrentItem, NOMINATRABAJADORCABECERA)
        Dim np = New Calculos.Nominas(regNomina.IDNOMINA.Value, lstIDPERSONAS, apCL.dcn.BasesDatos(0), True)
        np.Iniciar()
        apCL.Refrescar = True
        apCL.RefrescaUC(False, False)
    End Sub

End Class
