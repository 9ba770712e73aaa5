Imports bdParlamento
Imports DevExpress.Xpf.Docking

Partial Public Class Comun

    ''' <summary>
    ''' The grid layouts of a screen (zendaVex's Diseño delegate), kept per user and screen class in
    ''' FICHEROSCONFIGURACION: Obtener returns the saved layouts (Nothing if none), Guardar saves
    ''' DiseñoAGuardar, Eliminar deletes them. Contexto is the screen's context when it is a
    ''' parlamentoEntities, otherwise a new one is opened.
    ''' </summary>
    Public Shared Function Diseño(Contexto As Object, Operacion As zendaVex.OperacionDiseñoEnum, Aplicacion As String, ByRef Configuracion As String, ByRef CargarDesdeWebService As Boolean, DiseñoAGuardar As Byte()) As Byte()
        Dim bd = If(TryCast(Contexto, parlamentoEntities), bdParlamento.Utilidades.NuevaConexion(bdParlamento.Utilidades.ObtieneCBD(), NivelLogs.LogAplicaciones))
        Dim idUsuario = bdParlamento.Utilidades.dsc.idUsuario
        Dim f = bd.FICHEROSCONFIGURACION.FirstOrDefault(Function(x) x.IDUSUARIO = idUsuario AndAlso x.APLICACION = Aplicacion)
        Select Case Operacion
            Case zendaVex.OperacionDiseñoEnum.Obtener
                Return f?.DISEÑO
            Case zendaVex.OperacionDiseñoEnum.Guardar
                If f Is Nothing Then
                    f = New FICHEROSCONFIGURACION With {.IDUSUARIO = idUsuario, .APLICACION = Aplicacion}
                    bd.FICHEROSCONFIGURACION.AddObject(f)
                End If
                f.DISEÑO = DiseñoAGuardar
                bd.SaveChanges()
            Case zendaVex.OperacionDiseñoEnum.Eliminar
                If f IsNot Nothing Then DelegadoEliminarPlantilla(f.IDFICHEROCONFIGURACION)
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The templates of the PLANTILLAS groups named by their enumeration codes (e.g. "GRUPLA.MOD111"),
    ''' by description, for the screens' template combo. The third argument (False in every caller) is
    ''' accepted and not used.
    ''' </summary>
    Public Shared Function ObtienePlantillas(bd As parlamentoEntities, Grupos As String(), Optional Todas As Boolean = False) As List(Of zendaVex.Plantilla)
        Return (From p In bd.PLANTILLAS, g In bd.ENUMERACIONES
                Where p.IDGRUPOPLANTILLA = g.IDENUMERACION AndAlso Grupos.Contains(g.CODIGO)
                Order By p.DESCRIPCION
                Select New zendaVex.Plantilla With {.idPlantilla = p.IDPLANTILLA, .Descripcion = p.DESCRIPCION}).ToList
    End Function

    ''' <summary>
    ''' The report of template idPlantilla (PLANTILLAS) filled with Datos and Parametros, as PDF: written
    ''' to FicheroDestino when one is given, otherwise shown in a new tab of GrupoDocumentos. The last
    ''' argument's meaning is not visible in the callers: accepted and not used.
    ''' </summary>
    Public Shared Sub MuestraImpresos(bd As parlamentoEntities, idPlantilla As Integer, Datos As Object, GrupoDocumentos As DocumentGroup, dc As DockController,
                                      FicheroDestino As String, Parametros As Hashtable, Optional Opcion As Boolean = False)
        Dim p = bd.PLANTILLAS.First(Function(x) x.IDPLANTILLA = idPlantilla)
        Dim pdf = bdParlamento.Utilidades.ObtieneImpreso(bd, p, Datos, Parametros)
        If Not String.IsNullOrEmpty(FicheroDestino) Then
            IO.File.WriteAllBytes(FicheroDestino, pdf)
            Return
        End If
        Dim dp As New DocumentPanel With {.Caption = p.DESCRIPCION, .Content = New zendaVex.ucPDFViewer(New IO.MemoryStream(pdf)),
                                          .ClosingBehavior = ClosingBehavior.ImmediatelyRemove}
        GrupoDocumentos.Add(dp)
        If dc IsNot Nothing Then dc.Activate(dp)
    End Sub


    ''' <summary>
    ''' The wait splash (zendaVex.SplashScreenJalberen) of the jobs that call this. Where WPF cannot load (the tests under
    ''' Mono) the splash's method cannot be compiled, and the job runs on without it.
    ''' </summary>
    Public Shared Sub MuestraEspera()
        Try
            AbreEspera()
        Catch ex As IO.FileNotFoundException
        End Try
    End Sub

    Private Shared Sub AbreEspera()
        DevExpress.Xpf.Core.DXSplashScreen.Show(Of zendaVex.SplashScreenJalberen)()
    End Sub
End Class

''' <summary>
''' What the screens use of the main window through Comun.dwi (dxwInicio implements it). Comun.dwi is typed
''' by this interface, not by the window class: a field typed by a WPF window would stop the class Comun
''' from loading where WPF is absent (Mono runs the tests).
''' </summary>
Public Interface IVentanaInicio
    ReadOnly Property grupodoc As DocumentGroup
    ReadOnly Property DockLayoutManager1 As DockLayoutManager
End Interface
