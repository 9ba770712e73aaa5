Partial Class ucNomina
    Inherits System.Windows.Controls.UserControl

End Class
