' Presents a consult-only tab inside an ApCabLin container that produces a non-compliance report
' between two dates chosen by the user. The container first hands itself over through
' EstableceApCabLin, then gets an entity context from ObtieneContexto and calls
' ObtieneDataContext, which seeds the two date editors and registers the single report action.
' When the container raises EjecutarAccion, the handler validates the dates, writes the report to
' a random xls file using the shared context, pl and lp, opens it, and closes the tab.
Imports zendaVex
Imports System.Data.Objects
Imports bdParlamento
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel
Imports DevExpress.Xpf.Editors
Imports System.Data.Objects.DataClasses
Imports DevExpress.Data.Filtering.Helpers
Imports System.Transactions
Imports DevExpress.Xpf.Grid
Imports DevExpress.Mvvm.Native
Imports DevExpress.Printing.Core.PdfExport.Metafile
Imports DevExpress.XtraExport.Helpers
Imports DevExpress.Export
Imports System.Windows.Markup
Imports System.Xaml
Imports DevExpress.Pdf.Native
Imports System.Data.Entity.Core.Objects
Imports DevExpress.XtraReports.UI
Imports System.Runtime.CompilerServices
Imports norbeno.Datos

Public Class ucPicadasEFincumplimiento
    Implements zendaVex.IApCabLin

    ''' <summary>
    ''' Created in ObtieneContexto and later handed to the report generator, so ObtieneContexto must
    ''' run before the action executes.
    ''' </summary>
    Dim bd As parlamentoEntities

    ''' <summary>
    ''' Set by EstableceApCabLin; WithEvents lets apCL_EjecutarAccion receive the container's action
    ''' clicks.
    ''' </summary>
    Private WithEvents apCL As zendaVex.ApCabLin

    ''' <summary>
    ''' Friend so the code opening this tab can supply the people and template the report is built
    ''' for.
    ''' </summary>
    Friend lp As List(Of bdParlamento.PERSONAS)
    Friend pl As bdParlamento.PLANTILLAS

    Public ReadOnly Property Titulo As String Implements IApCabLin.Titulo
        Get
            Return "Incumplimiento entre fechas"
        End Get
    End Property

    Public ReadOnly Property CampoIndice As String Implements IApCabLin.CampoIndice
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property NombreTablaBase As String Implements IApCabLin.NombreTablaBase
        Get
            Return ""
        End Get
    End Property

    Public Sub EstableceApCabLin(ApCabLin As ApCabLin) Implements IApCabLin.EstableceApCabLin
        'Almacena la referencia del apCL en el que está el UC para poder invocar sus métodos
        apCL = ApCabLin
    End Sub

    ''' <summary>
    ''' Only Consultar is granted, so the container offers no delete, create, modify or other
    ''' operations.
    ''' </summary>
    Public Function ObtienePermisos() As Permisos Implements IApCabLin.ObtienePermisos
        ObtienePermisos = New Permisos
        ObtienePermisos.Eliminar = False
        ObtienePermisos.Nuevos = False
        ObtienePermisos.Modificar = False
        ObtienePermisos.Otros = False
        ObtienePermisos.Consultar = True
    End Function

    Public Function ObtieneTituloPestaña() As String Implements IApCabLin.ObtieneTituloPestaña
        ' Assumes the container's DataContext is a SESIONES; any other type fails the conversion.
        Dim se As SESIONES = apCL.DataContext
        Return se.FECHAHORAINICIO.ToString() & " " & se.DESCRIPCION
    End Function

    Public Sub EstableceOrigenDatosAuxiliares(Optional BackGround As Boolean = False) Implements IApCabLin.EstableceOrigenDatosAuxiliares

    End Sub
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        ' Defaults the range to the last 24 hours, e.g. opened at 10:00 it covers yesterday 10:00
        ' to now.
        teFechaInicial.EditValue = Now.Subtract(New TimeSpan(1, 0, 0, 0))
        teFechaFinal.EditValue = Now
        Dim lAcciones As New List(Of Accion)
        lAcciones.Add(New Accion With {.idAccion = 1, .Descripcion = "GENERAR LISTADO INCUMPLIMIENTO ENTRE FECHA"})


        ' Id 1 is the value apCL_EjecutarAccion switches on; preselecting it lets the user run it
        ' directly.
        apCL.ContenedorCL.cbAcciones.ItemsSource = lAcciones
        apCL.ContenedorCL.beAcciones.EditValue = lAcciones.First.idAccion

    End Function

    Public Function ObtieneContexto(dcn As norbeno.Datos.DatosConexionCliente) As System.Data.Entity.Core.Objects.ObjectContext Implements IApCabLin.ObtieneContexto
        'Creamos una nueva conexión para cada contenedor
        bd = Utilidades.NuevaConexion(dcn.BasesDatos.Item(0), bdParlamento.NivelLogs.Information)
        Return bd
    End Function

    Private Sub apCL_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Select Case idAccion
            Case 1
                Try
                    Dim f1 As Date? = teFechaInicial.EditValue
                    Dim f2 As Date? = teFechaFinal.EditValue

                    ' An empty editor yields Nothing, which is rejected here before any
                    ' generation.
                    If f1 Is Nothing Or f2 Is Nothing Then Throw New Exception("Las fechas de inicio y fin son obligatorias")

                    Dim fi As Date
                    fi = DateSerial(f1.Value.Year, f1.Value.Month, 1)
                    Dim ff As Date
                    ff = DateSerial(f1.Value.Year, f1.Value.Month + 1, 0)

                    ' Equal dates pass; only an end earlier than the start is refused.
                    If f2 < f1 Then Throw New Exception("La fecha de inicio no puede ser posterior a la de fin")
                    Dim gpf As New ListadosParlamento.GeneraXHTMLPicadasEF(pl)
                    Dim archSalida As String
                    ' Each run writes to a fresh random path, so earlier reports are not
                    ' overwritten.
                    archSalida = norbeno.Utilidades.ObtieneFicheroAleatorio("xls")
                    gpf.Generar(bd, f1.Value, f2.Value, False, lp, archSalida, False, True)
                    System.Diagnostics.Process.Start(archSalida)

                    'Si OK => Cerramos la pestaña sin preguntar
                    CType(Comun.dwi.grupodoc, DevExpress.Xpf.Docking.LayoutGroup).Remove(apCL.DocPanel)

                Catch ex As Exception
                    ' Validation and generation errors land here, and the tab stays open so the
                    ' dates can be corrected.
                    DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
                End Try
        End Select
    End Sub
End Class
