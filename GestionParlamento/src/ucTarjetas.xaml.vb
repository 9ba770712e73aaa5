' Lists every card for a list host. After ObtieneContexto creates bd, EstableceDataContext binds
' an unfiltered card query. Clicking a card number opens ucTarjeta for that card, and clicking a
' person name opens that person's editor. Nuevo opens ucTarjeta with no id and no IDPERSONA, which
' produces a new master card.
Imports System.Windows
Imports zendaVex
Imports bdParlamento
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.PdfViewer

Public Class ucTarjetas
    Implements IApLineas

    ''' <summary>
    ''' Set by ObtieneContexto and read by EstableceDataContext and ObtienePermisos, so it must be
    ''' set before either of them runs.
    ''' </summary>
    Private bd As parlamentoEntities
    Private WithEvents ApLineas As ApLineas

    Public ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Tarjetas"
        End Get
    End Property

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
        Try
            ' The same unfiltered query is returned through the ByRef DataContext and also set as
            ' the item source of gc.
            Dim l = From t In bd.TARJETAS
            DataContext = l
            gc.ItemsSource = l
        Catch ex As Exception
            ' On an error the message is shown and DataContext is left as it was passed in.
            MsgBox(ex.Message)
        End Try
    End Sub

    Public ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return "TARJETAS"
        End Get
    End Property

    Public Sub Nuevo() Implements IApLineas.Nuevo
        Dim ucCL As New ucTarjeta
        ' The enclosing window must be a dxwInicio, because its grupodoc is where the editor
        ' opens.
        Dim pp As dxwInicio = Window.GetWindow(Me)
        ' A Nothing index with IDPERSONA unset makes ucTarjeta create a master card.
        AbrirUcCL(ucCL, pp.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
    End Sub

    Public Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements zendaVex.IApLineas.ObtieneContexto
        bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Normal, "", "")
        Return bd
    End Function

    ' Función que devuelve los permisos del usuario actual sobre el formulario asociado al fichero o la página
    Public Function ObtienePermisos() As Permisos Implements IApLineas.ObtienePermisos
        Dim p = Comun.ObtienePermisos(bd, "AP.CONTROLHORARIO", ApLineas.dsc.idUsuario)
        ' Deletion is always turned off in this list, whatever the stored permissions allow;
        ' ucTarjeta keeps the stored value.
        p.Eliminar = False
        Return p
    End Function

    Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
        Return gc
    End Function

    Private Sub ApLineas_Enlazar(Celda As EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
        Dim gr1 As TARJETAS = gc.CurrentItem

        ' The field name is lower-cased, so "NUMEROTARJETA" and "PERSONAS.ApellidosNombre" still
        ' match these cases.
        Select Case Celda.Column.FieldName.ToLower
            Case "numerotarjeta"
                Dim ta = gr1.IDTARJETA
                ' Si ha hecho click en Número de tarjeta, edita el item.
                Dim ucCL As New ucTarjeta
                Dim pp As dxwInicio = Window.GetWindow(Me)
                ' Passing the card id makes ucTarjeta load the existing card instead of creating a
                ' new one.
                AbrirUcCL(ucCL, pp.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros,
                          ta, True)
            Case "personas.apellidosnombre"
                Dim pe = gr1.IDPERSONA
                ' Master cards have no person, so clicking their person cell opens nothing.
                If pe IsNot Nothing Then
                    ' Si ha hecho click en la persona, edita la persona.
                    Dim ucCL As New ucPersonaControlHorario
                    Dim pp As dxwInicio = Window.GetWindow(Me)
                    AbrirUcCL(ucCL, pp.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros,
                              pe, True)
                End If
            Case Else
                ' Si ha hecho click en cualquier otra celda, no necesita hacer nada
        End Select
    End Sub

    Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return "IDTARJETA"
    End Function

End Class
