Imports System.IO
Imports System.Text
Imports bdParlamento
Imports Xunit

Namespace Ficheros

    Public Class CraTests

        ' The CRA file (pay concepts paid) of a payslip of a worker active the whole month; a worker with 60 % of
        ' several employments (PLURIEMPLEO) has the contribution base scaled back to 100 %.
        <Fact>
        Public Sub ElFicheroCraLlevaCabeceraTrabajadorYRetribucionesDelMes()
            ' A random nine-digit suffix keeps codes, NIFs and names unique between runs, since
            ' this test commits its data and never rolls it back.
            Dim n = New Random().Next(100000000, 999999999).ToString
            Using bd = Utilidades.NuevaConexion(Utilidades.ObtieneCBD(), NivelLogs.Normal)
                ' Precondition: the TIPCUEN group exists; First throws otherwise, and the new
                ' enumerations below join this group.
                Dim grupo = bd.GRUPOSENUMERACIONES.First(Function(g) g.GRUPO = "TIPCUEN")
                ' Added only if absent, so reruns don't duplicate it; its 4720.5 is above the 2500
                ' base asserted at the end.
                If Not bd.ENUMERACIONES.Any(Function(e) e.CODIGO = "BASMAXSEGSOC.2024") Then
                    bd.ENUMERACIONES.AddObject(New ENUMERACIONES With {.CODIGO = "BASMAXSEGSOC.2024", .DESCRIPCION = "BASE MAXIMA 2024", .VALORNUMERICO1 = 4720.5D, .IDGRUPOENUMERACION = grupo.IDGRUPOENUMERACION})
                End If
                For Each nombre In {"KILOMETROS", "ESTANCIA Y MANUTENCION"}
                    ' The two general concepts are created once and left in place on later runs.
                    If Not bd.CONCEPTOSGENERALES.Any(Function(k) k.NOMBRE = nombre) Then bd.CONCEPTOSGENERALES.AddObject(New CONCEPTOSGENERALES With {.NOMBRE = nombre, .DESCRIPCION = nombre})
                Next
                Dim sueldo As New CONCEPTOSGENERALES With {.NOMBRE = "SUE" & n, .DESCRIPCION = "SUELDO", .COTIZASEGURIDADSOCIAL = True}
                Dim cotiza As New CONCEPTOSGENERALES With {.NOMBRE = "CSS" & n, .DESCRIPCION = "COTIZACION"}
                Dim cc As New CUENTASCOTIZACIONPATRONAL With {.CODIGO = "30" & n, .LETRAIDENTIFICACIONFICHERO = "P"}
                Dim nomina As New NOMINAS With {.DESCRIPCION = "NOMINA MAYO " & n, .AÑO = 2024, .MES = 5, .FECHAINICIO = New Date(2024, 5, 1), .FECHAFIN = New Date(2024, 5, 31),
                    .ENUMERACIONES1 = New ENUMERACIONES With {.CODIGO = "TIPONOM." & n, .DESCRIPCION = "ORDINARIA", .IDGRUPOENUMERACION = grupo.IDGRUPOENUMERACION}}
                ' A 30-day payslip of 1500 with PLURIEMPLEO 60 and every other day count and
                ' proration at zero, so only the base scaling changes the figures.
                Dim c As New NOMINATRABAJADORCABECERA With {.NOMINAS = nomina, .AÑONOMINA = 2024, .MESNOMINA = 5, .TOTALDEVENGADO = 1500D,
                    .DIASEFECTIVOS = 30D, .PLURIEMPLEO = 60D, .DIASENFERMOS = 0D, .DIASACCIDENTES = 0D, .DIASMATERNIDAD = 0D, .DIASPERMISOSSINRETRIBUIR = 0D,
                    .DIASENFERMEDADAL60 = 0D, .DIASENFERMEDADAL75 = 0D, .PRORRATAPAGAEXTRA = 0D, .PRORRATAPRODUCTIVIDAD = 0D, .TOTALSEGURIDADSOCIALPAGOENESPECIE = 0D,
                    .PERSONAS = New PERSONAS With {.NIF = "C" & n, .NOMBRE = "ANA", .APELLIDOS = "CRA", .NUMEROAFILIACIONMUTUA = "30" & n & "0", .CUENTASCOTIZACIONPATRONAL = cc}}
                c.NOMINATRABAJADORLINEA.Add(New NOMINATRABAJADORLINEA With {.CONCEPTOSGENERALES = sueldo, .DESCRIPCIONCONCEPTO = "SUELDO", .TOTALRETRIBUCIONES = 1500D, .IMPORTE = 1500D, .TOTALDEDUCCIONES = 0D})
                c.NOMINATRABAJADORLINEA.Add(New NOMINATRABAJADORLINEA With {.CONCEPTOSGENERALES = cotiza, .DESCRIPCIONCONCEPTO = "COTIZACION SEGURIDAD SOCIAL", .TOTALRETRIBUCIONES = 0D, .IMPORTE = 1500D, .TOTALDEDUCCIONES = 95.25D})
                ' A single active period covering the whole month, 31 days, on the same employer
                ' account; TIPPERTRAM.ACTI must already exist.
                c.PERIODOSSILTRA.Add(New PERIODOSSILTRA With {.FECHAINICIO = New Date(2024, 5, 1), .FECHAFIN = New Date(2024, 5, 31), .DIAS = 31D, .CUENTASCOTIZACIONPATRONAL = cc, .TIPOPERIODOSTRAMOS = bd.ENUMERACIONES.First(Function(e) e.CODIGO = "TIPPERTRAM.ACTI")})
                bd.NOMINATRABAJADORCABECERA.AddObject(c)
                bd.SaveChanges()
                ' The identity keys exist only after the first SaveChanges, so each concept's
                ' IDCONCEPTOGENERAL can be set to its own key only now, with a second save.
                sueldo.IDCONCEPTOGENERAL = sueldo.IDCONCEPTOSGENERALES : cotiza.IDCONCEPTOGENERAL = cotiza.IDCONCEPTOSGENERALES   ' as the concepts screen saves them
                bd.SaveChanges()

                Dim f = Path.GetTempFileName()
                Dim res As New List(Of GestionParlamento.Calculos.NominaPersonaTramosCra)
                ' Writes the file for this one payslip, with the "P" letter that matches the
                ' account and period 202405; res receives one entry per person.
                GestionParlamento.FicheroCRA.EscribeFicheroCRA(bd, New List(Of NOMINATRABAJADORCABECERA) From {c}, c, cc, "P", "202405", " ", False, f, res)
                Dim l = File.ReadAllLines(f, Encoding.GetEncoding("ISO-8859-1"))
                ' The file is read and deleted before any assert, so a failing assert leaves no
                ' temp file behind.
                File.Delete(f)

                Assert.StartsWith("ETICRA12WS3620007355814R99999", l(0))
                Assert.EndsWith("P240501CRAN 00000000000000  ", l(0))
                ' The account record carries cc.CODIGO, "30" plus the suffix, then the period
                ' 202405, fifteen zeros and 31 spaces.
                Assert.Equal("DDE0111" & "30" & n & "202405" & "000000000000000" & "".PadLeft(31), l(1))
                ' The worker record is keyed by NUMEROAFILIACIONMUTUA, "30" plus the suffix plus
                ' "0".
                Assert.Contains(l, Function(x) x.StartsWith("TRB30" & n & "0"))
                ' The salary line's 1500 shows up as 000150000, that is, cents padded to nine
                ' digits.
                Assert.Contains(l, Function(x) x.StartsWith("CRE0001I000150000 "))
                Dim r = Assert.Single(res)
                Assert.Equal(1500.0, r.SumTraInc)
                ' The base is scaled back from 60 % to 100 %: 1500 × 100 / 60 = 2500, while the
                ' amount earned stays at 1500.
                Assert.Equal(2500.0, r.BaseCot)
                Assert.Contains(r.TramosCra, Function(t) t.TipoTramoCra = "0001" AndAlso t.ImporteTramoCra = 1500.0)
            End Using
        End Sub

    End Class

End Namespace
