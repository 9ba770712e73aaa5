Imports System.IO
Imports bdParlamento
Imports GestionParlamento
Imports Xunit

Namespace PersonalPantallas

    ' ucPersonas, Act 5: the AEAT withholding program's output compared with the persons' IRPF rates.
    Public Class ComparativaIRPFTests

        <Fact>
        Public Sub ComparaElTipoDeLaBDConElDelFicheroDeLaAEAT()
            ' The second NIF keeps the same characters with an X prefix, so it should match no
            ' stored person.
            Dim nif = "T" & Guid.NewGuid().ToString("N").Substring(0, 8).ToUpper, ajeno = "X" & nif.Substring(1)
            Dim fichero = Path.GetTempFileName()
            ' The file holds two withheld persons: ours with rate 12.5, the other with 10.
            File.WriteAllText(fichero, "<AEATRetencionesSalida2024><Retenedor><Nif>S4111001F</Nif>" &
                "<Retenido><Nif>" & nif & "</Nif><ApellidosNombre>IRPF PRUEBA</ApellidosNombre><TipoRetencion>12.5</TipoRetencion></Retenido>" &
                "<Retenido><Nif>" & ajeno & "</Nif><ApellidosNombre>AJENO PRUEBA</ApellidosNombre><TipoRetencion>10</TipoRetencion></Retenido>" &
                "</Retenedor></AEATRetencionesSalida2024>")
            Using bd = PantallasNominas.NominasTests.Conexion(), tx = bd.Connection.BeginTransaction()
                ' The rate stored in the database is 15.
                Dim p As New PERSONAS With {.NOMBRE = "PRUEBA", .APELLIDOS = "IRPF", .NIF = nif,
                    .SITUACIONACTUALIRPF = New SITUACIONACTUALIRPF With {.TIPODERETENCIONCALCULADO = 15D}}
                bd.PERSONAS.AddObject(p)
                bd.SaveChanges()

                Dim l = ComparativaIRPF.ComparaSalidaAEAT(bd, fichero)

                ' Results follow the order of the persons in the file.
                Assert.Equal({nif, ajeno}, l.Select(Function(x) x.CIF))
                ' The name is built as APELLIDOS, NOMBRE from the stored person.
                Assert.Equal("IRPF, PRUEBA", l(0).Nombre)
                ' Difference = database − file = 15 − 12.5 = 2.5.
                Assert.Equal({15.0, 12.5, 2.5}, {l(0).SituacionActualIRPF_BD, l(0).SituacionActualIRPFFichero, l(0).Diferencia})
                Assert.Equal(" * NO ENCONTRADO EN BD: AJENO PRUEBA", l(1).Nombre)
                ' A person missing from the database counts as 0, so 0 − 10 = −10.
                Assert.Equal({0.0, 10.0, -10.0}, {l(1).SituacionActualIRPF_BD, l(1).SituacionActualIRPFFichero, l(1).Diferencia})
                tx.Rollback()
            End Using
            ' The temporary file is deleted once the context is disposed.
            File.Delete(fichero)
        End Sub

    End Class

End Namespace
