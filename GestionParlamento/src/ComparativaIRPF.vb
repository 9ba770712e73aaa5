Imports bdParlamento

''' <summary>
''' The comparison of the persons' IRPF rates with the AEAT withholding program's output (ucPersonas, Act 5),
''' moved unchanged out of the screen so that it runs without WPF; the screen keeps its dialog, listing and message box.
''' </summary>
Public Module ComparativaIRPF

    ''' <summary>One row per withheld person of the AEAT output file Fichero (AEATRetencionesSalida2024): the rate stored
    ''' in the database, the file's rate and their difference.</summary>
    Public Function ComparaSalidaAEAT(bd As parlamentoEntities, Fichero As String) As List(Of ComparativaSalidaAEAT)
        Dim salidaAEAT As AEATRetencionesSalida2024 = norbeno.Utilidades.DeserializaFichero(Fichero, GetType(AEATRetencionesSalida2024))
        Dim listaSalida As New List(Of ComparativaSalidaAEAT)
        For Each Retenedor In salidaAEAT.Retenedor
            For Each Retenido In Retenedor.Retenido
                Try
                    ' First throws when the NIF is not in PERSONAS. A missing
                    ' SITUACIONACTUALIRPF also throws here. Both cases fall to
                    ' the Catch and are listed as not found, with 0 as the
                    ' stored rate.
                    Dim persona = bd.PERSONAS.First(Function(x) x.NIF = Retenido.Nif)
                    Dim salida = New ComparativaSalidaAEAT
                    salida.CIF = Retenido.Nif
                    salida.Nombre = persona.APELLIDOSNOMBRE
                    salida.SituacionActualIRPF_BD = persona.SITUACIONACTUALIRPF.TIPODERETENCIONCALCULADO
                    salida.SituacionActualIRPFFichero = Retenido.TipoRetencion
                    ' The stored rate minus the file rate, so a positive value
                    ' means the database withholds more. For example, 15 - 12
                    ' = 3.
                    salida.Diferencia = salida.SituacionActualIRPF_BD - salida.SituacionActualIRPFFichero
                    listaSalida.Add(salida)
                Catch ex As Exception
                    Dim salida = New ComparativaSalidaAEAT
                    salida.CIF = Retenido.Nif
                    salida.Nombre = " * NO ENCONTRADO EN BD: " & Retenido.ApellidosNombre
                    salida.SituacionActualIRPF_BD = 0
                    salida.SituacionActualIRPFFichero = Retenido.TipoRetencion
                    salida.Diferencia = salida.SituacionActualIRPF_BD - salida.SituacionActualIRPFFichero
                    listaSalida.Add(salida)
                End Try
            Next
        Next
        Return listaSalida
    End Function

End Module
