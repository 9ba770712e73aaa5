Partial Public Class ucPersona
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents txtCuentaBancaria As DevExpress.Xpf.Editors.TextEdit

    Friend WithEvents deFechaBaja As DevExpress.Xpf.Editors.DateEdit

    Friend WithEvents cbPuestoTrabajoOposicion As DevExpress.Xpf.Editors.ComboBoxEdit

    Friend WithEvents cbCausaBaja As DevExpress.Xpf.Editors.ComboBoxEdit

    Friend WithEvents cbSindicato1 As DevExpress.Xpf.Editors.ComboBoxEdit

    Friend WithEvents cbSindicato2 As DevExpress.Xpf.Editors.ComboBoxEdit

    Friend WithEvents tiReduccionJornada As DevExpress.Xpf.Core.DXTabItem

    Friend WithEvents gcReduccionesJornada As zendaVex.tsGridControl

    Friend WithEvents tiTrabajadorseTiempoParcial As DevExpress.Xpf.Core.DXTabItem

    Friend WithEvents gcTrabajadoresTiempoParcial As zendaVex.tsGridControl

    Friend WithEvents tiSexeniosQuinquenios As DevExpress.Xpf.Core.DXTabItem

    Friend WithEvents gcSexeniosQuinquenios As System.Windows.Controls.Grid

    Friend WithEvents tiTrienios As DevExpress.Xpf.Core.DXTabItem

    Friend WithEvents gcTrienios As System.Windows.Controls.Grid

    Friend WithEvents tiDiferenciaTrienios As DevExpress.Xpf.Core.DXTabItem

    Friend WithEvents gcDiferenciaTrienios As zendaVex.tsGridControl

    Friend WithEvents cbTipoDiferenciaTrienios As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings

    Friend WithEvents tiPrestamos As DevExpress.Xpf.Core.DXTabItem

    Friend WithEvents gcPrestamos As zendaVex.tsGridControl

    Friend WithEvents cbNominaInicioAmortizacion As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings

    Friend WithEvents gcAmortizacionesPrestamos As zendaVex.tsGridControl

    Friend WithEvents tvAmortizaciones As DevExpress.Xpf.Grid.TableView

    Friend WithEvents gcEliminar As zendaVex.tsGridColumn

    Friend WithEvents tvPrestamos As DevExpress.Xpf.Grid.TableView

    Friend WithEvents tiRetencionesJudiciales As DevExpress.Xpf.Core.DXTabItem

    Friend WithEvents gcRetencionesJudiciales As zendaVex.tsGridControl

    Friend WithEvents cbPlantillasRetenciones As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings

    Friend WithEvents gcDeduccionesJudiciales As DevExpress.Xpf.Grid.GridControl

    Friend WithEvents tiProductividad As DevExpress.Xpf.Core.DXTabItem

    Friend WithEvents gcProductividad As zendaVex.tsGridControl

    Friend WithEvents tvproductividad As DevExpress.Xpf.Grid.TableView

    Friend WithEvents tiHijos As DevExpress.Xpf.Core.DXTabItem

    Friend WithEvents gcHijos As zendaVex.tsGridControl

    Friend WithEvents tvHijos As DevExpress.Xpf.Grid.TableView

    Friend WithEvents cbDiscapacidadHijos As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings

    Friend WithEvents tiAscendientes As DevExpress.Xpf.Core.DXTabItem

    Friend WithEvents gcAscendientes As zendaVex.tsGridControl

    Friend WithEvents cbDiscapacidadAscendientes As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings

    Friend WithEvents tiOtrasRetribuciones As DevExpress.Xpf.Core.DXTabItem

    Friend WithEvents gcOtrasRetribuciones As zendaVex.tsGridControl

    Friend WithEvents tiIRPFDP As DevExpress.Xpf.Core.DXTabItem

    Friend WithEvents tiIRPF As DevExpress.Xpf.Core.DXTabItem

    Friend WithEvents lgDiscapacidad As DevExpress.Xpf.LayoutControl.LayoutGroup

    Friend WithEvents cbDiscapacidad As DevExpress.Xpf.Editors.ComboBoxEdit

    Friend WithEvents lgSituacionFamiliar As DevExpress.Xpf.LayoutControl.LayoutGroup

    Friend WithEvents cbSituacionFamiliar As DevExpress.Xpf.Editors.ComboBoxEdit

    Friend WithEvents lgSituacionLaboral As DevExpress.Xpf.LayoutControl.LayoutGroup

    Friend WithEvents cbSituacionLaboral As DevExpress.Xpf.Editors.ComboBoxEdit

    Friend WithEvents cbContratoORelacion As DevExpress.Xpf.Editors.ComboBoxEdit

    Friend WithEvents tiIRPFDE As DevExpress.Xpf.Core.DXTabItem

    Friend WithEvents gIRPF As System.Windows.Controls.Grid

    Friend WithEvents tiIRPFDRegul As DevExpress.Xpf.Core.DXTabItem

    Friend WithEvents tiIRPFDResul As DevExpress.Xpf.Core.DXTabItem

    Friend WithEvents lgRetencion As DevExpress.Xpf.LayoutControl.LayoutGroup

    Friend WithEvents tiIRPFHistorialRegularizaciones As DevExpress.Xpf.Core.DXTabItem

    Friend WithEvents gcHistoricoRegul As zendaVex.tsGridControl

    Friend WithEvents tvHistoricoRegul As DevExpress.Xpf.Grid.TableView

    Friend WithEvents tiExpedientes As DevExpress.Xpf.Core.DXTabItem

    Friend WithEvents gcExpedientes As zendaVex.tsGridControl

    Friend WithEvents cbTipoExpediente As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings

    Friend WithEvents tiIdioma As DevExpress.Xpf.Core.DXTabItem

    Friend WithEvents gcIdiomas As zendaVex.tsGridControl

    Friend WithEvents cbTiposIdiomas As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings

    Friend WithEvents cbNivelIdiomas As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings

    Friend WithEvents tiHorasSindicales As DevExpress.Xpf.Core.DXTabItem

    Friend WithEvents gcHorasSindicales As zendaVex.tsGridControl

    Friend WithEvents cbPersonaObjetivo As DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings

    Friend WithEvents tiLiquidaciones As DevExpress.Xpf.Core.DXTabItem

    Friend WithEvents gcLiquidaciones As zendaVex.tsGridControl

    Friend WithEvents gcLiquidacionesLineas As DevExpress.Xpf.Grid.GridControl

    Friend WithEvents tvLiquidacionesLineas As DevExpress.Xpf.Grid.TableView

End Class
