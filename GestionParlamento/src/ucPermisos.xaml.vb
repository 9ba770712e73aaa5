' Lists the PERMISOS table through the IApLineas contract. ObtieneContexto sets the bd field that
' EstableceDataContext and ObtienePermisos query. EstableceApLin stores the ApLineas container,
' whose dcfg, dcn, dsc and OtrosParametros are passed to Comun.AbrirUcCL whenever a ucPermiso is
' opened. Nuevo passes Nothing as the key, and Enlazar passes the selected idPermiso.
Imports System.Data.Objects
Imports zendaVex
Imports bdParlamento
Imports DevExpress

Public Class ucPermisos
  Implements IApLineas

  Dim bd As parlamentoEntities
  Private WithEvents ApLineas As ApLineas


  Public ReadOnly Property Titulo() As String Implements IApLineas.Titulo
    Get
      Return "Permisos"
    End Get
  End Property

  Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) Implements IApLineas.EstableceDataContext
    Try
      Dim combo = From r In bd.PERMISOS
                  Select r

      ' DataContext is ByRef, so the caller's variable receives this deferred query.
      DataContext = combo
      gc.ItemsSource = combo

    Catch ex As Exception
      ' Errors are shown in a message box rather than raised. The caller then carries on, and
      ' DataContext may not have been assigned.
      MsgBox(ex.Message)
    End Try
  End Sub

  Public ReadOnly Property NombreTablaBase() As String Implements IApLineas.NombreTablaBase
    Get
      Return "PERMISOS"
    End Get
  End Property

  Public Sub Nuevo() Implements IApLineas.Nuevo
    Dim uc As New ucPermiso
    ' The hosting window has to be a dxwInicio for this conversion to succeed.
    Dim dx As dxwInicio = Window.GetWindow(Me)
    Comun.AbrirUcCL(uc, dx.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, Nothing, True)
  End Sub

  Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
    ApLineas = ApLin
  End Sub

  Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As ObjectContext Implements IApDoc.ObtieneContexto
    bd = Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.Errores, "", "")
    Return bd
  End Function

  Public Function ObtienePermisos() As Permisos Implements IApDoc.ObtienePermisos
    Return Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", ApLineas.dsc.idUsuario)
  End Function

  Public Function ObtieneRejilla() As tsGridControl Implements IApLineas.ObtieneRejilla
    Return gc
  End Function

  Private Sub ApLineas_Enlazar(Celda As Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles ApLineas.Enlazar
    ' Reads idPermiso from the first selected item through late binding. This needs at least one
    ' selected row, or the index fails.
    Dim idPermiso As Integer = CInt(gc.SelectedItems(0).idPermiso)
    Dim uc As New ucPermiso
    Dim dx As dxwInicio = Window.GetWindow(Me)
    Comun.AbrirUcCL(uc, dx.grupodoc, Nothing, ApLineas.dcfg, ApLineas.dcn, 0, ApLineas.dsc, ApLineas.OtrosParametros, idPermiso, True)
  End Sub

  Public Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
    ' Unlike ucNominasMaestro, this view supplies a non-empty index field name.
    Return "IDPERMISO"
  End Function

End Class
