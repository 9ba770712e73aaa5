Imports System.Data.Objects.DataClasses
Imports bdParlamento
Imports bdParlamento.Utilidades
Imports DevExpress.Xpf.Grid
Imports GestionParlamento.EnumeracionesApp
Imports System.IO
Imports System.Text
Imports System.Windows.Controls
Imports norbeno.Datos
Imports zendaVex
Imports zendaVex.AyudantesVB
Imports bdParlamento.PERSONAS
Imports System.Windows
Imports System.Data.Objects
Imports DevExpress.Xpf.Editors
Imports DevExpress.Data
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports System.Data.Entity
Imports bdParlamento.Enumeraciones.Auditoria

''' <summary>
''' The logic of ucGenerarFicheroGestionEconomica.GenerarFichero, moved here unchanged so that it runs
''' without WPF: the economic-management interchange records of the payslips ns, written to Fichero.
''' </summary>
Public Module FicheroGestionEconomica

    Public Sub EscribeFicheroGestionEconomica(ns As List(Of NOMINATRABAJADORCABECERA), Fichero As String)
        Dim rt As String
        Dim sw As New StreamWriter(Fichero, False, Encoding.GetEncoding("iso-8859-1"), 120)
        ' Records are grouped by person in NIF order, and each person's lines follow in
        ' budget application order.
        For Each rn In ns.OrderBy(Function(x) x.PERSONAS.NIF)
            Dim Lineas As List(Of NOMINATRABAJADORLINEA) = rn.NOMINATRABAJADORLINEA.OrderBy(Function(x) x.APLICACIONPRESUPUESTARIA).ToList
            Dim bLiq = rn.ESLIQUIDACIONDIPUTADO
            Dim der As String

            Select Case rn.TIPOPERSONA.CODIGO
                Case "TIPPER.ALTOCARGO" : der = "4"
                Case "TIPPER.DIPASIG" : der = "6"
                Case Else : der = "1"
            End Select

            ' A settlement overrides the code taken from the person type.
            If bLiq Then der = "2"

            For Each i In Lineas
                rt = "".PadLeft(120, " ")
                '1 al 12
                rt = "HAB1".PadRight(12, " ")
                '13
                If i.TOTALRETRIBUCIONES <> 0 Then
                    'INDICADOR ALTA BP
                    rt = rt & "D"
                    '14 al 31 a blanco
                    rt = rt & "".PadLeft(18, " ")
                    '32 al 35
                    rt = rt & rn.NOMINAS.AÑO.ToString
                    '36 al 37 MES
                    '38 al 42 APININT
                    If bLiq Then
                        ' Settlements keep the whole budget application without dots. The
                        ' other branches take 6 characters from position 6, so their
                        ' application must be at least 12 characters long or Substring
                        ' throws.
                        rt = rt & "0201" & " 11B  " & i.APLICACIONPRESUPUESTARIA.Replace(".", "").PadRight(7, " ")
                    Else
                        If rn.TIPOPERSONA.CODIGO = "TIPPER.OF" Then
                            ' Only person type "TIPPER.OF" uses "0204"; every other
                            ' non-settlement uses "0201".
                            rt = rt & "0204" & " 11B  " & i.APLICACIONPRESUPUESTARIA.Substring(6, 6).Replace(".", "").PadRight(7, " ")
                        Else
                            rt = rt & "0201" & " 11B  " & i.APLICACIONPRESUPUESTARIA.Substring(6, 6).Replace(".", "").PadRight(7, " ")

                        End If
                    End If
                    '43 Importe +/-
                    '44 -52 Importe
                    If i.TOTALRETRIBUCIONES > 0 Then
                        ' The amount is written in cents, with Int dropping fractions of a
                        ' cent. For example, 1234.567 becomes 123456, written as
                        ' "00123456". The field is not cut, so amounts over 8 digits push
                        ' every later field to the right.
                        rt = rt & Int(i.TOTALRETRIBUCIONES * 100).ToString.PadLeft(8, "0")
                    Else
                        ' A negative amount keeps the 8-character width: a sign plus 7
                        ' digits. For example, -12.5 becomes "-0001250".
                        rt = rt & "-" & Int(i.TOTALRETRIBUCIONES * -100).ToString.PadLeft(7, "0")
                    End If

                    '53 Derechos, deberes administrativo
                    rt = rt & der

                    '54 a 58 Codigo Aplicacion DIP
                    rt = rt & "".PadLeft(5, " ")
                    '59 a 70 Nif cobrador
                    rt = rt & "".PadLeft(12, "0")
                    '71 a 73 Tipo Identificacion Nif/Pasaporte
                    rt = rt & "".PadLeft(3, "0")
                    '74 a 75 estadisticas liq.diputados
                    rt = rt & " "
                    '76 a 87 Importe Retención
                    rt = rt & "".PadLeft(12, "0")
                    '88 a 93 Codigo Percepcion IRPF
                    rt = rt & "".PadLeft(6, "0")
                    '94 a 101 percepciones neto
                    rt = rt & "".PadLeft(8, " ")
                    '102 a 106 Resultado provisional
                    rt = rt & "".PadLeft(5, " ")
                    '107 a 113 importe resultado provisionam
                    rt = rt & "".PadLeft(7, " ")
                    sw.WriteLine(rt)

                ElseIf i.TOTALDEDUCCIONES <> 0 Then
                    '13
                    rt = rt & "R"
                    ' 14 a 31 Blancos
                    rt = rt & "".PadLeft(18, " ")
                    '32 al 34
                    '35 'Clase
                    '36 al 51 concepto
                    If bLiq Then
                        rt = rt & "3" & "     " & i.APLICACIONPRESUPUESTARIA.Replace(".", "").PadRight(15, " ")
                    Else
                        'SE CONSERVAN TODOS LOS DIGITOS DE LA APLICACION PRESUPUESTARIA
                        rt = rt & "3" & "     " & i.APLICACIONPRESUPUESTARIA.Replace(".", "").PadRight(15, " ")
                    End If
                    '53 a 60 importe +/-
                    '61 a 68 IMPORTE
                    If i.TOTALDEDUCCIONES > 0 Then
                        rt = rt & Int(i.TOTALDEDUCCIONES * 100).ToString.PadLeft(8, "0")
                    Else
                        rt = rt & "-" & Int(i.TOTALDEDUCCIONES * -100).ToString.PadLeft(7, "0")
                    End If
                    '69 a 69
                    rt = rt & der
                    '70 a 75
                    rt = rt & "".PadLeft(5, " ")
                    '76 a 87 Nif pagador
                    rt = rt & "".PadLeft(12, "0")
                    '88 a 90 Tipo Identificacion Nif/Pasaporte
                    rt = rt & "".PadLeft(3, "0")
                    '91 a 92 consignaciones
                    rt = rt & " "
                    ' Only general concept 4 fills the retention field with IMPORTE in
                    ' cents (12 digits, or a sign plus 11). Every other concept gets
                    ' zeros.
                    If i.IDCONCEPTOGENERAL <> 4 Then
                        rt = rt & "".PadLeft(12, "0")
                    Else
                        '93 a 104 importe retencion
                        If i.IMPORTE > 0 Then
                            rt = rt & Int(i.IMPORTE * 100).ToString.PadLeft(12, "0")
                        Else
                            rt = rt & "-" & Int(i.IMPORTE * -100).ToString.PadLeft(11, "0")
                        End If
                    End If

                    '105 a 110 Codigo  percepcion IRPF
                    rt = rt & "".PadLeft(6, "0")
                    '111 -118 Impregtes NETOS
                    rt = rt & "".PadLeft(8, " ")
                    '119 a 123 Resultado Provisional
                    rt = rt & "".PadLeft(5, " ")
                    '124 a 130 Importe resultado provisional
                    rt = rt & "".PadLeft(7, " ")
                    sw.WriteLine(rt)

                End If
            Next
            '-------INTEGRAMOS LINEA DE HABERES------------------
            If rn.TOTALDEVENGADO - rn.TOTALHABERES > 1 Then
                rt = "".PadLeft(120, " ")
                '1 al 12
                rt = "HBA1".PadRight(12, " ")
                '13
                rt = rt & "R"
                '14 a 31 Blancos
                rt = rt & "".PadLeft(18, " ")
                '32 al 34
                '35 'Clase
                '36 al 51 concepto
                rt = rt & "3" & "     " & "20009".PadRight(15, " ")
                '53 a 60 importe +/-
                '61 a 68 IMPORTE
                rt = rt & "0".PadLeft(8, "0")
                '69 a 69
                rt = rt & der
                '70 a 75
                rt = rt & "".PadLeft(5, " ")
                '76 a 87 Nif pagador
                rt = rt & "".PadLeft(12, "0")
                '88 a 90 Tipo Identificacion Nif/Pasaporte
                rt = rt & "".PadLeft(3, "0")
                '91 a 92 consignaciones
                rt = rt & " "
                '93 a 104 importe retencion
                rt = rt & Math.Max(0, Int((rn.TOTALDEVENGADO - rn.TOTALHABERES) * 100)).ToString.PadLeft(12, "0")
                '105 a 110 Codigo  percepcion IRPF
                rt = rt & "".PadLeft(6, "0")
                '111 -118 Importes NETOS
                rt = rt & "".PadLeft(8, " ")
                '119 a 123 Resultado Provisional
                rt = rt & "".PadLeft(5, " ")
                '124 a 130 Importe resultado provisional
                rt = rt & "".PadLeft(7, " ")
                sw.WriteLine(rt)

            End If
            '----------------------------------------------------


        Next
        ' Close flushes the buffered records. An exception before this point leaves the
        ' writer open and the file incomplete.
        sw.Close()
    End Sub

    ''' <summary>
    ''' The logic of ucExportarFichero.ExportarFichero_ItemClick after its save dialog, moved here so that it runs without
    ''' WPF: the file of type TipoFichero (the value of cbTipoFichero) of the payroll NOMINA, for the staff TipoPersona (the
    ''' value of cbTipoPersona, all when none), written to Fichero. GESTION_ECONOMICA is the economic-management interchange
    ''' file (GESTIONECONOMICA&lt;yyyymm&gt;.txt); nothing in the code says what DFERIA_PERSONAL holds, so it writes nothing.
    ''' </summary>
    Public Sub ExportaFichero(bd As parlamentoEntities, NOMINA As NOMINAS, TipoFichero As Object, TipoPersona As Object, Fichero As String)
        Dim Tipo As EnumTiposFicherosExportacion = TipoFichero
        Select Case Tipo
            Case EnumTiposFicherosExportacion.DFERIA_PERSONAL

            Case Else
                EscribeFicheroGestionEconomica(FuncionesNominas.ObtieneNominaTrabajadorCabecera(bd, NOMINA.IDNOMINAS, CType(TipoPersona, EnumPersonasExportacion), False), Fichero)
        End Select
    End Sub

End Module
