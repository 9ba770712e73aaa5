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

    ''' <summary>
    ''' Entity context created by ObtieneContexto and shared by the permission lookup, the
    ''' data-context query and both save handlers, so ObtieneContexto has to run before any of them.
    ''' </summary>
    Private bd As parlamentoEntities
    ''' <summary>
    ''' Assigned through EstableceApCabLin; because it is declared WithEvents, the save and state
    ''' handlers below start receiving events only once that assignment happens.
    ''' </summary>
    Private WithEvents apCL As ApCabLin
    ''' <summary>
    ''' Carries the result of the before-save rules across to apCL_DespuesGuardar, which runs after
    ''' the save completes.
    ''' </summary>
    Private RecalcularAmortizacion As Boolean
    Private Sub apCL_AntesGuardar(sender As Object, e As ItemClickEventArgs, ByRef Cancelar As Boolean, ByRef MensajesError As Hashtable) Handles apCL.AntesGuardar
        Dim gr As GRUPOSENUMERACIONES
        Try
            gr = apCL.DataContext
            ' Reset on every save so a flag left from an earlier save cannot trigger a
            ' recalculation.
            RecalcularAmortizacion = False
            ' Asks the group rules whether the pending changes need amortizations recalculated;
            ' the answer is only stored here and acted on after the save.
            RecalcularAmortizacion = ReglasGrupoEnumeraciones.CambiosAntesDeGuardar(bd, gr)
        Catch ex As Exception
            ' If the rules throw, the flag keeps the False set just above. The error is only
            ' shown, and this handler leaves Cancelar untouched.
            DXMessageBox.Show(ex.Message, "Error")
        End Try
    End Sub

    Private Sub apCL_DespuesGuardar(sender As Object, e As ItemClickEventArgs, Cancelar As Boolean) Handles apCL.DespuesGuardar
        Try
            If RecalcularAmortizacion Then
                ' Uses the same bd context and the group just saved, and runs only when the
                ' before-save rules asked for it.
                ReglasGrupoEnumeraciones.RecalculaAmortizaciones(bd, apCL.DataContext)
            End If
        Catch ex As Exception
            Dim algo As String = ""
            DXMessageBox.Show(ex.Message, "Error")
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
            ' Key field of GRUPOSENUMERACIONES whose value arrives as ValorCampoIndice in
            ' ObtieneDataContext.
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
        ' Connects to the first database listed for the client connection.
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Normal, "", "")
        Return bd
    End Function

    Private Sub tvEnumeraciones_CellValueChanged(sender As Object, e As DevExpress.Xpf.Grid.CellValueChangedEventArgs) Handles tvEnumeraciones.CellValueChanged
        ' Comparing the lowercased field name lets a column named CODIGO or Codigo match.
        Select Case e.Column.FieldName.ToLower
            Case "codigo"
                Dim gr As GRUPOSENUMERACIONES
                gr = apCL.DataContext
                If e.Value IsNot Nothing AndAlso e.Value.ToString.Length > 0 AndAlso Not String.IsNullOrEmpty(gr.GRUPO) Then
                    ' Codes carry the group prefix. In group NOM, typing PIBE stores NOM.PIBE.
                    ' Nothing is changed if either part is empty.
                    If Not e.Value.ToString.StartsWith(gr.GRUPO & ".") Then
                        ' A value that already starts with the prefix is left alone, so NOM.PIBE
                        ' stays NOM.PIBE instead of becoming NOM.NOM.PIBE. NOMX lacks the dot and
                        ' becomes NOM.NOMX.
                        Dim [enum] As ENUMERACIONES
                        [enum] = e.Row
                        [enum].CODIGO = gr.GRUPO & "." & e.Value
                    End If
                End If
        End Select
    End Sub

    Public Function ObtienePermisos() As zendaVex.Permisos Implements IApCabLin.ObtienePermisos
        ' Permissions come from the AP.ADMINISTRATIVOS key for the current user of the
        ' header/lines host.
        Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", apCL.dsc.idUsuario)
    End Function

    Public Function ObtieneTituloPestaña() As String Implements zendaVex.IApCabLin.ObtieneTituloPestaña
        Dim gr As GRUPOSENUMERACIONES
        gr = apCL.DataContext
        ' GRUPO NOM with DESCRIPCION X gives "NOM X". For a new group both are Nothing, and VB's &
        ' treats them as empty, so the title is a single space.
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
            ' The key arrives as Object and is converted to Integer. First throws if no group has
            ' that id.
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
        ' Only writes the pending value to debug output and changes nothing.
        Debug.Write(e.Value)
    End Sub
End Class
