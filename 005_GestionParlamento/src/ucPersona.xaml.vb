Imports System.Data.Entity
Imports System.Diagnostics.CodeAnalysis
Imports System.Windows.Interop
Imports zendaVex
Imports System.Windows
Imports System.Windows.Controls
Imports bdParlamento
Imports DevExpress.Export
Imports DevExpress.Spreadsheet
Imports Microsoft.Win32
Imports DevExpress.Xpf.Core
Imports norbeno
Imports System.Data.Entity.Core.Objects

Partial Public Class ucPersona
    Inherits UserControl
    Implements IApCabLin

    ''' <summary>
    ''' The context is private to this control, so entities it loads are tracked only by this
    ''' instance. Entities from other contexts cannot be attached to it while they are still
    ''' tracked elsewhere.
    ''' </summary>
    Private bd As parlamentoEntities

    ''' <summary>
    ''' With WithEvents, every Handles clause on apCL follows whatever instance is assigned.
    ''' Assigning a new instance detaches the handlers from the old one and attaches them to the
    ''' new one. Setting it to Nothing stops all of them.
    ''' </summary>
    Private WithEvents apCL As ApCabLin

    ''' <summary>
    ''' A Nothing here means no date is held. In VB, comparing a Nothing Date? with = or
    ''' &lt;&gt; yields Nothing, and If treats that as False. So a change check must test
    ''' HasValue on both sides explicitly.
    ''' </summary>
    Dim fechaaltaoriginal As Date?
    Dim fechabajaoriginal As Date?
    ''' <summary>
    ''' This can be Nothing as well, so the same rule on nullable comparisons applies when it is
    ''' compared with the current department.
    ''' </summary>
    Dim iddepartamentoori As Integer?


    ''' <summary>
    ''' VB is case-insensitive, so this field and _IDPERSONA are told apart only by the
    ''' underscore. Both are Integer and start at 0, so 0 cannot be distinguished from a value
    ''' that was never set.
    ''' </summary>
    Dim IDPERSONA As Integer

    ''' <summary>
    ''' This starts as Nothing, not an empty string, until something assigns it.
    ''' </summary>
    Dim NIF As String

    ''' <summary>
    ''' Because this is Friend, any code in the assembly can read and write it without going
    ''' through this control.
    ''' </summary>
    Friend _IDPERSONA As Integer

    Dim _Pestaña As PestañaAAbrir
    Dim _TipoAplicacionPersona As TipoAplicacionPersona

    ''' <summary>
    ''' This starts as False.
    ''' </summary>
    Dim MenuLiquidacionCargado As Boolean

    ''' <summary>
    ''' Friend WithEvents lets methods of this class bind to these controls with Handles clauses
    ''' and lets the whole assembly reach them. Each one is Nothing until it is assigned.
    ''' </summary>
    Friend WithEvents contenido As System.Windows.Controls.Grid
    Friend WithEvents LayoutControl1 As DevExpress.Xpf.LayoutControl.LayoutControl
    Friend WithEvents Foto As DevExpress.Xpf.Editors.ImageEdit
    Friend WithEvents teNIF As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents lblFechaNacimiento As tsLayoutItem
    Friend WithEvents TextEdit2 As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents cbTipoContrato As DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents cbDepartamento As DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents lblSexo As tsLayoutItem
    Friend WithEvents cbSexo As DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents cbGrupoFuncionario As DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents cbOcupacion As DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents cbTipoPersona As DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents cbCuentaCotizacion As DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents LayoutItem8 As tsLayoutItem
    Friend WithEvents TextEdit3 As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents tslPoblacion As tsLayoutItem
    Friend WithEvents LayoutItem13 As tsLayoutItem
    Friend WithEvents TextEdit8 As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents LayoutItem15 As tsLayoutItem
    Friend WithEvents TextEdit10 As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents beCodigoPostal As DevExpress.Xpf.Editors.ButtonEdit
    ''' <summary>
    ''' This is the clear button inside beCodigoPostal. Being WithEvents, its click can be
    ''' handled separately from the editor's own events.
    ''' </summary>
    Friend WithEvents btCancelarCodigoPostal As DevExpress.Xpf.Editors.ButtonInfo
    Friend WithEvents LayoutItem5 As tsLayoutItem
    Friend WithEvents ProvinciaPersona As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents LayoutItem14 As tsLayoutItem
    Friend WithEvents TextEdit9 As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents lblEmail As tsLayoutItem
    Friend WithEvents txtPuestoTrabajo As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents beCodigoPostalNotificaciones As DevExpress.Xpf.Editors.ButtonEdit
    Friend WithEvents tiNominas As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents gcNominas As tsGridControl
    ''' <summary>
    ''' These detail grids are plain DevExpress GridControl rather than tsGridControl. Members
    ''' that exist only on tsGridControl cannot be used on them without changing the declared
    ''' type.
    ''' </summary>
    Friend WithEvents gcNominaTrabajadorLineas As DevExpress.Xpf.Grid.GridControl
    Friend WithEvents tvNominaTrabajadorLineas As DevExpress.Xpf.Grid.TableView
    Friend WithEvents gcIncidenciasNomina As DevExpress.Xpf.Grid.GridControl
    Friend WithEvents gcPeriodosSiltra As DevExpress.Xpf.Grid.GridControl
    ''' <summary>
    ''' This is a ComboBoxEditSettings, the editor description used by a grid column, not a
    ''' standalone combo box. It has no EditValue of its own; the chosen value lives in the
    ''' bound row of its grid.
    ''' </summary>
    Friend WithEvents cbContratoSiltra As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents cbTipoPeriodoTramo As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents cbTipoLiquidacion As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents cbEstado As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents tiIncidencias As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents gcIncidencias As tsGridControl
    Friend WithEvents tvIncidencias As DevExpress.Xpf.Grid.TableView
    Friend WithEvents cbCodigoNomina As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents cbConceptosIncidencias As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents cbNominaOrigen As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents tiEnfermedades As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents gcEnfermedades As tsGridControl
    Friend WithEvents cbTipoEnfermedad As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents tvEnfermedades As DevExpress.Xpf.Grid.TableView
    Friend WithEvents tiMaternidades As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents gcMaternidades As tsGridControl
    Friend WithEvents tvMaternidades As DevExpress.Xpf.Grid.TableView
    Friend WithEvents tiDiferenciaPagoDelegado As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents gcDiferenciaPagoDelegado As tsGridControl
    Friend WithEvents tiPermisosSinRetribucion As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents gcPermisos As tsGridControl
    Friend WithEvents cbNominaOrigenDeDatos As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents cbNominaAplicacion As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents tiHuelgas As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents gcHuelgas As tsGridControl
    Friend WithEvents cbNominaOrigenDeDatosHuelga As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents cbNominaAplicacionHuelga As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents tiPuestosTrabajo As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents gcPuestosTrabajo As tsGridControl
    Friend WithEvents tvPuestosTrabajos As DevExpress.Xpf.Grid.TableView
    Friend WithEvents cbDescripcionPuestoTrabajo As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents cbGrupoFuncionarioPuestoTrabajo As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings
    Friend WithEvents tiOtrosDatos As DevExpress.Xpf.Core.DXTabItem
    Friend WithEvents lblMutua As tsLayoutItem
    Friend WithEvents cbMutua As DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents lblNumeroAfiliacion As tsLayoutItem
    Friend WithEvents txtNumeroAfiliacion As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents lblMutua2 As tsLayoutItem
    Friend WithEvents cbMutua2 As DevExpress.Xpf.Editors.ComboBoxEdit
    Friend WithEvents lblNumeroAfiliacion2 As tsLayoutItem
    Friend WithEvents txtNumeroAfiliacion2 As DevExpress.Xpf.Editors.TextEdit
    Friend WithEvents lblCuentaBancaria As tsLayoutItem

End Class
