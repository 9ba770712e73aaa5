Imports System.Linq
Imports System.Windows.Markup
Imports bdParlamento
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports Renci.SshNet.Common
Imports zendaVex

''' <summary>
''' Header/lines editor for one group of enumerations. Saving a NOM or SIND group also updates
''' dependent loan and member rows.
''' </summary>
Public Class ucGrupoEnumeraciones
    Implements zendaVex.IApCabLin

    Private bd As parlamentoEntities
    Private WithEvents apCL As ApCabLin
    Private RecalcularAmortizacion As Boolean
    Private Sub apCL_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable) Handles apCL.AntesGuardar
        Dim gr As GRUPOSENUMERACIONES
        Try
            gr = apCL.DataContext
            ' Reset on every save so a flag left from an earlier save cannot trigger a
            ' recalculation.
            RecalcularAmortizacion = False
            If gr.GRUPO = "NOM" Then
                Dim enum_nom_pibe As ENUMERACIONES
                enum_nom_pibe = gr.ENUMERACIONES.First(Function(x) x.CODIGO = "NOM.PIBE")
                ' Checked before saving because SaveChanges accepts changes and drops the original
                ' values. The result is carried to DespuesGuardar in RecalcularAmortizacion.
                If bd.ObjectStateManager.GetObjectStateEntry(enum_nom_pibe).State = EntityState.Modified Then
                    Dim valorAnterior As Double = bd.ObjectStateManager.GetObjectStateEntry(enum_nom_pibe).OriginalValues("VALORNUMERICO1")
                    Dim valorNuevo As Double? = enum_nom_pibe.VALORNUMERICO1
                    RecalcularAmortizacion = (valorAnterior <> valorNuevo)
                End If
            End If
            If gr.GRUPO = "SIND" Then
                For Each enum_cuota_sindicato As ENUMERACIONES In gr.ENUMERACIONES.ToList
                    If bd.ObjectStateManager.GetObjectStateEntry(enum_cuota_sindicato).State = EntityState.Modified Then
                        ' A person has two union slots, and each matching slot gets the new fee.
                        ' These edits are pending in the same context, so the group save writes
                        ' them too.
                        For Each per As PERSONAS In bd.PERSONAS.Where(Function(x) x.IDSINDICATO1 = enum_cuota_sindicato.IDENUMERACION Or x.IDSINDICATO2 = enum_cuota_sindicato.IDENUMERACION).ToList
                            If per.IDSINDICATO1 = enum_cuota_sindicato.IDENUMERACION Then per.CUOTASINDICAL1 = enum_cuota_sindicato.VALORNUMERICO1
                            If per.IDSINDICATO2 = enum_cuota_sindicato.IDENUMERACION Then per.CUOTASINDICAL2 = enum_cuota_sindicato.VALORNUMERICO1
                        Next
                    End If
                Next
            End If
        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub apCL_DespuesGuardar(sender As Object, e As ItemClickEventArgs, Cancelar As Boolean) Handles apCL.DespuesGuardar
        Try
            If RecalcularAmortizacion Then
                Dim gr As GRUPOSENUMERACIONES
                gr = apCL.DataContext
                Dim enum_nom_pibe As ENUMERACIONES = gr.ENUMERACIONES.First(Function(x) x.CODIGO = "NOM.PIBE")
                Dim nuevofecha As Integer = CType(enum_nom_pibe.VALORNUMERICO2, Integer)
                ' VALORNUMERICO2 is read as yyyymmdd. For example, 20240315 / 10000 = 2024.0315,
                ' which gives year 2024 and month 3.
                Dim nuevo_ao As Double = Math.Truncate(nuevofecha / 10000)
                Dim nuevo_mes As Double = Math.Truncate((nuevofecha / 10000 - nuevo_ao) * 100)

                ' The effective month itself is included.
                Dim amorts As List(Of AMORTIZACIONESPRESTAMOS) = bd.AMORTIZACIONESPRESTAMOS.Where(Function(x) x.AÑO > nuevo_ao Or (x.AÑO = nuevo_ao And x.MES >= nuevo_mes)).ToList
                For Each amort As AMORTIZACIONESPRESTAMOS In amorts
                    amort.INTERESBANCOESPAÑA = enum_nom_pibe.VALORNUMERICO1
                    ' Monthly payment in kind = (remaining balance + amount amortized) × rate% /
                    ' 12, rounded to cents with halves away from zero. For example, (10000 + 500)
                    ' × 3 / 100 / 12 = 26.25.
                    amort.IMPORTEPAGOESPECIE = Math.Round(((amort.SALDORESTANTE + amort.CANTIDADAMORTIZADA) * enum_nom_pibe.VALORNUMERICO1 / 100) / 12, 2, MidpointRounding.AwayFromZero)
                Next
                ' A separate save is needed because the group has already been saved by this
                ' point.
                bd.SaveChanges()
            End If
        Catch ex As Exception
            Dim algo As String = ""
        End Try
    End Sub

    Private Sub apCL_EstadoCambiado(EstadoAnterior As EstadosCablin, EstadoNuevo As EstadosCablin) Handles apCL.EstadoCambiado
        Select Case EstadoNuevo
            Case EstadosCablin.Editando
        End Select
    End Sub

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Grupo Enumeraciones"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return "IDGRUPOENUMERACION"
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return "GRUPOSENUMERACIONES"
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        apCL = ApCabLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Normal, "", "")
        Return bd
    End Function

    Private Sub tvEnumeraciones_CellValueChanged(sender As Object, e As DevExpress.Xpf.Grid.CellValueChangedEventArgs) Handles tvEnumeraciones.CellValueChanged
        Select Case e.Column.FieldName.ToLower
            Case "codigo"
                Dim gr As GRUPOSENUMERACIONES
                gr = apCL.DataContext
                If e.Value.ToString.Length > 0 And gr.GRUPO.Length > 0 Then
                    ' Codes carry the group prefix. In group NOM, typing PIBE stores NOM.PIBE.
                    ' Nothing is changed if either part is empty.
                    If Not e.Value.ToString.StartsWith(gr.GRUPO & ".") Then
                        Dim [enum] As ENUMERACIONES
                        [enum] = e.Row
                        [enum].CODIGO = gr.GRUPO & "." & e.Value
                    End If
                End If
        End Select
    End Sub

    Public Function ObtienePermisos() As zendaVex.Permisos Implements IApCabLin.ObtienePermisos
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements zendaVex.IApCabLin.ObtieneTituloPestaña
        Dim gr As GRUPOSENUMERACIONES
        gr = apCL.DataContext
        Return gr.GRUPO & " " & gr.DESCRIPCION
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

    End Sub

    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim GRUPO As GRUPOSENUMERACIONES
        ' Nothing means a new group is being created.
        If ValorCampoIndice Is Nothing Then
            GRUPO = New GRUPOSENUMERACIONES()
        Else
            Dim idGrupo As Integer = ValorCampoIndice
            GRUPO = (From g In bd.GRUPOSENUMERACIONES
                     Select g
                     Where g.IDGRUPOENUMERACION = idGrupo).First
        End If
        ' The grid edits the group's own collection, so rows added in the grid belong to this
        ' group.
        gcEnumeraciones.ItemsSource = GRUPO.ENUMERACIONES
        Return GRUPO
    End Function

    Private Sub tvEnumeraciones_CellValueChanging(sender As Object, e As DevExpress.Xpf.Grid.CellValueChangedEventArgs) Handles tvEnumeraciones.CellValueChanging
        Debug.Write(e.Value)
    End Sub
End Class
