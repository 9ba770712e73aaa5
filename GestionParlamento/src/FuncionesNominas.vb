Namespace EnumeracionesApp
    ''' <summary>Payslip queries shared by the payroll screens (ucAcumulaNomina, ucGenerarPdfNominillas, ucGenerarFicheroGestionEconomica).</summary>
    Friend Class FuncionesNominas
        ''' <summary>
        ''' Payslips of a payroll for a kind of staff, as ucGenerarFicheroSEPA filters them: ALTOS_CARGOS = TIPPER.ALTOCARGO,
        ''' DIPUTADOS_EN_ASIGNACION = TIPPER.DIPASIG, PERSONAL = every other type, TODOS = all; only the liquidation payslips
        ''' (ESLIQUIDACIONDIPUTADO) when EsLiquidacion, else only the others. Ordered by surname and name.
        ''' </summary>
        Friend Shared Function ObtieneNominaTrabajadorCabecera(bd As bdParlamento.parlamentoEntities, idNomina As Integer, Tipo As EnumPersonasExportacion, EsLiquidacion As Boolean) As List(Of bdParlamento.NOMINATRABAJADORCABECERA)
            Dim l = bd.NOMINATRABAJADORCABECERA.Where(Function(x) x.IDNOMINA = idNomina And x.ESLIQUIDACIONDIPUTADO = EsLiquidacion).ToList
            Dim codigo = Function(x As bdParlamento.NOMINATRABAJADORCABECERA) If(x.TIPOPERSONA Is Nothing, "", x.TIPOPERSONA.CODIGO)
            Select Case Tipo
                Case EnumPersonasExportacion.ALTOS_CARGOS
                    l = l.Where(Function(x) codigo(x) = "TIPPER.ALTOCARGO").ToList
                Case EnumPersonasExportacion.DIPUTADOS_EN_ASIGNACION
                    l = l.Where(Function(x) codigo(x) = "TIPPER.DIPASIG").ToList
                Case EnumPersonasExportacion.PERSONAL
                    l = l.Where(Function(x) codigo(x) <> "TIPPER.ALTOCARGO" And codigo(x) <> "TIPPER.DIPASIG").ToList
            End Select
            Return l.OrderBy(Function(x) x.PERSONAS.APELLIDOS & x.PERSONAS.NOMBRE).ToList
        End Function
    End Class
End Namespace
