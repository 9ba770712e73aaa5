' Builds one SILTRA period record for a payroll header (nc) and fills it with tranche records. The
' type and amount of each tranche depend on a period-type code. The shared method sets the
' period's fixed fields and adds it to nc.PERIODOSSILTRA. It then picks a branch by code. Each
' branch attaches tranches whose amounts come from Base or BasePD, rounded to cents with midpoints
' away from zero. Some branches prorate by days worked against the payroll month, and all errors
' are rethrown wrapped.
Imports System.Data.Entity
Imports DevExpress.XtraSpreadsheet.Model
Imports GestionParlamento.Calculos.Liquidaciones
Imports System.Data.Entity.SqlServer

Namespace Calculos
Partial Public Class liquidaciones
    Implements zendaVex.IVentanaProgreso

#Region "Funciones de generación de Periodos"

    ''' <summary>
    ''' Needs per.PUESTOSTRABAJO to hold at least one entry and nc to be non-null. A code matching
    ''' no Case still leaves the period attached to nc, with no tranches and IDTIPOPERIODOTRAMO left
    ''' unset.
    ''' </summary>
    Private Shared Sub AñadePeriodoTramoSiltra(per As bdParlamento.PERSONAS, FechaInicioEnfermedad As Date, FechaFinEnfermedad As Date, Diasenfermedad As Integer, TipoDePeriodoSiltra As String, Base As Double, BasePD As Double, ReduccionDeJornada As Double, FechaIniNom As Date, FechaFinNom As Date, nc As bdParlamento.NOMINATRABAJADORCABECERA)
        Try
            Dim p As New bdParlamento.PERIODOSSILTRA
            ' Day-count divisor for the prorating branches, built from day-of-month values and
            ' capped at 30. For example, the 1st to the 31st gives 31, capped to 30; 1 to 28
            ' February gives 28.
            Dim DiasMes = Math.Min(30, FechaFinNom.Day - FechaIniNom.Day + 1)
            p.FECHAINICIO = FechaInicioEnfermedad
            p.FECHAFIN = FechaFinEnfermedad
            p.DIAS = Diasenfermedad
            p.CNAE = "8411"
            p.IDCONTRATO = per.IDCONTRATO
            ' LINQ Last throws on an empty collection; the Catch below rewraps that exception.
            ' Both GRUPOTARIFA and OCUPACION come from the same last entry.
            p.GRUPOTARIFA = per.PUESTOSTRABAJO.Last.GRUPOTARIFA
            p.OCUPACION = per.PUESTOSTRABAJO.Last.EPIGRAFE
            p.IDTIPOLIQUIDACION = 126
            p.REDUCCIONJORNADA = ReduccionDeJornada

            ' The period joins nc before its tranches exist. Because p is the same object, the
            ' tranches added below are reachable through nc.
            nc.PERIODOSSILTRA.Add(p)

            Select Case TipoDePeriodoSiltra
                ' Three tranches: types 1 and 11 carry Base, and type 9 carries BasePD.
                Case "ENF-PD"
                    p.IDTIPOPERIODOTRAMO = 209
                    Dim ts As New bdParlamento.TRAMOSSILTRA
                    ts.IDTIPOTRAMO = 1
                    ts.IMPORTE = Math.Round(Base, 2, MidpointRounding.AwayFromZero)
                    p.TRAMOSSILTRA.Add(ts)
                    ts = New bdParlamento.TRAMOSSILTRA
                    ts.IDTIPOTRAMO = 11
                    ts.IMPORTE = Math.Round(Base, 2, MidpointRounding.AwayFromZero)
                    p.TRAMOSSILTRA.Add(ts)
                    ts = New bdParlamento.TRAMOSSILTRA
                    ts.IDTIPOTRAMO = 9
                    ts.IMPORTE = Math.Round(BasePD, 2, MidpointRounding.AwayFromZero)
                    p.TRAMOSSILTRA.Add(ts)

                ' Two tranches, types 1 and 11, both carrying Base. The object created last is
                ' never added to the period.
                Case "ENF"
                    p.IDTIPOPERIODOTRAMO = 208
                    Dim ts As New bdParlamento.TRAMOSSILTRA
                    ts.IDTIPOTRAMO = 1
                    ts.IMPORTE = Math.Round(Base, 2, MidpointRounding.AwayFromZero)
                    p.TRAMOSSILTRA.Add(ts)
                    ts = New bdParlamento.TRAMOSSILTRA
                    ts.IDTIPOTRAMO = 11
                    ts.IMPORTE = Math.Round(Base, 2, MidpointRounding.AwayFromZero)
                    p.TRAMOSSILTRA.Add(ts)
                    ts = New bdParlamento.TRAMOSSILTRA

                ' Same shape as ENF-PD, except that the BasePD tranche is type 18 instead of 9.
                Case "ACC"
                    p.IDTIPOPERIODOTRAMO = 210
                    Dim ts As New bdParlamento.TRAMOSSILTRA
                    ts.IDTIPOTRAMO = 1
                    ts.IMPORTE = Math.Round(Base, 2, MidpointRounding.AwayFromZero)
                    p.TRAMOSSILTRA.Add(ts)
                    ts = New bdParlamento.TRAMOSSILTRA
                    ts.IDTIPOTRAMO = 11
                    ts.IMPORTE = Math.Round(Base, 2, MidpointRounding.AwayFromZero)
                    p.TRAMOSSILTRA.Add(ts)
                    ts = New bdParlamento.TRAMOSSILTRA
                    ts.IDTIPOTRAMO = 18
                    ts.IMPORTE = Math.Round(BasePD, 2, MidpointRounding.AwayFromZero)
                    p.TRAMOSSILTRA.Add(ts)

                ' Amounts here are prorated over the period's days rather than taken whole.
                Case "ACTI"
                    p.IDTIPOPERIODOTRAMO = 207
                    Dim ts As New bdParlamento.TRAMOSSILTRA
                    ' At a full 100 value, Base is simply prorated by days. For example, Base
                    ' 3000, DiasMes 30 and 10 days give 1000.00 for both types 1 and 10.
                    If ReduccionDeJornada = 100 Then
                        ts.IDTIPOTRAMO = 1
                        ts.IMPORTE = Math.Round(Base / DiasMes * Diasenfermedad, 2, MidpointRounding.AwayFromZero)
                        p.TRAMOSSILTRA.Add(ts)

                        ts = New bdParlamento.TRAMOSSILTRA
                        ts.IDTIPOTRAMO = 10
                        ts.IMPORTE = Math.Round(Base / DiasMes * Diasenfermedad, 2, MidpointRounding.AwayFromZero)
                        p.TRAMOSSILTRA.Add(ts)
                    Else
                        ts.IDTIPOTRAMO = 1
                        ts.IMPORTE = Math.Round(CDbl((Base - nc.PRORRATAPRODUCTIVIDAD - nc.TOTALSEGURIDADSOCIALPAGOENESPECIE) / DiasMes * Diasenfermedad * ReduccionDeJornada / 100 + nc.PRORRATAPRODUCTIVIDAD / DiasMes * Diasenfermedad + nc.TOTALSEGURIDADSOCIALPAGOENESPECIE / DiasMes * Diasenfermedad), 2, MidpointRounding.AwayFromZero)
                        p.TRAMOSSILTRA.Add(ts)

                        ts = New bdParlamento.TRAMOSSILTRA
                        ts.IDTIPOTRAMO = 10
                        ts.IMPORTE = Math.Round(CDbl((Base - nc.PRORRATAPRODUCTIVIDAD - nc.TOTALSEGURIDADSOCIALPAGOENESPECIE) / DiasMes * Diasenfermedad * ReduccionDeJornada / 100 + nc.PRORRATAPRODUCTIVIDAD / DiasMes * Diasenfermedad + nc.TOTALSEGURIDADSOCIALPAGOENESPECIE / DiasMes * Diasenfermedad), 2, MidpointRounding.AwayFromZero)
                        p.TRAMOSSILTRA.Add(ts)

                        ts = New bdParlamento.TRAMOSSILTRA
                        ts.IDTIPOTRAMO = 33
                        ' Whole-number quantity: the day count, capped at DiasMes, times 7, times
                        ' the percentage. For example, 10 days at 50 gives 35, and 31 days with
                        ' DiasMes 30 at 50 gives 105.
                        ts.IMPORTE = Math.Round(Math.Min(DiasMes, Diasenfermedad) * 7 * (ReduccionDeJornada / 100), 0, MidpointRounding.AwayFromZero)
                        p.TRAMOSSILTRA.Add(ts)
                    End If

                ' Two tranches, types 5 and 11, both carrying Base with no proration.
                Case "MAT"
                    p.IDTIPOPERIODOTRAMO = 211
                    Dim ts As New bdParlamento.TRAMOSSILTRA
                    ts.IDTIPOTRAMO = 5
                    ts.IMPORTE = Math.Round(Base, 2, MidpointRounding.AwayFromZero)
                    p.TRAMOSSILTRA.Add(ts)
                    ts = New bdParlamento.TRAMOSSILTRA
                    ts.IDTIPOTRAMO = 11
                    ts.IMPORTE = Math.Round(Base, 2, MidpointRounding.AwayFromZero)
                    p.TRAMOSSILTRA.Add(ts)

                ' BasePD goes into types 1 and 10, Base into types 6 and 15, plus the same type 33
                ' day quantity used by ACTI.
                Case "RJOM"
                    p.IDTIPOPERIODOTRAMO = 214
                    Dim ts As New bdParlamento.TRAMOSSILTRA
                    ts.IDTIPOTRAMO = 1
                    ts.IMPORTE = Math.Round(BasePD, 2, MidpointRounding.AwayFromZero)
                    p.TRAMOSSILTRA.Add(ts)
                    ts = New bdParlamento.TRAMOSSILTRA
                    ts.IDTIPOTRAMO = 10
                    ts.IMPORTE = Math.Round(BasePD, 2, MidpointRounding.AwayFromZero)
                    p.TRAMOSSILTRA.Add(ts)
                    ts = New bdParlamento.TRAMOSSILTRA
                    ts.IDTIPOTRAMO = 6
                    ts.IMPORTE = Math.Round(Base, 2, MidpointRounding.AwayFromZero)
                    p.TRAMOSSILTRA.Add(ts)
                    ts = New bdParlamento.TRAMOSSILTRA
                    ts.IDTIPOTRAMO = 15
                    ts.IMPORTE = Math.Round(Base, 2, MidpointRounding.AwayFromZero)
                    p.TRAMOSSILTRA.Add(ts)
                    ts = New bdParlamento.TRAMOSSILTRA
                    ts.IDTIPOTRAMO = 33
                    ts.IMPORTE = Math.Round(Math.Min(DiasMes, Diasenfermedad) * 7 * (ReduccionDeJornada / 100), 0, MidpointRounding.AwayFromZero)
                    p.TRAMOSSILTRA.Add(ts)

                ' Single tranche of type 5 carrying Base.
                Case "DPNR"
                    p.IDTIPOPERIODOTRAMO = 219
                    Dim ts As New bdParlamento.TRAMOSSILTRA
                    ts.IDTIPOTRAMO = 5
                    ts.IMPORTE = Math.Round(Base, 2, MidpointRounding.AwayFromZero)
                    p.TRAMOSSILTRA.Add(ts)

                ' Always uses the split proration formula from ACTI's partial branch, whatever the
                ' value of ReduccionDeJornada. At 100 that formula reduces to Base/DiasMes*days.
                Case "RJOR"
                    p.IDTIPOPERIODOTRAMO = 213
                    Dim ts As New bdParlamento.TRAMOSSILTRA
                    ts.IDTIPOTRAMO = 1
                    ts.IMPORTE = Math.Round(CDbl((Base - nc.PRORRATAPRODUCTIVIDAD - nc.TOTALSEGURIDADSOCIALPAGOENESPECIE) / DiasMes * Diasenfermedad * ReduccionDeJornada / 100 + nc.PRORRATAPRODUCTIVIDAD / DiasMes * Diasenfermedad + nc.TOTALSEGURIDADSOCIALPAGOENESPECIE / DiasMes * Diasenfermedad), 2, MidpointRounding.AwayFromZero)
                    p.TRAMOSSILTRA.Add(ts)
                    ts = New bdParlamento.TRAMOSSILTRA
                    ts.IDTIPOTRAMO = 10
                    ts.IMPORTE = Math.Round(CDbl((Base - nc.PRORRATAPRODUCTIVIDAD - nc.TOTALSEGURIDADSOCIALPAGOENESPECIE) / DiasMes * Diasenfermedad * ReduccionDeJornada / 100 + nc.PRORRATAPRODUCTIVIDAD / DiasMes * Diasenfermedad + nc.TOTALSEGURIDADSOCIALPAGOENESPECIE / DiasMes * Diasenfermedad), 2, MidpointRounding.AwayFromZero)
                    p.TRAMOSSILTRA.Add(ts)
                    ts = New bdParlamento.TRAMOSSILTRA
                    ts.IDTIPOTRAMO = 33
                    ts.IMPORTE = Math.Round(Math.Min(DiasMes, Diasenfermedad) * 7 * (ReduccionDeJornada / 100), 0, MidpointRounding.AwayFromZero)
                    p.TRAMOSSILTRA.Add(ts)
            End Select
        Catch ex As Exception
            ' Callers always receive a plain Exception with the same message, and the original
            ' exception is kept as InnerException. A caller catching a more specific type will not
            ' match.
            Throw New Exception(ex.Message, ex)
        End Try


    End Sub

#End Region

End Class
End Namespace
