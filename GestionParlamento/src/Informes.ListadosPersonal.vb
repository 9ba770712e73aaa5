Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports DevExpress.XtraReports.UI
Imports zendaVex.ApLineas
Imports bdParlamento
Imports DevExpress.Xpf.Docking
Imports zendaVex
Imports System.Data.Objects
Imports System.Data.Entity.Infrastructure
Imports DevExpress.Office.Utils
Imports zendaVex.ApZip
Imports DevExpress.Xpf.DocumentViewer
Imports System.Data.OleDb
Imports System.Data.Objects.SqlClient
Imports bdReloj
Imports System.Globalization.DateTimeFormatInfo
Imports DevExpress.DataAccess.Native.Json
Imports zendaVex.ucListado
Imports System.Data.Entity
Imports DevExpress.Xpf.NavBar
Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Xpf.Core
Imports System.Linq.Expressions
Imports DevExpress.Xpf.Grid
Imports DevExpress.Data.Filtering
Partial Public Class Informes

    ''' <summary>
    ''' Opens Listado as a list view titled Titulo in the document group of the window hosting
    ''' Origen, using the shared configuration and connection objects.
    ''' </summary>
    Friend Shared Sub ListadoGenerico(Origen As UserControl, Titulo As String, Listado As Object)
        ' Origen must sit inside a dxwInicio window, or this assignment fails.
        Dim vPadre As dxwInicio = Window.GetWindow(Origen)
        MuestraListado(Listado, Titulo, vPadre.grupodoc, Comun.dcfg, Comun.dcn, Utilidades.dsc, Nothing, Nothing)
    End Sub

    Shared Sub ListadoRegularizacionIrpf(Ventana As UserControl, IRPFSGenerados As List(Of bdParlamento.HISTORICOIRPF), bd As parlamentoEntities, GrupoDocumentos As DocumentGroup, dc As DockController)
        Dim Plantilla As New DevExpress.XtraReports.UI.XtraReport
        Try
            Dim Plas = bd.PLANTILLAS
            ' OverwriteChanges makes the template bytes come from the store, not from an entity
            ' already tracked by this context.
            Plas.MergeOption = MergeOption.OverwriteChanges

            ' First throws if no template has the code CALIRPF16, so the listing cannot open
            ' without it.
            Dim PrimeroE = (From p In Plas Where p.CODIGO = "CALIRPF16").First

            Dim Texto = Encoding.UTF8.GetString(PrimeroE.FICHEROS.FICHERO)

            ' The stored template bytes are decoded as UTF-8 and written back through the
            ' StreamWriter, whose default encoding is also UTF-8. Flush then pushes the text into
            ' the MemoryStream before FromStream reads it.
            Using Pla As New StreamWriter(New MemoryStream())
                Pla.Write(Texto)
                Pla.Flush()
                Plantilla = XtraReport.FromStream(Pla.BaseStream, True)
            End Using

            ' The listing is shown from the template ID with the generated IRPF rows and no report
            ' parameters.
            MuestraImpresos(bd, PrimeroE.IDPLANTILLA, IRPFSGenerados, GrupoDocumentos, dc, "", Nothing, False)

            Plantilla.DataSource = IRPFSGenerados


        Catch ex As Exception
            ' Rethrows with the same message and keeps the original as the inner exception.
            Throw New Exception(ex.Message, ex)
        Finally
            Try
                ' Errors from Dispose are swallowed so they do not replace an exception already
                ' being thrown.
                Plantilla.Dispose()
            Catch

            End Try
        End Try

    End Sub
    ''' <summary>
    ''' Resolves the age limit, gathers the rows through ObtienePersonalConHijosMenores and shows
    ''' them in the document group of the main window.
    ''' </summary>
    Public Shared Sub ListadoPersonalConHijosMenores25(anos As Integer)
        ' Zero means the default limit of 25 years.
        If anos = 0 Then
            anos = 25
        End If

        ' A new context on the first configured database serves the enumeration lookups and the
        ' staff query.
        Dim bd = Utilidades.NuevaConexion(Comun.dcn.BasesDatos(0), NivelLogs.Normal, "", "")
        Dim vPadre As dxwInicio = Window.GetWindow(dwi)
        Dim l = ObtienePersonalConHijosMenores(bd, anos)
        ' The limit appears in the title, so anos 0 gives "Personal Con Hijos Menores de 25 años".
        MuestraListado(l, "Personal Con Hijos Menores de " & anos.ToString & " años", vPadre.grupodoc, Comun.dcfg, Comun.dcn, Utilidades.dsc, Nothing, Nothing)


    End Sub

End Class
