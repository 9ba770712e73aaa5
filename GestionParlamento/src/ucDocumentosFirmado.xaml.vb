Imports System.Windows
Imports System.Windows.Controls
Imports DevExpress.Xpf.Grid
Imports DevExpress.Office.Character
Imports bdParlamento
Imports System.Threading.Thread
Imports DevExpress.Mvvm
Imports DevExpress.Mvvm.ModuleInjection
Imports DevExpress.Services.Internal
Imports System.Data.Objects.DataClasses
Imports System.Data.Objects

Partial Public Class ucDocumentosFirmadoc
    Inherits System.Windows.Controls.UserControl

End Class
