Imports zendaVex
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports bdParlamento
Imports norbeno
Imports DevExpress.Data.Filtering
Imports DevExpress.Spreadsheet
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Data
Imports DevExpress.Xpf.Editors
Imports DevExpress.Xpf.Layout.Core
Partial Public Class ucEnvioCorreosSaldo
    Inherits System.Windows.Controls.UserControl


End Class
