Imports System.Windows
Imports System.Windows.Controls
Imports zendaVex
Imports bdParlamento
Imports bdReloj
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils.CommonDialogs
Imports System.Data.Objects
Imports System.IO
Imports DevExpress.Spreadsheet.Export.Xlsx
Imports System.Security.Cryptography

Partial Public Class ucPersonas
    Inherits UserControl
    Implements IApLineas

    ''' <summary>
    ''' Assigned by EstableceApLin. It supplies the connection data, parameters, selection state and
    ''' containers that the actions read.
    ''' </summary>
    WithEvents ApLineas As ApLineas

    ''' <summary>
    ''' Every action shares this one context, so bd.SaveChanges in action 2 writes all changes
    ''' pending in it, not only those made by that action.
    ''' </summary>
    Dim bd As parlamentoEntities

    ''' <summary>
    ''' Runs the action chosen in the list filled by ApLineas_Cargado, matched by its id.
    ''' Selection-based actions fail with an exception when nobody qualifies. Apart from action 5,
    ''' errors leave this method through the outer Catch.
    ''' </summary>
    Private Sub ApLineas_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles ApLineas.EjecutarAccion
        Try
            Select Case idAccion
                Case 1
                    Dim lista = ObtieneListaIDPERSONAs()
                    Dim d As New Microsoft.Win32.SaveFileDialog()
                    ' Date parts are not zero-padded. For example, the name ends in
                    ' "2024-3-5.xml".
                    d.FileName = "Regularización " & Now.Year.ToString & "-" & Now.Month.ToString & "-" & Now.Day.ToString & ".xml"
                    d.Filter = "Archivo xml|*.xml"
                    d.DefaultExt = ".xml"
                    ' ShowDialog returns Boolean?, and a cancelled dialog gives False, so nothing
                    ' is calculated.
                    If d.ShowDialog() Then
                        ' The regularization runs against the first configured database. The
                        ' message and the listing appear only when Iniciar returns True.
                        Dim irpf = New Calculos.IRPF(lista, ApLineas.dcn.BasesDatos(0), d.FileName)
                        If irpf.Iniciar Then
                            DevExpress.Xpf.Core.DXMessageBox.Show("Se han regularizado " & lista.Count.ToString & " IRPF's", "Regularización IRPF", MessageBoxButton.OK)
                            ' The listing covers irpf.IRPFSGenerados, while the message above
                            ' counts the requested ids.
                            Informes.ListadoRegularizacionIrpf(Me, irpf.IRPFSGenerados, bd, ApLineas.GrupoDocumentos, dm.DockController)
                        End If
                    End If

                Case 2
                    ' Only Yes continues. The list is read after the answer, so an empty selection
                    ' fails only after the user confirms.
                    If DevExpress.Xpf.Core.DXMessageBox.Show("¿Está seguro de querer establecer la situación actual del irpf al anterior?", "Atención", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                        Dim listaPersonas = ObtieneListaPersonas()
                        For Each persona In listaPersonas
                            persona.EstableceSituacionIRPFAnterior(bd)
                        Next
                        ' Changes are saved once, after every selected person has been updated.
                        bd.SaveChanges()
                    End If
                Case 3
                    Dim d As New Microsoft.Win32.OpenFileDialog
                    If d.ShowDialog Then
                        ' Persons the import cannot find are reported through this callback with a
                        ' plain MessageBox. The confirmation below shows once the import returns
                        ' without throwing.
                        AccionesPersonas.ImportaSegurosAccidente(bd, d.FileName, Sub(v) MessageBox.Show("PERSONA NO ENCONTRADA EN LA BD: " & v))
                        DevExpress.Xpf.Core.DXMessageBox.Show("Se han incorporado los Seguros de accidente", 0)
                    End If
                Case 4
                    Dim d As New Microsoft.Win32.OpenFileDialog
                    If d.ShowDialog Then
                        AccionesPersonas.ImportaProductividades(bd, d.FileName, Sub(v) MessageBox.Show(v))
                        DevExpress.Xpf.Core.DXMessageBox.Show("Se han incorporado productividades", 0)
                    End If
                Case 5
                    Dim d As New Microsoft.Win32.OpenFileDialog
                    If d.ShowDialog Then
                        Try
                            ' This inner Try shows comparison errors itself, so they do not reach
                            ' the outer rethrow.
                            Dim listaSalida = ComparativaIRPF.ComparaSalidaAEAT(bd, d.FileName)
                            ' DirectCast throws if the host window is not a dxwInicio. The error
                            ' is then shown by the Catch below.
                            Dim bdp = DirectCast(Window.GetWindow(Me), dxwInicio)
                            zendaVex.ucListado.MuestraListado(listaSalida, "Comparativa IRPF", bdp.grupodoc, dcfg, dcn, bdParlamento.Utilidades.dsc, Nothing, Nothing)
                        Catch ex As Exception
                            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error", MessageBoxButton.OK)
                        End Try

                    End If
                Case 6

                    ' The person list is taken before the dialog opens, so an empty selection
                    ' fails without the dialog being shown.
                    Dim d = ObtieneListaPersonas()
                    Dim wd As New dxwCausasRegularizacion(ApLineas.dcn)
                    ' The cause is applied only when the dialog returns True.
                    If wd.ShowDialog() Then
                        AccionesPersonas.EstableceCausaRegularizacion(bd, d, wd.Causa)
                    End If

                Case 7
                    ' Uses the same id selection as action 1, and the file name follows the same
                    ' unpadded date pattern.
                    Dim lista = ObtieneListaIDPERSONAs()
                    Dim d As New Microsoft.Win32.SaveFileDialog()
                    d.FileName = "Cuadro Retribuciones " & Now.Year.ToString & "-" & Now.Month.ToString & "-" & Now.Day.ToString & ".xlsx"
                    d.Filter = "Archivo .xlsx|*.xlsx"
                    d.DefaultExt = ".xlsx"
                    If d.ShowDialog Then
                        ' CuadroRetribuciones100x100 opens the written file and shows its own
                        ' errors, so those errors do not reach the outer Catch.
                        CuadroRetribuciones100x100(bd, lista, d.FileName)
                    End If
                Case 8
                    ' Action 8 reads no selection and works on no listed person.
                    Dim wuc = New ucCrearTipoPuestoTrabajoEnPersona
                    AbrirAP(wuc)

            End Select
        Catch ex As Exception
            ' The exception is rethrown unchanged, so errors from any action reach the caller.
            Throw
        End Try
    End Sub

End Class
