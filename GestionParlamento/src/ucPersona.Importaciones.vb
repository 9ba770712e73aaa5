#Region "Imports"
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Editors.Settings

#End Region

Partial Public Class ucPersona
    Inherits System.Windows.Controls.UserControl
    Implements zendaVex.IApCabLin

End Class
