Partial Public Class ucPersona
    Inherits System.Windows.Controls.UserControl
    Implements zendaVex.IApCabLin

End Class
