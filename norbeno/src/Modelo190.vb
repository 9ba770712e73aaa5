Imports System.IO
Imports System.Text

' AEAT model 190 (annual summary of withholdings on work income): the records ucGeneracion190 fills and
' the fixed-width file (500-character records, ISO-8859-1, CRLF) written from them.
' Amounts come split by the caller into whole part (...Ent / ...ParEnt) and cents (...Dec / ...ParDec).
' Record positions are those of the AEAT design as recalled here (inferred; see GeneraFichero).
Namespace Modelo190

    Public Class DatosModelo190
        Public Property Declarante As RegistroDeclarante
        Public Property Perceptores As List(Of RegistroPerceptor)
    End Class

    Public Class RegistroDeclarante
        Public Property TipoRegistro As String
        Public Property ModeloDeclaracion As String
        Public Property Ejercicio As Integer
        Public Property NifDeclarante As String
        Public Property ApeNombreRsoDeclarante As String
        Public Property TipodeSoporte As String
        Public Property PerConQuienRelacionarseTlf As String
        Public Property PerConQuienRelacionarseNom As String
        Public Property NumIdenDecla As String
        Public Property NumTotaldePercepciones As String
        Public Property ImpTotPercepcionesParEnt As Double
        Public Property ImpTotPercepcionesParDec As Double
        Public Property ImpTotRetencionesParEnt As Double
        Public Property ImpTotRetencionesParDec As Double
        Public Property CorreoElectronicoPerConQuienRelacionarse As String
    End Class

    Public Class RegistroPerceptor
        Public Property TipoRegistro As String
        Public Property ModeloDeclaracion As String
        Public Property Ejercicio As Integer
        Public Property NifDeclarante As String
        Public Property NifPerceptor As String
        Public Property ApeNombreRsoPerceptor As String
        Public Property CodigoProvincial As String
        Public Property ClavePercepcion As String
        Public Property SubClave As String
        Public Property CeutaOMelilla As String
        Public Property AñoNacimiento As Integer
        Public Property SituacionFamilia As String
        Public Property NifConyuge As String
        Public Property Discapacidad As String
        Public Property ContratoRelacion As String
        Public Property HijosyOtrosDecendientes As String
        Public Property HijosyOtrosDecendientesConDiscapacidad As String
        Public Property Ascendientes As String
        Public Property AscendientesConDiscapacidad As String
        Public Property Com3PrimerosHijos As String
        Public Property ComuPresVivHab As String
        Public Property TotalPercepcionesIntegras As Double
        Public Property TotalRetencionesIntegras As Double
        Public Property GastosDeducibles As Double
        Public Property GastosDeduciblesEnt As Double
        Public Property GastosDeduciblesDec As Double
        Public Property PensionCompensatoria As Double
        Public Property PensionCompensatoriaEnt As Double
        Public Property PensionCompensatoriaDec As Double
        Public Property AnualidadporAlimentos As Double
        Public Property AnualidadporAlimentosEnt As Double
        Public Property AnualidadporAlimentosDec As Double
        ' Cash (Dine) / in kind (Esp), not from incapacity (NoIncaLab) / from incapacity (IncaLab):
        ' the income (Perint) and the withholding or payment on account (RetPra).
        Public Property PerDineNoIncaLabPerint As Double
        Public Property PerDineNoIncaLabPerintParEnt As Double
        Public Property PerDineNoIncaLabPerintParDec As Double
        Public Property PerDineNoIncaLabRetPra As Double
        Public Property PerDineNoIncaLabRetPraParEnt As Double
        Public Property PerDineNoIncaLabRetPraParDec As Double
        Public Property PerEspNoIncaLabPerint As Double
        Public Property PerEspNoIncaLabPerintParEnt As Double
        Public Property PerEspNoIncaLabPerintParDec As Double
        Public Property PerEspNoIncaLabRetPra As Double
        Public Property PerEspNoIncaLabRetPraParEnt As Double
        Public Property PerEspNoIncaLabRetPraParDec As Double
        Public Property PerDineIncaLabPerint As Double
        Public Property PerDineIncaLabPerintParEnt As Double
        Public Property PerDineIncaLabPerintParDec As Double
        Public Property PerDineIncaLabRetPra As Double
        Public Property PerDineIncaLabRetPraParEnt As Double
        Public Property PerDineIncaLabRetPraParDec As Double
        Public Property PerEspIncaLabPerint As Double
        Public Property PerEspIncaLabPerintParEnt As Double
        Public Property PerEspIncaLabPerintParDec As Double
        Public Property PerEspIncaLabRetPra As Double
        Public Property PerEspIncaLabRetPraParEnt As Double
        Public Property PerEspIncaLabRetPraParDec As Double
    End Class

    Public Class Utilidades

        Public Const LongitudRegistro As Integer = 500

        ''' <summary>
        ''' Writes the declarant record (type 1) and one type-2 record per recipient, each 500 characters.
        ''' Positions (1-based): type 1 — 1 type, 2-4 model, 5-8 year, 9-17 NIF, 18-57 name, 58 medium,
        ''' 59-67 phone, 68-107 contact, 108-120 declaration id, 121-135 blank/zeros (no earlier declaration),
        ''' 136-144 number of records, 145 sign, 146-160 total income (13+2), 161-175 total withholdings
        ''' (13+2), 176-225 e-mail. Type 2 — 1-8 as type 1, 9-17 declarant NIF, 18-26 recipient NIF,
        ''' 27-35 representative (blank), 36-75 name, 76-77 province, 78 key, 79-80 subkey, 81 sign,
        ''' 82-94 cash income (11+2), 95-107 withholdings (11+2), 108 sign, 109-121 income in kind,
        ''' 122-134 payments on account, 135-147 passed on (zeros), 148-151 accrual year (zeros),
        ''' 152 Ceuta/Melilla, 153-156 birth year, 157 family situation, 158-166 spouse NIF,
        ''' 167 disability, 168 contract, 169 blank, 170 mobility (0), 171-183 reductions (zeros),
        ''' 184-196 deductible expenses, 197-209 compensatory pension, 210-222 child support,
        ''' 223-228 descendants, 229-234 descendants with disability, 235-238 ascendants,
        ''' 239-244 ascendants with disability, 245-247 first three children, 248 loan for home,
        ''' 255 sign, 256-268 incapacity cash income, 269-281 its withholdings, 282 sign,
        ''' 283-295 incapacity income in kind, 296-308 its payments on account. The rest blank.
        ''' </summary>
        Public Shared Sub GeneraFichero(Datos As DatosModelo190, Ruta As String)
            Using w As New StreamWriter(Ruta, False, Encoding.GetEncoding("ISO-8859-1"))
                w.NewLine = vbCrLf
                w.WriteLine(RegistroTipo1(Datos.Declarante))
                If Datos.Perceptores IsNot Nothing Then
                    For Each p In Datos.Perceptores
                        w.WriteLine(RegistroTipo2(p))
                    Next
                End If
            End Using
        End Sub

        Public Shared Function RegistroTipo1(d As RegistroDeclarante) As String
            Dim sb As New StringBuilder
            sb.Append(Alf(d.TipoRegistro, 1)).Append(Alf(d.ModeloDeclaracion, 3)).Append(Num(d.Ejercicio, 4))
            sb.Append(Alf(d.NifDeclarante, 9)).Append(Alf(d.ApeNombreRsoDeclarante, 40)).Append(Alf(d.TipodeSoporte, 1))
            sb.Append(Num(Val(d.PerConQuienRelacionarseTlf), 9)).Append(Alf(d.PerConQuienRelacionarseNom, 40))
            sb.Append(Num(Val(d.NumIdenDecla), 13)).Append(Alf("", 2)).Append(Num(0, 13))
            sb.Append(Num(Val(d.NumTotaldePercepciones), 9)).Append(" ")
            sb.Append(Num(d.ImpTotPercepcionesParEnt, 13)).Append(Num(d.ImpTotPercepcionesParDec, 2))
            sb.Append(Num(d.ImpTotRetencionesParEnt, 13)).Append(Num(d.ImpTotRetencionesParDec, 2))
            sb.Append(Alf(d.CorreoElectronicoPerConQuienRelacionarse, 50, False))
            Return sb.ToString.PadRight(LongitudRegistro)
        End Function

        Public Shared Function RegistroTipo2(p As RegistroPerceptor) As String
            Dim sb As New StringBuilder
            sb.Append(Alf(p.TipoRegistro, 1)).Append(Alf(p.ModeloDeclaracion, 3)).Append(Num(p.Ejercicio, 4))
            sb.Append(Alf(p.NifDeclarante, 9)).Append(Alf(p.NifPerceptor, 9)).Append(Alf("", 9))
            sb.Append(Alf(p.ApeNombreRsoPerceptor, 40)).Append(Alf(p.CodigoProvincial, 2))
            sb.Append(Alf(p.ClavePercepcion, 1)).Append(Alf(p.SubClave, 2))
            sb.Append(" ").Append(Num(p.PerDineNoIncaLabPerintParEnt, 11)).Append(Num(p.PerDineNoIncaLabPerintParDec, 2))
            sb.Append(Num(p.PerDineNoIncaLabRetPraParEnt, 11)).Append(Num(p.PerDineNoIncaLabRetPraParDec, 2))
            sb.Append(" ").Append(Num(p.PerEspNoIncaLabPerintParEnt, 11)).Append(Num(p.PerEspNoIncaLabPerintParDec, 2))
            sb.Append(Num(p.PerEspNoIncaLabRetPraParEnt, 11)).Append(Num(p.PerEspNoIncaLabRetPraParDec, 2))
            sb.Append(Num(0, 13)).Append(Num(0, 4)).Append(Alf(p.CeutaOMelilla, 1))
            sb.Append(Num(p.AñoNacimiento, 4)).Append(Alf(p.SituacionFamilia, 1)).Append(Alf(p.NifConyuge, 9))
            sb.Append(Alf(p.Discapacidad, 1)).Append(Alf(p.ContratoRelacion, 1)).Append(" ").Append("0").Append(Num(0, 13))
            sb.Append(Num(p.GastosDeduciblesEnt, 11)).Append(Num(p.GastosDeduciblesDec, 2))
            sb.Append(Num(p.PensionCompensatoriaEnt, 11)).Append(Num(p.PensionCompensatoriaDec, 2))
            sb.Append(Num(p.AnualidadporAlimentosEnt, 11)).Append(Num(p.AnualidadporAlimentosDec, 2))
            sb.Append(Alf(p.HijosyOtrosDecendientes, 6)).Append(Alf(p.HijosyOtrosDecendientesConDiscapacidad, 6))
            sb.Append(Alf(p.Ascendientes, 4)).Append(Alf(p.AscendientesConDiscapacidad, 6))
            sb.Append(Alf(p.Com3PrimerosHijos, 3)).Append(Alf(p.ComuPresVivHab, 1))
            sb.Append(Alf("", 6))
            sb.Append(" ").Append(Num(p.PerDineIncaLabPerintParEnt, 11)).Append(Num(p.PerDineIncaLabPerintParDec, 2))
            sb.Append(Num(p.PerDineIncaLabRetPraParEnt, 11)).Append(Num(p.PerDineIncaLabRetPraParDec, 2))
            sb.Append(" ").Append(Num(p.PerEspIncaLabPerintParEnt, 11)).Append(Num(p.PerEspIncaLabPerintParDec, 2))
            sb.Append(Num(p.PerEspIncaLabRetPraParEnt, 11)).Append(Num(p.PerEspIncaLabRetPraParDec, 2))
            Return sb.ToString.PadRight(LongitudRegistro)
        End Function

        ' Alphanumeric field: upper case, left aligned, blank filled, cut to its width.
        Private Shared Function Alf(s As String, n As Integer, Optional Mayusculas As Boolean = True) As String
            If s Is Nothing Then s = ""
            If Mayusculas Then s = s.ToUpperInvariant
            Return s.PadRight(n).Substring(0, n)
        End Function

        ' Numeric field: absolute whole value, zero filled on the left, keeping the last n digits.
        Private Shared Function Num(v As Double, n As Integer) As String
            Dim s = CLng(Math.Truncate(Math.Abs(v))).ToString.PadLeft(n, "0"c)
            Return s.Substring(s.Length - n)
        End Function

    End Class

End Namespace
