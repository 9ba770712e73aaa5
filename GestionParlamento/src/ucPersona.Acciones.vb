' Dispatches the actions raised by the apCL toolbar for the person being edited, choosing by the
' numeric action id; any other id does nothing. Action 1 runs an IRPF regularization for that
' person into an XML file the user picks, then refreshes the control and opens a report. Action 2,
' after a Yes/No confirmation, calls EstableceSituacionIRPFAnterior on the person and saves the bd
' context. Action 3 finds exercises that still have accruals not tied to a payroll, lets the user
' pick one and opens a ucDevengosContabilidad for it.
Imports System.Data.Objects.SqlClient
Imports bdParlamento
Imports TSpdfUtils
Imports DevExpress.Xpf.PdfViewer
Imports System.Windows
Imports zendaVex
Imports norbeno
Imports System.Data.Objects
Imports Microsoft.Win32
Partial Public Class ucPersona
    Inherits System.Windows.Controls.UserControl
    Implements IApCabLin
    ''' <summary>
    ''' Lista con la descripcion (CENTROS.DENOMINACION_CORTA), y valor (CENTRO.IDCENTRO) de los Centros accesibles por el usuario
    ''' </summary>
    Public Property centros As List(Of DescripcionValor)

    Private Sub apCL_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Select Case idAccion
            Case 1
                ' The regularization only proceeds when Guardar returns False; any other result
                ' ends action 1 before a dialog is shown.
                If Not apCL.Guardar(Nothing, Nothing) Then
                    Dim persona As PERSONAS = apCL.DataContext
                    ' Calculos.IRPF takes a list of person ids, so the current person is wrapped
                    ' as a one-element list.
                    Dim l As New List(Of Integer)
                    l.Add(persona.IDPERSONA)
                    Dim d As New Microsoft.Win32.SaveFileDialog
                    d.FileName = "Regularización " & persona.APELLIDOS & " " & persona.NOMBRE & ".xml"
                    d.Filter = "Archivo xml|*.xml"
                    d.DefaultExt = ".xml"

                    ' If the save dialog is cancelled, nothing is calculated or written.
                    If d.ShowDialog Then
                        Dim Irpfs As New Calculos.IRPF(l, apCL.dcn.BasesDatos.Item(0), d.FileName)
                        ' The message, refresh and report only happen when Iniciar returns True;
                        ' otherwise the action ends silently.
                        If Irpfs.Iniciar Then
                            DevExpress.Xpf.Core.DXMessageBox.Show("Regularización Correcta", "Regularización IRPF", MessageBoxButton.OK)
                            apCL.Refrescar = True
                            apCL.RefrescaUC()
                            ' The report is built from IRPFSGenerados, the records this Iniciar
                            ' call produced.
                            Informes.ListadoRegularizacionIrpf(Me, Irpfs.IRPFSGenerados, Me.bd, apCL.GrupoDocumentos, DirectCast(zendaVex.Comun.dm.DockController, DevExpress.Xpf.Docking.DockController))
                        End If
                    End If
                End If
            Case 2


                If DevExpress.Xpf.Core.DXMessageBox.Show("¿Está seguro de querer establecer la situación actual del IRPF al anterior?", "Atencion", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                    Try
                        Dim per As PERSONAS = apCL.DataContext
                        per.EstableceSituacionIRPFAnterior(bd)
                        ' If the change or the save throws, the message shows the inner exception
                        ' text when there is one, plus the stack trace.
                        bd.SaveChanges()
                    Catch ex As Exception
                        If ex.InnerException IsNot Nothing Then
                            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message & vbCrLf & ex.InnerException.Message & vbCrLf & ex.StackTrace, "Error")
                        Else
                            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, "Error")

                        End If
                    End Try
                End If
            Case (3)
                Dim persona As PERSONAS = apCL.DataContext
                Try
                    Dim ejercicios As List(Of Integer?) = DevengosContabilidad.EjerciciosSinNomina(bd, persona)
                    ' An empty list ends the action with a notice instead of opening the exercise
                    ' selector.
                    If ejercicios.Count = 0 Then
                        DevExpress.Xpf.Core.DXMessageBox.Show("No existen devengos no asignados a una nomina de esta persona")
                    Else
                        Dim ed As New dxwSeleccionEjercicioDevengo(bd, ejercicios)
                        If ed.ShowDialog Then
                            ' The control is built from the person's NIF and the chosen exercise,
                            ' not from the person id.
                            Dim per As ucDevengosContabilidad = New ucDevengosContabilidad(persona.NIF, ed.EjercicioSeleccionado)
                            ' The host window is cast to dxwInicio to reach its grupodoc, so this
                            ' action needs the control to sit inside that window.
                            Dim vw As dxwInicio = Window.GetWindow(Me)
                            Comun.AbrirUcL(per, vw.grupodoc, apCL.dcfg, apCL.dcn, apCL.dsc, "")
                        End If
                    End If
                Catch ex As Exception
                    DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error")

                    ' Besides the message box, the exception is recorded together with the person
                    ' id.
                    Comun.GeneraRegistroCorreoExcepcion(bd, ex, "mostrando devengos de contabilidad " & persona.IDPERSONA)
                End Try
        End Select
    End Sub


End Class
