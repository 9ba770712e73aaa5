Imports bdParlamento
Imports GestionParlamento
Imports Xunit

Namespace Mantenimiento

    ' Each test works inside a transaction that is rolled back: the shared rows it changes (NOM.PIBE) stay as they were.
    Public Class MantenimientoTests

        ''' <summary>
        ''' The connection is opened here so that each test can begin a transaction on it before its
        ''' first save; the saves then run inside it, and Rollback undoes them.
        ''' </summary>
        Private Shared Function Conexion() As parlamentoEntities
            Dim bd = Utilidades.NuevaConexion(Utilidades.ObtieneCBD(), NivelLogs.Normal)
            bd.Connection.Open()
            Return bd
        End Function

        Private Shared Function Grupo(bd As parlamentoEntities, Codigo As String) As GRUPOSENUMERACIONES
            ' Include loads the group's enumerations together with the group. First throws if no
            ' group has that code.
            Return bd.GRUPOSENUMERACIONES.Include("ENUMERACIONES").First(Function(g) g.GRUPO = Codigo)
        End Function

        <Fact>
        Public Sub UnNuevoTipoPIBEDesdeUnaFechaRecalculaLasAmortizacionesDesdeEseMes()
            Using bd = Conexion(), tx = bd.Connection.BeginTransaction()
                Dim pibe = Grupo(bd, "NOM").ENUMERACIONES.First(Function(x) x.CODIGO = "NOM.PIBE")
                ' VALORNUMERICO1 holds the rate, and VALORNUMERICO2 holds the start date as
                ' yyyyMMdd, here March 2099.
                pibe.VALORNUMERICO1 = 3D : pibe.VALORNUMERICO2 = 20990301D
                ' The two rows sit either side of the start month: February must keep its values,
                ' and March must be recalculated.
                Dim antes As New AMORTIZACIONESPRESTAMOS With {.AÑO = 2099, .MES = 2, .SALDORESTANTE = 10000D, .CANTIDADAMORTIZADA = 500D}
                Dim desde As New AMORTIZACIONESPRESTAMOS With {.AÑO = 2099, .MES = 3, .SALDORESTANTE = 10000D, .CANTIDADAMORTIZADA = 500D}
                bd.AMORTIZACIONESPRESTAMOS.AddObject(antes) : bd.AMORTIZACIONESPRESTAMOS.AddObject(desde)
                bd.SaveChanges()

                Dim gr = Grupo(bd, "NOM")
                ' The unchanged group reports no pending change.
                Assert.False(ReglasGrupoEnumeraciones.CambiosAntesDeGuardar(bd, gr))   ' nothing changed yet
                gr.ENUMERACIONES.First(Function(x) x.CODIGO = "NOM.PIBE").VALORNUMERICO1 = 4D
                bd.DetectChanges()   ' as zendaVex's save does before AntesGuardar
                ' After a rate change the check returns True. The save and then
                ' RecalculaAmortizaciones follow in that order, so the recalculation reads the
                ' saved rate of 4.
                Assert.True(ReglasGrupoEnumeraciones.CambiosAntesDeGuardar(bd, gr))
                bd.SaveChanges()
                ReglasGrupoEnumeraciones.RecalculaAmortizaciones(bd, gr)

                ' (10000 + 500) * 4 / 100 / 12 = 35.00 from March 2099 on; February keeps its values
                Assert.Equal(35D, bd.AMORTIZACIONESPRESTAMOS.First(Function(a) a.IDAMORTIZACIONESPRESTAMOS = desde.IDAMORTIZACIONESPRESTAMOS).IMPORTEPAGOESPECIE)
                ' The new rate is also written to the row itself, as checked on the tracked
                ' object.
                Assert.Equal(4D, desde.INTERESBANCOESPAÑA)
                ' The February row is before the start month, so its payment stays Nothing.
                Assert.Null(antes.IMPORTEPAGOESPECIE)
                ' The rollback undoes both the NOM.PIBE change and the two rows.
                tx.Rollback()
            End Using
        End Sub

        <Fact>
        Public Sub UnaNuevaCuotaSindicalPasaALasPersonasDeEseSindicatoEnCualquieraDeSusDosPuestos()
            Using bd = Conexion(), tx = bd.Connection.BeginTransaction()
                Dim sind = Grupo(bd, "SIND")
                Dim nuevo As New ENUMERACIONES With {.CODIGO = "SIND.PRUEBA", .DESCRIPCION = "SINDICATO DE PRUEBA", .VALORNUMERICO1 = 10D}
                Dim otro As New ENUMERACIONES With {.CODIGO = "SIND.OTRO", .DESCRIPCION = "OTRO SINDICATO", .VALORNUMERICO1 = 7D}
                sind.ENUMERACIONES.Add(nuevo) : sind.ENUMERACIONES.Add(otro)
                bd.SaveChanges()
                Dim p1 As New PERSONAS With {.NOMBRE = "UNO", .IDSINDICATO1 = nuevo.IDENUMERACION, .CUOTASINDICAL1 = 10D}
                ' Person p2 has the other union in slot 1 and the new one in slot 2, so each slot
                ' is checked against its own union id.
                Dim p2 As New PERSONAS With {.NOMBRE = "DOS", .IDSINDICATO1 = otro.IDENUMERACION, .CUOTASINDICAL1 = 7D, .IDSINDICATO2 = nuevo.IDENUMERACION, .CUOTASINDICAL2 = 10D}
                bd.PERSONAS.AddObject(p1) : bd.PERSONAS.AddObject(p2)
                bd.SaveChanges()

                nuevo.VALORNUMERICO1 = 12.5D
                bd.DetectChanges()
                ' A fee change returns False, unlike the PIBE rate change, yet the new fee still
                ' reaches both people once SaveChanges has run.
                Assert.False(ReglasGrupoEnumeraciones.CambiosAntesDeGuardar(bd, sind))
                bd.SaveChanges()

                Assert.Equal(12.5D, p1.CUOTASINDICAL1)
                Assert.Equal(12.5D, p2.CUOTASINDICAL2)
                Assert.Equal(7D, p2.CUOTASINDICAL1)   ' the other union's slot is left alone
                Dim id2 = p2.IDPERSONA
                ' The projection reads the value from the database inside the transaction,
                ' confirming it was saved and not only set on the tracked object.
                Assert.Equal(12.5D, CDec(bd.PERSONAS.Where(Function(p) p.IDPERSONA = id2).Select(Function(p) p.CUOTASINDICAL2).First))
                tx.Rollback()
            End Using
        End Sub

        <Fact>
        Public Sub CopiarUnGrupoDaOtroGrupoFechadoConSusCodigosYNoRepiteDescripcion()
            Using bd = Conexion(), tx = bd.Connection.BeginTransaction()
                Dim origen As New GRUPOSENUMERACIONES With {.GRUPO = "PRUCOPIA", .DESCRIPCION = "GRUPO A COPIAR"}
                origen.ENUMERACIONES.Add(New ENUMERACIONES With {.CODIGO = "PRUCOPIA.01", .DESCRIPCION = "UNO", .VALORNUMERICO1 = 1.5D, .ORDEN = 2})
                bd.GRUPOSENUMERACIONES.AddObject(origen)
                bd.SaveChanges()

                ' The copy is named after the source code plus today's date as yyyyMMdd, and each
                ' code keeps its suffix after the new name, so PRUCOPIA.01 becomes that name
                ' followed by .01.
                ReglasGrupoEnumeraciones.CopiaGrupo(bd, origen, "COPIA DEL GRUPO")
                Dim nombre = "PRUCOPIA" & Now.ToString("yyyyMMdd")
                Dim copia = Grupo(bd, nombre)
                Assert.Equal("COPIA DEL GRUPO", copia.DESCRIPCION)
                Dim e = copia.ENUMERACIONES.Single
                Assert.Equal(nombre & ".01", e.CODIGO)
                Assert.Equal(1.5D, CDec(e.VALORNUMERICO1))
                ' The source group keeps its single enumeration, so copying adds new rows and
                ' moves none.
                Assert.Equal(1, origen.ENUMERACIONES.Count)
                ' a description that exists (in any group) is refused
                Assert.Throws(Of Exception)(Sub() ReglasGrupoEnumeraciones.CopiaGrupo(bd, origen, "GRUPO A COPIAR"))
                tx.Rollback()
            End Using
        End Sub

        <Fact>
        Public Sub CopiarUnConceptoGeneralGuardaOtraFilaConElNuevoNombreYDejaLaOriginal()
            Using bd = Conexion(), tx = bd.Connection.BeginTransaction()
                Dim c As New CONCEPTOSGENERALES With {.CODIGOCONCEPTO = "PRU", .DESCRIPCION = "CONCEPTO A COPIAR", .RETRIBUCIONES = True, .ORDEN = 7}
                bd.CONCEPTOSGENERALES.AddObject(c)
                bd.SaveChanges()
                Dim idOriginal = c.IDCONCEPTOSGENERALES
                ' The full list is passed so that CopiaConcepto can reject a description that
                ' already exists, as the next line shows.
                Dim lista = bd.CONCEPTOSGENERALES.ToList

                Assert.Throws(Of Exception)(Sub() ReglasConceptosGenerales.CopiaConcepto(bd, lista, c, "CONCEPTO A COPIAR"))
                ReglasConceptosGenerales.CopiaConcepto(bd, lista, c, "COPIA DEL CONCEPTO")

                ' The passed entity ends up as the new row with a new id, while the original row
                ' stays in the table under its old description.
                Assert.NotEqual(idOriginal, c.IDCONCEPTOSGENERALES)
                Dim filas = bd.CONCEPTOSGENERALES.Where(Function(x) x.CODIGOCONCEPTO = "PRU").Select(Function(x) New With {x.DESCRIPCION, x.RETRIBUCIONES, x.ORDEN}).ToList
                Assert.Equal({"CONCEPTO A COPIAR", "COPIA DEL CONCEPTO"}, filas.Select(Function(x) x.DESCRIPCION).OrderBy(Function(x) x))
                ' The copy keeps RETRIBUCIONES and ORDEN from the source, so both rows match here.
                Assert.True(filas.All(Function(x) x.RETRIBUCIONES And x.ORDEN = 7))
                tx.Rollback()
            End Using
        End Sub

        <Fact>
        Public Sub LaAutorizacionDelUsuarioSustituyeALaDeSuGrupoYExportarSigueAImprimir()
            Using bd = Conexion(), tx = bd.Connection.BeginTransaction()
                Dim u As New USUARIOS With {.USUARIO = "conautorizacion", .NOMBRE = "PRUEBA", .IDGRUPO = 1}
                Dim jefe As New USUARIOS With {.USUARIO = "RAMIRO", .NOMBRE = "OTRO", .IDGRUPO = 1}
                bd.USUARIOS.AddObject(u) : bd.USUARIOS.AddObject(jefe)
                bd.SaveChanges()
                Dim idNomina = bd.PERMISOS.First(Function(x) x.CODIGOPERMISO = "AP.NOMINA").IDPERMISO
                bd.AUTORIZACIONESUSUARIOS.AddObject(New AUTORIZACIONESUSUARIOS With {.IDUSUARIO = u.IDUSUARIO, .IDPERMISO = idNomina,
                    .PERMITIRCONSULTAS = True, .PERMITIRIMPRESIONES = False})
                bd.SaveChanges()

                ' group 1 grants everything on AP.NOMINA; the user's own row (consult only) wins
                Dim p = Comun.ObtienePermisos(bd, "AP.NOMINA", u.IDUSUARIO)
                Assert.True(p.Consultar)
                ' Exportar is False as well because it follows Impresion, even though the group
                ' would grant it.
                Assert.False(p.Modificar Or p.Nuevos Or p.Eliminar Or p.Impresion Or p.Exportar)
                ' other codes still come from the group
                Assert.True(Comun.ObtienePermisos(bd, "AP.PERSONAL", u.IDUSUARIO).Modificar)
                ' the administrator account, in any casing, has every right without rows of its own
                Assert.True(Comun.ObtienePermisos(bd, "AP.NOMINA", jefe.IDUSUARIO).Exportar)
                tx.Rollback()
            End Using
        End Sub

        <Fact>
        Public Sub LaCuentaDeUnPartidoDaSusDigitosDeControlYSuIBAN()
            ' what ucPartidoPolitico's validation calls: a 20-digit account 2100 0418 45 0200051332 -> its IBAN
            Assert.Equal("45", norbeno.Bancos.Genericas.CalcularDigitoControlBancario(2100, 418, 200051332))
            ' Changing the account's last digit changes the result, so the control digits depend
            ' on the account number.
            Assert.NotEqual("45", norbeno.Bancos.Genericas.CalcularDigitoControlBancario(2100, 418, 200051333))
            ' The IBAN is ES, two check digits and the 20-digit account (entity, office, control
            ' digits, number), with the check digits from the mod-97 rule.
            Assert.Equal("ES9121000418450200051332", norbeno.Bancos.Genericas.CalcularIBAN("ES", "2100", "0418", "45", "0200051332"))
        End Sub

    End Class

End Namespace
