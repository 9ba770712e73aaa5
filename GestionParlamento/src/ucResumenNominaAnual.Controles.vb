Imports system.linq
Imports DevExpress.Xpf.Grid.Native
Imports DevExpress.Xpf.Printing
Imports DevExpress.Xpf.Editors.Settings
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpo
Imports DevExpress.XtraPrinting
Imports System.Windows
Imports System.Windows.Location
Imports DevExpress.Charts.Native
Imports DevExpress.Xpf.Scheduler.Drawing
Imports zendaVex
Imports System.Windows.Forms
Partial Public Class ucResumenNominaAnual
    Inherits System.Windows.Controls.UserControl
    Implements zendaVex.IApLineas

#Region "Controles"

#End Region

End Class
