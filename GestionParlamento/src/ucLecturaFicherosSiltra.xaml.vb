' Lets the user pick a SIltra XML file and a payroll, compare the Social Security calculations in
' the file against the stored ones, and show the result in a grid, inside an ApLineas host through
' IApLineas. ObtieneContexto opens the database context in bd. EstableceDataContext and
' ObtienePermisos both use bd, so ObtieneContexto has to run first. EstableceApLin stores the
' host, whose EjecutarAccion event starts ObtieneCalculos.
Imports zendaVex
Imports norbeno
Imports bdParlamento
Imports bdParlamento.Utilidades
Imports System.Data.Objects
Imports System.Data.EntityClient
Imports TSorterOracleHelper
Imports System.Data.Objects.SqlClient
Imports DevExpress.Xpf.Core
Imports TSpdfUtils
Imports DevExpress.XtraPrinting
Imports System.Security.Principal
Imports System.Net.Sockets
Imports System.ServiceProcess
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Bars
Imports System.Linq.Expressions

Public Class ucLecturaFicherosSiltra
    Implements IApLineas

    Dim bd As parlamentoEntities


    ReadOnly Property Titulo As String Implements IApLineas.Titulo
        Get
            Return "Lectura Cálculo Ficheros Siltra"
        End Get
    End Property

    Public Sub EstableceDataContext(ByRef DataContext As Object, Optional BackGround As Boolean = False) _
Implements IApLineas.EstableceDataContext

        Try
            ApLineas.DeshabilitarRefresco = True

            Dim acciones = New List(Of Accion)

            acciones.Add(New Accion With {.idAccion = 1, .Descripcion = "OBTENER CÁLCULOS"})

            ApLineas.ContenedorL.cbAcciones.ItemsSource = acciones
            ' Selects the single action by default.
            ApLineas.ContenedorL.beAcciones.EditValue = acciones.First.idAccion

            ' The payrolls are loaded into memory and then sorted descending by their detailed
            ' description.
            cbNomina.ItemsSource = bd.NOMINAS.ToList.OrderByDescending(Of String)(Function(x) x.DESCRIPCIONDETALLADA)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ReadOnly Property NombreTablaBase As String Implements IApLineas.NombreTablaBase
        Get
            Return ""
        End Get
    End Property

    Sub Nuevo() Implements IApLineas.Nuevo

    End Sub

    Sub EstableceApLin(ApLin As ApLineas) Implements IApLineas.EstableceApLin
        ApLineas = ApLin
    End Sub

    Private WithEvents ApLineas As ApLineas

    Function ObtieneContexto(dcn As Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApLineas.ObtieneContexto
        bd = bdParlamento.Utilidades.NuevaConexion(dcn.BasesDatos(0), NivelLogs.LogDeshabilitado, "", "")
        Return bd
    End Function

    Function ObtienePermisos() As zendaVex.Permisos Implements IApLineas.ObtienePermisos
        ' Starts from the "AP.ADMINISTRATIVOS" permissions for the current user, then turns off
        ' create, delete and modify.
        Dim p As Permisos = Comun.ObtienePermisos(bd, "AP.ADMINISTRATIVOS", ApLineas.dsc.idUsuario)
        p.Nuevos = False
        p.Eliminar = False
        p.Modificar = False
        Return p
    End Function

    Function ObtieneRejilla() As zendaVex.tsGridControl Implements IApLineas.ObtieneRejilla
        Return gcCalculos
    End Function

    Function ObtieneCampoIndice() As String Implements IApLineas.ObtieneCampoIndice
        Return ""
    End Function

    ''' <summary>
    ''' Only existing paths are accepted, and the filter shows only .xml files; cancelling leaves
    ''' the current path as it is.
    ''' </summary>
    Private Sub RutaDocumentoAdjunto_DefaultButtonClick(sender As Object, e As Windows.RoutedEventArgs) Handles Rutaxml.DefaultButtonClick
        Dim dlg As New Microsoft.Win32.OpenFileDialog()
        dlg.CheckPathExists = True
        dlg.Filter = "Archivos XML|*.xml"
        If dlg.ShowDialog Then
            Rutaxml.EditValue = dlg.FileName
        End If
    End Sub

    Private Sub ObtieneCalculos()

        Try

            ' A missing or empty path, or no payroll, throws here, and the Catch below shows the
            ' message.
            If Rutaxml.EditValue Is Nothing OrElse Rutaxml.EditValue.ToString = "" OrElse cbNomina.EditValue Is Nothing Then
                Throw New Exception("La ruta xml y la nómina son obligatorias.")
            End If

            Dim cambios As Boolean = False
            ' DirectCast needs the combo's EditValue to be a boxed Integer; any other type throws
            ' and is reported by the Catch. The cambios flag starts False; if it comes back False,
            ' a "no differences" notice is shown, and the grid is filled with the result either
            ' way.
            Dim d = LecturaFicherosSiltra.ComparaCalculos(bd, CStr(Rutaxml.EditValue), DirectCast(cbNomina.EditValue, Integer), cambios)

            If Not cambios Then
                DXMessageBox.Show("No hay diferencias entre la Seguridad Social y nuestro cálculos", "RESULTADO DE LA COMPARACION")
            End If

            gcCalculos.ItemsSource = d

        Catch ex As Exception
            DXMessageBox.Show(ex.Message, "Atención")
        End Try

    End Sub

    Private Sub ApLineas_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles ApLineas.EjecutarAccion
        ' Only action 1 is handled; any other id does nothing.
        Select Case idAccion
            Case 1
                ObtieneCalculos()
        End Select
    End Sub

End Class
