Imports zendaVex
Imports bdParlamento
Imports DevExpress.Utils
Imports System.Data.Entity
Imports DevExpress.XtraEditors
Imports DevExpress.Mvvm.Native
Imports DevExpress.Spreadsheet
Imports DevExpress.Office.Utils
Imports DevExpress.Office.Services
Imports DevExpress.Office.Services.Implementation
Imports DevExpress.Office.PInvoke
Imports DevExpress.Data.Linq.Helpers
Imports DevExpress.Xpo

Namespace Calculos
Partial Public Class liquidaciones
    Implements IVentanaProgreso

End Class

#Region "Importacion otras aportaciones definidas a la nomina "
''' <summary>
''' Shared, so callers invoke it without an instance; it receives the database context and the
''' current payroll id from the caller.
''' </summary>
Public Class ImportacionOtrasRetribucionesNomina
    Public Shared Sub Generar(bd As parlamentoEntities, IdNominaActual As Integer)

    End Sub
End Class

#End Region
#Region "Generación de fichero de procesamiento de Nominas"
''' <summary>
''' Takes the same context and payroll id as ImportacionOtrasRetribucionesNomina.Generar.
''' </summary>
Public Class GrabacionFicheroNominas
    Public Shared Sub Generar(bd As parlamentoEntities, IdNominaActual As Integer)

    End Sub
End Class
#End Region
End Namespace
