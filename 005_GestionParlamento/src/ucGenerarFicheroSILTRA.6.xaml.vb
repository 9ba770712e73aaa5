Imports System.Windows.Controls
Imports Oracle.ManagedDataAccess.Client
Imports zendaVex
Imports DevExpress.Xpf.Editors.Validation
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports System.Windows

Partial Public Class ucGenerarFicheroSILTRA
    Inherits System.Windows.Controls.UserControl
    Implements IApLineas

    Friend WithEvents GenerarFicheroSILTRA As ucGenerarFicheroSILTRA
    Friend WithEvents contenido As System.Windows.Controls.Grid
    Friend WithEvents lgFiltro As DevExpress.Xpf.LayoutControl.LayoutGroup
    Friend WithEvents cbEsrectificacion As DevExpress.Xpf.Editors.CheckEdit
    Friend WithEvents tvNominas As DevExpress.Xpf.Grid.TableView
    Friend WithEvents tbTotal As DevExpress.Xpf.Editors.TextEdit

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Generar Ficheros SILTRA"
        End Get
    End Property

    ''' <summary>
    ''' Returns gcNominas as the grid this screen exposes through IApLineas.
    ''' </summary>
    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gcNominas
    End Function


    ''' <summary>
    ''' Any idAccion other than those listed does nothing, since there is no Case Else. Actions 8
    ''' and 9 differ only in the Boolean passed to GenerarFicheroCRA.
    ''' </summary>
    Private Sub apLineas_EjecutarAccion(sender As Object, e As ItemClickEventArgs, idAccion As Integer)

        Select Case idAccion
            Case 1
                GenerarFicheroDeBasesSILTRA()
            Case 2
                GenerarSolicitudDeBorrador()
            Case 3
                GenerarSolicitudTrabajadoresTramos()
            Case 4
                GenerarSolicitudDeCalculos()
            Case 5
                GenerarSolicitudDeConfirmacion()
            Case 6
            Case 7
                GenerarFicheroCRA(" ", False)
            Case 8
                GenerarFicheroCRA("M", False)
            Case 9
                GenerarFicheroCRA("M", True)

        End Select

    End Sub

    ''' <summary>
    ''' Maps a month number 1 to 12 onto the schema's month code, so 3 gives Item03. Any other
    ''' value, such as 0 or 13, throws "Mes no válido" instead of producing an out-of-range code.
    ''' </summary>
    Private Function ObtieneMesSiltra(mes As Integer) As GestionParlamento.siltra.Mes
        Select Case mes
            Case 1
                Return GestionParlamento.siltra.Mes.Item01
            Case 2
                Return GestionParlamento.siltra.Mes.Item02
            Case 3
                Return GestionParlamento.siltra.Mes.Item03
            Case 4
                Return GestionParlamento.siltra.Mes.Item04
            Case 5
                Return GestionParlamento.siltra.Mes.Item05
            Case 6
                Return GestionParlamento.siltra.Mes.Item06
            Case 7
                Return GestionParlamento.siltra.Mes.Item07
            Case 8
                Return GestionParlamento.siltra.Mes.Item08
            Case 9
                Return GestionParlamento.siltra.Mes.Item09
            Case 10
                Return GestionParlamento.siltra.Mes.Item10
            Case 11
                Return GestionParlamento.siltra.Mes.Item11
            Case 12
                Return GestionParlamento.siltra.Mes.Item12
            Case Else
                Throw New Exception("Mes no válido")
        End Select
    End Function


    ''' <summary>
    ''' Mes, Mes7, Mes8, Mes9 and Mes10 are separate types, so each needs its own mapping. Keep the
    ''' five in step if a month code changes.
    ''' </summary>
    Private Function ObtieneMesSiltra7(mes As Integer) As GestionParlamento.siltra.Mes7
        Select Case mes
            Case 1
                Return GestionParlamento.siltra.Mes7.Item01
            Case 2
                Return GestionParlamento.siltra.Mes7.Item02
            Case 3
                Return GestionParlamento.siltra.Mes7.Item03
            Case 4
                Return GestionParlamento.siltra.Mes7.Item04
            Case 5
                Return GestionParlamento.siltra.Mes7.Item05
            Case 6
                Return GestionParlamento.siltra.Mes7.Item06
            Case 7
                Return GestionParlamento.siltra.Mes7.Item07
            Case 8
                Return GestionParlamento.siltra.Mes7.Item08
            Case 9
                Return GestionParlamento.siltra.Mes7.Item09
            Case 10
                Return GestionParlamento.siltra.Mes7.Item10
            Case 11
                Return GestionParlamento.siltra.Mes7.Item11
            Case 12
                Return GestionParlamento.siltra.Mes7.Item12
            Case Else
                Throw New Exception("Mes no válido")
        End Select
    End Function

    Private Function ObtieneMesSiltra8(mes As Integer) As GestionParlamento.siltra.Mes8
        Select Case mes
            Case 1
                Return GestionParlamento.siltra.Mes8.Item01
            Case 2
                Return GestionParlamento.siltra.Mes8.Item02
            Case 3
                Return GestionParlamento.siltra.Mes8.Item03
            Case 4
                Return GestionParlamento.siltra.Mes8.Item04
            Case 5
                Return GestionParlamento.siltra.Mes8.Item05
            Case 6
                Return GestionParlamento.siltra.Mes8.Item06
            Case 7
                Return GestionParlamento.siltra.Mes8.Item07
            Case 8
                Return GestionParlamento.siltra.Mes8.Item08
            Case 9
                Return GestionParlamento.siltra.Mes8.Item09
            Case 10
                Return GestionParlamento.siltra.Mes8.Item10
            Case 11
                Return GestionParlamento.siltra.Mes8.Item11
            Case 12
                Return GestionParlamento.siltra.Mes8.Item12
            Case Else
                Throw New Exception("Mes no válido")
        End Select
    End Function

    Private Function ObtieneMesSiltra9(mes As Integer) As GestionParlamento.siltra.Mes9
        Select Case mes
            Case 1
                Return GestionParlamento.siltra.Mes9.Item01
            Case 2
                Return GestionParlamento.siltra.Mes9.Item02
            Case 3
                Return GestionParlamento.siltra.Mes9.Item03
            Case 4
                Return GestionParlamento.siltra.Mes9.Item04
            Case 5
                Return GestionParlamento.siltra.Mes9.Item05
            Case 6
                Return GestionParlamento.siltra.Mes9.Item06
            Case 7
                Return GestionParlamento.siltra.Mes9.Item07
            Case 8
                Return GestionParlamento.siltra.Mes9.Item08
            Case 9
                Return GestionParlamento.siltra.Mes9.Item09
            Case 10
                Return GestionParlamento.siltra.Mes9.Item10
            Case 11
                Return GestionParlamento.siltra.Mes9.Item11
            Case 12
                Return GestionParlamento.siltra.Mes9.Item12
            Case Else
                Throw New Exception("Mes no válido")
        End Select
    End Function

    Private Function ObtieneMesSiltra10(mes As Integer) As GestionParlamento.siltra.Mes10
        Select Case mes
            Case 1
                Return GestionParlamento.siltra.Mes10.Item01
            Case 2
                Return GestionParlamento.siltra.Mes10.Item02
            Case 3
                Return GestionParlamento.siltra.Mes10.Item03
            Case 4
                Return GestionParlamento.siltra.Mes10.Item04
            Case 5
                Return GestionParlamento.siltra.Mes10.Item05
            Case 6
                Return GestionParlamento.siltra.Mes10.Item06
            Case 7
                Return GestionParlamento.siltra.Mes10.Item07
            Case 8
                Return GestionParlamento.siltra.Mes10.Item08
            Case 9
                Return GestionParlamento.siltra.Mes10.Item09
            Case 10
                Return GestionParlamento.siltra.Mes10.Item10
            Case 11
                Return GestionParlamento.siltra.Mes10.Item11
            Case 12
                Return GestionParlamento.siltra.Mes10.Item12
            Case Else
                Throw New Exception("Mes no válido")
        End Select
    End Function

    ''' <summary>
    ''' Reloads only when an account is chosen. Clearing the combo to Nothing leaves the grid
    ''' showing the payslips of the previous account.
    ''' </summary>
    Private Sub cbCuentaCotizacionPatronal_EditValueChanged(sender As Object, e As EditValueChangedEventArgs) Handles cbCuentaCotizacionPatronal.EditValueChanged
        If cbCuentaCotizacionPatronal.EditValue IsNot Nothing Then
            ObtieneNominaTrabajadorCabecera()
        End If
    End Sub

    Private Sub gcNominas_SeleccionCambiada(gc As tsGridControl, e As DevExpress.Xpf.Grid.GridSelectionChangedEventArgs) Handles gcNominas.SeleccionCambiada
        ' Uses the grid's own ElementosSeleccionados, not the field of the same name. An empty
        ' selection sums to 0. Every selected item must be a NOMINATRABAJADORCABECERA or Cast
        ' throws. For example, rows with 1200.50 and 800.00 show 2000.50.
        tbTotal.EditValue = gcNominas.ElementosSeleccionados.Cast(Of bdParlamento.NOMINATRABAJADORCABECERA).ToList.Sum(Function(x) x.TOTALLIQUIDO)
    End Sub

    Private Sub ucGenerarFicheroSILTRA_DragEnter(sender As Object, e As System.Windows.DragEventArgs)

    End Sub
End Class
