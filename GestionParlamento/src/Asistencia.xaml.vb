Imports bdParlamento
Imports ListadosParlamento
Imports DevExpress.Xpf.Grid

Partial Public Class ucAsistencia
    Inherits System.Windows.Controls.UserControl
    Implements zendaVex.IApCabLin

End Class
