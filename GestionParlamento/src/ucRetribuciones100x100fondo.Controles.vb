Partial Public Class ucRetribuciones100x100fondo
    Inherits System.Windows.Controls.UserControl
    Implements zendaVex.IApLineas

#Region "Controles"
#End Region

End Class
