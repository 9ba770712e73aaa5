Partial Public Class ucRetribuciones100x100fondo
    Inherits System.Windows.Controls.UserControl
    Implements zendaVex.IApLineas

#Region "Controles"
    Private _contentLoaded As Boolean
#End Region

End Class
