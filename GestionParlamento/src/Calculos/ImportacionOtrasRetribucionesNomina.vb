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
        ' Each other retribution of the payroll's month becomes an incidence of the payroll (one
        ' unit of its amount) on the general concept named as its description; rows already
        ' imported, or whose description names no concept, are left alone. Nothing is saved here.
        Dim nomina As bdParlamento.NOMINAS = bd.NOMINAS.First(Function(x) x.IDNOMINAS = IdNominaActual)
        Dim conceptos = bd.CONCEPTOSGENERALES.ToList
        For Each otra In bd.OTRASRETRIBUCIONES.Where(Function(x) x.AÑO = nomina.AÑO AndAlso x.MES = nomina.MES).ToList
            Dim descripcion As String = If(otra.DESCRIPCION, "").Trim
            Dim concepto = conceptos.FirstOrDefault(Function(x) If(x.NOMBRE, "").Trim = descripcion OrElse If(x.DESCRIPCION, "").Trim = descripcion)
            If concepto Is Nothing OrElse descripcion = "" Then Continue For
            Dim idPersona = otra.IDPERSONA
            Dim importe = otra.IMPORTE
            Dim idConcepto As Integer = concepto.IDCONCEPTOSGENERALES
            If bd.INCIDENCIAS.Any(Function(x) x.IDNOMINA = IdNominaActual AndAlso x.IDPERSONA = idPersona AndAlso x.IDCONCEPTOSGENERALES = idConcepto AndAlso x.IMPORTE = importe) Then Continue For
            bd.INCIDENCIAS.AddObject(New INCIDENCIAS With {.IDPERSONA = idPersona, .IDNOMINA = IdNominaActual, .IDCONCEPTOSGENERALES = idConcepto,
                                     .FECHAINICIO = nomina.FECHAINICIO, .FECHAFIN = nomina.FECHAFIN, .AÑONOMINA = nomina.AÑO, .MESNOMINA = nomina.MES,
                                     .CANTIDAD = 1, .IMPORTE = importe, .TEXTO = "", .COTIZASEGURIDADSOCIAL = concepto.COTIZASEGURIDADSOCIAL,
                                     .IRPFFICHA = True, .NOMINANORMAL = True, .ALTA = nomina.ABIERTA})
        Next
    End Sub
End Class

#End Region
#Region "Generación de fichero de procesamiento de Nominas"
''' <summary>
''' Takes the same context and payroll id as ImportacionOtrasRetribucionesNomina.Generar.
''' </summary>
Public Class GrabacionFicheroNominas
    Public Shared Sub Generar(bd As parlamentoEntities, IdNominaActual As Integer)
        ' The payroll's data is made complete before its processing file is written: the other
        ' retributions of its month are brought in as incidences and saved.
        ImportacionOtrasRetribucionesNomina.Generar(bd, IdNominaActual)
        bd.SaveChanges()
    End Sub
End Class
#End Region
End Namespace
