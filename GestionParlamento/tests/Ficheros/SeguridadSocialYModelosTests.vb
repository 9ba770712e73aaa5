Imports System.IO
Imports System.Xml.Linq
Imports bdParlamento
Imports GestionParlamento.Tests.PantallasNominas
Imports Xunit

Namespace Ficheros

    ''' <summary>The SILTRA files' settlement type and the Model 111 template.</summary>
    Public Class SeguridadSocialYModelosTests

        ''' <summary>
        ''' Writes an object through norbeno.Utilidades.serializar to a temporary file and loads it
        ''' back, so the tests can query the XML the SILTRA objects produce; the file is deleted
        ''' before returning.
        ''' </summary>
        Private Shared Function Xml(o As Object) As XDocument
            Dim f = Path.GetTempFileName()
            norbeno.Utilidades.serializar(o, f, False)
            Dim x = XDocument.Load(f)
            File.Delete(f)
            Return x
        End Function

        ''' <summary>
        ''' Values of every element with that local name, in document order, whatever its namespace.
        ''' </summary>
        Private Shared Function Elementos(x As XDocument, nombre As String) As List(Of String)
            Return x.Descendants().Where(Function(e) e.Name.LocalName = nombre).Select(Function(e) e.Value).ToList
        End Function

        ' With the screen's default type, the seeded TIPLIQ.L00, the bases file and the draft request carry Tipo
        ' L00, and the bases file has no control period (only other types carry one). The seeded band 500, asked of the user
        ' and given the seeded XML type "I" as ucTramo's combo writes it (its value member into its bound column), is sent.
        <Fact>
        Public Sub LasBasesYElBorradorLlevanElTipoL00DeLaSemilla()
            Using bd = NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                ' First throws unless TIPLIQ.L00 is seeded; its id is both the period's settlement
                ' type and the type passed to ConstruyeBases.
                Dim l00 = bd.ENUMERACIONES.First(Function(x) x.CODIGO = "TIPLIQ.L00")
                Dim cuenta As New CUENTASCOTIZACIONPATRONAL With {.CODIGO = "30123456789", .AUTORIZADO = "AUT23", .REGIMEN = "0111", .LETRAIDENTIFICACIONFICHERO = "P"}
                Dim tipo = bd.TIPOSTRAMOS.First(Function(x) x.CODIGO = "500")
                ' Marked as asked of the user, the band 500 is expected to reach the bases file.
                tipo.SOLICITADOALUSUARIO = True
                ' The combo is read from ucTramo.xaml in the source folder, four levels above the
                ' test's base directory, by its Name.
                Dim combo = XDocument.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "src", "ucTramo.xaml")).Descendants().First(Function(e) CStr(e.Attribute("Name")) = "cbTipoFicheroXML")
                Dim i = bd.ENUMERACIONES.First(Function(x) x.GRUPOSENUMERACIONES.GRUPO = "TIPTRAXML" AndAlso x.DESCRIPCION = "I")
                ' EditValue must read exactly {Binding Property}: Substring(9) drops "{Binding "
                ' and TrimEnd drops the brace, giving the TIPOSTRAMOS property, which is set to
                ' the ValueMember property of the "I" entry, as the combo would.
                GetType(TIPOSTRAMOS).GetProperty(CStr(combo.Attribute("EditValue")).Substring(9).TrimEnd("}"c)).SetValue(tipo, GetType(ENUMERACIONES).GetProperty(CStr(combo.Attribute("ValueMember"))).GetValue(i))
                Dim nomina = NominasTests.Nomina(bd, "TIPONOM.S", 3)
                Dim c As New NOMINATRABAJADORCABECERA With {.NOMINAS = nomina, .AÑONOMINA = 2099, .MESNOMINA = 3,
                                                          .PERSONAS = New PERSONAS With {.NOMBRE = "ANA", .NUMEROAFILIACIONMUTUA = "301234567890"}}
                ' The period uses the same L00 type and the new account; everything is undone by
                ' the rollback at the end.
                Dim p As New PERIODOSSILTRA With {.FECHAINICIO = #3/1/2099#, .FECHAFIN = #3/31/2099#, .CUENTASCOTIZACIONPATRONAL = cuenta, .IDTIPOLIQUIDACION = l00.IDENUMERACION}
                ' A base of 1500.25 is expected in the file as 150025, two implied decimals and no
                ' separator.
                p.TRAMOSSILTRA.Add(New TRAMOSSILTRA With {.TIPOSTRAMOS = tipo, .IMPORTE = 1500.25D, .IMPORTEGLOBAL = 1500.25D})
                c.PERIODOSSILTRA.Add(p)
                bd.NOMINATRABAJADORCABECERA.AddObject(c)
                bd.SaveChanges()
                Dim lista As New List(Of NOMINATRABAJADORCABECERA) From {c}

                ' Built for the L00 type; the returned object is checked through its serialised
                ' XML.
                Dim bases = Xml(GestionParlamento.FicheroBasesSiltra.ConstruyeBases(bd, lista, nomina, cuenta, "BP010203", False, l00.IDENUMERACION, #1/15/2099#, Nothing))
                Assert.Equal({"L00"}, Elementos(bases, "Tipo"))
                Assert.Empty(Elementos(bases, "FechaControl"))
                Assert.Equal({"301234567890"}, Elementos(bases, "Naf"))
                Assert.Equal({"500", "150025", "I"}, {Elementos(bases, "Codigo").Single, Elementos(bases, "Valor").Single, Elementos(bases, "TipoDato").Single})

                ' The draft request takes the same payslips and account and is expected to carry
                ' L00 as well.
                Dim borrador = Xml(GestionParlamento.SolicitudesSiltra.ConstruyeSolicitudBorrador(bd, lista, nomina, cuenta, "P", "990315"))
                Assert.Equal({"L00"}, Elementos(borrador, "Tipo"))
                tx.Rollback()
            End Using
        End Sub

        ' The screen's template combo (group GRUPLA.MOD111) offers the seeded template MOD111, whose document merges the
        ' month's accruals as CombinacionCorrespondencia.ObtieneCCCModelo111 sums them.
        <Fact>
        Public Sub ElModelo111SeOfreceYSeFusionaConLosDevengosDelMes()
            Using bd = NominasTests.Conexion()
                Dim plantilla = bd.PLANTILLAS.First(Function(x) x.CODIGO = "MOD111")
                ' ObtienePlantillas with the GRUPLA.MOD111 group is expected to offer the seeded
                ' MOD111 among its entries.
                Assert.Contains(plantilla.IDPLANTILLA, GestionParlamento.Comun.ObtienePlantillas(bd, {"GRUPLA.MOD111"}, False).Select(Function(x) x.idPlantilla))
                Dim clave = Function(c As String) bd.ENUMERACIONES.First(Function(x) x.CODIGO = c).IDENUMERACION
                Dim a = clave("CLAVDEV.A"), f = clave("CLAVDEV.F")
                ' Two key-A accruals (1000/150 and 500/75) and one key-F accrual (300/45), for
                ' three distinct recipients.
                Dim devengos As New List(Of DEVENGOS) From {
                    New DEVENGOS With {.IDPERCEPTOR = 1, .IDCLAVE = a, .PERCEPCIONESINTEGRAS = 1000D, .RETENCIONES = 150D, .VALORACION = 0, .INGRESOSACUENTAEFECTUADOS = 0},
                    New DEVENGOS With {.IDPERCEPTOR = 2, .IDCLAVE = a, .PERCEPCIONESINTEGRAS = 500D, .RETENCIONES = 75D, .VALORACION = 0, .INGRESOSACUENTAEFECTUADOS = 0},
                    New DEVENGOS With {.IDPERCEPTOR = 3, .IDCLAVE = f, .PERCEPCIONESINTEGRAS = 300D, .RETENCIONES = 45D, .VALORACION = 0, .INGRESOSACUENTAEFECTUADOS = 0}}
                ' The sums come back in one row for the year and month passed, read through
                ' datos.Single below.
                Dim datos = GestionParlamento.CombinacionCorrespondencia.Utilidades.ObtieneCCCModelo111(bd, devengos, 2099, 6)

                ' The template's stored file is merged with the rows into a PDF whose text is
                ' searched.
                Dim t = InformesCombinacion.CombinacionTests.Texto(GestionParlamento.CombinacionCorrespondencia.Utilidades.FusionaPlantillaENPDF(plantilla.FICHEROS.FICHERO, datos))
                Dim d = datos.Single
                Assert.Contains("Periodo: " & d.Mes, t)
                Assert.Contains("Clave A: perceptores 2, importe " & d.BaseClaveA & ", retenciones " & d.CuotaClaveA, t)
                Assert.Contains("(claves A y F): perceptores 3, importe " & d.BaseClaveAF & ", retenciones " & d.CuotaClaveAF, t)
                ' The total is every withholding: 150 + 75 + 45 = 270, formatted N2 in the current
                ' culture.
                Assert.Contains("Total a ingresar: " & (270D).ToString("N2"), t)
            End Using
        End Sub

    End Class

End Namespace
