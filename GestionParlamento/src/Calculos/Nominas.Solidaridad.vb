' Splits the part of a total amount that exceeds a cap into three consecutive bands and prices
' each band at an employer percentage and a worker percentage. Each band's base can be replaced by
' the amount of a person's incidence with a matching concept code. For years after 2025 the
' percentages are read from the enumerations table rather than the built-in defaults. The bases,
' percentages and amounts are all returned together in one TramConAdiSol.
Imports System.Data.Objects.SqlClient
Imports GestionParlamento.ListadosParlamento.CCGG
Imports System.Data.Objects
Imports System.Drawing.Printing
Imports bdParlamento
Imports Renci.SshNet
Imports zendaVex.common
Imports System.Net.NetworkInformation
Imports System.Net.Mail
Imports DevExpress.Utils.StructuredStorage
Imports DevExpress.XtraReports.UI

Namespace Calculos
    Partial Public Class Nominas : Implements zendaVex.IVentanaProgreso
#Region "EMPIEZAN LOS CALCULOS"
        ''' <summary>
        ''' The first band is the excess over tope, capped at 10% of tope; the second is what
        ''' remains, capped at 40% of tope; the third takes the rest. For example, with tope 1000
        ''' and a total of 1600 the excess is 600, which splits into bands of 100, 400 and 100.
        ''' </summary>
        Private Shared Function CaltramosComAdiSol(bdp As parlamentoEntities, nc As bdParlamento.NOMINATRABAJADORCABECERA, per As PERSONAS, totImpParSolidnc As Double, tope As Double, anno As Integer) As TramConAdiSol
            Try
                Dim tramcom As New TramConAdiSol
                tramcom.BasePritra = Math.Round(Math.Max(0, Math.Min(Math.Round(tope * 0.1, 2, MidpointRounding.AwayFromZero), totImpParSolidnc - tope)), 2, MidpointRounding.AwayFromZero)
                ' The override happens before the second and third bands are computed, so those
                ' bands subtract the overridden base instead of the computed one.
                If per.INCIDENCIAS.Any(Function(x) x.TIPOCONCEPTO.CODIGO = "EV05") Then 'ahora aparecen sus ingresos previos a partir de la incidencia de clase de concepto EV05.
                    tramcom.BasePritra = per.INCIDENCIAS.First(Function(x) x.TIPOCONCEPTO.CODIGO = "EV05").IMPORTE
                End If
                tramcom.PorEmpPritra = 0.77
                tramcom.PorTraPritra = 0.15
                If anno > 2025 Then
                    ' VALORNUMERICO1 holds the employer percentage and VALORNUMERICO2 the worker
                    ' percentage.
                    Dim enu As ENUMERACIONES = bdp.ENUMERACIONES.First(Function(x) x.CODIGO = "CAS26.1")

                    tramcom.PorEmpPritra = enu.VALORNUMERICO1
                    tramcom.PorTraPritra = enu.VALORNUMERICO2
                End If
                ' The employer amount is the rounded combined amount minus the rounded worker
                ' amount, so the two parts always add up exactly to the combined figure. For
                ' example, a base of 100 at 0.77 + 0.15 gives 0.92 in total, 0.15 for the worker
                ' and 0.77 for the employer.
                Dim ImpPriNom As Double = Math.Round(tramcom.BasePritra * (tramcom.PorEmpPritra + tramcom.PorTraPritra) / 100, 2, MidpointRounding.AwayFromZero)
                tramcom.ImpTraPritra = Math.Round(tramcom.BasePritra * tramcom.PorTraPritra / 100, 2, MidpointRounding.AwayFromZero)
                tramcom.ImpEmpPritra = ImpPriNom - tramcom.ImpTraPritra

                ' The base left for this band is the excess minus the first band's base, floored
                ' at zero.
                tramcom.BaseSegtra = Math.Round(Math.Max(0, Math.Min(Math.Round(tope * 0.4, 2, MidpointRounding.AwayFromZero), totImpParSolidnc - tope - tramcom.BasePritra)), 2, MidpointRounding.AwayFromZero)
                If per.INCIDENCIAS.Any(Function(x) x.TIPOCONCEPTO.CODIGO = "EV15") Then 'ahora aparecen sus ingresos previos a partir de la incidencia de clase de concepto EV15.
                    tramcom.BaseSegtra = per.INCIDENCIAS.First(Function(x) x.TIPOCONCEPTO.CODIGO = "EV15").IMPORTE
                End If
                tramcom.PorEmpSegtra = 0.83
                tramcom.PorTraSegtra = 0.17
                If anno > 2025 Then
                    Dim enu As ENUMERACIONES = bdp.ENUMERACIONES.First(Function(x) x.CODIGO = "CAS26.2")

                    tramcom.PorEmpSegtra = enu.VALORNUMERICO1
                    tramcom.PorTraSegtra = enu.VALORNUMERICO2
                End If
                Dim ImpSegNom As Double = Math.Round(tramcom.BaseSegtra * (tramcom.PorEmpSegtra + tramcom.PorTraSegtra) / 100, 2, MidpointRounding.AwayFromZero)
                tramcom.ImpTraSegtra = Math.Round(tramcom.BaseSegtra * tramcom.PorTraSegtra / 100, 2, MidpointRounding.AwayFromZero)
                tramcom.ImpEmpSegtra = ImpSegNom - tramcom.ImpTraSegtra

                ' This band has no upper limit and takes whatever excess is left after the first
                ' two bands.
                tramcom.BaseTertra = Math.Round(Math.Max(0, totImpParSolidnc - tope - tramcom.BasePritra - tramcom.BaseSegtra), 2, MidpointRounding.AwayFromZero)
                If per.INCIDENCIAS.Any(Function(x) x.TIPOCONCEPTO.CODIGO = "EV19") Then 'ahora aparecen sus ingresos previos a partir de la incidencia de clase de concepto EV19.
                    tramcom.BaseTertra = per.INCIDENCIAS.First(Function(x) x.TIPOCONCEPTO.CODIGO = "EV19").IMPORTE
                End If
                tramcom.PorEmpTertra = 0.98
                tramcom.PorTraTertra = 0.19
                If anno > 2025 Then
                    Dim enu As ENUMERACIONES = bdp.ENUMERACIONES.First(Function(x) x.CODIGO = "CAS26.3")

                    tramcom.PorEmpTertra = enu.VALORNUMERICO1
                    tramcom.PorTraTertra = enu.VALORNUMERICO2
                End If
                Dim ImpTerNom As Double = Math.Round(tramcom.BaseTertra * (tramcom.PorEmpTertra + tramcom.PorTraTertra) / 100, 2, MidpointRounding.AwayFromZero)
                tramcom.ImpTraTertra = Math.Round(tramcom.BaseTertra * tramcom.PorTraTertra / 100, 2, MidpointRounding.AwayFromZero)
                tramcom.ImpEmpTertra = ImpTerNom - tramcom.ImpTraTertra

                Return tramcom

            Catch ex As Exception

                ' Any exception, including a missing enumeration code, makes the function return
                ' Nothing.
                Exit Function
            End Try
        End Function


#End Region

    End Class

End Namespace
