Imports System.ComponentModel
Imports bdParlamento
Imports zendaVex

' ucNomina's pieces no other file provides: the record, the Acts and the links.
Partial Public Class ucNomina

    ''' <summary>The menu entry's PARAMETROS "liquidacion" opens the screen for the deputies' liquidations.</summary>
    Public Sub New()
        _EsLiquidacion = String.Equals(Comun.OtrosParametros, "liquidacion", StringComparison.OrdinalIgnoreCase)
        InitializeComponent()
        cbPersonas = gcIncidencias.Resources("cbPersonas")
        cbConceptosIncidencias = gcIncidencias.Resources("cbConceptosIncidencias")
        cbPersonasOtraRetribucion = gcOtrasRetribuciones.Resources("cbPersonasOtraRetribucion")
        cbTipoEnfermedad = gcEnfermedades.Resources("cbTipoEnfermedad")
    End Sub

    ''' <summary>The payroll (NOMINAS by IDNOMINAS; a new one when Nothing) and its grids: payslips, incidences, other retributions, sick leave.</summary>
    Public Function ObtieneDataContext(ValorCampoIndice As Object, Optional BackGround As Boolean = False) As Object Implements IApCabLin.ObtieneDataContext
        Dim cabeceras As List(Of NOMINATRABAJADORCABECERA) = Nothing, incidencias As List(Of INCIDENCIAS) = Nothing
        Dim otras As List(Of OTRASRETRIBUCIONES) = Nothing, enfermedades As List(Of bdParlamento.ENFERMEDADES) = Nothing
        Dim n As NOMINAS = AccionesNominas.ObtieneNomina(bd, ValorCampoIndice, _EsLiquidacion, cabeceras, incidencias, otras, enfermedades)
        blnc = New BindingList(Of NOMINATRABAJADORCABECERA)(cabeceras)
        bli = New BindingList(Of INCIDENCIAS)(incidencias)
        blo = New BindingList(Of OTRASRETRIBUCIONES)(otras)
        ' Cargado adds the AddingNew handlers once, to the first lists; a reload (RefrescaUC) builds new lists, so they get
        ' them here too (the handlers do nothing when the other one already made the row).
        AddHandler bli.AddingNew, AddressOf IncidenciasAddingNew
        AddHandler blo.AddingNew, AddressOf OtraRetribucionAddingNew
        gcNominas.ItemsSource = blnc
        gcIncidencias.ItemsSource = bli
        gcOtrasRetribuciones.ItemsSource = blo
        gcEnfermedades.ItemsSource = enfermedades
        Return n
    End Function

    Private Sub IncidenciasAddingNew(sender As Object, e As AddingNewEventArgs)
        If e.NewObject IsNot Nothing Then Exit Sub
        Dim n As NOMINAS = apCL.DataContext
        e.NewObject = AccionesNominas.NuevaIncidencia(n, _EsLiquidacion)
    End Sub

    Private Sub OtraRetribucionAddingNew(sender As Object, e As AddingNewEventArgs)
        If e.NewObject IsNot Nothing Then Exit Sub
        Dim n As NOMINAS = apCL.DataContext
        e.NewObject = AccionesNominas.NuevaOtraRetribucion(bd, n)
    End Sub

    ''' <summary>Acts 2-14: open the payroll's job screen with this payroll's id.</summary>
    Private Sub apCL_EjecutarAccion(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idAccion As Integer) Handles apCL.EjecutarAccion
        Try
            Dim n As NOMINAS = apCL.DataContext
            If n Is Nothing OrElse n.IDNOMINAS = 0 Then Throw New Exception("Guarde primero la nómina")
            Dim grupo = apCL.GrupoDocumentos
            Select Case idAccion
                Case 2
                    Dim uc As New ucGenerarFicheroSEPA(_EsLiquidacion) With {.idNomina = n.IDNOMINAS}
                    Comun.AbrirUcL(uc, grupo, apCL.dcfg, apCL.dcn, apCL.dsc, apCL.OtrosParametros)
                Case 3
                    Dim uc As New ucGenerarFicheroGestionEconomica With {.idNomina = n.IDNOMINAS}
                    Comun.AbrirUcL(uc, grupo, apCL.dcfg, apCL.dcn, apCL.dsc, apCL.OtrosParametros)
                Case 4
                    Dim uc As New ucGenerarFicheroSILTRA With {.idNomina = n.IDNOMINAS}
                    Comun.AbrirUcL(uc, grupo, apCL.dcfg, apCL.dcn, apCL.dsc, apCL.OtrosParametros)
                Case 7
                    Dim uc As New ucAcumulaNomina With {.idNomina = n.IDNOMINAS}
                    Comun.AbrirUcL(uc, grupo, apCL.dcfg, apCL.dcn, apCL.dsc, apCL.OtrosParametros)
                Case 8
                    Dim uc As New ucGenerarCorreosNominas(_EsLiquidacion) With {.idNomina = n.IDNOMINAS}
                    Comun.AbrirUcL(uc, grupo, apCL.dcfg, apCL.dcn, apCL.dsc, apCL.OtrosParametros)
                Case 9, 11
                    ' 11 = the same screen; its own Act writes the PDFs to a folder.
                    Dim uc As New ucGenerarPdfNominillas(_EsLiquidacion) With {.idNomina = n.IDNOMINAS}
                    Comun.AbrirUcL(uc, grupo, apCL.dcfg, apCL.dcn, apCL.dsc, apCL.OtrosParametros)
                Case 10
                    Dim uc As New ucGenerarResumenNominaPartidoPolitico With {.idNomina = n.IDNOMINAS}
                    Comun.AbrirUcL(uc, grupo, apCL.dcfg, apCL.dcn, apCL.dsc, apCL.OtrosParametros)
                Case 12, 13, 14
                    DevExpress.Xpf.Core.DXMessageBox.Show(AccionesNominas.GeneraDevengos(bd, n.IDNOMINAS, idAccion) & " devengos generados", "Atención")
            End Select
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub

    ''' <summary>Double click on a payslip opens it (ucNominaPersona).</summary>
    Private Sub apCL_Enlazar(Celda As DevExpress.Xpf.Grid.EditGridCellData, Defecto As Boolean) Handles apCL.Enlazar
        Dim c = TryCast(gcNominas.CurrentItem, NOMINATRABAJADORCABECERA)
        If c Is Nothing Then Exit Sub
        Comun.AbrirUcCL(New ucNominaPersona, apCL.GrupoDocumentos, Nothing, apCL.dcfg, apCL.dcn, 0, apCL.dsc, apCL.OtrosParametros, c.IDNOMINATRABAJADOR, True)
    End Sub

    ''' <summary>Prints the payslips of the payroll through the chosen template (GRUPLA.RESUMENLIQUIDACIONES for liquidations).</summary>
    Private Sub apCL_ImprimirPlantilla(sender As Object, e As DevExpress.Xpf.Bars.ItemClickEventArgs, idPlantilla As Integer) Handles apCL.ImprimirPlantilla
        Try
            Comun.MuestraImpresos(bd, idPlantilla, blnc.ToList, apCL.GrupoDocumentos, zendaVex.Comun.dm.DockController, "", Nothing, False)
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Atención")
        End Try
    End Sub
End Class
