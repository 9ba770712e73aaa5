Imports TypeScript.clases
Imports TypeScript
Imports bd = bdParlamento.clases
Imports DevExpress.Xpf.Grid
Imports ListadosParlamento
Partial Public Class Informes

End Class
