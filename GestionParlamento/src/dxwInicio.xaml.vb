Imports System.Windows
Imports System.Windows.Controls
Imports bdParlamento

''' <summary>
''' The main window: logs the Windows account in (a USUARIOS row of that name), sets the session values
''' the screens read and opens the screens of the user's group menu (MENUS/GRUPOSMENUS) in grupodoc.
''' </summary>
Partial Public Class dxwInicio
    Implements IVentanaInicio

    Private ReadOnly Property GrupoDocumentos As DevExpress.Xpf.Docking.DocumentGroup Implements IVentanaInicio.grupodoc
        Get
            Return grupodoc
        End Get
    End Property

    Private ReadOnly Property Gestor As DevExpress.Xpf.Docking.DockLayoutManager Implements IVentanaInicio.DockLayoutManager1
        Get
            Return DockLayoutManager1
        End Get
    End Property

    Private Sub dxwInicio_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            Dim cbd = bdParlamento.Utilidades.ObtieneCBD()
            Dim bd = bdParlamento.Utilidades.NuevaConexion(cbd, NivelLogs.LogAplicaciones)
            Dim u = Inicio.ObtieneUsuario(bd, Environment.UserName)
            If u Is Nothing Then
                DevExpress.Xpf.Core.DXMessageBox.Show("El usuario " & Environment.UserName & " no tiene acceso a la aplicación.", "Acceso denegado")
                Close()
                Return
            End If
            Comun.dwi = Me
            Comun.dcn.BasesDatos.Clear()
            Comun.dcn.BasesDatos.Add(cbd)
            bdParlamento.Utilidades.dsc.idUsuario = u.IDUSUARIO
            bdParlamento.Utilidades.Usuario = u.USUARIO
            zendaVex.Comun.dm = DockLayoutManager1
            Title &= " - " & u.USUARIO

            ' One menu per section (GRUPO), its entries in the order of the rows.
            For Each seccion In Inicio.ObtieneMenu(bd, u.IDGRUPO).GroupBy(Function(m) m.GRUPO)
                Dim mi As New MenuItem With {.Header = seccion.Key}
                For Each m In seccion
                    Dim opcion As New MenuItem With {.Header = m.DESCRIPCION, .Tag = m}
                    AddHandler opcion.Click, Sub(s, a) Abre(DirectCast(DirectCast(s, MenuItem).Tag, MENUS))
                    mi.Items.Add(opcion)
                Next
                mnPrincipal.Items.Add(mi)
            Next
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, "Error al iniciar")
            Close()
        End Try
    End Sub

    ''' <summary>Opens the screen of a menu entry (its class APLICACION) with the entry's PARAMETROS.</summary>
    Private Sub Abre(m As MENUS)
        Try
            ' The menu's parameter string, e.g. "tarjetas", "controlhorario", "gestioneconomica", set before the screen is
            ' built (ucNomina's constructor reads it)
            Comun.OtrosParametros = If(m.PARAMETROS, "")
            ' A constructor of optional arguments only (ucPosiblesEstadosAsistencia) takes their defaults
            Dim o = Activator.CreateInstance(GetType(dxwInicio).Assembly.GetType("GestionParlamento." & m.APLICACION, True, True),
                                             Reflection.BindingFlags.CreateInstance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.OptionalParamBinding, Nothing, Nothing, Nothing)
            If TypeOf o Is zendaVex.IApCabLin Then
                Comun.AbrirUcCL(o, grupodoc, Nothing, Comun.dcfg, Comun.dcn, 0, bdParlamento.Utilidades.dsc, Comun.OtrosParametros, Nothing)
            ElseIf TypeOf o Is zendaVex.IApLineas Then
                Comun.AbrirUcL(o, grupodoc, Comun.dcfg, Comun.dcn, bdParlamento.Utilidades.dsc, Comun.OtrosParametros)
            Else
                Comun.AbrirAP(o)
            End If
        Catch ex As Exception
            DevExpress.Xpf.Core.DXMessageBox.Show(ex.Message, m.DESCRIPCION)
        End Try
    End Sub

End Class
